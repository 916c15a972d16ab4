Namespace CabineTRACK_Host_UI
''' <summary>
''' The settings editor (Tools > Options): the database and the two service endpoints of the settings
''' file (StationConfiguration); OK saves them, and the console uses them from its next start.
''' </summary>
Public Class frmOptions
    Inherits Form

    ''' <summary>
    ''' Builds the Options dialog entirely in code. Each editor is a field, and the constructor lays
    ''' the editors out in two columns through AddRow, filling each one from App.Configuration.
    ''' Nothing is written back until OK: btnOK_Click copies the editors into App.Configuration and
    ''' calls Write. Cancel, Esc or the close box ends the dialog without touching the
    ''' configuration.
    ''' </summary>
    Friend ReadOnly txtSQLDataSource As New TextBox()
    Friend ReadOnly txtSQLInitialCatalog As New TextBox()
    Friend ReadOnly chkSQLIntegratedSecurity As New CheckBox() With {.Text = "Integrated security"}
    Friend ReadOnly txtSQLUser As New TextBox()
    Friend ReadOnly txtSQLPassword As New TextBox() With {.UseSystemPasswordChar = True}
    Friend ReadOnly txtCoreEndpointName As New TextBox()
    Friend ReadOnly txtCoreMonitorEndpointName As New TextBox()
    ''' <summary>
    ''' WithEvents lets btnOK_Click use Handles. Because DialogResult is OK, a click runs that
    ''' handler and also closes the dialog, and Enter does the same through AcceptButton.
    ''' </summary>
    Friend WithEvents btnOK As New Button() With {.Text = "OK", .DialogResult = DialogResult.OK}
    Friend ReadOnly btnCancel As New Button() With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}

    ''' <summary>
    ''' With two columns, each pair of controls added fills one row, label first, so the order of
    ''' the AddRow calls is the order of the rows on screen.
    ''' </summary>
    Private ReadOnly mLayout As New TableLayoutPanel() With {.Dock = DockStyle.Fill, .ColumnCount = 2, .Padding = New Padding(8)}

    Public Sub New()
        Text = "Options"
        ClientSize = New Size(480, 260)
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        AcceptButton = btnOK
        CancelButton = btnCancel
        With App.Configuration
            AddRow("SQL Server:", txtSQLDataSource, .SQLDataSource)
            AddRow("Database:", txtSQLInitialCatalog, .SQLInitialCatalog)
            ' The value is passed as Nothing, so the check box keeps its own text; its Boolean
            ' state is set on the next line instead.
            AddRow("", chkSQLIntegratedSecurity, Nothing)
            chkSQLIntegratedSecurity.Checked = .SQLIntegratedSecurity
            AddRow("User:", txtSQLUser, .SQLUser)
            AddRow("Password:", txtSQLPassword, .SQLPassword)
            AddRow("Host service endpoint:", txtCoreEndpointName, .CoreEndpointName)
            AddRow("Monitor service endpoint:", txtCoreMonitorEndpointName, .CoreMonitorEndpointName)
        End With
        Dim Buttons As New FlowLayoutPanel() With {.AutoSize = True}
        Buttons.Controls.AddRange({btnOK, btnCancel})
        ' The empty caption puts the button panel in the second column, under the editors.
        AddRow("", Buttons, Nothing)
        Controls.Add(mLayout)
    End Sub

    Private Sub AddRow(Caption As String, Editor As Control, Value As String)
        mLayout.Controls.Add(New Label() With {.Text = Caption, .AutoSize = True, .Anchor = AnchorStyles.Left})
        ' A Nothing value, as for the check box and the button row, keeps the editor's existing
        ' Text rather than clearing it.
        If Value IsNot Nothing Then Editor.Text = Value
        Editor.Dock = DockStyle.Fill
        mLayout.Controls.Add(Editor)
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        With App.Configuration
            ' Text fields are trimmed before they are stored, except the password, which is kept
            ' as typed. Empty fields are saved as empty strings, with no check.
            .SQLDataSource = txtSQLDataSource.Text.Trim()
            .SQLInitialCatalog = txtSQLInitialCatalog.Text.Trim()
            .SQLIntegratedSecurity = chkSQLIntegratedSecurity.Checked
            .SQLUser = txtSQLUser.Text.Trim()
            .SQLPassword = txtSQLPassword.Text
            .CoreEndpointName = txtCoreEndpointName.Text.Trim()
            .CoreMonitorEndpointName = txtCoreMonitorEndpointName.Text.Trim()
            .Write()
        End With
    End Sub
End Class
End Namespace

Namespace CabineTRACK_Host_UI
''' <summary>
''' The About box (Help > About): the product's name and version, from the assembly (My.Application.Info).
''' </summary>
Public Class frmAbout
    Inherits Form

    Friend ReadOnly lblProduct As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter}
    ''' <summary>
    ''' Setting DialogResult to OK makes a click on this button close the modal dialog, with no
    ''' Click handler needed.
    ''' </summary>
    Friend ReadOnly btnOK As New Button With {.Text = "OK", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}

    Public Sub New()
        Text = "About " & My.Application.Info.ProductName
        ClientSize = New Size(300, 120)
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        lblProduct.Text = My.Application.Info.ProductName & vbCrLf & "Version " & My.Application.Info.Version.ToString()
        ' The Fill label is added before the bottom-docked button, so the button is docked first
        ' and the label takes only the space left above it.
        Controls.Add(lblProduct)
        Controls.Add(btnOK)
        AcceptButton = btnOK
    End Sub

    Public Shared Sub ShowAbout()
        ' A form shown with ShowDialog is not disposed when it closes, so Using disposes it once
        ' the dialog returns.
        Using About As New frmAbout()
            About.ShowDialog()
        End Using
    End Sub
End Class
End Namespace

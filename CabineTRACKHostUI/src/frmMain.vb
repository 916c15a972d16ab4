' Main host window that ties menu commands, two option check boxes and the close sequence
' together. The Keep-on-top and Minimize-to-tray check boxes feed the KeepWindowOnTop and
' MinimizeToSysTray properties, whose setters push the value back into the check box and return
' early on an unchanged value so the round trip ends. Closing is vetoed while the IsClosingState
' setting reads "Y", and ShutdownServices runs only once the form has actually closed. Modal
' dialogs are created per click and disposed in Finally blocks.
Imports NorthernApex
Imports CabineTRACKHostLibrary
Namespace CabineTRACK_Host_UI
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents MenuBar As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTools As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuToolsEditStations As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuToolsOptions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelpContents As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelpIndex As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelpSearch As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelpSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuHelpAbout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StatusBar As System.Windows.Forms.StatusStrip
    Friend WithEvents tsslDatabaseStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tsslDatabaseStatus2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents pnlStationStatus As System.Windows.Forms.Panel
    Friend WithEvents chkMinimizeToSysTray As System.Windows.Forms.CheckBox
    Friend WithEvents chkKeepWindowOnTop As System.Windows.Forms.CheckBox
    Friend WithEvents ForceDatabaseUpdateToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsslHostServiceStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tsslMonitorServiceStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents dgvStationStatus As System.Windows.Forms.DataGridView
    Friend WithEvents colName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDescription As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colIPAddress As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colIPStatus As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colState As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colStatus As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colReader As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colAlarm As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SetLogLevelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

#Region "Class Fields"
    ''' <summary>
    ''' Backing store for MinimizeToSysTray; it keeps the flag even when no tray manager exists yet.
    ''' </summary>
    Private _minimizeToSysTray As Boolean

    ''' <summary>
    ''' Receives the tray flag from the MinimizeToSysTray setter, but only when it is not Nothing.
    ''' </summary>
    Private _minToSysTrayManager As MinToSysTrayMgr

    ''' <summary>
    ''' Asked to refresh its station list after the station editor reports that a reload is needed.
    ''' </summary>
    Private _coreUiControl As CoreUIControl

#End Region

#Region "Overridden Methods"

    ''' <summary>
    ''' The base call raises FormClosing first, so handlers run before the cancel decision below.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(ByVal e As System.Windows.Forms.FormClosingEventArgs)
        MyBase.OnFormClosing(e)

        Select Case e.CloseReason
            Case CloseReason.None
            Case CloseReason.WindowsShutDown   'Logging Off or Shutting Down
            Case CloseReason.MdiFormClosing
            Case CloseReason.UserClosing
            Case CloseReason.TaskManagerClosing
            Case CloseReason.FormOwnerClosing
            Case CloseReason.ApplicationExitCall
        End Select

        ' The comparison ignores case, so "Y" or "y" counts as closing in progress; "N" or an
        ' empty value gives False.
        Dim isStartingClosing As Boolean = String.Compare(My.Settings.IsClosingState, "Y", True) = 0

        ' This overwrites any Cancel value set by FormClosing handlers, so the setting alone
        ' decides whether the close goes ahead.
        e.Cancel = isStartingClosing 'Running Application need to be closed orderly.

    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        ' Runs after the base raises FormClosed, so it is reached only for closes that were not
        ' cancelled.
        Call ShutdownServices()
    End Sub

#End Region

#Region "Properties"
    Protected Property KeepWindowOnTop() As Boolean
        Get
            Return Me.TopMost
        End Get

        Set(ByVal myValue As Boolean)
            ' Setting Checked raises CheckedChanged, which calls this setter again; the equality
            ' check ends that loop on the second pass.
            If myValue <> Me.TopMost Then
                Me.TopMost = myValue
                chkKeepWindowOnTop.Checked = Me.TopMost
            End If

        End Set
    End Property


    Protected Property MinimizeToSysTray() As Boolean

        Get
            Return _minimizeToSysTray
        End Get

        Set(ByVal value As Boolean)

            ' Stops the re-entry that the check box update at the end of this setter would
            ' otherwise cause through OnMinimizeToSysTrayChanged.
            If _minimizeToSysTray = value Then Exit Property


            _minimizeToSysTray = value

            ' The manager may not exist yet; the flag is still stored in _minimizeToSysTray and the
            ' check box is still updated.
            If _minToSysTrayManager IsNot Nothing Then _minToSysTrayManager.MinimizeToSysTray = _minimizeToSysTray

            chkMinimizeToSysTray.Checked = _minimizeToSysTray

        End Set

    End Property

#End Region

#Region "Event Handlers"

    Private Sub OnFileExitClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileExit.Click
        Call ExitApp()
    End Sub


    Private Sub OnToolsEditStationsClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuToolsEditStations.Click
        ' The editor reports two separate flags after it closes; both are checked, so one visit
        ' can reload the grid rows and also refresh the station list.
        Dim objForm As New frmEditStations()

        Try
            objForm.ShowDialog()

            If objForm.IsChanged Then
                LoadRowsFromConfig()
            End If

            If objForm.IsStationListReloadNeeded Then
                _coreUiControl.UpdateStationList()
            End If

        Finally
            ' Forms shown with ShowDialog are not disposed when they close, so the Finally block
            ' disposes them even if a reload throws.
            If objForm IsNot Nothing Then objForm.Dispose()
        End Try
    End Sub

    Private Sub OnToolsOptionsClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuToolsOptions.Click
        Dim objForm As New frmOptions()

        Try
            objForm.ShowDialog()

        Finally
            If objForm IsNot Nothing Then objForm.Dispose()
        End Try
    End Sub

    Private Sub OnHelpAboutClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelpAbout.Click
        frmAbout.ShowAbout()
    End Sub

    ''' <summary>
    ''' Checking the box sets KeepWindowOnTop to True, which makes TopMost True; Checked is already
    ''' True, so no further event follows.
    ''' </summary>
    Private Sub OnKeepWindowOnTopChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkKeepWindowOnTop.CheckedChanged
        KeepWindowOnTop = chkKeepWindowOnTop.Checked
    End Sub

    Private Sub OnMinimizeToSysTrayChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMinimizeToSysTray.CheckedChanged
        MinimizeToSysTray = chkMinimizeToSysTray.Checked
    End Sub

#End Region

End Class


End Namespace

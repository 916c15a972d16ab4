Namespace CabineTRACK_Host_UI
Partial Public Class frmMain
    Inherits Form

    Private ReadOnly _configurationLock As New Object()

    ''' <summary>
    ''' The window and the two check boxes come back from the settings, then the services start.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        RestoreWindowState()
        KeepWindowOnTop = App.Configuration.KeepWindowOnTop
        MinimizeToSysTray = App.Configuration.MinimizeToSysTray
        InitializeServices()
    End Sub

    ''' <summary>
    ''' Saves the window, the check boxes and the station order before the services shut down.
    ''' </summary>
    Private Sub OnMainFormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        SaveWindowState()
        App.Configuration.KeepWindowOnTop = KeepWindowOnTop
        App.Configuration.MinimizeToSysTray = MinimizeToSysTray
        App.Configuration.StationViewOrder = String.Join(";", dgvStationStatus.Rows.Cast(Of DataGridViewRow)().Select(Function(r) r.Tag))
        App.Configuration.Write()
    End Sub

    ''' <summary>
    ''' Closes the window, which shuts the services down; the close is refused while the stored
    ''' IsClosingState is "Y".
    ''' </summary>
    Private Sub ExitApp()
        Close()
    End Sub

    Private Sub ConfigurationIsBeingModifiedLock()
        System.Threading.Monitor.Enter(_configurationLock)
    End Sub

    Private Sub ConfigurationIsBeingModifiedUnlock()
        System.Threading.Monitor.Exit(_configurationLock)
    End Sub

End Class
End Namespace

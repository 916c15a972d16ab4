Namespace CabineTRACK_Host_UI
Partial Public Class frmMain
    Inherits Form

    ''' <summary>
    ''' Tools > Force Database Update: the host service copies the snapshot tables now.
    ''' </summary>
    Private Sub OnForceDatabaseUpdateClick(sender As Object, e As EventArgs) Handles ForceDatabaseUpdateToolStripMenuItem.Click
        _coreUiControl.ForceSnapshotRefresh()
    End Sub

    ''' <summary>
    ''' Tools > Set Log Level: asks for the level and hands it to the host service; Cancel or a value
    ''' that is no number sends nothing.
    ''' </summary>
    Private Sub OnSetLogLevelClick(sender As Object, e As EventArgs) Handles SetLogLevelToolStripMenuItem.Click
        Dim Level As Integer
        If Integer.TryParse(InputBox("Log level (1 Debug to 7 Fatal):", "Set Log Level", "3"), Level) Then
            _coreUiControl.SetLogLevel(Level)
        End If
    End Sub

End Class
End Namespace

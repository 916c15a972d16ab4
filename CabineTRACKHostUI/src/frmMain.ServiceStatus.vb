' Tracks two Windows services through their service monitors and keeps a client link to each one
' while it runs. Each link's state is shown in the status strip, and its stations and alarms are
' shown in the station grid. A service change enters OnServiceStatusChanged, which either builds
' and connects a CoreUIControl or CoreMonitorControl, or unhooks and stops it; that link's
' ConnectionStatusChanged event then fills the grid through the two connection handlers. The
' fields _coreUiControl and _coreMonitorControl are shared by every handler and stay Nothing until
' their service is first seen running. Handlers that may be raised off the UI thread re-post
' themselves with BeginInvoke, and window layout is kept in App.Configuration.
Imports System.ServiceProcess
Imports CabineTRACKHostLibrary
Imports RenleTro.Utility
Imports Westwind.Utilities.Configuration

Namespace CabineTRACK_Host_UI
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shows a service label as running (black text, green check, tooltip cleared) or stopped (grey
    ''' text, red cross, a tooltip naming the service); the label is made visible in both cases, and
    ''' layout is suspended so the changes are laid out once.
    ''' </summary>
    Private Sub ApplyUiStatus(ByVal lbl As ToolStripStatusLabel, ByVal serviceName As String, ByVal isRunning As Boolean)
        Me.SuspendLayout()
        If isRunning Then
            lbl.Text = serviceName & ": Running"
            lbl.ForeColor = Color.Black
            lbl.Image = My.Resources.check_icon_green
            lbl.ToolTipText = Nothing
            lbl.Visible = True
        Else
            lbl.Text = serviceName & ": Stopped"
            lbl.ForeColor = Color.Gray
            lbl.Image = My.Resources.x_icon_red
            lbl.ToolTipText = "The " & serviceName & " service is not running."
            lbl.Visible = True
        End If
        Me.ResumeLayout()
        Me.PerformLayout()
    End Sub

    ''' <summary>
    ''' Behaves like ApplyUiStatus except that a stopped label gets no new tooltip, so it keeps
    ''' whatever tooltip it already had.
    ''' </summary>
    Private Sub ApplyMonitorStatus(ByVal lbl As ToolStripStatusLabel, ByVal serviceName As String, ByVal isRunning As Boolean)
        Me.SuspendLayout()
        If isRunning Then
            lbl.Text = serviceName & ": Running"
            lbl.ForeColor = Color.Black
            lbl.Image = My.Resources.check_icon_green
            lbl.ToolTipText = Nothing
            lbl.Visible = True
        Else
            lbl.Text = serviceName & ": Stopped"
            lbl.ForeColor = Color.Gray
            lbl.Image = My.Resources.x_icon_red
            lbl.Visible = True
        End If
        Me.ResumeLayout()
        Me.PerformLayout()
    End Sub

    ''' <summary>
    ''' While the form is maximized or minimized, Bounds describes that state, so RestoreBounds is
    ''' stored instead to keep the normal-size rectangle for the next start.
    ''' </summary>
    Protected Sub SaveWindowState()
        If Me.WindowState = FormWindowState.Normal Then
            App.Configuration.Bounds = Me.Bounds
        Else
            App.Configuration.Bounds = Me.RestoreBounds
        End If
        App.Configuration.WindowState = Me.WindowState
        App.Configuration.SavedSplitterDistance = Me.SplitContainer1.SplitterDistance
        App.Configuration.SpecifyStationsListSize = Me.FrameStationsList.Size
    End Sub

    ''' <summary>
    ''' Bounds are applied before WindowState, so a form saved maximized still returns to its saved
    ''' normal size when un-maximized; an empty saved rectangle leaves the current bounds as they
    ''' are.
    ''' </summary>
    Protected Sub RestoreWindowState()
        Dim rect As Drawing.Rectangle = App.Configuration.Bounds
        If Not rect.IsEmpty Then
            Me.Bounds = App.Configuration.Bounds
        End If
        Me.WindowState = App.Configuration.WindowState
        Me.SplitContainer1.SplitterDistance = App.Configuration.SavedSplitterDistance
        Me.FrameStationsList.Size = App.Configuration.SpecifyStationsListSize
    End Sub

    ''' <summary>
    ''' Writes the value and both colours, then forces a repaint; a cell that is not in a grid skips
    ''' the repaint through the null check.
    ''' </summary>
    Private Shared Sub SetCellColors(ByVal cell As DataGridViewCell, ByVal value As String, ByVal foreColor As Color, ByVal backColor As Color)
        cell.Value = value
        cell.Style.BackColor = backColor
        cell.Style.ForeColor = foreColor
        ' Mono repaints a cell when its value changes, not its style.
        cell.DataGridView?.InvalidateCell(cell)
    End Sub

    ''' <summary>
    ''' The overload above, with the back colour first, plus a cell tooltip.
    ''' </summary>
    Private Shared Sub SetCellColors(ByVal cell As DataGridViewCell, ByVal value As String, ByVal backColor As Color, ByVal foreColor As Color, ByVal tooltip As String)
        ' The arguments are put back into the first overload's fore-then-back order, so colours
        ' passed back-first land on the right properties.
        SetCellColors(cell, value, foreColor, backColor)
        cell.ToolTipText = tooltip
    End Sub

    Private Sub OnServiceStatusChanged(ByVal serviceName As String, ByVal status As ServiceControllerStatus)
        ' BeginInvoke posts the call to the UI thread and returns at once, so the service
        ' monitor's thread never waits on the form.
        If Me.InvokeRequired Then
            Me.BeginInvoke(New ServiceMonitor.StatusChangedDelegate(AddressOf OnServiceStatusChanged), serviceName, status)
            Return
        End If
        Select Case serviceName
            Case My.Resources.CoreService
                ' The monitor's current Status decides the branch, not the status argument; when
                ' running, a fresh link is wired and connected, and the label is left for
                ' OnUiConnectionStatusChanged to set once the connection is made.
                If _hostServiceMonitor.Status = ServiceControllerStatus.Running Then
                    _coreUiControl = New CoreUIControl(App.Configuration.CoreEndpointName)
                    AddHandler _coreUiControl.ConnectionStatusChanged, AddressOf OnUiConnectionStatusChanged
                    AddHandler _coreUiControl.StationChanged, AddressOf OnStationEvent
                    _coreUiControl.Connect()
                    Return
                End If
                If _coreUiControl IsNot Nothing Then
                    ' Handlers are removed before the link is stopped, so nothing the closing link
                    ' raises reaches the form.
                    RemoveHandler _coreUiControl.ConnectionStatusChanged, AddressOf OnUiConnectionStatusChanged
                    RemoveHandler _coreUiControl.StationChanged, AddressOf OnStationEvent
                    ' Its link is ended as the monitor's is below, so its thread ends with the service.
                    _coreUiControl.Stop(0)
                End If
                ApplyMonitorStatus(Me.tsslHostServiceStatus, "UI", False)
            Case My.Resources.MonitorService
                ' Mirrors the core branch: a running monitor service gets a new link, whose
                ' connection event later sets the label and loads the alarms.
                If _monitorServiceMonitor.Status = ServiceControllerStatus.Running Then
                    _coreMonitorControl = New CoreMonitorControl(App.Configuration.CoreMonitorEndpointName)
                    AddHandler _coreMonitorControl.ConnectionStatusChanged, AddressOf OnMonitorConnectionStatusChanged
                    AddHandler _coreMonitorControl.StationAlarm, AddressOf OnStationAlarm
                    _coreMonitorControl.Connect()
                    Return
                End If
                If _coreMonitorControl IsNot Nothing Then
                    RemoveHandler _coreMonitorControl.ConnectionStatusChanged, AddressOf OnMonitorConnectionStatusChanged
                    RemoveHandler _coreMonitorControl.StationAlarm, AddressOf OnStationAlarm
                    ' Mono leaves a channel to a stopped service open, and a call on it waits out its
                    ' timeout: the link is ended here, so an acknowledgement now fails at once.
                    _coreMonitorControl.Stop(0)
                End If
                ApplyMonitorStatus(Me.tsslMonitorServiceStatus, "Monitor", False)
        End Select
    End Sub

    ''' <summary>
    ''' Requires the core service to have been seen running, because _coreUiControl is only assigned
    ''' in OnServiceStatusChanged.
    ''' </summary>
    Private Sub OnUiControlRefresh(ByVal sender As Object, ByVal e As EventArgs)
        _coreUiControl.Refresh()
    End Sub

    Private Sub OnAlarmGridCellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        ' The identifier column holds the alarm key used to build the acknowledgement, so only clicks there
        ' acknowledge; a click on the column's header (row -1) has no key.
        If e.ColumnIndex = Constants.GLOBAL_COLUMN_INDEX_IDENTIFIER AndAlso e.RowIndex >= 0 Then
            ' The acknowledgement carries the row's identifier text, the fixed name "Operator" and
            ' the local time of the click.
            Dim observation As New AlarmObservation(Me.dgvStationStatus.Item(Constants.GLOBAL_COLUMN_INDEX_IDENTIFIER, e.RowIndex).Value.ToString(), "Operator", DateTime.Now)
            ' The row changes only when the acknowledgement succeeds; with no monitor seen yet, none does.
            If _coreMonitorControl?.AcknowledgeAlarm(observation) Then
                ApplyAlarmState(Me.dgvStationStatus.Rows(e.RowIndex), observation)
            End If
        End If
    End Sub

    Private Sub OnUiControlActivated(ByVal sender As Object, ByVal e As EventArgs)
        ' Carries the same requirement as OnUiControlRefresh: _coreUiControl must already exist.
        _coreUiControl.SetActive(True)
    End Sub

    Private Sub OnUiConnectionStatusChanged(ByVal sender As Object, ByVal connected As Boolean)
        If Me.InvokeRequired Then
            Me.BeginInvoke(New CoreUIControl.ConnectionStatusChangedDelegate(AddressOf OnUiConnectionStatusChanged), sender, connected)
            Return
        End If
        ' The label follows each connect and disconnect; a disconnect changes only the label and
        ' leaves the station rows as they were.
        ApplyMonitorStatus(Me.tsslHostServiceStatus, "UI Connection", connected)
        If connected Then
            ' On connect, every station the host reports is written to its grid row.
            For Each station As StationInfo In _coreUiControl.GetStations()
                UpdateStationRow(station)
            Next
            ' The monitor's open alarms are painted on the rows just listed, whichever link connected first.
            If _coreMonitorControl IsNot Nothing AndAlso _coreMonitorControl.IsConnected Then OnMonitorConnectionStatusChanged(_coreMonitorControl, True)
        End If
    End Sub

    Private Sub OnMonitorConnectionStatusChanged(ByVal sender As Object, ByVal connected As Boolean)
        If Me.InvokeRequired Then
            Me.BeginInvoke(New CoreMonitorControl.ConnectionStatusChangedDelegate(AddressOf OnMonitorConnectionStatusChanged), sender, connected)
            Return
        End If
        ApplyMonitorStatus(Me.tsslMonitorServiceStatus, "Monitor", connected)
        If connected Then
            ' Each open alarm is written to its row; this may run before the stations are listed,
            ' which is why OnUiConnectionStatusChanged calls this handler again, already on the UI
            ' thread, once the rows exist.
            For Each alarm As AlarmObservation In _coreMonitorControl.GetAlarms()
                UpdateAlarmRow(alarm)
            Next
        End If
    End Sub

End Class
End Namespace

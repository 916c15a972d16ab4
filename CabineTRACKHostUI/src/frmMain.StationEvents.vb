' Keeps the station status grid in step with station and alarm events that may arrive on other
' threads, and starts and stops the service monitors behind the status strip. Each event handler
' re-queues itself onto the UI thread with BeginInvoke, then passes the event to a row helper. The
' helper finds the grid row by station ID, or by station name for alarms, and binds, recolours,
' adds or removes it. InitializeServices must run before any monitor events can arrive, because it
' creates the monitors and attaches their handlers. ShutdownServices detaches the handlers,
' disposes the database manager and then stops all workers together.
Imports App.Holders
Imports CabineTRACKHostLibrary
Imports NorthernApex.InterProcessCommunication
Imports NorthernApex.InterProcessCommunication.Messages
Imports RenleTro.Logger
Imports RenleTro.Threading
Imports NorthernApex.UI
Imports RenleTro.Utility
Imports System.ServiceProcess

Namespace CabineTRACK_Host_UI
Partial Public Class frmMain
    Inherits Form

    ''' <summary>
    ''' Taken from DBManager.GetInstance in InitializeServices and disposed in ShutdownServices.
    ''' </summary>
    Private _databaseManager As DBManager

    ''' <summary>
    ''' Both monitors report through the same OnServiceStatusChanged handler.
    ''' </summary>
    Private _hostServiceMonitor As ServiceMonitor
    Private _monitorServiceMonitor As ServiceMonitor

    Private _coreMonitorControl As CoreMonitorControl

    ''' <summary>
    ''' Off the UI thread, it posts itself back with the same arguments and returns at once, so grid
    ''' rows are only touched on the UI thread. Any exception is swallowed, so a failed row update
    ''' is dropped silently.
    ''' </summary>
    Private Sub OnStationEvent(eType As StationEventType, sta As StationInfo)
        Try
            If InvokeRequired Then
                BeginInvoke(New StationChangedDelegate(AddressOf OnStationEvent), eType, sta)
            Else
                Select Case eType
                    Case StationEventType.Added
                        AddStationRow(sta)
                    ' EnabledChanged only resets the enabled state and the status cells. Updated
                    ' also rewrites the config cells, and event types not listed here are ignored.
                    Case StationEventType.EnabledChanged
                        RefreshStationRow(sta)
                    Case StationEventType.Updated
                        UpdateStationRow(sta)
                    Case StationEventType.Deleted
                        RemoveStationRow(sta)
                    Case StationEventType.MachineStatusChanged
                        SetStationStatus(sta)
                    Case Else
                End Select
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Follows the same marshalling and exception handling as OnStationEvent.
    ''' </summary>
    Private Sub OnStationAlarm(alarm As AlarmObservation)
        Try
            If InvokeRequired Then
                BeginInvoke(New StationAlarmDelegate(AddressOf OnStationAlarm), alarm)
            Else
                UpdateAlarmRow(alarm)
            End If
        Catch ex As Exception
        End Try

    End Sub

    Private Sub InitializeServices()
        ThemeManager.ThemeManager.LoadSettings()

        Logger.Log(LogLevel.Detail, "Entering function", New With {.CalledFromFunctionName = NameOf(InitializeServices)})

        _databaseManager = DBManager.GetInstance()

        ' Its IsConnected result sets the database indicator. Both service indicators start as
        ' false until the monitors report.
        _databaseManager.TestConnection(SettingsFileLocator.BuildConnectionString(), 0)

        ApplyUiStatus(tsslDatabaseStatus, "", _databaseManager.IsConnected)
        ApplyMonitorStatus(tsslHostServiceStatus, "", False)
        ApplyMonitorStatus(tsslMonitorServiceStatus, "", False)

        _hostServiceMonitor = ServiceMonitor.getService(My.Resources.CoreService)

        ' Each handler is attached before the monitor is passed to addHeartbeat.
        AddHandler _hostServiceMonitor.StatusChanged, AddressOf OnServiceStatusChanged

        ServiceManager.ServiceManager.addHeartbeat(_hostServiceMonitor)

        _monitorServiceMonitor = ServiceMonitor.getService(My.Resources.MonitorService)

        AddHandler _monitorServiceMonitor.StatusChanged, AddressOf OnServiceStatusChanged

        ServiceManager.ServiceManager.addHeartbeat(_monitorServiceMonitor)
    End Sub

    Private Sub ShutdownServices()
        ' Every field is null-checked, so shutdown still works if initialization never assigned
        ' it.
        If _coreUiControl IsNot Nothing Then
            RemoveHandler _coreUiControl.StationChanged, AddressOf OnStationEvent
        End If

        If _coreMonitorControl IsNot Nothing Then
            RemoveHandler _coreMonitorControl.StationAlarm, AddressOf OnStationAlarm
        End If

        If _hostServiceMonitor IsNot Nothing Then
            RemoveHandler _hostServiceMonitor.StatusChanged, AddressOf OnServiceStatusChanged
        End If

        If _monitorServiceMonitor IsNot Nothing Then
            RemoveHandler _monitorServiceMonitor.StatusChanged, AddressOf OnServiceStatusChanged
        End If

        Logger.Log(LogLevel.Detail, "", New With {.CalledFromFunctionName = NameOf(ShutdownServices)})

        If _databaseManager IsNot Nothing Then
            _databaseManager.Dispose()
        End If

        ' Runs after the handlers are removed, so events raised while the workers wind down no
        ' longer reach this form.
        ThreadManager.StopAll(2000, _coreUiControl, _coreMonitorControl, _hostServiceMonitor, _monitorServiceMonitor)

        ThemeManager.ThemeManager.LoadSettings()
    End Sub

    Private Sub AddStationRow(sta As StationInfo)
        Dim row As DataGridViewRow = New DataGridViewRow()
        ' Builds the cells from the grid's template, so the cell count matches the grid's columns.
        row.CreateCells(dgvStationStatus)
        SuspendLayout()
        BindStationInfo(row, sta)
        dgvStationStatus.Rows.Add(row)
        ' Runs after every single added row, with layout suspended.
        LoadRowsFromConfig()
        ResumeLayout()
    End Sub

    Private Sub UpdateAlarmRow(alarm As AlarmObservation)
        ' Alarms are matched by station name, not ID, so an alarm for a name with no row is
        ' ignored.
        Dim row As DataGridViewRow = FindRowByName(alarm.Station)
        If row IsNot Nothing Then
            ApplyAlarmState(row, alarm)
        End If
    End Sub

    Private Sub UpdateStationRow(sta As StationInfo)
        Dim row As DataGridViewRow = FindRowByKey(sta.StnID)
        If row IsNot Nothing Then
            BindStationInfo(row, sta)
        Else
            ' An update for a station that has no row adds it instead, so updates also act as
            ' inserts.
            AddStationRow(sta)
        End If
    End Sub

    Private Sub RemoveStationRow(sta As StationInfo)
        Dim row As DataGridViewRow = FindRowByKey(sta.StnID)
        If row IsNot Nothing Then
            dgvStationStatus.Rows.Remove(row)
        End If
    End Sub

    ''' <summary>
    ''' Repeats the second half of BindStationInfo but leaves the config cells untouched.
    ''' </summary>
    Private Sub RefreshStationRow(sta As StationInfo)
        Dim row As DataGridViewRow = FindRowByKey(sta.StnID)
        If row IsNot Nothing Then
            SetRowEnabledState(row, sta.StnEnabled)
            If sta.StnEnabled Then
                ApplyStationStatus(row, sta.StnStatus)
            Else
                ClearRowStatusCells(row)
            End If
        End If
    End Sub

    Private Sub SetStationStatus(sta As StationInfo)
        Dim row As DataGridViewRow = FindRowByKey(sta.StnID)
        If row IsNot Nothing Then
            ApplyStationStatus(row, sta.StnStatus)
        End If
    End Sub

    Private Sub ApplyAlarmState(row As DataGridViewRow, alarm As AlarmObservation)
        ' Every alarm type except Cleared paints column 6 white on red. Cleared restores black on
        ' white.
        Select Case alarm.AlarmType
            Case AlarmObservation.ObservationType.Cleared
                SetCellColors(row.Cells(6), Nothing, Color.White, Color.Black, Nothing)
            Case AlarmObservation.ObservationType.HighTemperature
                SetCellColors(row.Cells(6), "", Color.Red, Color.White, "")
            Case AlarmObservation.ObservationType.LowTemperature
                SetCellColors(row.Cells(6), "", Color.Red, Color.White, "")
            Case AlarmObservation.ObservationType.DoorOpen
                SetCellColors(row.Cells(6), "", Color.Red, Color.White, "")
            Case AlarmObservation.ObservationType.PowerLoss
                SetCellColors(row.Cells(6), "", Color.Red, Color.White, "")
        End Select
    End Sub

    ''' <summary>
    ''' The order is config cells, then enabled state, then status. A station whose StnEnabled is
    ''' False has its status cells cleared even when StnStatus holds a value.
    ''' </summary>
    Private Sub BindStationInfo(row As DataGridViewRow, sta As StationInfo)
        FillRowFromStation(row, sta.StnConfig)
        SetRowEnabledState(row, sta.StnEnabled)
        If sta.StnEnabled Then
            ApplyStationStatus(row, sta.StnStatus)
        Else
            ClearRowStatusCells(row)
        End If
    End Sub

End Class
End Namespace

Imports System.IO
Imports System.ServiceModel
Imports CabineTRACKHostLibrary
Imports CabineTRACK_Host_UI
Imports AlarmType = CabineTRACKHostLibrary.AlarmObservation.ObservationType

''' <summary>
''' The alarms of the monitor service on the station grid: listed on connect, painted on callback,
''' and cleared by a click on the station's key cell; each alarm type's colours.
''' </summary>
<Collection("MainForm")>
Public Class AlarmTests
    Inherits MainFormTest

    ''' <summary>A monitor service on the console's endpoint, marked running by its lock file while it lives.</summary>
    <ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single, ConcurrencyMode:=ConcurrencyMode.Multiple)>
    Private Class FakeMonitorService
        Implements ICabineTRACKMonitorService, IDisposable

        ''' <summary>
        ''' Alarms that GetAlarms hands to the console; AcknowledgeAlarm removes every entry for the
        ''' acknowledged station, so an alarm pushed only through Notify is never in here.
        ''' </summary>
        Public ReadOnly Open As New List(Of AlarmObservation)
        ''' <summary>
        ''' Station names in the order AcknowledgeAlarm was called, recorded even when nothing was
        ''' removed, which lets the test check both the accepted and the refused acknowledgement.
        ''' </summary>
        Public ReadOnly Acknowledged As New List(Of String)
        ''' <summary>
        ''' Callback channels gathered by Subscribe; ConcurrencyMode.Multiple lets calls overlap, so
        ''' Subscribe and Notify both take this list's lock.
        ''' </summary>
        Private ReadOnly mSubscribers As New List(Of ICabineTRACKMonitorServiceCallback)
        Private ReadOnly mHost As ServiceHost
        ''' <summary>
        ''' While this file exists and names this process, the console reads the monitor as running,
        ''' as UiHarness does for the host with HostLockFile.
        ''' </summary>
        Private ReadOnly mLockFile As String = Path.Combine(Path.GetTempPath(), "CabineTRACKHostMonitor.lock")

        Public Sub New(ParamArray Alarms() As AlarmObservation)
            Open.AddRange(Alarms)
            ' Hosting this instance itself needs the InstanceContextMode.Single behaviour on the
            ' class, and it lets the test read Open and Acknowledged straight from the object the
            ' console calls.
            mHost = New ServiceHost(Me)
            mHost.AddServiceEndpoint(GetType(ICabineTRACKMonitorService), New NetTcpBinding(SecurityMode.None), "net.tcp://localhost:14232/CabineTRACKHostMonitor")
            mHost.Open()
            ' Written only after Open succeeds, so the console never sees "running" before the
            ' endpoint accepts connections.
            File.WriteAllText(mLockFile, Process.GetCurrentProcess().Id.ToString())
        End Sub

        Public Sub Notify(Alarm As AlarmObservation)
            ' Holding the lock keeps a Subscribe that arrives mid-loop from changing the list
            ' while ForEach walks it.
            SyncLock mSubscribers
                mSubscribers.ForEach(Sub(s) s.StationAlarm(Alarm))
            End SyncLock
        End Sub

        Public Sub Subscribe() Implements ICabineTRACKMonitorService.Subscribe
            SyncLock mSubscribers
                mSubscribers.Add(OperationContext.Current.GetCallbackChannel(Of ICabineTRACKMonitorServiceCallback)())
            End SyncLock
        End Sub

        Public Function GetAlarms() As List(Of AlarmObservation) Implements ICabineTRACKMonitorService.GetAlarms
            Return Open
        End Function

        Public Function AcknowledgeAlarm(Alarm As AlarmObservation) As Boolean Implements ICabineTRACKMonitorService.AcknowledgeAlarm
            ' Recorded before the removal, so a station with no open alarm still shows up here.
            Acknowledged.Add(Alarm.Station)
            ' True only when at least one alarm for that station was removed: for "A" one entry
            ' goes and the result is True; for "B", pushed only by Notify, nothing goes and it is
            ' False.
            Return Open.RemoveAll(Function(a) a.Station = Alarm.Station) > 0
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            ' The lock file goes before the host is aborted, so the console can report the monitor
            ' stopped once the Using block ends.
            File.Delete(mLockFile)
            mHost.Abort()
        End Sub
    End Class

    Private Shared Function Alarm(Station As String, Type As AlarmType) As AlarmObservation
        Return New AlarmObservation With {.Station = Station, .AlarmType = Type}
    End Function

    Private Shared Function AlarmCell(Form As frmMain, Row As Integer) As DataGridViewCell
        ' Column 6 is the alarm cell, whose colours the tests check.
        Return Form.dgvStationStatus.Rows(Row).Cells(6)
    End Function

    Private Shared Sub ClickCell(Form As frmMain, Column As Integer, Row As Integer)
        ' Calls DataGridView's protected OnCellClick through reflection, which raises CellClick as
        ' a real click would, without any mouse input.
        GetType(DataGridView).GetMethod("OnCellClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Form.dgvStationStatus, {New DataGridViewCellEventArgs(Column, Row)})
    End Sub

    <Fact>
    Public Sub OpenAlarmsArePaintedWhicheverLinkConnectsFirstCallbacksTooAndAnAcceptedAcknowledgementClearsTheRow()
        CabineTRACK_Host_UI.App.Configuration.CoreMonitorEndpointName = Global.My.MySettings.Default.CoreMonitorEndpointName
        CabineTRACK_Host_UI.App.Configuration.CoreEndpointName = Global.My.MySettings.Default.CoreEndpointName
        Dim Form = ShowMainForm()
        ' Row A exists before either service starts, so its alarm can be painted as soon as the
        ' monitor link lists its alarms.
        Raise(Form, StationEventType.Added, Station("A"))
        ' C has no row until the host lists it, and "Gone" never gets one; the test expects C red
        ' once its row appears and no failure from "Gone".
        Using Monitor As New FakeMonitorService(Alarm("A", AlarmType.HighTemperature), Alarm("C", AlarmType.LowTemperature), Alarm("Gone", AlarmType.PowerLoss)),
              Host As New FakeHostService(Station("B"), Station("C"))
            Assert.True(PumpUntil(Function() AlarmCell(Form, 0).Style.BackColor = Color.Red))
            Assert.True(PumpUntil(Function() Form.tsslMonitorServiceStatus.Text = "Monitor: Running"))
            ' The host service's rows are listed only after the monitor link has connected.
            SetHostServiceRunning(True)
            ' A comes from Raise, and B and C from the host's list; the failure message shows the
            ' names actually found.
            Assert.True(PumpUntil(Function() RowNames(Form) = "A;B;C"), RowNames(Form))
            Assert.True(PumpUntil(Function() AlarmCell(Form, 2).Style.BackColor = Color.Red))
            ' B has no open alarm; this arrives through the callback channel that Subscribe
            ' stored.
            Monitor.Notify(Alarm("B", AlarmType.DoorOpen))
            Assert.True(PumpUntil(Function() AlarmCell(Form, 1).Style.BackColor = Color.Red))
            ' A click on the alarm column rather than the key column must not acknowledge, and
            ' neither must the header click below.
            ClickCell(Form, 6, 0)
            ' A click on the column's header comes with row -1.
            GetType(frmMain).GetMethod("OnAlarmGridCellClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Form, {Form.dgvStationStatus, New DataGridViewCellEventArgs(Constants.GLOBAL_COLUMN_INDEX_IDENTIFIER, -1)})
            Assert.Empty(Monitor.Acknowledged)
            ' B's alarm came only by callback, so AcknowledgeAlarm finds nothing and returns
            ' False, and its cell stays red.
            ClickCell(Form, Constants.GLOBAL_COLUMN_INDEX_IDENTIFIER, 1)
            Assert.Equal(Color.Red, AlarmCell(Form, 1).Style.BackColor)
            ClickCell(Form, Constants.GLOBAL_COLUMN_INDEX_IDENTIFIER, 0)
            ' Both clicks on the key column reached the service, in click order.
            Assert.Equal({"B", "A"}, Monitor.Acknowledged)
            ' A's acknowledgement was accepted, so its alarm cell goes back to white.
            Assert.Equal(Color.White, AlarmCell(Form, 0).Style.BackColor)
        End Using
        ' Leaving the Using block deleted the lock file and aborted the host, which the status bar
        ' reports.
        Assert.True(PumpUntil(Function() Form.tsslMonitorServiceStatus.Text = "Monitor: Stopped"))
    End Sub

    <Theory>
    <InlineData(AlarmType.HighTemperature)>
    <InlineData(AlarmType.LowTemperature)>
    <InlineData(AlarmType.DoorOpen)>
    <InlineData(AlarmType.PowerLoss)>
    Public Sub EachAlarmTypePaintsTheAlarmCellWhiteOnRedAndClearedRestoresBlackOnWhite(Type As AlarmType)
        Dim Form = ShowMainForm()
        Raise(Form, StationEventType.Added, Station("A"))
        ' Calls the form's private alarm handler directly, so no monitor service or lock file is
        ' needed.
        Dim OnStationAlarm = GetType(frmMain).GetMethod("OnStationAlarm", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        OnStationAlarm.Invoke(Form, {Alarm("A", Type)})
        Assert.Equal({Color.Red, Color.White}, {AlarmCell(Form, 0).Style.BackColor, AlarmCell(Form, 0).Style.ForeColor})
        ' An observation for the same station, made with the three-argument constructor, is what
        ' this test expects to clear the cell.
        OnStationAlarm.Invoke(Form, {New AlarmObservation("A", "Operator", Now)})
        Assert.Equal({Color.White, Color.Black}, {AlarmCell(Form, 0).Style.BackColor, AlarmCell(Form, 0).Style.ForeColor})
    End Sub

End Class

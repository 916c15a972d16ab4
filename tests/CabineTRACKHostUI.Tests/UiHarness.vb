Imports System.IO
Imports System.ServiceModel
Imports CabineTRACKHostLibrary
Imports CabineTRACK_Host_UI

''' <summary>
''' What the console's tests share: a host service on the console's endpoint that the test drives,
''' the lock files that tell the console a service runs, and a message pump for the form under test.
''' </summary>
Public Module UiHarness

    <ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single, ConcurrencyMode:=ConcurrencyMode.Multiple)>
    Public Class FakeHostService
        Implements ICabineTRACKHostService, IDisposable

        Public ReadOnly Stations As New List(Of StationInfo)
        Public ReadOnly Subscribers As New List(Of ICabineTRACKHostServiceCallback)
        Public LogLevel, StationListUpdates, SnapshotsForced As Integer
        Private ReadOnly mHost As ServiceHost

        Public Sub New(ParamArray Stations() As StationInfo)
            Me.Stations.AddRange(Stations)
            mHost = New ServiceHost(Me)
            mHost.AddServiceEndpoint(GetType(ICabineTRACKHostService), New NetTcpBinding(SecurityMode.None), "net.tcp://localhost:14231/CabineTRACKHostService")
            mHost.Open()
        End Sub

        Public Sub Notify(EventType As StationEventType, Station As StationInfo)
            SyncLock Subscribers
                Subscribers.ForEach(Sub(s) s.StationChanged(EventType, Station))
            End SyncLock
        End Sub

        Public Function GetVersion() As String Implements ICabineTRACKHostService.GetVersion
            Return "test"
        End Function

        Public Sub SetLogLevel(Level As Integer) Implements ICabineTRACKHostService.SetLogLevel
            LogLevel = Level
        End Sub

        Public Sub Subscribe() Implements ICabineTRACKHostService.Subscribe
            SyncLock Subscribers
                Subscribers.Add(OperationContext.Current.GetCallbackChannel(Of ICabineTRACKHostServiceCallback)())
            End SyncLock
        End Sub

        Public Sub Unsubscribe() Implements ICabineTRACKHostService.Unsubscribe
        End Sub

        Public Function GetAllStations() As List(Of StationInfo) Implements ICabineTRACKHostService.GetAllStations
            Return Stations
        End Function

        Public Function UpdateStationList() As Boolean Implements ICabineTRACKHostService.UpdateStationList
            StationListUpdates += 1
            Return True
        End Function

        Public Sub ForceSnapshotRefresh() Implements ICabineTRACKHostService.ForceSnapshotRefresh
            SnapshotsForced += 1
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            mHost.Abort()
        End Sub
    End Class

    Public Function Station(Name As String, Optional OnLine As Boolean = True, Optional Running As Boolean = True, Optional StationAlias As String = Nothing) As StationInfo
        Return New StationInfo(New StationConfig With {.Name = Name, .Description = Name & " station", .StationAlias = StationAlias}) With {
            .StnStatus = New StationStatus With {.IsOnLine = OnLine, .IsEnabled = True, .IsRunning = Running, .ReaderIsOnLine = False}}
    End Function

    Public ReadOnly Property HostLockFile As String
        Get
            Return Path.Combine(Path.GetTempPath(), "CabineTRACKHost.lock")
        End Get
    End Property

    ''' <summary>Marks the host service as running: its lock file names this (live) process.</summary>
    Public Sub SetHostServiceRunning(Running As Boolean)
        If Running Then File.WriteAllText(HostLockFile, Process.GetCurrentProcess().Id.ToString()) Else File.Delete(HostLockFile)
    End Sub

    ''' <summary>Pumps the calling thread's messages until the condition holds or the time is up.</summary>
    Public Function PumpUntil(Condition As Func(Of Boolean), Optional TimeoutMs As Integer = 20000) As Boolean
        Dim Until As Date = Now.AddMilliseconds(TimeoutMs)
        Do
            Application.DoEvents()
            If Condition() Then Return True
            Threading.Thread.Sleep(50)
        Loop While Now < Until
        Return False
    End Function

    ''' <summary>True once the condition holds within the time.</summary>
    Public Function WaitFor(Condition As Func(Of Boolean), Optional TimeoutMs As Integer = 20000) As Boolean
        Dim Until As Date = Now.AddMilliseconds(TimeoutMs)
        While Not Condition()
            If Now > Until Then Return False
            Threading.Thread.Sleep(100)
        End While
        Return True
    End Function

    ''' <summary>Hands a station event to the form as its host service link does.</summary>
    Public Sub Raise(Form As frmMain, EventType As StationEventType, Station As StationInfo)
        GetType(frmMain).GetMethod("OnStationEvent", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Form, {EventType, Station})
    End Sub

    Public Function CellColor(Form As frmMain, Row As Integer, Column As Integer) As Color
        Return Form.dgvStationStatus.Rows(Row).Cells(Column).Style.BackColor
    End Function

    Public Function RowNames(Form As frmMain) As String
        Return String.Join(";", Form.dgvStationStatus.Rows.Cast(Of DataGridViewRow)().Select(Function(r) r.Cells(Constants.GLOBAL_COLUMN_INDEX_IDENTIFIER).Value))
    End Function

End Module

''' <summary>
''' A test of main forms shown on its own thread; whatever it leaves open is closed after it, which
''' shuts the form's services down.
''' </summary>
Public MustInherit Class MainFormTest
    Implements IDisposable

    Private ReadOnly mForms As New List(Of frmMain)

    Protected Function ShowMainForm() As frmMain
        Dim Form As New frmMain()
        mForms.Add(Form)
        Form.Show()
        PumpUntil(Function() Form.Visible, 5000)
        Return Form
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Global.My.MySettings.Default.IsClosingState = ""
        For Each Form In mForms.Where(Function(f) Not f.IsDisposed)
            Form.Close()
        Next
        CabineTRACK_Host_UI.App.Configuration.StationViewOrder = ""
        SetHostServiceRunning(False)
    End Sub
End Class

' Stand-in for the CabineTRACK Host Monitor service ("CabineTRACKHostMonitor"), another program that is
' not in this repository. It hosts the monitor contract (ICabineTRACKMonitorService, netTcp, the endpoint
' in App.config), raises StationAlarm to its subscribers for each alarm given on its input, lists the
' open alarms (one a station) and clears a station's alarm when it is acknowledged.
' Its input is a text file it watches, <temp folder>/CabineTRACKHostMonitor.alarms, emptied at start:
' each line added, "<station name> <alarm type>" (HighTemperature, LowTemperature, DoorOpen, PowerLoss,
' or Cleared to clear it), is an alarm. Start it with mono-service:
'   mono-service -l:/tmp/CabineTRACKHostMonitor.lock -d:stubs/HostMonitor/bin/Debug/net48 HostMonitor.exe
' and stop it by killing the process that the lock file names.
Imports System.IO
Imports System.ServiceModel
Imports System.ServiceProcess
Imports System.Threading
Imports CabineTRACKHostLibrary

Public Class HostMonitor
    Inherits ServiceBase

    Public Shared ReadOnly InputFile As String = Path.Combine(Path.GetTempPath(), "CabineTRACKHostMonitor.alarms")

    Private ReadOnly mService As New MonitorService()
    Private ReadOnly mStop As New ManualResetEvent(False)
    Private mHost As ServiceHost

    Public Shared Sub Main()
        Run(New HostMonitor With {.ServiceName = "CabineTRACKHostMonitor"})
    End Sub

    Protected Overrides Sub OnStart(args() As String)
        File.WriteAllText(InputFile, "")
        mHost = New ServiceHost(mService)
        mHost.Open()
        Dim Watcher As New Thread(AddressOf WatchInput) With {.IsBackground = True}
        Watcher.Start()
    End Sub

    Protected Overrides Sub OnStop()
        mStop.Set()
        mHost.Abort()
    End Sub

    ''' <summary>Every half second, raises the lines added to the input file since the last look.</summary>
    Private Sub WatchInput()
        Dim Done As Integer = 0
        Do
            Dim Lines As String() = File.ReadAllLines(InputFile)
            For Each Line As String In Lines.Skip(Done)
                mService.Raise(Line)
            Next
            Done = Lines.Length
        Loop Until mStop.WaitOne(500)
    End Sub

End Class

<ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single, ConcurrencyMode:=ConcurrencyMode.Multiple)>
Public Class MonitorService
    Implements ICabineTRACKMonitorService

    ' The open alarms by station name; also used for locking.
    Private ReadOnly mOpen As New Dictionary(Of String, AlarmObservation)
    Private ReadOnly mSubscribers As New List(Of ICabineTRACKMonitorServiceCallback)

    Public Sub Subscribe() Implements ICabineTRACKMonitorService.Subscribe
        SyncLock mOpen
            mSubscribers.Add(OperationContext.Current.GetCallbackChannel(Of ICabineTRACKMonitorServiceCallback)())
        End SyncLock
    End Sub

    Public Function GetAlarms() As List(Of AlarmObservation) Implements ICabineTRACKMonitorService.GetAlarms
        SyncLock mOpen
            Return mOpen.Values.ToList()
        End SyncLock
    End Function

    Public Function AcknowledgeAlarm(Alarm As AlarmObservation) As Boolean Implements ICabineTRACKMonitorService.AcknowledgeAlarm
        SyncLock mOpen
            Return mOpen.Remove(Alarm.Station)
        End SyncLock
    End Function

    ''' <summary>
    ''' Opens (or, with Cleared, clears) the alarm an input line gives and raises it to the subscribers;
    ''' those that can't be reached are dropped. A line of another form is skipped.
    ''' </summary>
    Public Sub Raise(Line As String)
        Line = Line.Trim()
        Dim Cut As Integer = Line.LastIndexOf(" "c)
        Dim AlarmType As AlarmObservation.ObservationType
        If Cut < 1 OrElse Not [Enum].TryParse(Line.Substring(Cut + 1), True, AlarmType) Then Return
        Dim Alarm As New AlarmObservation With {.Station = Line.Substring(0, Cut).Trim(), .AlarmType = AlarmType, .Timestamp = Now}
        SyncLock mOpen
            If AlarmType = AlarmObservation.ObservationType.Cleared Then mOpen.Remove(Alarm.Station) Else mOpen(Alarm.Station) = Alarm
            ' Callback proxies are never Equal on Mono, so the lost ones are removed by reference.
            For Each Subscriber In mSubscribers.ToList()
                Try
                    Subscriber.StationAlarm(Alarm)
                Catch ex As Exception
                    mSubscribers.RemoveAll(Function(s) s Is Subscriber)
                End Try
            Next
        End SyncLock
    End Sub

End Class

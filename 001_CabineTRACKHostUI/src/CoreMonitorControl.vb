Imports System.ServiceModel
Imports CabineTRACKHostLibrary
Imports RenleTro.Threading

Namespace CabineTRACK_Host_UI
''' <summary>
''' The console's link to the monitor service (ICabineTRACKMonitorService, from the client endpoint
''' that App.config names): its thread connects and subscribes, retrying until the service answers,
''' and ends when the channel is lost. The service's alarms are raised as StationAlarm, on the
''' channel's thread.
''' </summary>
<CallbackBehavior(UseSynchronizationContext:=False, ConcurrencyMode:=ConcurrencyMode.Multiple)>
Public Class CoreMonitorControl
    Inherits ThreadManager
    Implements ICabineTRACKMonitorServiceCallback

    Public Delegate Sub ConnectionStatusChangedDelegate(ByVal sender As Object, ByVal connected As Boolean)

    Public Event ConnectionStatusChanged As ConnectionStatusChangedDelegate
    Public Event StationAlarm As StationAlarmDelegate

    Private Const RetryInterval As Integer = 2000

    Private ReadOnly mEndpointName As String
    Private mFactory As DuplexChannelFactory(Of ICabineTRACKMonitorService)
    Private mChannel As ICabineTRACKMonitorService

    Public Sub New(EndpointName As String)
        mEndpointName = EndpointName
    End Sub

    Public Overrides ReadOnly Property Name As String
        Get
            Return "CoreMonitorControl"
        End Get
    End Property

    Public Sub Connect()
        StartThread()
    End Sub

    ''' <summary>True while the link is open and not told to stop.</summary>
    Public ReadOnly Property IsConnected As Boolean
        Get
            Return Not mThreadShutdownEvent.WaitOne(0) AndAlso mChannel IsNot Nothing AndAlso CType(mChannel, ICommunicationObject).State = CommunicationState.Opened
        End Get
    End Property

    Public Function GetAlarms() As List(Of AlarmObservation)
        Return mChannel.GetAlarms()
    End Function

    ''' <summary>True when the monitor service accepted the acknowledgement; False too when it can't be reached.</summary>
    Public Function AcknowledgeAlarm(Alarm As AlarmObservation) As Boolean
        Try
            Return mChannel IsNot Nothing AndAlso mChannel.AcknowledgeAlarm(Alarm)
        Catch ex As Exception
            Logger.Log(Logger.LogLevel.Warning, "The monitor service did not take the acknowledgement: {0}", ex.Message)
            Return False
        End Try
    End Function

    Protected Overrides Sub ThreadMain()
        Do Until TryConnect()
            If mThreadShutdownEvent.WaitOne(RetryInterval) Then Return
        Loop
        RaiseEvent ConnectionStatusChanged(Me, True)
        Do
        Loop Until mThreadShutdownEvent.WaitOne(RetryInterval) OrElse CType(mChannel, ICommunicationObject).State <> CommunicationState.Opened
        Dim Lost As Boolean = Not mThreadShutdownEvent.WaitOne(0)
        ' A duplex client's Close hangs on Mono; Abort ends the session at once.
        mFactory.Abort()
        If Lost Then RaiseEvent ConnectionStatusChanged(Me, False)
    End Sub

    Private Function TryConnect() As Boolean
        Try
            mFactory = New DuplexChannelFactory(Of ICabineTRACKMonitorService)(New InstanceContext(Me), mEndpointName)
            mChannel = mFactory.CreateChannel()
            mChannel.Subscribe()
            Return True
        Catch ex As Exception
            Logger.Log(Logger.LogLevel.Debug, "The monitor service did not answer: {0}", ex.Message)
            mFactory?.Abort()
            Return False
        End Try
    End Function

    Private Sub OnStationAlarm(Alarm As AlarmObservation) Implements ICabineTRACKMonitorServiceCallback.StationAlarm
        RaiseEvent StationAlarm(Alarm)
    End Sub

End Class
End Namespace

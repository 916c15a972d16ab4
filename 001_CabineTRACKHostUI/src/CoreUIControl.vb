Imports System.ServiceModel
Imports CabineTRACKHostLibrary
Imports RenleTro.Threading

Namespace CabineTRACK_Host_UI
''' <summary>
''' The console's link to the host service (ICabineTRACKHostService, from the client endpoint that
''' App.config names): its thread connects and subscribes, retrying until the service answers, and
''' ends when the channel is lost. The service's callbacks are raised as StationChanged, on the
''' channel's thread.
''' </summary>
<CallbackBehavior(UseSynchronizationContext:=False, ConcurrencyMode:=ConcurrencyMode.Multiple)>
Public Class CoreUIControl
    Inherits ThreadManager
    Implements ICabineTRACKHostServiceCallback

    Public Delegate Sub ConnectionStatusChangedDelegate(ByVal sender As Object, ByVal connected As Boolean)

    Public Event ConnectionStatusChanged As ConnectionStatusChangedDelegate
    Public Event StationChanged As StationChangedDelegate

    Private ReadOnly mEndpointName As String
    Private mFactory As DuplexChannelFactory(Of ICabineTRACKHostService)
    Private mChannel As ICabineTRACKHostService

    Public Property RetryInterval As Integer = 2000

    Public Sub New(EndpointName As String)
        mEndpointName = EndpointName
    End Sub

    Public Overrides ReadOnly Property Name As String
        Get
            Return "CoreUIControl"
        End Get
    End Property

    Public Sub Connect()
        StartThread()
    End Sub

    Public Function GetStations() As List(Of StationInfo)
        Return mChannel.GetAllStations()
    End Function

    ''' <summary>Raises every station again as updated.</summary>
    Public Sub Refresh()
        For Each Station As StationInfo In GetStations()
            RaiseEvent StationChanged(StationEventType.Updated, Station)
        Next
    End Sub

    ''' <summary>Subscribes to the station changes, or ends the subscription.</summary>
    Public Sub SetActive(Active As Boolean)
        If Active Then mChannel.Subscribe() Else mChannel.Unsubscribe()
    End Sub

    ''' <summary>Tells the host service to reload its station list from the database.</summary>
    Public Function ExportUnitSetting() As Boolean
        Return mChannel.UpdateStationList()
    End Function

    ''' <summary>Has the host service copy the snapshot tables now.</summary>
    Public Sub ForceSnapshotRefresh()
        mChannel.ForceSnapshotRefresh()
    End Sub

    ''' <summary>Sets the host service's log level; the service refuses a level outside Debug to Fatal.</summary>
    Public Sub SetLogLevel(Level As Integer)
        mChannel.SetLogLevel(Level)
    End Sub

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
            mFactory = New DuplexChannelFactory(Of ICabineTRACKHostService)(New InstanceContext(Me), mEndpointName)
            mChannel = mFactory.CreateChannel()
            SetActive(True)
            Return True
        Catch ex As Exception
            Logger.Log(Logger.LogLevel.Debug, "The host service did not answer: {0}", ex.Message)
            mFactory?.Abort()
            Return False
        End Try
    End Function

    Private Sub OnStationChanged(EventType As StationEventType, StnInfo As StationInfo) Implements ICabineTRACKHostServiceCallback.StationChanged
        RaiseEvent StationChanged(EventType, StnInfo)
    End Sub

    Private Sub OnDuplicateTagProduced(TagObs As RenleTro.CabineTRACK.AWC.TagObservation) Implements ICabineTRACKHostServiceCallback.DuplicateTagProduced
        Logger.Log(Logger.LogLevel.Warning, "Duplicate tag produced: {0}", TagObs.TagId)
    End Sub

End Class
End Namespace

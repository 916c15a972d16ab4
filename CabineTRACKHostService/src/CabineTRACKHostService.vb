Imports System.ServiceModel
Imports RenleTro.Logger
Imports RenleTro.NAAP
Imports RenleTro.CabineTRACK.AWC
Imports RenleTro.CabineTRACK.AWC.Comm
Imports CabineTRACKHostLibrary
Imports Westwind.Utilities

''' <summary>
''' One instance serves every session, so all clients share this object; the subscriber list is also
''' Shared.
''' </summary>
<ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single)>
Public Class CabineTRACKHostService
    Implements CabineTRACKHostLibrary.ICabineTRACKHostService
    ' List of subscribed clients. Also used for locking.
    Private Shared callbacks As List(Of ICabineTRACKHostServiceCallback) = New List(Of ICabineTRACKHostServiceCallback)

    ' Set up the changed event handler.
    Shared Sub New()
        ' The shared constructor runs once per process, so each handler is attached only once,
        ' however many clients connect.
        AddHandler SystemManager.StationChanged, AddressOf StationChangedEventHandler
        AddHandler SystemManager.DuplicateTagProduced, AddressOf DuplicateTagProduced
    End Sub

    ' Implementation of methods from the contract.
#Region "Interface Implementation"
    Public Function GetVersion() As String Implements CabineTRACKHostLibrary.ICabineTRACKHostService.GetVersion
        Return My.Application.Info.Version.ToString
    End Function

    Public Sub SetLogLevel(Level As Integer) Implements CabineTRACKHostLibrary.ICabineTRACKHostService.SetLogLevel
        ' Only Debug through Fatal inclusive is accepted; any other value is logged and the
        ' current configuration stays.
        If Level >= LogLevel.Debug AndAlso Level <= LogLevel.Fatal Then
            ' Flush first so pending entries are written under the old configuration.
            LogDispatcher.Flush()
            LogDispatcher.Configure(New LogConfiguration(CType(Level, LogLevel), "LogTarget", "LogLayout"))
            LogDispatcher.Log(LogLevel.Info, "Log level changed to {val}", Level)
        Else
            LogDispatcher.Log(LogLevel.Error, "{Level} is an invalid logging level.", Level)
        End If
    End Sub

    Public Sub Subscribe() Implements CabineTRACKHostLibrary.ICabineTRACKHostService.Subscribe
        Logger.Log(LogLevel.Info, "A client has subscribed: {ID}", OperationContext.Current.SessionId)
        SubscribeClient(OperationContext.Current.GetCallbackChannel(Of ICabineTRACKHostServiceCallback))
    End Sub

    Public Sub Unsubscribe() Implements CabineTRACKHostLibrary.ICabineTRACKHostService.Unsubscribe
        Logger.Log(LogLevel.Info, "A client has unsubscribed: {ID}", OperationContext.Current.SessionId)
        ' Every entry of the client goes; one that is not subscribed changes nothing.
        UnsubscribeClient(OperationContext.Current.GetCallbackChannel(Of ICabineTRACKHostServiceCallback))
    End Sub

    Public Function GetAllStations() As List(Of CabineTRACKHostLibrary.StationInfo) Implements CabineTRACKHostLibrary.ICabineTRACKHostService.GetAllStations
        Return SystemManager.GetAllStations
    End Function

    Public Function UpdateStationList() As Boolean Implements CabineTRACKHostLibrary.ICabineTRACKHostService.UpdateStationList
        Return SystemManager.UpdateStationList
    End Function

    Public Sub ForceSnapshotRefresh() Implements CabineTRACKHostLibrary.ICabineTRACKHostService.ForceSnapshotRefresh
        SystemManager.ForceSnapshot()
    End Sub
#End Region

#Region "Event Handlers"
    ' Handles the StationChanged event.
    Private Shared Sub StationChangedEventHandler(Type As StationEventType, changedStation As StationInfo)
        ' Clients that could not be reached.
        Dim lostClients As List(Of ICabineTRACKHostServiceCallback) = New List(Of ICabineTRACKHostServiceCallback)
        ' The lock is held during every callback, so one slow client delays subscribing,
        ' unsubscribing and other notices until the loop ends.
        SyncLock callbacks

            ' Push updates to all subscribers.
            For Each callback In callbacks
                ' Dead clients are only collected here because removing from callbacks while it is
                ' being enumerated would throw.
                Try
                    callback.StationChanged(Type, changedStation)
                Catch ex As System.ServiceModel.CommunicationException
                    Logger.Log(LogLevel.Debug, String.Format("Failed to send message to client, likely means client is offline or has crashed. Removing client from subscription list. {0}, {1}", ex.Message, ex.InnerException))
                    ' We failed to contact the client, so mark it for removal
                    lostClients.Add(callback)
                Catch ex As ObjectDisposedException
                    ' A client that went away, as Mono's channels report it.
                    lostClients.Add(callback)
                Catch ex As TimeoutException
                    ' A client that stopped responding.
                    lostClients.Add(callback)
                End Try
            Next

        End SyncLock
        ' Clear out any dead clients after the update.
        CleanCallbacks(lostClients)
    End Sub

    ' Handles the DuplicateTagProduced event.
    Private Shared Sub DuplicateTagProduced(duplicateTag As TagObservation)
        ' Clients that could not be reached.
        Dim lostClients As List(Of ICabineTRACKHostServiceCallback) = New List(Of ICabineTRACKHostServiceCallback)
        SyncLock callbacks
            ' Push updates to all subscribers.
            For Each callback In callbacks
                Try
                    callback.DuplicateTagProduced(duplicateTag)
                Catch ex As System.ServiceModel.CommunicationException
                    ' We failed to contact the client, so mark it for removal
                    lostClients.Add(callback)
                    Logger.Log(LogLevel.Trace, "Failed to send message to client, likely means client is offline or has crashed. Removing client from subscription list. {error}, {innerError}", ex.Message, ex.InnerException)
                Catch ex As Exception
                    lostClients.Add(callback)
                    Logger.Log(LogLevel.Trace, "Unknown error sending message to client. {error}", ex.ToString)
                End Try
            Next
        End SyncLock
        ' Clear out any dead clients after the update.
        CleanCallbacks(lostClients)
    End Sub

    ' Removes the given lost clients from the subscription list.
    Private Shared Sub CleanCallbacks(ByVal CallbackList As List(Of ICabineTRACKHostServiceCallback))
        ' An empty list does nothing.
        If CallbackList.Count > 0 Then
            For Each callback In CallbackList
                Try
                    UnsubscribeClient(callback)
                Catch ex As Exception
                End Try
            Next
            CallbackList.Clear()
        End If
    End Sub
#End Region

    ' Adds a client to the subscription list.
    Private Sub SubscribeClient(ByVal callback As ICabineTRACKHostServiceCallback)
        SyncLock callbacks
            ' A missing callback channel is ignored rather than stored.
            If callback IsNot Nothing Then
                ' There is no duplicate check: a client that subscribes twice gets every notice
                ' twice.
                callbacks.Add(callback)
            End If
        End SyncLock
    End Sub

    ' The session of a client's callback channel; Nothing once the channel is gone.
    Private Shared Function SessionOf(ByVal callback As ICabineTRACKHostServiceCallback) As String
        Try
            Return CType(callback, IContextChannel).SessionId
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ' Removes a client from the subscription list.
    Private Shared Sub UnsubscribeClient(ByVal callback As ICabineTRACKHostServiceCallback)
        SyncLock callbacks
            Try
                ' By reference or session: callback proxies are not Equal, and each call of a
                ' session may hand over another proxy for it (Mono's do both).
                Dim Session As String = SessionOf(callback)
                callbacks.RemoveAll(Function(c) c Is callback OrElse (Session IsNot Nothing AndAlso Session = SessionOf(c)))
            Catch ex As Exception
            End Try
        End SyncLock
    End Sub

End Class

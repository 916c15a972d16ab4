Imports System.ServiceModel
Imports CabineTRACKHostLibrary
Imports CabineTRACK_Host_Service

''' <summary>The service as the service host drives it: OnStart and OnStop.</summary>
Public Class HostedService
    Inherits SvcMain

    ''' <summary>
    ''' A service starts once in its process; the station manager is a singleton that keeps its
    ''' shutdown flag, so a start after a stop in this test process clears it first.
    ''' </summary>
    Public Sub Start()
        GetType(StationManager).GetField("mShutdownInProgress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(StationManager.GetInstance(), False)
        OnStart(New String() {})
    End Sub

    Public Sub Halt()
        OnStop()
    End Sub

    ''' <summary>Starts the service, runs the test's body, and stops the service whatever happens.</summary>
    Public Shared Sub Run(Body As Action)
        Prepare()
        Dim Service As New HostedService()
        Service.Start()
        Try
            Body()
        Finally
            Service.Halt()
        End Try
    End Sub
End Class

''' <summary>A console's subscription to the service: it keeps the callbacks it gets.</summary>
Public Class Subscriber
    Implements ICabineTRACKHostServiceCallback

    Public ReadOnly Changes As New List(Of String)
    Public ReadOnly Duplicates As New List(Of String)
    Public ReadOnly Descriptions As New List(Of String)

    Public Sub StationChanged(EventType As StationEventType, StnInfo As StationInfo) Implements ICabineTRACKHostServiceCallback.StationChanged
        SyncLock Changes
            Changes.Add(Change(EventType, StnInfo.StnConfig.Name))
            Descriptions.Add(StnInfo.StnConfig.Description)
        End SyncLock
    End Sub

    Public Sub DuplicateTagProduced(TagObs As RenleTro.CabineTRACK.AWC.TagObservation) Implements ICabineTRACKHostServiceCallback.DuplicateTagProduced
        SyncLock Duplicates
            Duplicates.Add(TagObs.EpcString)
        End SyncLock
    End Sub

    ''' <summary>The changes so far, taken while none is added.</summary>
    Public Function Seen() As List(Of String)
        SyncLock Changes
            Return Changes.ToList()
        End SyncLock
    End Function

    ''' <summary>How a change is kept: the event's number (its names have aliases) and the station.</summary>
    Public Shared Function Change(EventType As StationEventType, Station As String) As String
        Return CInt(EventType) & " " & Station
    End Function

    ''' <summary>A channel to the service's console contract, calling back here.</summary>
    Public Function Connect() As ICabineTRACKHostService
        Return New DuplexChannelFactory(Of ICabineTRACKHostService)(New InstanceContext(Me), New NetTcpBinding(SecurityMode.None),
            "net.tcp://localhost:14231/CabineTRACKHostService").CreateChannel()
    End Function
End Class

Imports System.ServiceModel
Imports CabineTRACKHostLibrary
Imports CabineTRACK_Host_Service

''' <summary>The service as the service host drives it: OnStart and OnStop.</summary>
Public Class HostedService
    Inherits SvcMain

    Public Sub Start()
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

    Public Sub StationChanged(EventType As StationEventType, StnInfo As StationInfo) Implements ICabineTRACKHostServiceCallback.StationChanged
        SyncLock Changes
            Changes.Add(EventType.ToString() & " " & StnInfo.StnConfig.Name)
        End SyncLock
    End Sub

    Public Sub DuplicateTagProduced(TagObs As RenleTro.CabineTRACK.AWC.TagObservation) Implements ICabineTRACKHostServiceCallback.DuplicateTagProduced
        SyncLock Duplicates
            Duplicates.Add(TagObs.EpcString)
        End SyncLock
    End Sub

    ''' <summary>A channel to the service's console contract, calling back here.</summary>
    Public Function Connect() As ICabineTRACKHostService
        Return New DuplexChannelFactory(Of ICabineTRACKHostService)(New InstanceContext(Me), New NetTcpBinding(SecurityMode.None),
            "net.tcp://localhost:14231/CabineTRACKHostService").CreateChannel()
    End Function
End Class

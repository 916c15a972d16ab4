Imports System.ServiceModel
Imports CabineTRACKHostLibrary
Imports CabineTRACK_Host_Service

Public Class ServiceTests

    ''' <summary>The service as the service host drives it.</summary>
    Private Class HostedService
        Inherits SvcMain

        Public Sub Start()
            OnStart(New String() {})
        End Sub

        Public Sub Halt()
            OnStop()
        End Sub
    End Class

    Private Class Subscriber
        Implements ICabineTRACKHostServiceCallback

        Public Sub StationChanged(EventType As StationEventType, StnInfo As StationInfo) Implements ICabineTRACKHostServiceCallback.StationChanged
        End Sub

        Public Sub DuplicateTagProduced(TagObs As RenleTro.CabineTRACK.AWC.TagObservation) Implements ICabineTRACKHostServiceCallback.DuplicateTagProduced
        End Sub
    End Class

    <Fact>
    Public Sub StartOpensBothContractsAndListenersAndStopClosesThem()
        InstallServiceSettings()
        Dim Service As New HostedService()
        Service.Start()
        Dim Version As String = GetType(SvcMain).Assembly.GetName().Version.ToString()
        Try
            Dim Ui As New DuplexChannelFactory(Of ICabineTRACKHostService)(New InstanceContext(New Subscriber()), New NetTcpBinding(SecurityMode.None), "net.tcp://localhost:14231/CabineTRACKHostService")
            Dim UiChannel As ICabineTRACKHostService = Ui.CreateChannel()
            Assert.Equal(Version, UiChannel.GetVersion())
            CType(UiChannel, ICommunicationObject).Abort()
            Dim Data As New ChannelFactory(Of ICabineTRACKData)(New BasicHttpBinding(), "http://localhost:14230/CabineTRACKData")
            Assert.Equal(Version, Data.CreateChannel().GetVersion())
            Data.Abort()
            Assert.True(WaitForPort(App.Configuration.ListenPort), "NAAP listener")
            Assert.True(WaitForPort(App.Configuration.ListenPort + 1), "TCP/XML listener")
        Finally
            Service.Halt()
        End Try
        Assert.True(WaitForPort(App.Configuration.ListenPort, Open:=False), "NAAP listener closed")
        Assert.True(WaitForPort(14230, Open:=False), "station contract closed")
    End Sub

End Class

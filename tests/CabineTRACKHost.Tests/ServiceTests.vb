Imports System.ServiceModel
Imports CabineTRACKHostLibrary
Imports CabineTRACK_Host_Service

''' <summary>
''' This class is in the same collection as the other host tests, so each test starts and stops the
''' service on the fixed ports with no other test running.
''' </summary>
<Collection("Host")>
Public Class ServiceTests

    <Fact>
    Public Sub StartOpensBothContractsAndListenersAndStopClosesThem()
        ' Both contracts must report the version of the assembly that holds SvcMain.
        Dim Version As String = GetType(SvcMain).Assembly.GetName().Version.ToString()
        HostedService.Run(
            Sub()
                ' The console contract is duplex over net.tcp on 14231, with the Subscriber as the
                ' callback instance. The station contract is plain HTTP on 14230.
                Dim Ui As ICabineTRACKHostService = New Subscriber().Connect()
                Assert.Equal(Version, Ui.GetVersion())
                CType(Ui, ICommunicationObject).Abort()
                Dim Data As New ChannelFactory(Of ICabineTRACKData)(New BasicHttpBinding(), "http://localhost:14230/CabineTRACKData")
                Assert.Equal(Version, Data.CreateChannel().GetVersion())
                Data.Abort()
                ' The NAAP listener is on ListenPort and the TCP/XML listener on the next port.
                Assert.True(WaitForPort(App.Configuration.ListenPort), "NAAP listener")
                Assert.True(WaitForPort(App.Configuration.ListenPort + 1), "TCP/XML listener")
            End Sub)
        ' Run has returned here, so Halt has run. A refused connection on each port shows that
        ' stop closed it.
        Assert.True(WaitForPort(App.Configuration.ListenPort, Open:=False), "NAAP listener closed")
        Assert.True(WaitForPort(14230, Open:=False), "station contract closed")
    End Sub

    <Fact>
    Public Sub StationsInTheDatabaseAreLoadedAtStart()
        Prepare()
        Sql("CabineTRACK", "DELETE FROM Stations")
        ' The stations are inserted before the service starts, so they can only appear through
        ' loading at start. ClientAcct is expected to hold each station's IP address.
        Sql("CabineTRACK", "INSERT INTO Stations (StationName, Description, IPAddress, StationID) VALUES ('Load1', 'First', '127.0.0.21', 201)")
        Sql("CabineTRACK", "INSERT INTO Stations (StationName, Description, IPAddress, StationID) VALUES ('Load2', 'Second', '127.0.0.22', 202)")
        HostedService.Run(
            Sub()
                Dim Ui As ICabineTRACKHostService = New Subscriber().Connect()
                Dim Names As String = ""
                ' Names is kept outside the lambda, so a failed wait reports the last list it saw.
                Assert.True(WaitFor(Function()
                                        Names = String.Join(",", Ui.GetAllStations().Select(Function(s) s.StnConfig.Name & "@" & s.StnConfig.ClientAcct).OrderBy(Function(n) n))
                                        Return Names = "Load1@127.0.0.21,Load2@127.0.0.22"
                                    End Function), Names)
                CType(Ui, ICommunicationObject).Abort()
            End Sub)
    End Sub

    <Fact>
    Public Sub LogMessagesGoToTheEventLogTable()
        Prepare()
        Sql("CabineTRACK", "DELETE FROM EventLog")
        HostedService.Run(
            Sub()
                ' EventLog was emptied first, so exactly one row means this start logged the
                ' message once.
                Assert.True(WaitFor(Function() CInt(Sql("CabineTRACK", "SELECT COUNT(*) FROM EventLog WHERE Message = 'Initializing Station Manager'")) = 1))
            End Sub)
    End Sub

End Class

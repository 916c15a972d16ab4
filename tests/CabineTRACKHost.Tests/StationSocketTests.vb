Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.ServiceModel
Imports CabineTRACKHostLibrary
Imports CabineTRACK_Host_Service

''' <summary>
''' This class is in the "Host" collection, so its service starts never overlap those of the other
''' host test classes.
''' </summary>
<Collection("Host")>
Public Class StationSocketTests

    Private Shared Sub SetStations(ParamArray Stations As String())
        Sql("CabineTRACK", "DELETE FROM Stations")
        For Each Station As String In Stations
            Dim Part As String() = Station.Split("@"c)
            Sql("CabineTRACK", "INSERT INTO Stations (StationName, Description, IPAddress) VALUES (@p0, @p1, @p2)", Part(0), Part(0) & " line", Part(1))
        Next
    End Sub

    ''' <summary>
    ''' This gives sorted "Name=Description" pairs from the in-process list, joined by commas, so
    ''' tests can wait for a reload to show a given state.
    ''' </summary>
    Private Shared Function Stations() As String
        Return String.Join(",", SystemManager.GetAllStations().Select(Function(s) s.StnConfig.Name & "=" & s.StnConfig.Description).OrderBy(Function(n) n))
    End Function

    Private Shared Function Connect(From As String, Port As Integer) As Socket
        Dim Sock As New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
        Sock.Bind(New IPEndPoint(IPAddress.Parse(From), 0))
        Sock.Connect("127.0.0.1", Port)
        Return Sock
    End Function

    <Fact>
    Public Sub SocketStationsReportStatusAndTagsAndUnknownAddressesAreDropped()
        Prepare()
        SetStations("Naap@127.0.0.2", "Xml@127.0.0.3")
        Sql("CabineTRACK", "DELETE FROM TagObservations")
        Sql("CabineTRACK", "DELETE FROM TagObservationSubCodes")
        HostedService.Run(
            Sub()
                Dim Watcher As New Subscriber()
                Dim Ui As ICabineTRACKHostService = Watcher.Connect()
                Ui.Subscribe()
                Assert.True(WaitForPort(App.Configuration.ListenPort))

                Dim Sess As RenleTro.NAAP.Session = RenleTro.NAAP.Session.Connect(New IPEndPoint(IPAddress.Loopback, App.Configuration.ListenPort), New IPEndPoint(IPAddress.Parse("127.0.0.2"), 0))
                Dim Chn As RenleTro.NAAP.Channel = Sess.StartChannel(AppConst.CHNNUM_COMM)
                Dim Pinged As Boolean = False
                ' The handler answers each message the host sends on the comm channel, and Pinged
                ' records whether the host sent a Comm_Status.
                AddHandler Chn.MSGReceived, Sub(c, Msg)
                                                Pinged = Msg.MSGPayload.Contains("ID=Comm_Status")
                                                Msg.SendRPY("ID=Comm_Status;OK=1")
                                            End Sub
                ' This sends a status, a Comm_Status, then a tag. Epc 3E8 is hex for 1000, the
                ' TagUniqueId the query below looks for, and SubCodes "10:20:1" gives one subcode
                ' line.
                Chn.TrySendMSG("MSG ID=Status;Enabled=1;Running=1;ReaderOnLine=1;UpTime=60", New RenleTro.NAAP.Reply())
                Chn.TrySendMSG("ID=Comm_Status", New RenleTro.NAAP.Reply())
                Chn.TrySendMSG("ID=Tag;Epc=3E8;ReaderId=1;Antenna=2;SubCodes=10:20:1", New RenleTro.NAAP.Reply())
                Assert.True(WaitFor(Function() Watcher.Changes.Contains(Subscriber.Change(StationEventType.StationStatusChanged, "Naap"))))
                Assert.True(WaitFor(Function() CInt(Sql("CabineTRACK", "SELECT COUNT(*) FROM TagObservations WHERE StationName = 'Naap' AND TagUniqueId = 1000")) = 1))
                Assert.Equal("1", CStr(Sql("CabineTRACK", "SELECT COUNT(*) FROM TagObservationSubCodes s JOIN TagObservations o ON o.RecordId = s.RecordId WHERE o.StationName = 'Naap'")))
                ' The host's ping was answered, and its reply read before the tag that followed it.
                Assert.True(WaitFor(Function() Pinged))
                Assert.Equal("0", CStr(Sql("CabineTRACK", "SELECT COUNT(*) FROM EventLog WHERE Message LIKE '%WaitSuccess failed%'")))

                Dim Xml As New XmlConnection(Connect("127.0.0.3", App.Configuration.ListenPort + 1))
                Dim Acks As New List(Of Integer)
                AddHandler Xml.DataReceived, Sub(c, Pkt) Acks.Add(Pkt.SeqNum)
                Xml.BeginReceive()
                Xml.Send(1, "MSG", "ID=Status;Enabled=1")
                ' This tag has the same Epc 3E8 the NAAP station already logged, so subscribers
                ' are told of a duplicate, shown as 16 hex digits.
                Xml.Send(2, "MSG", "ID=Tag;Epc=3E8")
                Assert.True(WaitFor(Function() Acks.Contains(2)))
                Assert.True(WaitFor(Function() Watcher.Duplicates.Contains("00000000000003E8")), "the tag seen again is a duplicate")
                Assert.True(WaitFor(Function() SystemManager.GetAllStations().Single(Function(s) s.StnConfig.Name = "Xml").StnStatus.IsEnabled))

                Dim Stranger As Socket = Connect("127.0.0.9", App.Configuration.ListenPort + 1)
                Stranger.ReceiveTimeout = 5000
                Assert.Equal(0, Stranger.Receive(New Byte(0) {}))

                ' Shutting down the NAAP session is expected to take Naap off line.
                Sess.Shutdown()
                Assert.True(WaitFor(Function() Not SystemManager.GetAllStations().Single(Function(s) s.StnConfig.Name = "Naap").StnStatus.IsOnLine))
                Xml.Close()
                CType(Ui, ICommunicationObject).Abort()
            End Sub)
    End Sub

    <Fact>
    Public Sub ANaapStationKeepsItsCommChannelWhenAnotherChannelCloses()
        Prepare()
        SetStations("Naap@127.0.0.2")
        HostedService.Run(
            Sub()
                Assert.True(WaitForPort(App.Configuration.ListenPort))
                ' The session's frames as they go on the wire: channel 2 opens and closes, then a
                ' Comm_Status on the comm channel has the host ping back on it.
                Dim Sock As Socket = Connect("127.0.0.2", App.Configuration.ListenPort)
                ' Three frames open and close channel 2. The fourth frame's last field, 14, is the
                ' length of "ID=Comm_Status", which follows it.
                Sock.Send(Text.Encoding.ASCII.GetBytes(String.Format("START 1 0 0{0}START 2 0 0{0}CLOSE 2 0 0{0}MSG 1 1 14{0}ID=Comm_Status", vbCrLf)))
                Sock.ReceiveTimeout = 10000
                ' Each Receive blocks for up to 10 s. Heard accumulates across reads, since the
                ' reply may arrive in pieces.
                Dim Heard As String = "", Buffer(4095) As Byte
                Assert.True(WaitFor(Function()
                                        Heard &= Text.Encoding.ASCII.GetString(Buffer, 0, Sock.Receive(Buffer))
                                        Return Heard.Contains("MSG ID=Comm_Status;")
                                    End Function), Heard)
                Sock.Close()
            End Sub)
    End Sub

    <Fact>
    Public Sub AStationSilentForAnHourGoesOffLine()
        Prepare()
        SetStations("Quiet@127.0.0.4")
        HostedService.Run(
            Sub()
                ' This waits until the station has been loaded.
                Assert.True(WaitFor(Function() Stations() <> ""))
                Dim Quiet As StationInfo = SystemManager.GetAllStations().Single()
                ' The station is set online and its last transmission put 61 minutes back. The
                ' private idle check is then invoked directly, so its effect can be asserted at
                ' once.
                Quiet.StnStatus.IsOnLine = True
                Quiet.LastTxTime = Now.AddMinutes(-61)
                GetType(StationManager).GetMethod("CheckForIdleStations", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(StationManager.GetInstance(), Nothing)
                Assert.False(Quiet.StnStatus.IsOnLine)
            End Sub)
    End Sub

    <Fact>
    Public Sub UpdateStationListReconcilesWithTheDatabase()
        Prepare()
        ' The service starts with Keep and Drop.
        SetStations("Keep@127.0.0.31", "Drop@127.0.0.32")
        HostedService.Run(
            Sub()
                Dim Watcher As New Subscriber()
                Dim Ui As ICabineTRACKHostService = Watcher.Connect()
                Ui.Subscribe()
                Assert.True(WaitFor(Function() Stations() = "Drop=Drop line,Keep=Keep line"))
                ' Drop is replaced by New and Keep's description is changed, so UpdateStationList
                ' should report one add, one change and one removal.
                SetStations("Keep@127.0.0.31", "New@127.0.0.33")
                Sql("CabineTRACK", "UPDATE Stations SET Description = 'changed' WHERE StationName = 'Keep'")
                Assert.True(Ui.UpdateStationList())
                Assert.True(WaitFor(Function() Stations() = "Keep=changed,New=New line"), Stations())
                ' Each start of the service in this process adds the manager's handlers once more, so
                ' a change may come more than once here.
                Assert.True(WaitFor(Function() Watcher.Seen().Distinct().Count() = 3), String.Join(",", Watcher.Changes))
                Assert.Equal({Subscriber.Change(StationEventType.StationAdded, "New"), Subscriber.Change(StationEventType.StationChanged, "Keep"),
                              Subscriber.Change(StationEventType.StationRemoved, "Drop")}, Watcher.Seen().Distinct().OrderBy(Function(c) c))
                CType(Ui, ICommunicationObject).Abort()
            End Sub)
    End Sub

    <Fact>
    Public Sub SubscribersGetChangesUntilTheyUnsubscribeAndUnreachableOnesAreDropped()
        Prepare()
        SetStations("One@127.0.0.41")
        HostedService.Run(
            Sub()
                Dim Listening As New Subscriber(), Gone As New Subscriber()
                Dim Ui As ICabineTRACKHostService = Listening.Connect(), GoneUi As ICabineTRACKHostService = Gone.Connect()
                Ui.Subscribe()
                GoneUi.Subscribe()
                CType(GoneUi, ICommunicationObject).Abort()
                ' The service's static callbacks field is read by reflection. It holds the
                ' subscribed clients.
                Dim Subscribed As IList = CType(GetType(CabineTRACKHostService).GetField("callbacks", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), IList)
                Dim Round As Integer = 0
                ' Each round gives every station a new description, so each UpdateStationList has
                ' a change to send. The loop ends once sending to the aborted client has removed
                ' it.
                Assert.True(WaitFor(Function()
                                        ' A send to a gone client may only fail a send or two later.
                                        Round += 1
                                        Sql("CabineTRACK", "UPDATE Stations SET Description = @p0", "round " & Round)
                                        Ui.UpdateStationList()
                                        Return Subscribed.Count = 1
                                    End Function), "the gone client is dropped")
                Assert.True(WaitFor(Function() Listening.Changes.Contains(Subscriber.Change(StationEventType.StationChanged, "One"))))

                Ui.Unsubscribe()
                ' Unsubscribe removes the client at once, with no wait.
                Assert.Equal(0, Subscribed.Count)
                Sql("CabineTRACK", "UPDATE Stations SET Description = 'second'")
                Ui.UpdateStationList()
                Assert.True(WaitFor(Function() Stations() = "One=second"))
                ' The sleep leaves time for any callback that might still arrive. None may carry
                ' the "second" description.
                Threading.Thread.Sleep(1000)
                Assert.DoesNotContain("second", Listening.Descriptions)
                CType(Ui, ICommunicationObject).Abort()
            End Sub)
    End Sub

    <Fact>
    Public Sub SetLogLevelTakesOnlyAValidLevel()
        HostedService.Run(
            Sub()
                Dim Ui As ICabineTRACKHostService = New Subscriber().Connect()
                ' Warning is a valid level and is taken. 99 is refused, so the level stays Warning
                ' and the refusal is logged.
                Ui.SetLogLevel(RenleTro.Logger.LogLevel.Warning)
                Assert.Equal(RenleTro.Logger.LogLevel.Warning, RenleTro.Logger.Instance.Level)
                Ui.SetLogLevel(99)
                Assert.Equal(RenleTro.Logger.LogLevel.Warning, RenleTro.Logger.Instance.Level)
                Assert.True(WaitFor(Function() CInt(Sql("CabineTRACK", "SELECT COUNT(*) FROM EventLog WHERE Message = '99 is an invalid logging level.'")) = 1))
                CType(Ui, ICommunicationObject).Abort()
            End Sub)
    End Sub

End Class

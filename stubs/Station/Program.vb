' Stand-in for a reader station (a device): it calls the host's station contract over basicHttp, or
' talks NAAP or TCP/XML to the host's listeners, from a chosen loopback address, and prints what
' comes back. Usage:
'   Station.exe [-from 127.0.0.N] [-url http://localhost:14230/CabineTRACKData] <call> [args]
'     logon | logon2 | logoff | version | status|status2 <enabled> <running> <readerOnLine> <upSeconds>
'     tag|tag2 key=value ... (TagObservation or tag fields; Epc=<hex>, SubCodes=c1:c2:flag,...)
'     itembase <id> | itembases | itembasenumbers | pallet <id> | repairs <uniqueId>
'   Station.exe [-from 127.0.0.N] naap|xml <host> <port> "<message>" ... (e.g. "ID=Status;Enabled=1")
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.ServiceModel
Imports CabineTRACKHostLibrary
Imports RenleTro.CabineTRACK.AWC

''' <summary>
''' Main takes leading options two at a time, treating -from as the local address and any other
''' option as the service URL. It then either hands the remaining arguments to SendNaap or SendXml,
''' or opens a basicHttp channel and maps the call name to one contract method. mFrom is shared by
''' every path: the service point's bind delegate is set before the channel is created, and both
''' socket paths bind to it with port 0. Replies are printed recursively by reflection.
''' ToTagObservation sets each key=value on the observation if it has that property, otherwise on
''' its tag, parsing enums by name and other types with the invariant culture.
''' </summary>
Public Module Program

    Private mFrom As IPAddress = IPAddress.Loopback

    Public Function Main(Args As String()) As Integer
        Dim Url As String = "http://localhost:14230/CabineTRACKData"
        Dim Rest As New List(Of String)(Args)
        While Rest.Count > 1 AndAlso Rest(0).StartsWith("-")
            If Rest(0) = "-from" Then mFrom = IPAddress.Parse(Rest(1)) Else Url = Rest(1)
            Rest.RemoveRange(0, 2)
        End While
        If Rest.Count = 0 Then
            Console.Error.WriteLine("usage: see the top of Program.vb")
            Return 2
        End If
        Select Case Rest(0)
            Case "naap" : Return SendNaap(Rest(1), CInt(Rest(2)), Rest.Skip(3))
            Case "xml" : Return SendXml(Rest(1), CInt(Rest(2)), Rest.Skip(3))
        End Select
        ' Every request of this program leaves from the chosen address.
        ServicePointManager.FindServicePoint(New Uri(Url)).BindIPEndPointDelegate = Function(sp, remote, retry) New IPEndPoint(mFrom, 0)
        Dim Factory As New ChannelFactory(Of ICabineTRACKData)(New BasicHttpBinding(), Url)
        Dim Host As ICabineTRACKData = Factory.CreateChannel()
        Dim Reply As Object
        Select Case Rest(0)
            Case "logon" : Reply = Host.StationLogOn()
            Case "logon2" : Reply = Host.StationLogOn_v2()
            Case "logoff" : Reply = Host.StationLogOff()
            Case "version" : Reply = Host.GetVersion()
            Case "status" : Reply = Host.SetStationStatus(TimeSpan.FromSeconds(CDbl(Rest(4))), Rest(1) = "1", Rest(2) = "1", Rest(3) = "1")
            Case "status2"
                Reply = Host.SetStationStatus_v2(New ClientStatus With {.IsEnabled = Rest(1) = "1", .IsRunning = Rest(2) = "1", .ReaderOnLine = Rest(3) = "1", .UpTime = TimeSpan.FromSeconds(CDbl(Rest(4)))})
            Case "tag" : Reply = Host.LogTagObservation(ToTagObservation(Rest.Skip(1)))
            Case "tag2" : Reply = Host.LogTagObservation_v2(ToTagObservation(Rest.Skip(1)))
            Case "itembase" : Reply = Host.GetItemBaseRecord(Rest(1))
            Case "itembases" : Reply = Host.GetItemBaseTable().ItemBaseMasterList
            Case "itembasenumbers" : Reply = Host.GetAllItemBaseNumbers()
            Case "pallet" : Reply = Host.GetGlazePalletByPalletID(Rest(1))
            Case "repairs" : Reply = Host.GetTagRepairCount(CULng(Rest(1)))
            Case Else
                Console.Error.WriteLine("unknown call " & Rest(0))
                Return 2
        End Select
        Print(Reply, "")
        Factory.Abort()
        Return 0
    End Function

    ''' <summary>Prints a reply's fields, one a line, lists item by item.</summary>
    Private Sub Print(Value As Object, Indent As String)
        If Value Is Nothing OrElse TypeOf Value Is String OrElse Value.GetType().IsValueType Then
            Console.WriteLine(Indent & If(Value, "(nothing)").ToString())
        ElseIf TypeOf Value Is Collections.IEnumerable Then
            For Each Item As Object In CType(Value, Collections.IEnumerable)
                Print(Item, Indent & "- ")
            Next
        Else
            For Each Prop As PropertyInfo In Value.GetType().GetProperties()
                Dim Field As Object = Prop.GetValue(Value)
                If TypeOf Field Is Collections.IEnumerable AndAlso Not TypeOf Field Is String Then
                    Console.WriteLine(Indent & Prop.Name & ":")
                    Print(Field, Indent & "  ")
                Else
                    Console.WriteLine(Indent & Prop.Name & "=" & If(Field, "").ToString())
                End If
            Next
        End If
    End Sub

    ''' <summary>Builds an observation from key=value pairs naming its fields or its tag's.</summary>
    Private Function ToTagObservation(Pairs As IEnumerable(Of String)) As TagObservation
        Dim Obs As New TagObservation With {.Timestamp = Now, .ObsType = TagObservation.ObservationType.Sensed, .Tag = New AWCTag()}
        For Each Pair As String In Pairs
            Dim Key As String = Pair.Substring(0, Pair.IndexOf("="c)), Value As String = Pair.Substring(Pair.IndexOf("="c) + 1)
            If Key = "Epc" Then
                Obs.Tag.UniqueId = Convert.ToUInt64(Value, 16)
            ElseIf Key = "SubCodes" Then
                Obs.SubCodes = New TagObservation.AWCCodeFlagList()
                For Each Code As String In Value.Split(","c)
                    Dim Part As String() = Code.Split(":"c)
                    Obs.SubCodes.Add(New TagObservation.AWCCodeFlag With {.Code1 = Part(0), .Code2 = Part(1), .Flag1 = Part(2) = "1"})
                Next
            Else
                Dim Target As Object = Obs
                Dim Prop As PropertyInfo = GetType(TagObservation).GetProperty(Key)
                If Prop Is Nothing Then
                    Target = Obs.Tag
                    Prop = GetType(AWCTag).GetProperty(Key)
                End If
                Dim Kind As Type = Prop.PropertyType
                Prop.SetValue(Target, If(Kind.IsEnum, [Enum].Parse(Kind, Value), Convert.ChangeType(Value, Kind, Globalization.CultureInfo.InvariantCulture)))
            End If
        Next
        Return Obs
    End Function

    Private Function Connect(Host As String, Port As Integer) As Socket
        Dim Sock As New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
        Sock.Bind(New IPEndPoint(mFrom, 0))
        Sock.Connect(Host, Port)
        Return Sock
    End Function

    ''' <summary>Opens the comm channel, sends each message, and answers the host's pings.</summary>
    Private Function SendNaap(Host As String, Port As Integer, Messages As IEnumerable(Of String)) As Integer
        Dim Sess As RenleTro.NAAP.Session = RenleTro.NAAP.Session.Connect(New IPEndPoint(Dns.GetHostAddresses(Host)(0), Port), New IPEndPoint(mFrom, 0))
        Dim Chn As RenleTro.NAAP.Channel = Sess.StartChannel(AppConst.CHNNUM_COMM)
        AddHandler Chn.MSGReceived, Sub(c, Msg)
                                        Console.WriteLine("host: " & Msg.MSGPayload)
                                        Msg.SendRPY("ID=Comm_Status;OK=1")
                                    End Sub
        For Each Text As String In Messages
            Dim Rpy As New RenleTro.NAAP.Reply()
            Console.WriteLine("sent: {0} ({1})", Text, Chn.TrySendMSG(Text, Rpy))
            Threading.Thread.Sleep(300)
        Next
        Threading.Thread.Sleep(500)
        Sess.Shutdown()
        Return 0
    End Function

    ''' <summary>Sends each message as a numbered packet and prints the acknowledgements.</summary>
    Private Function SendXml(Host As String, Port As Integer, Messages As IEnumerable(Of String)) As Integer
        Dim Conn As New XmlConnection(Connect(Host, Port))
        AddHandler Conn.DataReceived, Sub(c, Pkt) Console.WriteLine("host: {0} {1}", Pkt.Type, Pkt.SeqNum)
        Conn.BeginReceive()
        Dim Seq As Integer = 0
        For Each Text As String In Messages
            Seq += 1
            Conn.Send(Seq, "MSG", Text)
            Console.WriteLine("sent: {0}", Text)
            Threading.Thread.Sleep(300)
        Next
        Threading.Thread.Sleep(500)
        Conn.Close()
        Return 0
    End Function

End Module

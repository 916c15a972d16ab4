Imports System.Net
Imports RenleTro
Imports RenleTro.Utility
Imports RenleTro.CabineTRACK.AWC

''' <summary>
''' A station's link to the host, over whichever transport a subclass has; it hands on what the
''' station sends and tells when the station goes.
''' </summary>
Public MustInherit Class StationComm
    Implements IDisposable

    Public Delegate Sub MessageReceivedDelegate(Comm As StationComm, Payload As String)
    Public Delegate Sub DisconnectedDelegate(Comm As StationComm)

    Public Event MessageReceived As MessageReceivedDelegate
    Public Event Disconnected As DisconnectedDelegate

    Public MustOverride ReadOnly Property IsConnected As Boolean
    Public MustOverride ReadOnly Property RemoteEndPoint As IPEndPoint
    Public MustOverride Sub Start()
    Public MustOverride Sub Shutdown()

    ''' <summary>Asks the station whether it is there; a link that cannot ask answers False.</summary>
    Public Overridable Function StatusPing() As Boolean
        Return False
    End Function

    ''' <summary>The station's address, which names its configuration.</summary>
    Public ReadOnly Property ClientAcct As String
        Get
            Dim EndPoint As IPEndPoint = RemoteEndPoint
            Return If(EndPoint Is Nothing, Nothing, EndPoint.Address.ToString())
        End Get
    End Property

    Protected Sub MsgReceived(Payload As String)
        RaiseEvent MessageReceived(Me, Payload)
    End Sub

    Protected Sub StationDisconnected()
        RaiseEvent Disconnected(Me)
    End Sub

    Protected Sub Log(Level As Logger.LogLevel, Fmt As String, ParamArray Params() As Object)
        Logger.Log(Level, ClientAcct & ": " & Fmt, Params)
    End Sub

    Protected Sub LogMessage(Msg As NAAP.Message, Text As String)
        Log(Logger.LogLevel.Trace, "{0} {1}", Text, Msg.MSGPayload)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Shutdown()
    End Sub
End Class

''' <summary>
''' Runs one station's connection: reads its messages, turns status messages into status events and
''' tag messages into tag observations on the manager's data queue, and follows the manager's changes.
''' A message is "ID=&lt;kind&gt;;key=value;..." (a leading "MSG " is allowed): ID=Comm_Status is a ping,
''' ID=Status (Enabled, Running, ReaderOnLine, UpTime in seconds, Name, Alias) a status report and
''' ID=Tag (Epc in hex, TagId, ObsType, Time, ReaderId, Antenna, Location, UserId, LocationCode,
''' DefectCode, Comment, GroupId, Code3, Code4, ProviderBasedScrap, SubCodes as code1:code2:flag
''' joined by commas) a tag observation. Anything else goes on the queue as its text.
''' </summary>
Public Class StationController
    Protected mComm As StationComm
    Protected mConfig As StationConfig
    Protected mDataQueue As BlockingQueue(Of Object)
    Protected mStatus As New StationStatus()

    Public Sub New(Comm As StationComm, Config As StationConfig, DataQueue As BlockingQueue(Of Object))
        mComm = Comm
        mConfig = Config
        mDataQueue = DataQueue
    End Sub

    Public ReadOnly Property StationCode As String
        Get
            Return mConfig.ClientAcct
        End Get
    End Property

    ''' <summary>Starts the station's link; the station counts as on-line from here.</summary>
    Public Sub Initialize()
        AddHandler mComm.MessageReceived, AddressOf OnMessage
        AddHandler mComm.Disconnected, AddressOf OnDisconnected
        mComm.Start()
        PostStatus(New StationStatus With {.IsOnLine = True, .IsEnabled = mStatus.IsEnabled, .IsRunning = mStatus.IsRunning, .ReaderIsOnLine = mStatus.ReaderIsOnLine})
    End Sub

    ''' <summary>The station connected again: the old link is closed and the new one taken.</summary>
    Public Sub ConnectionReplaced(Comm As StationComm)
        Terminate()
        mComm = Comm
        Initialize()
    End Sub

    Public Sub ConfigurationReplaced(Config As StationConfig)
        mConfig = Config
    End Sub

    Public Sub Terminate()
        RemoveHandler mComm.MessageReceived, AddressOf OnMessage
        RemoveHandler mComm.Disconnected, AddressOf OnDisconnected
        mComm.Shutdown()
    End Sub

    Public Function [Stop](TimeoutMs As Integer) As Boolean
        Terminate()
        Return True
    End Function

    Protected Sub OnDisconnected(Comm As StationComm)
        If Comm Is mComm Then PostStatus(New StationStatus())
    End Sub

    Protected Sub OnMessage(Comm As StationComm, Payload As String)
        Dim Fields As Dictionary(Of String, String) = ParseMessage(Payload)
        Dim Kind As String = Nothing
        Fields.TryGetValue("ID", Kind)
        Select Case Kind
            Case "Comm_Status"
                ' The ping waits for the station's reply, which comes in on the thread that runs this
                ' handler: it is sent from another.
                System.Threading.ThreadPool.QueueUserWorkItem(Sub(State) Comm.StatusPing())
            Case "Status"
                PostStatus(New StationStatus(TimeSpan.FromSeconds(Number(Fields, "UpTime")), Number(Fields, "Enabled") <> 0,
                    Number(Fields, "Running") <> 0, Number(Fields, "ReaderOnLine") <> 0, Text(Fields, "Name"), Text(Fields, "Alias")))
            Case "Tag"
                mDataQueue.Enqueue(ToTagObservation(Fields))
            Case Else
                mDataQueue.Enqueue(Payload)
        End Select
    End Sub

    Protected Sub PostStatus(NewStatus As StationStatus)
        Dim StatusEvent As New StationStatusEvent(mConfig, mStatus, NewStatus)
        mStatus = NewStatus
        If StatusEvent.HadChanges Then mDataQueue.Enqueue(StatusEvent)
    End Sub

    Public Shared Function ParseMessage(Payload As String) As Dictionary(Of String, String)
        Dim Fields As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Payload = If(Payload, "").Trim()
        If Payload.StartsWith("MSG ", StringComparison.OrdinalIgnoreCase) Then Payload = Payload.Substring(4)
        For Each Pair As String In Payload.Split(";"c)
            Dim Eq As Integer = Pair.IndexOf("="c)
            If Eq > 0 Then Fields(Pair.Substring(0, Eq).Trim()) = Pair.Substring(Eq + 1).Trim()
        Next
        Return Fields
    End Function

    Protected Function ToTagObservation(Fields As Dictionary(Of String, String)) As TagObservation
        Dim Obs As New TagObservation With {
            .Timestamp = If(Fields.ContainsKey("Time"), Date.Parse(Fields("Time"), Globalization.CultureInfo.InvariantCulture), Now),
            .ObsType = If(Fields.ContainsKey("ObsType"), CType([Enum].Parse(GetType(TagObservation.ObservationType), Fields("ObsType"), True), TagObservation.ObservationType), TagObservation.ObservationType.Sensed),
            .TagId = Text(Fields, "TagId"),
            .StationName = If(String.IsNullOrWhiteSpace(mConfig.StationAlias), mConfig.Name, mConfig.StationAlias),
            .ReaderId = CShort(Number(Fields, "ReaderId")),
            .Antenna = CShort(Number(Fields, "Antenna")),
            .Location = Text(Fields, "Location"),
            .UserId = Text(Fields, "UserId"),
            .LocationCode = Text(Fields, "LocationCode"),
            .DefectCode = Text(Fields, "DefectCode"),
            .Comment = Text(Fields, "Comment"),
            .GroupId = Text(Fields, "GroupId"),
            .Code3 = Text(Fields, "Code3"),
            .Code4 = Text(Fields, "Code4"),
            .ProviderBasedScrap = Number(Fields, "ProviderBasedScrap") <> 0}
        If Fields.ContainsKey("Epc") Then
            Obs.Tag = New AWCTag With {.UniqueId = Convert.ToUInt64(Fields("Epc"), 16)}
            Dim Digits As String = Obs.Tag.UniqueId.ToString()
            Obs.TagUniqueId = New TagUniqueId With {.Digits = Digits, .Len = CUShort(Digits.Length)}
        End If
        If Not String.IsNullOrEmpty(Text(Fields, "SubCodes")) Then
            Obs.SubCodes = New TagObservation.AWCCodeFlagList()
            For Each Code As String In Fields("SubCodes").Split(","c)
                Dim Part As String() = Code.Split(":"c)
                Obs.SubCodes.Add(New TagObservation.AWCCodeFlag With {.Code1 = Part(0), .Code2 = If(Part.Length > 1, Part(1), Nothing), .Flag1 = Part.Length > 2 AndAlso Part(2) = "1"})
            Next
        End If
        Return Obs
    End Function

    Private Shared Function Text(Fields As Dictionary(Of String, String), Key As String) As String
        Dim Value As String = Nothing
        Fields.TryGetValue(Key, Value)
        Return Value
    End Function

    Private Shared Function Number(Fields As Dictionary(Of String, String), Key As String) As Double
        Dim Value As Double
        Double.TryParse(Text(Fields, Key), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, Value)
        Return Value
    End Function
End Class

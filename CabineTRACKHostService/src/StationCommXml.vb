' Adapts an XmlConnection over the given socket to the StationComm interface. The constructor
' subscribes to the socket-closed and data events, and Start begins receiving. Each received
' packet is acknowledged by its sequence number, and every non-ACK packet's payload is forwarded
' to MsgReceived. A socket close is reported through StationDisconnected. Shutdown closes the
' connection but keeps the mXmlComm reference.
Imports CabineTRACKHostLibrary

Public Class StationCommXml
    Inherits StationComm

    Protected mXmlComm As XmlConnection
    Protected mRemoteIPAddress As Net.IPAddress

    Public Sub New(Socket As Net.Sockets.Socket)
        mXmlComm = New XmlConnection(Socket)
        AddHandler mXmlComm.SocketClosed, New XmlConnection.SocketClosedEventHandler(AddressOf mXmlComm_SocketClosed)
        AddHandler mXmlComm.DataReceived, New XmlConnection.DataReceivedEventHandler(AddressOf mXmlComm_DataReceived)
    End Sub

    Public Overrides ReadOnly Property IsConnected As Boolean
        Get
            If mXmlComm IsNot Nothing Then
                Return mXmlComm.IsOpen
            Else
                Return False
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property RemoteEndPoint As Net.IPEndPoint
        Get
            If mXmlComm Is Nothing Then
                Return Nothing
            End If
            Return mXmlComm.RemoteEndPoint
        End Get
    End Property

    ''' <summary>
    ''' mXmlComm is set in the constructor and never cleared here, so these guards pass after
    ''' construction.
    ''' </summary>
    Public Overrides Sub Start()
        If mXmlComm Is Nothing Then
            Throw New InvalidOperationException("New")
        End If
        mXmlComm.BeginReceive()
    End Sub

    Public Overrides Sub Shutdown()
        If mXmlComm Is Nothing Then
            Throw New InvalidOperationException("New")
        End If
        mXmlComm.Close()
    End Sub

    Protected Sub mXmlComm_SocketClosed(XmlConn As XmlConnection)
        StationDisconnected()
    End Sub

    Protected Sub mXmlComm_DataReceived(XmlConn As XmlConnection, RxPkt As XmlConnection.RxPacket)
        ' The acknowledgement is queued before the payload is handed on. A packet typed ACK is
        ' acknowledged too, but its payload is not forwarded.
        SendAck(RxPkt.SeqNum)
        If RxPkt.Type <> "ACK" Then
            MsgReceived(RxPkt.Payload)
        End If
    End Sub

    Protected Sub SendAck(SeqNum As Integer)
        mXmlComm.QueueTxPacket(SeqNum)
    End Sub

End Class

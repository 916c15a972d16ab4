Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Xml.Linq

''' <summary>
''' A station's XML packet link over TCP. Each packet is one line of XML,
''' &lt;Packet Seq="n" Type="t"&gt;payload&lt;/Packet&gt;; the receiver acknowledges each packet by
''' sending one of Type "ACK" with the same number.
''' </summary>
Public Class XmlConnection
    Public Delegate Sub SocketClosedEventHandler(XmlConn As XmlConnection)
    Public Delegate Sub DataReceivedEventHandler(XmlConn As XmlConnection, RxPkt As RxPacket)

    ''' <summary>
    ''' Raised once, by whichever thread first calls Close; on end of stream or a read error that is
    ''' the reader thread.
    ''' </summary>
    Public Event SocketClosed As SocketClosedEventHandler
    ''' <summary>
    ''' Raised on the reader thread, and handlers run inline, so the next line is not read until
    ''' every handler returns.
    ''' </summary>
    Public Event DataReceived As DataReceivedEventHandler

    Public Class RxPacket
        Public Property SeqNum As Integer
        Public Property Type As String
        Public Property Payload As String
    End Class

    Private ReadOnly mSocket As Socket
    Private ReadOnly mStream As NetworkStream
    Private ReadOnly mSendLock As New Object
    Private mIsOpen As Boolean = True

    Public Sub New(Socket As Socket)
        mSocket = Socket
        ' The stream owns the socket, so disposing the stream also closes the socket.
        mStream = New NetworkStream(Socket, True)
    End Sub

    Public ReadOnly Property IsOpen As Boolean
        Get
            Return mIsOpen
        End Get
    End Property

    Public ReadOnly Property RemoteEndPoint As IPEndPoint
        Get
            ' Nothing when the endpoint is not an IP endpoint.
            Return TryCast(mSocket.RemoteEndPoint, IPEndPoint)
        End Get
    End Property

    ''' <summary>Reads packets on a thread of the connection until the socket closes.</summary>
    Public Sub BeginReceive()
        ' A background thread does not keep the process alive.
        Dim Reader As New Threading.Thread(AddressOf ReceivePackets) With {.IsBackground = True, .Name = "XmlConnection"}
        Reader.Start()
    End Sub

    Private Sub ReceivePackets()
        Try
            Using Lines As New IO.StreamReader(mStream, Encoding.UTF8)
                Do
                    Dim Line As String = Lines.ReadLine()
                    ' Nothing means the remote side closed the stream.
                    If Line Is Nothing Then Exit Do
                    If Line.Trim().Length = 0 Then Continue Do
                    ' A line that is not well-formed XML throws here, and so does an exception
                    ' from a DataReceived handler; both end the loop and close the connection.
                    Dim Pkt As XElement = XElement.Parse(Line)
                    RaiseEvent DataReceived(Me, New RxPacket With {.SeqNum = CInt(Pkt.Attribute("Seq")), .Type = CStr(Pkt.Attribute("Type")), .Payload = Pkt.Value})
                Loop
            End Using
        Catch ex As Exception
        End Try
        ' Reached on end of stream and after any exception.
        Close()
    End Sub

    ''' <summary>Acknowledges the packet with this number.</summary>
    Public Sub QueueTxPacket(SeqNum As Integer)
        Send(SeqNum, "ACK", "")
    End Sub

    Public Sub Send(SeqNum As Integer, Type As String, Payload As String)
        Dim Pkt As New XElement("Packet", New XAttribute("Seq", SeqNum), New XAttribute("Type", Type), Payload)
        ' The trailing LF ends the line that ReadLine on the other side waits for.
        Dim Bytes As Byte() = Encoding.UTF8.GetBytes(Pkt.ToString(SaveOptions.DisableFormatting) & vbLf)
        Try
            ' Serializes writers so the bytes of two packets cannot interleave.
            SyncLock mSendLock
                mStream.Write(Bytes, 0, Bytes.Length)
            End SyncLock
        Catch ex As Exception
        End Try
    End Sub

    Public Sub Close()
        ' Checking and clearing the flag under the lock lets only the first caller close the
        ' socket and raise SocketClosed. Sharing the lock with Send makes Close wait for a write
        ' in progress.
        SyncLock mSendLock
            If Not mIsOpen Then Return
            mIsOpen = False
        End SyncLock
        ' Closing the socket unblocks a pending ReadLine, which ends the reader thread.
        mSocket.Close()
        RaiseEvent SocketClosed(Me)
    End Sub
End Class

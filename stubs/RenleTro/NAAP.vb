' Stand-in for the maker's session protocol library (RenleTro.NAAP), with the plainest framing its
' members imply. Over one TCP connection each frame is a header line "<KIND> <channel> <msgno>
' <length>" ended by CR LF, then <length> bytes of UTF-8 payload. KIND is LOGON (host greets a new
' session), START and CLOSE (a channel opens or closes), MSG (a message) and RPY (the reply to the
' message with the same channel and number).
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Namespace RenleTro.NAAP

    Public Enum SessionState
        Connecting
        Connected
        Closed
    End Enum

    Public Class Listener
        Implements IDisposable

        Private ReadOnly mTcp As TcpListener

        Private Sub New(Address As IPAddress, Port As Integer)
            mTcp = New TcpListener(Address, Port)
        End Sub

        Public Shared Function Create(Address As IPAddress, Port As Integer) As Listener
            Return New Listener(Address, Port)
        End Function

        Public ReadOnly Property Server As Socket
            Get
                Return mTcp.Server
            End Get
        End Property

        Public Sub Start()
            mTcp.Start()
        End Sub

        Public Function BeginAcceptSession(Callback As AsyncCallback, State As Object) As IAsyncResult
            Return mTcp.BeginAcceptSocket(Callback, State)
        End Function

        Public Function EndAcceptSession(ar As IAsyncResult) As Session
            Return New Session(mTcp.EndAcceptSocket(ar))
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            mTcp.Stop()
        End Sub
    End Class

    Public Class Session
        Public Delegate Sub ClosedDelegate(Session As Session)
        Public Delegate Sub ChannelStartedDelegate(Channel As Channel)
        Public Delegate Sub ChannelClosedDelegate(Channel As Channel)

        Public Event Closed As ClosedDelegate
        Public Event ChannelStarted As ChannelStartedDelegate
        Public Event ChannelClosed As ChannelClosedDelegate

        Private ReadOnly mSocket As Socket
        Private ReadOnly mStream As NetworkStream
        Private ReadOnly mChannels As New Dictionary(Of Integer, Channel)
        Private ReadOnly mSendLock As New Object
        Private mState As SessionState = SessionState.Connecting
        Private mReader As Thread

        Public Sub New(Socket As Socket)
            mSocket = Socket
            mStream = New NetworkStream(Socket, True)
        End Sub

        ''' <summary>Opens a session to a host, from a chosen local address when one is given.</summary>
        Public Shared Function Connect(Remote As IPEndPoint, Optional Local As IPEndPoint = Nothing) As Session
            Dim Sock As New Socket(Remote.AddressFamily, SocketType.Stream, ProtocolType.Tcp)
            If Local IsNot Nothing Then Sock.Bind(Local)
            Sock.Connect(Remote)
            Dim Sess As New Session(Sock)
            Sess.StartReading()
            Return Sess
        End Function

        Public ReadOnly Property State As SessionState
            Get
                Return mState
            End Get
        End Property

        Public ReadOnly Property RemoteEndPoint As IPEndPoint
            Get
                Return TryCast(mSocket.RemoteEndPoint, IPEndPoint)
            End Get
        End Property

        ''' <summary>Greets the peer and starts reading its frames on a thread of the session.</summary>
        Public Sub LogonAsync()
            Send("LOGON", 0, 0, "")
            StartReading()
        End Sub

        Private Sub StartReading()
            mState = SessionState.Connected
            mReader = New Thread(AddressOf ReadFrames) With {.IsBackground = True, .Name = "NAAP session"}
            mReader.Start()
        End Sub

        ''' <summary>Opens a channel from this side.</summary>
        Public Function StartChannel(ChnNum As Integer) As Channel
            Send("START", ChnNum, 0, "")
            Return AddChannel(ChnNum)
        End Function

        Private Function AddChannel(ChnNum As Integer) As Channel
            Dim Chn As New Channel(Me, ChnNum)
            SyncLock mChannels
                mChannels(ChnNum) = Chn
            End SyncLock
            RaiseEvent ChannelStarted(Chn)
            Return Chn
        End Function

        Friend Function Send(Kind As String, ChnNum As Integer, MsgNo As Integer, Payload As String) As Boolean
            Dim Body As Byte() = Encoding.UTF8.GetBytes(If(Payload, ""))
            Dim Head As Byte() = Encoding.ASCII.GetBytes(String.Format("{0} {1} {2} {3}" & vbCrLf, Kind, ChnNum, MsgNo, Body.Length))
            Try
                SyncLock mSendLock
                    mStream.Write(Head, 0, Head.Length)
                    mStream.Write(Body, 0, Body.Length)
                End SyncLock
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Private Sub ReadFrames()
            Try
                Do
                    Dim Head As String = ReadLine()
                    If Head Is Nothing Then Exit Do
                    Dim Part As String() = Head.Split(" "c)
                    Dim ChnNum As Integer = CInt(Part(1)), MsgNo As Integer = CInt(Part(2))
                    Dim Body(CInt(Part(3)) - 1) As Byte
                    Dim Got As Integer = 0
                    While Got < Body.Length
                        Dim n As Integer = mStream.Read(Body, Got, Body.Length - Got)
                        If n = 0 Then Exit Do
                        Got += n
                    End While
                    Dim Payload As String = Encoding.UTF8.GetString(Body)
                    Dim Chn As Channel = Nothing
                    SyncLock mChannels
                        mChannels.TryGetValue(ChnNum, Chn)
                    End SyncLock
                    Select Case Part(0)
                        Case "START" : If Chn Is Nothing Then AddChannel(ChnNum)
                        Case "CLOSE" : If Chn IsNot Nothing Then DropChannel(Chn)
                        Case "MSG" : If Chn IsNot Nothing Then Chn.OnMSG(MsgNo, Payload)
                        Case "RPY" : If Chn IsNot Nothing Then Chn.OnRPY(MsgNo, Payload)
                    End Select
                Loop
            Catch ex As Exception
            End Try
            Shutdown()
        End Sub

        Private Function ReadLine() As String
            Dim Line As New StringBuilder
            Do
                Dim b As Integer = mStream.ReadByte()
                If b < 0 Then Return Nothing
                If b = 10 Then Return Line.ToString().TrimEnd(ChrW(13))
                Line.Append(ChrW(b))
            Loop
        End Function

        Private Sub DropChannel(Chn As Channel)
            SyncLock mChannels
                mChannels.Remove(Chn.ChnNum)
            End SyncLock
            RaiseEvent ChannelClosed(Chn)
        End Sub

        ''' <summary>Closes the connection; each open channel and then the session report closed.</summary>
        Public Sub Shutdown()
            SyncLock mSendLock
                If mState = SessionState.Closed Then Return
                mState = SessionState.Closed
            End SyncLock
            Try
                mSocket.Shutdown(SocketShutdown.Both)
            Catch ex As Exception
            End Try
            mSocket.Close()
            Dim Open As List(Of Channel)
            SyncLock mChannels
                Open = New List(Of Channel)(mChannels.Values)
            End SyncLock
            For Each Chn In Open
                DropChannel(Chn)
            Next
            RaiseEvent Closed(Me)
        End Sub
    End Class

    Public Class Channel
        Public Delegate Sub MSGReceivedDelegate(Channel As Channel, Msg As Message)

        Public Event MSGReceived As MSGReceivedDelegate

        Private ReadOnly mSession As Session
        Private ReadOnly mPending As New Dictionary(Of Integer, Reply)
        Private mLastMsgNo As Integer

        Friend Sub New(Session As Session, ChnNum As Integer)
            mSession = Session
            Me.ChnNum = ChnNum
        End Sub

        Public ReadOnly Property ChnNum As Integer

        ''' <summary>Sends a message; the reply, when it comes, completes Rpy.</summary>
        Public Function TrySendMSG(Payload As String, Rpy As Reply) As Boolean
            Dim MsgNo As Integer = Interlocked.Increment(mLastMsgNo)
            SyncLock mPending
                mPending(MsgNo) = Rpy
            End SyncLock
            Return mSession.Send("MSG", ChnNum, MsgNo, Payload)
        End Function

        Friend Sub SendRPY(MsgNo As Integer, Payload As String)
            mSession.Send("RPY", ChnNum, MsgNo, Payload)
        End Sub

        Friend Sub OnMSG(MsgNo As Integer, Payload As String)
            RaiseEvent MSGReceived(Me, New Message(Me, MsgNo, Payload))
        End Sub

        Friend Sub OnRPY(MsgNo As Integer, Payload As String)
            Dim Rpy As Reply = Nothing
            SyncLock mPending
                If mPending.TryGetValue(MsgNo, Rpy) Then mPending.Remove(MsgNo)
            End SyncLock
            If Rpy IsNot Nothing Then Rpy.Complete(Payload)
        End Sub
    End Class

    Public Class Message
        Private ReadOnly mChannel As Channel
        Private ReadOnly mMsgNo As Integer

        Friend Sub New(Channel As Channel, MsgNo As Integer, Payload As String)
            mChannel = Channel
            mMsgNo = MsgNo
            MSGPayload = Payload
        End Sub

        Public ReadOnly Property MSGPayload As String

        Public Sub SendRPY(RPYPayload As String)
            mChannel.SendRPY(mMsgNo, RPYPayload)
        End Sub
    End Class

    Public Class Reply
        Private ReadOnly mDone As New ManualResetEvent(False)

        Public ReadOnly Property RPYPayload As String

        Friend Sub Complete(Payload As String)
            _RPYPayload = Payload
            mDone.Set()
        End Sub

        ''' <summary>True when the reply came within the time.</summary>
        Public Function WaitSuccess(TimeoutMs As Integer, ExitContext As Boolean) As Boolean
            Return mDone.WaitOne(TimeoutMs, ExitContext)
        End Function
    End Class

End Namespace

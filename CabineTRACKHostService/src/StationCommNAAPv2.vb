' Adapts a NAAP session to the StationComm interface. The constructor subscribes to session
' events, and Start begins an asynchronous logon. When the session reports a channel numbered
' CHNNUM_COMM, that channel is kept in mChannel, and its incoming messages are logged and passed
' to MsgReceived. SendMSG needs both mSession and mChannel, so nothing can be sent before that
' channel starts or after it closes. The same holds after Shutdown clears both fields.
Imports CabineTRACKHostLibrary
Imports RenleTro.NAAP

Public Class StationCommNAAPv2
    Inherits StationComm

    Protected mSession As Session

    Protected mChannel As Channel

    ''' <summary>
    ''' Handlers are attached here, before Start calls LogonAsync, so the channel events raised by
    ''' logon reach this object.
    ''' </summary>
    Public Sub New(Session As Session)
        If Session Is Nothing Then
            Throw New ArgumentNullException("Session")
        End If
        mSession = Session
        AddHandler mSession.Closed, New Session.ClosedDelegate(AddressOf mSession_Closed)
        AddHandler mSession.ChannelStarted, New Session.ChannelStartedDelegate(AddressOf mSession_ChannelStarted)
        AddHandler mSession.ChannelClosed, New Session.ChannelClosedDelegate(AddressOf mSession_ChannelClosed)
    End Sub

    Public Overrides ReadOnly Property IsConnected As Boolean
        Get
            If mSession IsNot Nothing Then
                ' Only SessionState.Connected counts. After Shutdown, mSession is Nothing, so this
                ' reads False.
                Return (mSession.State = SessionState.Connected)
            Else
                Return False
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property RemoteEndPoint As Net.IPEndPoint
        Get
            If mSession Is Nothing Then
                Return Nothing
            End If
            Return mSession.RemoteEndPoint
        End Get
    End Property

    Public Overrides Sub Start()
        If mSession Is Nothing Then
            Throw New InvalidOperationException("Session")
        End If
        mSession.LogonAsync()
    End Sub

    ''' <summary>
    ''' Both fields are cleared after the shutdown call. Afterwards IsConnected is False,
    ''' RemoteEndPoint is Nothing, SendMSG returns False and Start throws.
    ''' </summary>
    Public Overrides Sub Shutdown()
        If mSession IsNot Nothing Then
            mSession.Shutdown()
        End If
        mSession = Nothing
        mChannel = Nothing
    End Sub

    ''' <summary>
    ''' The reply payload is discarded. The result is True whenever the message was sent, even if
    ''' waiting for the reply failed.
    ''' </summary>
    Public Overrides Function StatusPing() As Boolean
        If Not IsConnected Then
            Return False
        End If
        Dim RpyStr As String = Nothing
        Return SendMSG("MSG ID=Comm_Status;", RpyStr)
    End Function

    Protected Sub mSession_Closed(Session As Session)
    End Sub

    Protected Sub mSession_ChannelStarted(Channel As Channel)
        ' Only the comm channel is kept and subscribed. Channels with other numbers are ignored.
        If Channel.ChnNum = AppConst.CHNNUM_COMM Then
            mChannel = Channel
            AddHandler mChannel.MSGReceived, New Channel.MSGReceivedDelegate(AddressOf mChannel_MSGReceived)
        End If
    End Sub

    ''' <summary>
    ''' When the comm channel closes, mChannel is cleared, even when the disconnect handling threw,
    ''' so later sends return False. Another channel's close leaves it as it is.
    ''' </summary>
    Protected Sub mSession_ChannelClosed(Channel As Channel)
        Try
            If Channel.ChnNum = AppConst.CHNNUM_COMM Then
                StationDisconnected()
                RemoveHandler mChannel.MSGReceived, New Channel.MSGReceivedDelegate(AddressOf mChannel_MSGReceived)
            End If
        Catch ex As Exception
        Finally
            If Channel.ChnNum = AppConst.CHNNUM_COMM Then mChannel = Nothing
        End Try
    End Sub

    Protected Sub mChannel_MSGReceived(Channel As Channel, Msg As Message)
        LogMessage(Msg, "ReceivePayload " & Now.ToString("HH:mm:ss.fff"))

        MsgReceived(Msg.MSGPayload)
    End Sub

    ''' <summary>
    ''' Returns False only when there is no channel or session, or when TrySendMSG refuses the
    ''' message. Once the message is sent, it returns True.
    ''' </summary>
    Protected Function SendMSG(MSGPayload As String, ByRef RPYPayload As String) As Boolean
        If mChannel Is Nothing OrElse mSession Is Nothing Then
            Return False
        End If

        ' Cleared first, so a caller whose wait fails sees Nothing rather than a stale value.
        RPYPayload = Nothing
        Dim Rpy As New Reply()

        If Not mChannel.TrySendMSG(MSGPayload, Rpy) Then
            Return False
        End If

        ' A failed wait is logged with the session state but does not change the result.
        If Rpy.WaitSuccess(5000, False) Then
            RPYPayload = Rpy.RPYPayload
            If RPYPayload Is Nothing Then
                Log(RenleTro.Logger.LogLevel.Warning, "No RPYPayload after WaitSuccess")
            End If
        Else
            Log(RenleTro.Logger.LogLevel.Warning, "WaitSuccess failed, session state {0}", mSession.State.ToString())
        End If

        Return True
    End Function

    Protected Sub SendRPY(Msg As Message, RPYPayload As String)
        Msg.SendRPY(RPYPayload)
    End Sub


End Class

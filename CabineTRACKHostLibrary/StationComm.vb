Imports System.Net
Imports RenleTro
Imports RenleTro.Utility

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
''' Runs one station's connection: reads its messages, turns them into status events and tag
''' observations on the manager's data queue, and follows the manager's changes.
''' </summary>
Public Class StationController
    Protected mComm As StationComm
    Protected mConfig As StationConfig
    Protected mDataQueue As BlockingQueue(Of Object)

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

    Public Sub Initialize()
        Throw New NotImplementedException()
    End Sub

    Public Sub ConnectionReplaced(Comm As StationComm)
        Throw New NotImplementedException()
    End Sub

    Public Sub ConfigurationReplaced(Config As StationConfig)
        Throw New NotImplementedException()
    End Sub

    Public Sub Terminate()
        Throw New NotImplementedException()
    End Sub

    Public Function [Stop](TimeoutMs As Integer) As Boolean
        Throw New NotImplementedException()
    End Function
End Class

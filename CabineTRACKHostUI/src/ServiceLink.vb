Imports System.ServiceModel
Imports RenleTro.Threading

Namespace CabineTRACK_Host_UI
''' <summary>
''' The console's duplex link to one service (from the client endpoint that App.config names): its
''' thread connects and subscribes, retrying until the service answers, and ends when the channel is
''' lost or the link is stopped. A subclass implements the contract's callbacks and subscribes.
''' </summary>
Public MustInherit Class ServiceLink(Of TService As Class)
    Inherits ThreadManager

    Public Delegate Sub ConnectionStatusChangedDelegate(ByVal sender As Object, ByVal connected As Boolean)

    Public Event ConnectionStatusChanged As ConnectionStatusChangedDelegate

    Private ReadOnly mEndpointName As String
    Private mFactory As DuplexChannelFactory(Of TService)
    Protected mChannel As TService

    Public Property RetryInterval As Integer = 2000

    Protected Sub New(EndpointName As String)
        mEndpointName = EndpointName
    End Sub

    Public Sub Connect()
        StartThread()
    End Sub

    ''' <summary>True while the link is open and not told to stop.</summary>
    Public ReadOnly Property IsConnected As Boolean
        Get
            Return Not mThreadShutdownEvent.WaitOne(0) AndAlso mChannel IsNot Nothing AndAlso CType(mChannel, ICommunicationObject).State = CommunicationState.Opened
        End Get
    End Property

    ''' <summary>Subscribes to the service's callbacks on the new channel.</summary>
    Protected MustOverride Sub Subscribe()

    Protected Overrides Sub ThreadMain()
        Do Until TryConnect()
            If mThreadShutdownEvent.WaitOne(RetryInterval) Then Return
        Loop
        RaiseEvent ConnectionStatusChanged(Me, True)
        Do
        Loop Until mThreadShutdownEvent.WaitOne(RetryInterval) OrElse CType(mChannel, ICommunicationObject).State <> CommunicationState.Opened
        Dim Lost As Boolean = Not mThreadShutdownEvent.WaitOne(0)
        ' A duplex client's Close hangs on Mono; Abort ends the session at once.
        mFactory.Abort()
        If Lost Then RaiseEvent ConnectionStatusChanged(Me, False)
    End Sub

    Private Function TryConnect() As Boolean
        Try
            mFactory = New DuplexChannelFactory(Of TService)(New InstanceContext(Me), mEndpointName)
            mChannel = mFactory.CreateChannel()
            Subscribe()
            Return True
        Catch ex As Exception
            Logger.Log(Logger.LogLevel.Debug, "{0}: the service did not answer: {1}", Name, ex.Message)
            mFactory?.Abort()
            Return False
        End Try
    End Function

End Class
End Namespace

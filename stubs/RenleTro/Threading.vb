' Stand-in for the maker's threading library (RenleTro.Threading): a manager owns one worker thread,
' runs ThreadMain on it and signals it to stop through one shutdown event.
Imports System.Runtime.CompilerServices
Imports System.Threading

Namespace RenleTro.Threading

    Public Interface IThreadManager
        ReadOnly Property StopThreadSignaled As WaitHandle
    End Interface

    Public MustInherit Class ThreadManager
        Implements IThreadManager, IDisposable

        Protected mThreadShutdownEvent As New ManualResetEvent(False)
        Protected mThread As Thread

        ''' <summary>Milliseconds to wait between retries while a manager starts.</summary>
        Public Property ShutdownDelay As Integer = 5000

        Public MustOverride ReadOnly Property Name As String

        Protected MustOverride Sub ThreadMain()

        Public Sub StartThread()
            mThreadShutdownEvent.Reset()
            mThread = New Thread(AddressOf RunThread) With {.Name = Name, .IsBackground = True}
            mThread.Start()
        End Sub

        Private Sub RunThread()
            Try
                ThreadMain()
            Catch ex As Exception
                Logger.Log(Logger.LogLevel.Error, "{0} thread ended on error: {1}", Name, ex)
            End Try
        End Sub

        ''' <summary>
        ''' Signals the thread and waits for it; True when it has ended within the time.
        ''' </summary>
        Public Function StopThread(Timeout As Integer) As Boolean
            mThreadShutdownEvent.Set()
            If mThread Is Nothing OrElse mThread Is Thread.CurrentThread Then Return True
            Return mThread.Join(Timeout)
        End Function

        ''' <summary>
        ''' Signals every given manager (Nothing is skipped), then waits for each; True when all ended.
        ''' </summary>
        Public Shared Function StopAll(Timeout As Integer, ParamArray Managers() As ThreadManager) As Boolean
            Dim Live = Managers.Where(Function(m) m IsNot Nothing).ToList()
            Live.ForEach(Sub(m) m.mThreadShutdownEvent.Set())
            Return Live.Aggregate(True, Function(AllEnded, m) m.StopThread(Timeout) AndAlso AllEnded)
        End Function

        Public Function [Stop](Timeout As Integer) As Boolean
            Return StopThread(Timeout)
        End Function

        Public Function GetKillHandle() As WaitHandle
            Return mThreadShutdownEvent
        End Function

        Public ReadOnly Property ShutdownSignal As WaitHandle
            Get
                Return mThreadShutdownEvent
            End Get
        End Property

        Private ReadOnly Property StopThreadSignaled As WaitHandle Implements IThreadManager.StopThreadSignaled
            Get
                Return mThreadShutdownEvent
            End Get
        End Property

        Protected Sub LogMethod(<CallerMemberName> Optional Caller As String = "")
            Logger.Log(Logger.LogLevel.Trace, "{0}.{1}", Name, Caller)
        End Sub

        Protected Sub ToLog(Level As Logger.LogLevel, Fmt As String, ParamArray Params() As Object)
            Logger.Log(Level, Fmt, Params)
        End Sub

        ''' <summary>
        ''' Signals the thread to stop without waiting for it.
        ''' </summary>
        Public Overridable Sub Dispose() Implements IDisposable.Dispose
            mThreadShutdownEvent.Set()
        End Sub

    End Class

End Namespace

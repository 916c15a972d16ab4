Imports System.Threading
Imports RenleTro.Logger

Public Class DBEventLogger
    Inherits Logger

    Private mLock As New Object()
    Dim mInLogging As Integer = 0

    Public Sub New()
        MyBase.New(LogLevel.Info)
    End Sub

    Public Sub New(AltLogger As Logger)
        MyBase.New(AltLogger)
    End Sub

    Public Sub New(LogLevel As LogLevel)
        MyBase.New(LogLevel)
    End Sub

    Public Sub New(LogLevel As LogLevel, AltLogger As Logger)
        MyBase.New(LogLevel, AltLogger)
    End Sub

    Protected Overrides Function LogMessage(Timestamp As Date, Level As LogLevel, Fmt As String, ParamArray Params() As Object) As Boolean
        ' Skipped writes, and writes that throw, still return True.
        Dim ret As Boolean = True

        ' TryEnter does not wait, so messages from other threads during a write are dropped, not
        ' queued.
        If Monitor.TryEnter(mLock) Then
            ' Monitor is reentrant, so a nested call from DBManager.LogEvent on this thread still passes
            ' TryEnter; this counter is what drops it.
            If mInLogging = 0 Then
                mInLogging += 1
                Try
                    ret = DBManager.LogEvent(Timestamp, Level.ToString, String.Format(Fmt, Params))
                Catch ex As Exception
                    ' oops - nothing we can do, especially if we try to log it YIKES!
                End Try
                mInLogging -= 1
            End If
            Monitor.Exit(mLock)
        End If
        Return ret
    End Function
End Class

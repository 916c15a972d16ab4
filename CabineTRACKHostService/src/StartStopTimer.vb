' Wraps a Threading.Timer that can be stopped and restarted: the first callback fires after the
' given period and later ones every 10000 ms. Stop disposes and drops the timer so that Start can
' build a new one, and Reset does both to restart the countdown.
Option Strict On
Option Infer Off
Option Explicit On

Public Class StartStopTimer
    Implements IDisposable

    Protected mCallback As Threading.TimerCallback
    Protected mPeriod As TimeSpan
    Protected mTimer As Threading.Timer
    Public Sub New(ByVal Callback As Threading.TimerCallback, ByVal Period As TimeSpan)
        Me.mCallback = Callback
        Me.mPeriod = Period
    End Sub

    Public Sub Reset()
        Me.Stop()
        Me.Start()
    End Sub

    Public Sub [Stop]()
        If mTimer IsNot Nothing Then
            mTimer.Dispose()
            mTimer = Nothing
        End If
    End Sub

    Public Sub Start()
        If mTimer Is Nothing Then
            mTimer = New Threading.Timer(mCallback, Nothing, CInt(mPeriod.TotalMilliseconds), 10000)
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If mTimer IsNot Nothing Then mTimer.Dispose()
    End Sub
End Class

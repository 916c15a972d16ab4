' A background worker copies a list of tables from a source SQL Server database to a destination
' database, once a day at a configured UTC time of day or when asked to. ThreadMain polls the
' shutdown signal and a force event, and when the event is set or the scheduled time has passed it
' calls BulkCopySnapshotTables and reschedules from the result. Callers on other threads change
' the connection strings and table list under mLockObject, and a copy holds that lock for its
' whole run, so those setters wait until the copy ends. mCopyingTables reports a copy in progress.
Imports Westwind.Utilities
Imports RenleTro
Imports RenleTro.Logger
Imports System.Data.SqlClient
Imports System.Threading
Imports RenleTro.Threading
Imports System.Configuration

Public Class DataSnapshotManager : Inherits ThreadManager
    ''' <summary>
    ''' Timeout in milliseconds for each wait on the shutdown signal, so the loop checks for
    ''' shutdown, a forced request and the schedule about every 4 ms.
    ''' </summary>
    Const THREAD_LOOP_SLEEP_DURATION_MS As Integer = 4

    Protected mLockObject As New Object
    ''' <summary>
    ''' Manual-reset, so it stays set until ThreadMain resets it; several PerformDataSnapshotNow
    ''' calls before the worker notices them lead to a single copy.
    ''' </summary>
    Protected mForceSnapshotEvent As ManualResetEvent
    Protected mSrcSqlConnStr As String
    Protected mDstSqlConnStr As String
    Protected mTableNames As List(Of String)
    ''' <summary>
    ''' UTC time at or after which ThreadMain starts the next copy.
    ''' </summary>
    Protected mNextCopyHostTableTime As DateTime
    Protected mCopyingTables As Boolean = False
    ''' <summary>
    ''' Failures since the last successful copy; ThreadMain resets it on success and after giving up
    ''' for the day.
    ''' </summary>
    Protected mConsecutiveFailedAttempts As Integer = 0

    ''' <summary>
    ''' Bounds that CheckClampTimeSpan forces the daily snapshot time of day into, for example
    ''' 00:00:30 becomes 00:02:00 and 13:00 becomes 12:00.
    ''' </summary>
    Friend Shared ReadOnly MinCopyInterval As New TimeSpan(0, 2, 0)
    Friend Shared ReadOnly MaxCopyInterval As New TimeSpan(12, 0, 0)

    Public Sub New(ByVal SrcSqlConnStr As String, ByVal DstSqlConnStr As String, Optional ByVal InitTableNames As List(Of String) = Nothing)
        MyBase.New()

        mForceSnapshotEvent = New ManualResetEvent(False)

        SetSqlConnectionStrings(SrcSqlConnStr, DstSqlConnStr)
        SetTableNames(InitTableNames)

    End Sub

    Public Overrides ReadOnly Property Name As String
        Get
            Return "DataSnapshotManager"
        End Get
    End Property

    Public ReadOnly Property NextCopyHostTableTime As DateTime
        Get
            Return mNextCopyHostTableTime
        End Get
    End Property

    Public ReadOnly Property CopyingTables As Boolean
        Get
            Return mCopyingTables
        End Get
    End Property

    Public Sub SetSqlConnectionStrings(ByVal SrcSqlConnStr As String, ByVal DstSqlConnStr As String)
        SyncLock mLockObject
            mSrcSqlConnStr = SrcSqlConnStr
            mDstSqlConnStr = DstSqlConnStr
        End SyncLock
    End Sub

    ''' <summary>
    ''' Replaces the whole list, so a Nothing argument leaves no tables to copy; names are
    ''' upper-cased before the duplicate check, so {"Orders", "ORDERS"} keeps one entry "ORDERS".
    ''' </summary>
    Public Sub SetTableNames(ByVal TableNames As List(Of String))
        SyncLock mLockObject
            mTableNames = New List(Of String)
            If TableNames IsNot Nothing Then
                For Each TableName In TableNames
                    ' Reassigning the loop variable changes only the local copy, not the caller's
                    ' list.
                    TableName = UCase(TableName)    ' All table names MUST be upper-case
                    If Not mTableNames.Contains(TableName) Then
                        mTableNames.Add(TableName)
                    End If
                Next
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Relies on mTableNames being non-null, which the constructor ensures by always calling
    ''' SetTableNames.
    ''' </summary>
    Public Sub AddTable(ByVal TableName As String)
        SyncLock mLockObject
            TableName = UCase(TableName)    ' All table names MUST be upper-case, as in SetTableNames
            If Not mTableNames.Contains(TableName) Then
                mTableNames.Add(TableName)
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Only signals the worker; the copy itself runs on the ThreadMain thread on its next poll.
    ''' </summary>
    Public Sub PerformDataSnapshotNow()
        mForceSnapshotEvent.Set()
    End Sub

    Protected Overrides Sub ThreadMain()
        Dim bEndThreadLoop As Boolean
        Dim arrWaitHandles(0 To 1) As WaitHandle

        App.Logger.IfLog(LogLevel.Normal) _
            .Add("DataSnapshotManager worker thread starting...").Write()

        ' WaitAny returns the lowest signaled index, so shutdown at index 0 takes precedence over
        ' a forced snapshot at index 1.
        arrWaitHandles(0) = ShutdownSignal
        arrWaitHandles(1) = mForceSnapshotEvent

        bEndThreadLoop = False

        ' The first run is set for 02:00 UTC today; if that time has already passed, the first
        ' poll copies at once.
        mNextCopyHostTableTime = DateTime.UtcNow.Date.AddHours(2)

        Do
            Try
                ' Returns 0 only when shutdown is signaled within the timeout; Continue Do goes to
                ' the Loop While test, which then ends the loop.
                If WaitHandle.WaitAny(New WaitHandle() {ShutdownSignal}, THREAD_LOOP_SLEEP_DURATION_MS) = 0 Then
                    bEndThreadLoop = True
                    Continue Do
                End If

                ' A zero timeout only tests the force event without waiting; either a forced
                ' request or a reached schedule starts a copy.
                If WaitHandle.WaitAny(arrWaitHandles, 0) = 1 _
                        OrElse _
                        DateTime.UtcNow >= mNextCopyHostTableTime Then

                    ' Reset before the copy, not after, so a request that arrives while the copy
                    ' runs is kept and causes another copy afterwards.
                    mForceSnapshotEvent.Reset()

                    If BulkCopySnapshotTables() Then
                        mNextCopyHostTableTime = GetNextDailyDSTime(App.Configuration.SnapshotTimeofDay)
                        mConsecutiveFailedAttempts = 0
                    Else
                        mConsecutiveFailedAttempts += 1
                        ' Failures 1 to 3 retry after 10 seconds; on the fourth in a row the
                        ' worker gives up until the next daily time and starts counting again.
                        If mConsecutiveFailedAttempts > 3 Then
                            mNextCopyHostTableTime = GetNextDailyDSTime(App.Configuration.SnapshotTimeofDay)
                            App.Logger.IfLog(LogLevel.Error).Add("Consecutive DataSnapshotManager failed attempts=[" _
                                                                 & mConsecutiveFailedAttempts & "].  Window for next data snapshot copy set to [" _
                                                                 & mNextCopyHostTableTime.ToString & "].").Write()
                            mConsecutiveFailedAttempts = 0
                        Else
                            mNextCopyHostTableTime = DateTime.UtcNow.AddSeconds(10)
                        End If
                    End If

                    App.Logger.IfLog(LogLevel.Normal) _
                        .Add("Next data snapshot copy set for approximately [" _
                                & mNextCopyHostTableTime.ToString & "].").Write()
                End If
            Catch ex As Exception
                ' Errors are logged and the loop continues with the next poll, so one bad pass
                ' does not stop the worker.
                App.Logger.WriteEx(ex)
            End Try
        Loop While Not bEndThreadLoop

        App.Logger.IfLog(LogLevel.Normal).Add("DatSnapshotManager worker thread ended."
                                              ).Write()
    End Sub

    ''' <summary>
    ''' Example: with an offset of 03:00, at 01:00 UTC it returns today at 03:00, but at 02:59 UTC
    ''' today's slot is under two minutes away (and at 04:00 it is already past), so it returns
    ''' tomorrow at 03:00.
    ''' </summary>
    Private Function GetNextDailyDSTime(ByVal tsDataSnapshotTimeOffset As TimeSpan) As DateTime
        Dim dtNextDS As DateTime

        ' Check to make sure the snapshot time offset isn't outside of the allowed range...
        CheckClampTimeSpan(tsDataSnapshotTimeOffset)

        dtNextDS = DateTime.UtcNow.Date
        dtNextDS = dtNextDS.Add(tsDataSnapshotTimeOffset)
        ' Check to see if we need to push the Next Snapshot to the following day...
        If (dtNextDS - DateTime.UtcNow()).TotalMinutes < 2 Then
            dtNextDS = dtNextDS.AddDays(1)
        End If

        Return dtNextDS

    End Function

    ''' <summary>
    ''' ByRef so the clamped value is written back to the caller's variable.
    ''' </summary>
    Private Shared Sub CheckClampTimeSpan(ByRef ts As TimeSpan)
        ' Check to make sure the time span isn't outside the allowed range...
        If ts < MinCopyInterval Then
            ts = MinCopyInterval
        ElseIf ts > MaxCopyInterval Then
            ts = MaxCopyInterval
        End If
    End Sub

    ''' <summary>
    ''' Copies every listed table with SqlHelper.CopyDataFromSqlToSql and returns True only if none
    ''' failed, which includes an empty list; if either connection cannot be opened it returns False
    ''' before copying anything.
    ''' </summary>
    Public Function GetTableSnapshots() As Boolean
        Dim iTablesFail As Integer = 0

        Try
            ' Set before taking the lock, so it reads True while this call waits for a running
            ' copy or a setter to release the lock.
            mCopyingTables = True

            SyncLock mLockObject
                Using srcConn As SqlConnection = New SqlConnection(mSrcSqlConnStr)
                    Try
                        SqlHelper.OpenConnection(srcConn)
                    Catch ex As Exception
                        App.Logger.IfLog(LogLevel.Error).Add("Exception copying data: [" _
                                & ex.ToString() & "].").Write()
                        Return False
                    End Try
                    Using dstConn As SqlConnection = New SqlConnection(mDstSqlConnStr)
                        Try
                            SqlHelper.OpenConnection(dstConn)
                        Catch ex As Exception
                            App.Logger.IfLog(LogLevel.Error).Add("Exception copying data: [" _
                                    & ex.ToString() & "].").Write()
                            Return False
                        End Try
                        Dim dtTableStart As DateTime = DateTime.UtcNow()
                        ' A failed table is counted and logged but does not stop the remaining
                        ' tables.
                        For Each TableName In mTableNames
                            Dim dtStart As DateTime = DateTime.UtcNow
                            Dim bResult = SqlHelper.CopyDataFromSqlToSql(srcConn, dstConn, TableName)
                            App.Logger.IfLog(LogLevel.Normal).Add("Copy table for [" _
                                               & TableName & "] returned [" & If(bResult, "Success", "Fail") _
                                               & "] copy duration=[" & (DateTime.UtcNow - dtStart).ToString() & "].").Write()
                            If Not bResult Then
                                iTablesFail += 1
                                App.Logger.IfLog(LogLevel.Normal).Add("iTablesFail set to [" _
                                                 & iTablesFail _
                                                 & "] (Copy for Table [" _
                                                 & TableName & "] failed).").Write()
                            End If
                        Next   ' Each TableName
                        Dim dtTotalDataCopy As TimeSpan = DateTime.UtcNow() - dtTableStart
                        App.Logger.IfLog(LogLevel.Normal).Add("Host Table copy loop complete in duration=[" _
                                                                & dtTotalDataCopy.ToString() & "].").Write()
                    End Using   ' With dstConn
                End Using   ' With srcConn
            End SyncLock

            Return (iTablesFail = 0)
        Catch ex As Exception
            App.Logger.IfLog(LogLevel.Error).Add("Exception copying data: [" & ex.ToString() & "].").Write()
            Return False
        Finally
            ' Runs on every exit path, including the early Returns inside the Using and SyncLock
            ' blocks, so the flag never stays set.
            mCopyingTables = False
        End Try
    End Function

    ''' <summary>
    ''' Same flow as GetTableSnapshots, but copies each table with SqlHelper.BulkCopyTable, and both
    ''' connections are created before either is opened; ThreadMain uses this method for its
    ''' scheduled and forced copies.
    ''' </summary>
    Public Function BulkCopySnapshotTables() As Boolean
        Dim iTablesFail As Integer = 0

        Try
            mCopyingTables = True
            SyncLock mLockObject
                Using srcConn As SqlConnection = New SqlConnection(mSrcSqlConnStr)
                    Using dstConn As SqlConnection = New SqlConnection(mDstSqlConnStr)
                        Try
                            SqlHelper.OpenConnection(srcConn)
                        Catch ex As Exception
                            App.Logger.IfLog(LogLevel.Error).Add("Exception copying data: [" _
                                & ex.ToString() & "].").Write()
                            Return False
                        End Try

                        Try
                            SqlHelper.OpenConnection(dstConn)
                        Catch ex As Exception
                            App.Logger.IfLog(LogLevel.Error).Add("Exception copying data: [" _
                                & ex.ToString() & "].").Write()
                            Return False
                        End Try

                        Dim dtTableStart As DateTime = DateTime.UtcNow()
                        For Each TableName In mTableNames
                            Dim dtStart As DateTime = DateTime.UtcNow
                            ' Batch size and timeout are read from configuration for each table,
                            ' so a change made between tables applies to the next table.
                            Dim bResult = SqlHelper.BulkCopyTable(srcConn, dstConn, TableName, App.Configuration.BulkCopyBatchSize, App.Configuration.BulkCopyTimeout)
                            App.Logger.IfLog(LogLevel.Normal).Add("Copy table for [" _
                                               & TableName & "] returned [" & If(bResult, "Success", "Fail") _
                                               & "] copy duration=[" & (DateTime.UtcNow - dtStart).ToString() & "].").Write()
                            If Not bResult Then
                                iTablesFail += 1
                                App.Logger.IfLog(LogLevel.Normal).Add("iTablesFail set to [" _
                                                 & iTablesFail _
                                                 & "] (Copy for Table [" _
                                                 & TableName & "] failed).").Write()
                            End If
                        Next   ' Each TableName

                        Dim dtTotalDataCopy As TimeSpan = DateTime.UtcNow() - dtTableStart
                        App.Logger.IfLog(LogLevel.Normal).Add("Host Table copy loop complete in duration=[" _
                                                                & dtTotalDataCopy.ToString() & "].").Write()

                    End Using   ' With dstConn
                End Using   ' With srcConn
            End SyncLock

            ' Example: with five tables where one fails, iTablesFail is 1 and this returns False,
            ' so ThreadMain retries all five tables after 10 seconds.
            Return (iTablesFail = 0)
        Catch ex As Exception
            App.Logger.IfLog(LogLevel.Error).Add("Exception copying data: [" & ex.ToString() & "].").Write()
            Return False
        Finally
            mCopyingTables = False
        End Try
    End Function


End Class

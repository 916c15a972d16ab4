''' <summary>
''' Runs a background thread that copies unposted tag observations from the main database into the
''' RFID export database. On each pass it first checks the export connection. While the connection
''' is down, LogEvery tests it again only after more than 24 hours. Otherwise up to 100 unposted
''' observations are fetched, converted to export records and inserted, and each successful insert
''' stamps the source row's post date. A failed insert disposes the export connection and ends the
''' batch, so the remaining rows stay unposted. Between passes the thread waits 1 s if the batch had
''' rows and 10 s if it had none, waking early on SetNewObservationsAvailable or a stop request.
''' </summary>
Public Class RFIDExportDBManager
    Inherits RenleTro.Threading.ThreadManager

    ''' <summary>
    ''' Manual-reset event: it stays set after SetNewObservationsAvailable until a pass finds no
    ''' unposted rows, so a signal that arrives during a batch is not lost.
    ''' </summary>
    Private mNewObservationsAvailable As New Threading.ManualResetEvent(False)
    ''' <summary>
    ''' Export-side connection, created in InitManager and disposed in ShutdownManager and also
    ''' after a failed insert.
    ''' </summary>
    Protected mExportDbManager As DBManager2
    ''' <summary>
    ''' Current batch, replaced on every pass; it is Nothing when the fetch threw.
    ''' </summary>
    Protected mUnpostedTagObservations As List(Of RenleTro.CabineTRACK.AWC.TagObservation)

    Public Overrides ReadOnly Property Name As String
        Get
            Return "RFIDExport DB Manager"
        End Get
    End Property
    ''' <summary>
    ''' Called by producers to wake the worker loop from its timed wait before the timeout elapses.
    ''' </summary>
    Public Sub SetNewObservationsAvailable()
        mNewObservationsAvailable.Set()
    End Sub

    Protected Overrides Sub ThreadMain()
        ' Index 0 is the new-data event and index 1 the stop signal; WaitAny returns on whichever
        ' is set first or when the timeout passes.
        Dim WaitHandles(0 To 1) As Threading.WaitHandle
        WaitHandles(0) = mNewObservationsAvailable
        WaitHandles(1) = CType(Me, RenleTro.Threading.IThreadManager).StopThreadSignaled
        Dim StopLoop As Boolean = False
        Dim WaitMs As Integer = 500
        ' Static locals keep their values across calls; MinValue makes LogEvery test the
        ' connection on the first pass, because the gap from MinValue exceeds 24 hours.
        Static LastConnectAttempt As DateTime = DateTime.MinValue
        Static WasConnected As Boolean = False
        LogMethod()
        Do
            ' A zero-timeout poll, so a stop request ends the loop before any database work.
            If CType(Me, RenleTro.Threading.IThreadManager).StopThreadSignaled.WaitOne(0, False) Then
                StopLoop = True
            Else
                If mExportDbManager.DBExists = False Then
                    LogEvery("RFIDExport DB Manager Connection Status", mExportDbManager, GetConnectionString(), WasConnected, LastConnectAttempt)
                Else
                    Retrieve100UnpostedTagObservations()
                    ' Resetting only on an empty batch keeps the event set after a full batch of
                    ' 100, which may leave more rows behind.
                    If Me.mUnpostedTagObservations Is Nothing OrElse Me.mUnpostedTagObservations.Count = 0 Then mNewObservationsAvailable.Reset()
                    If Me.mUnpostedTagObservations IsNot Nothing Then
                        For Each TagObs In mUnpostedTagObservations
                            ' An empty entry has no record to post, so it is passed over.
                            If TagObs Is Nothing Then
                                Continue For
                            End If
                            Dim RFIDExpRec = Me.TryConvertTagObservationToRFIDExportRecord(TagObs)
                            If Me.LogRFIDExportRecord(RFIDExpRec) = True Then
                                ' The source row is marked posted only after the export insert
                                ' succeeded, so a failed insert leaves it to be fetched again.
                                DBManager.UpdateTagObservationPostDate(TagObs.RecordId)
                            Else
                                'Posting failed. Database connection was lost.
                                mExportDbManager.Dispose()
                                WaitMs = 100
                                ' Leaves the rest of the batch unstamped; the list is non-empty,
                                ' so the wait below becomes 1000 ms rather than 100.
                                Exit For
                            End If
                        Next
                    End If
                    If Me.mUnpostedTagObservations Is Nothing OrElse Me.mUnpostedTagObservations.Count = 0 Then
                        'No more active observations to process. Increase wait time.
                        WaitMs = 10000
                    Else
                        'Observations to process. Decrease wait time.
                        WaitMs = 1000
                    End If
                End If
                ' Returns early when new observations are signalled or a stop is requested.
                Threading.WaitHandle.WaitAny(WaitHandles, WaitMs)
            End If
        Loop While StopLoop = False
        LogMethod()
    End Sub

    Public Shared Function CreateInstance() As RFIDExportDBManager
        Return New RFIDExportDBManager()
    End Function

    ''' <summary>
    ''' InitManager must run before StartThread, so mExportDbManager exists when ThreadMain first
    ''' reads it.
    ''' </summary>
    Public Sub Initialize()
        InitManager()
        StartThread()
    End Sub

    Public Sub Terminate()
        ' Waits without limit for the loop to exit before ShutdownManager disposes the connection
        ' the loop uses.
        StopThread(Threading.Timeout.Infinite)
        ShutdownManager()
    End Sub

    Private Function GetConnectionString() As String
        Return ConfigHelper.GetRFIDExportConnectionString()
    End Function

    Protected Sub InitManager()
        Me.mExportDbManager = DBManager2.GetInstance()
        ToLog(RenleTro.Logger.LogLevel.Trace, "RFIDExport results buffer replay manager thread started.")
    End Sub

    Protected Sub ShutdownManager()
        ToLog(RenleTro.Logger.LogLevel.Trace, "RFIDExport results buffer replay manager thread exited.")
        Me.mExportDbManager.Dispose()
        Me.mExportDbManager = Nothing
    End Sub

    Protected Sub Retrieve100UnpostedTagObservations()
        Try
            ' Cleared first, so a throwing fetch leaves Nothing, which ThreadMain treats as an
            ' empty batch.
            Me.mUnpostedTagObservations = Nothing
            DBManager.GetUnpostedTagObservations(100, Me.mUnpostedTagObservations)
        Catch ex As Exception
            ToLog(RenleTro.Logger.LogLevel.Error, "ServiceManager|Retrieve100UnpostedTagObservations|Unhandled exception: {0}", ex)
        End Try
    End Sub

    Protected Function RetrieveNextUnpostedTagObservation() As RenleTro.CabineTRACK.AWC.TagObservation
        Try
            Dim Observation As RenleTro.CabineTRACK.AWC.TagObservation = Nothing
            DBManager.GetNextUnpostedTagObservation(Observation)
            Return Observation
        Catch ex As Exception
            ToLog(RenleTro.Logger.LogLevel.Error, "ServiceManager|RetrieveNextUnpostedTagObservation|Unhandled exception: {0}", ex)
            Return Nothing
        End Try
    End Function

    Protected Function TryConvertTagObservationToRFIDExportRecord(ByVal TagObs As RenleTro.CabineTRACK.AWC.TagObservation) As RFIDExportRecord
        If TagObs Is Nothing Then Return Nothing
        Try
            Dim RFIDExpRec As RFIDExportRecord
            With TagObs
                RFIDExpRec = New RFIDExportRecord(.Timestamp, .Tag)
                RFIDExpRec.ReadLocation = GetReadLocation(TagObs)
                RFIDExpRec.RecordType = RenleTro.CabineTRACK.AWC.TagObservation.GetAWCRecordTypeForLegacyRecordType(TagObs)
                RFIDExpRec.GroupId = .GroupId
                RFIDExpRec.LocationCode = .LocationCode
                RFIDExpRec.DefectCode = .DefectCode
                RFIDExpRec.Flag1 = .ProviderBasedScrap
                RFIDExpRec.UserId = .UserId
                RFIDExpRec.Code3 = .Code3
                RFIDExpRec.Code4 = .Code4
                ' Detail stays unset when SubCodes is Nothing or empty; otherwise each legacy flag
                ' is mapped to its AWC equivalent.
                If .SubCodes IsNot Nothing Then
                    If .SubCodes.Count > 0 Then
                        RFIDExpRec.Detail = New RFIDExportSubCodePack
                        For Each SCF In .SubCodes
                            RFIDExpRec.Detail.Add(New RFIDExportDetail(RenleTro.CabineTRACK.AWC.TagObservation.GetAWCSubCodeFlagForLegacySubCodeFlag(SCF)))
                        Next
                    End If
                End If
                Return RFIDExpRec
            End With
        Catch ex As Exception
            ' A conversion failure yields Nothing; LogRFIDExportRecord turns that into False,
            ' which makes ThreadMain dispose the connection and end the batch.
            ToLog(RenleTro.Logger.LogLevel.Error, "ServiceManager|TryConvertTagObservationToRFIDExportRecord|Unhandled exception: {0}", ex)
            Return Nothing
        End Try
    End Function
    Private Function GetReadLocation(ByVal TagObs As RenleTro.CabineTRACK.AWC.TagObservation) As String
        ' Station name plus a dash, cut to at most 500 characters.
        Dim Prefix As String = Mid(TagObs.StationName & "-", 1, 500)
        Dim ReadLocation As String
        ' Only the last digit of the reader ID is kept; for example, StationName "DOCK", ReaderId
        ' 23 and Antenna 4 give "DOCK-34", and Antenna 12 gives "DOCK-3-".
        ReadLocation = Prefix & (TagObs.ReaderId Mod 10).ToString()
        If TagObs.Antenna >= 10 Then
            ReadLocation &= "-"
        Else
            ReadLocation &= TagObs.Antenna.ToString()
        End If
        Return ReadLocation
    End Function
    ''' <summary>
    ''' Writes an entry to the database for a given RFIDExportRecord. If writing to the database fails, a status of false is returned.
    ''' </summary>
    Protected Function LogRFIDExportRecord(ByVal RFIDExpRec As RFIDExportRecord) As Boolean
        ' A Nothing record, such as one from a failed conversion, counts as a failed post.
        If RFIDExpRec Is Nothing Then Return False
        Try
            Return Me.mExportDbManager.InsertRFIDExportRecord(RFIDExpRec)
        Catch ex As Exception
            ToLog(RenleTro.Logger.LogLevel.Error, "ServiceManager|LogRFIDExportRecord|Unhandled exception: {0}", ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Tests the connection only when more than 24 hours have passed since WasTried, then updates
    ''' both ByRef trackers. Status messages are logged only if the connection had been up before,
    ''' and a live connection simply sets WasConnected.
    ''' </summary>
    Private Function LogEvery(ByVal Subject As String, ByVal SqlMgr As RenleTro.Data.SqlConnectionManager, ByVal ConnectionString As String, ByRef WasConnected As Boolean, ByRef WasTried As DateTime) As Boolean
        If SqlMgr.DBExists = False Then
            If WasConnected = True Then
                ToLog(RenleTro.Logger.LogLevel.Debug, "{0} is connecting.", Subject)
            End If
            Dim now As DateTime = Date.Now
            Dim diff As TimeSpan = now - WasTried
            If diff.TotalHours > 24 Then
                SqlMgr.TestConnection(ConnectionString, 2000)
                Dim IsConnected As Boolean = SqlMgr.DBExists
                If WasConnected = True Then
                    If IsConnected Then
                        ToLog(RenleTro.Logger.LogLevel.Debug, "{0} is connected.", Subject)
                    Else
                        ToLog(RenleTro.Logger.LogLevel.Debug, "{0} is currently not connected.", Subject)
                    End If
                End If
                WasConnected = IsConnected
                WasTried = Date.Now
            End If
        Else
            WasConnected = True
        End If
        Return False
    End Function
End Class

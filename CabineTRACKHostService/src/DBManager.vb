' Wraps the host service's SQL Server access in shared methods that each open their own connection
' from the default connection string, run a stored procedure and return a Boolean, count or list.
' Failures are logged as alerts and come back as a False, zero or empty result instead of an
' exception. Every open goes through TryOpenConnection, which feeds one shared connected flag, so
' a listener on SqlConnectionStateChange learns of outages and recoveries no matter which method
' hit them. Tag observations are written by InsertTagObservation, read back in batches by
' GetUnpostedTagObservations, and marked as sent by UpdateTagObservationPostDate using the
' RecordId read back.
Imports System.Data.SqlClient
Imports RenleTro
Imports RenleTro.CabineTRACK.AWC

Public Class DBManager

  ''' <summary>
  ''' Handlers receive the new connection state and, on a failed open, the exception message from
  ''' TryOpenConnection.
  ''' </summary>
  Public Delegate Sub SqlConnectionStateChangeDelegate(ByVal IsOpen As Boolean, ByVal ErrMsg As String)

  ''' <summary>
  ''' Shared, so one subscription hears state changes caused by any DBManager call.
  ''' </summary>
  Public Shared Event SqlConnectionStateChange As SqlConnectionStateChangeDelegate

  ''' <summary>
  ''' Last connection state reported through the event; it starts False, so the first successful
  ''' open after start-up raises the event with True.
  ''' </summary>
  Shared SqlIsConnected As Boolean = False

  ''' <summary>
  ''' ErrMsg is only written when Open throws; on success the caller's value passes through to the
  ''' event unchanged.
  ''' </summary>
  Friend Shared Function TryOpenConnection(ByVal oConn As SqlConnection, Optional ByRef ErrMsg As String = "") As Boolean

    Dim AllIsWellWithSqlServer As Boolean = False
    Try
      ' Any exception here, including a bad connection string, is caught below, so callers only
      ' ever see True or False.
      oConn.Open()
      AllIsWellWithSqlServer = (oConn.State = ConnectionState.Open)
    Catch ex As Exception
      AllIsWellWithSqlServer = False
      ErrMsg = ex.Message
      Logger.Log(Logger.LogLevel.Alert, "CheckForSqlConnection: Error - {0}", ex.Message)
    End Try
    ' Called on every attempt, success or failure, so the shared flag tracks the most recent open
    ' anywhere in the class.
    SetSqlConnectionState(AllIsWellWithSqlServer, ErrMsg)

    Return AllIsWellWithSqlServer

  End Function

  ''' <summary>
  ''' Raises only on a transition: two failures in a row raise one event, and a later success raises
  ''' one more.
  ''' </summary>
  Private Shared Sub SetSqlConnectionState(ByVal IsOpen As Boolean, ByVal ErrMsg As String)
    If SqlIsConnected <> IsOpen Then
      ' The event fires before the flag is updated, so a handler that calls back into this class
      ' still sees the old state.
      RaiseEvent SqlConnectionStateChange(IsOpen, ErrMsg)
      SqlIsConnected = IsOpen
    End If
  End Sub

  ''' <summary>
  ''' Returns an empty list when the connection fails, and whatever rows were already added if
  ''' reading fails partway.
  ''' </summary>
  Public Shared Function GetStationList() As List(Of CabineTRACKHostLibrary.StationConfig)

    Dim ret As New List(Of CabineTRACKHostLibrary.StationConfig)

    Try
      ' Each station field is trimmed before it is stored, so padded database values compare
      ' cleanly by name elsewhere.
      Using oConn As New SqlConnection(ConfigHelper.GetDefaultConnectionString())
        Dim ErrMsg As String = ""
        If TryOpenConnection(oConn, ErrMsg) Then
          ' CommandType is left as Text, so SQL Server runs the procedure name as the first
          ' statement of a batch.
          Using oCmd As SqlCommand = New SqlCommand("spGetStationList", oConn)
            Using oDr As SqlDataReader = oCmd.ExecuteReader()
              While oDr.Read()
                Dim s As New CabineTRACKHostLibrary.StationConfig With {
                                  .Name = StringG.Trim(GetSqlString(oDr, "StationName")),
                                  .Description = StringG.Trim(GetSqlString(oDr, "Description"))}
                s.AlarmNotificationsActive = GetSqlBoolean(oDr, "AlarmNotificationsActive")
                s.DoNotMonitorAfterHours = GetSqlBoolean(oDr, "DoNotMonitorAfterHours")
                s.GroupName = StringG.Trim(GetSqlString(oDr, "GroupName"))
                ' The station is known by its address; the alias and id go with it to the console.
                s.ClientAcct = StringG.Trim(GetSqlString(oDr, "IPAddress"))
                s.StationAlias = StringG.Trim(GetSqlString(oDr, "StationAlias"))
                ' CUInt throws OverflowException on a negative id; the outer Catch logs it and the
                ' rows read so far are returned.
                s.StationId = CUInt(GetSqlInt32(oDr, "StationID"))

                s.TagActivityMin = GetSqlInt32(oDr, "TagActivityMin")
                s.TagActivityMax = GetSqlInt32(oDr, "TagActivityMax")
                s.TagActivityTimePeriod = GetSqlInt32(oDr, "TagActivityTimePeriod")

                ret.Add(s)
              End While
            End Using
          End Using
        End If
      End Using
    Catch ex As Exception
      Logger.Log(Logger.LogLevel.Alert, "DBManager.GetStationList: {0}", ex)
    End Try

    Return ret


  End Function

  ''' <summary>
  ''' True only when the procedure reports exactly one affected row; a connection failure or
  ''' exception gives False.
  ''' </summary>
  Public Shared Function LogEvent(ByVal Timestamp As Date, ByVal Level As String, ByVal Message As String) As Boolean

    Dim bLogEvent As Boolean = False

    Try
      Using oConn As New SqlConnection(ConfigHelper.GetDefaultConnectionString())
        Dim ErrMsg As String = ""
        If TryOpenConnection(oConn, ErrMsg) Then
          Using oCmd As SqlCommand = New SqlCommand("spLogEvent", oConn)
            oCmd.CommandType = CommandType.StoredProcedure
            oCmd.Parameters.Add(GetSqlParameter(oCmd, "Timestamp", Timestamp, False))
            oCmd.Parameters.Add(GetSqlParameter(oCmd, "Level", Level, False))
            oCmd.Parameters.Add(GetSqlParameter(oCmd, "Message", Message, False))
            ' A procedure with SET NOCOUNT ON returns -1 here, which also counts as failure.
            bLogEvent = (oCmd.ExecuteNonQuery() = 1)
          End Using
        End If
      End Using
    Catch ex As Exception
      Logger.Log(Logger.LogLevel.Alert, "DBManager.LogEvent: {0}", ex)
    End Try

    Return bLogEvent

  End Function

  ''' <summary>
  ''' Checks the tag's military RFID, 96-bit RFID, tag id and both QR codes in one procedure call;
  ''' any positive count means a duplicate.
  ''' </summary>
  Public Shared Function IsTagDuplicate(ByVal AWCTag As IAWCTag) As Boolean

    Dim TagCount As Integer = 0
    Try
      Using oConn As New SqlConnection(ConfigHelper.GetDefaultConnectionString())

        Using oCmd As SqlCommand = New SqlCommand("spCheckForDuplicateTagID", oConn)
          oCmd.CommandType = CommandType.StoredProcedure
          oCmd.Parameters.Add(GetSqlParameter(oCmd, "MilitaryRFID", AWCTag.MilitaryRFID))
          oCmd.Parameters.Add(GetSqlParameter(oCmd, "RFID96", AWCTag.RFID96))
          oCmd.Parameters.Add(GetSqlParameter(oCmd, "TagIDNumber", AWCTag.TagId))
          oCmd.Parameters.Add(GetSqlParameter(oCmd, "FullQRCode", AWCTag.FullQRCode, False))
          oCmd.Parameters.Add(GetSqlParameter(oCmd, "ShortQRCode", AWCTag.ShortQRCode, False))
          ' The result of the open is not checked here: if it fails, ExecuteScalar throws, the
          ' Catch logs it, and TagCount stays 0, so the tag is reported as not a duplicate.
          TryOpenConnection(oConn)
          TagCount = GetSqlInt32(oCmd.ExecuteScalar())
        End Using

      End Using
    Catch ex As Exception
      Logger.Log(Logger.LogLevel.Alert, "DBManager.IsTagDuplicate: {0}", ex)
    End Try

    ' Any error leaves TagCount at 0, so errors read as "not a duplicate".
    Return TagCount > 0

  End Function

  ''' <summary>
  ''' Same rule as the tag overload, keyed only by the unique id; a failed open or an exception
  ''' gives False.
  ''' </summary>
  Public Shared Function IsTagDuplicate(ByVal AWCTagUniqueId As ULong) As Boolean

    Dim TagCount As Integer = 0
    Try
      Using oConn As New SqlConnection(ConfigHelper.GetDefaultConnectionString())
        Dim ErrMsg As String = ""
        If TryOpenConnection(oConn, ErrMsg) Then
          Using oCmd As SqlCommand = New SqlCommand("spCheckForDuplicateTagUniqueID", oConn)
            oCmd.CommandType = CommandType.StoredProcedure
            oCmd.Parameters.Add(GetSqlParameter(oCmd, "TagUniqueID", AWCTagUniqueId))
            TagCount = GetSqlInt32(oCmd.ExecuteScalar())
          End Using
        End If
      End Using
    Catch ex As Exception
      Logger.Log(Logger.LogLevel.Alert, "DBManager.IsTagDuplicate: {0}", ex)
    End Try

    Return TagCount > 0

  End Function

  ''' <summary>
  ''' Writes one observation plus its sub-codes; success means the affected-row count matches one
  ''' row for the observation and one per sub-code.
  ''' </summary>
  Public Shared Function InsertTagObservation(ByVal TagObs As TagObservation) As Boolean

    Dim bRet As Boolean = False
    Dim SproutNonSprout As String = ""
    ' For example, two sub-codes raise this to 3, and the procedure must report exactly 3 affected
    ' rows.
    Dim ExpectedRowCount As Integer = 1
    Try
      Using oConn As New SqlConnection(ConfigHelper.GetDefaultConnectionString())
        Dim ErrMsg As String = ""
        If TryOpenConnection(oConn, ErrMsg) Then
          Using oCmd As SqlCommand = New SqlCommand("spInsertTagObservation", oConn)
            oCmd.CommandType = CommandType.StoredProcedure
            oCmd.Parameters.Add(GetSqlParameter(oCmd, "Timestamp", TagObs.Timestamp, False))
            oCmd.Parameters.Add(GetSqlParameter(oCmd, "TagId", TagObs.TagId, False))
            ' When no unique id is present, all three unique-id parameters are sent as DBNull so
            ' the procedure always receives the same parameter set.
            If TagObs.TagUniqueId IsNot Nothing Then
              oCmd.Parameters.Add(GetSqlParameter(oCmd, "TagUniqueIdStart", CUShort(TagObs.TagUniqueId.Start)))
              oCmd.Parameters.Add(GetSqlParameter(oCmd, "TagUniqueIdLen", CUShort(TagObs.TagUniqueId.Len)))
              oCmd.Parameters.Add(GetSqlParameter(oCmd, "TagUniqueId", TagObs.TagUniqueId.Digits, False))
            Else
              oCmd.Parameters.Add(GetSqlParameter(oCmd, "TagUniqueIdStart", DBNull.Value))
              oCmd.Parameters.Add(GetSqlParameter(oCmd, "TagUniqueIdLen", DBNull.Value))
              oCmd.Parameters.Add(GetSqlParameter(oCmd, "TagUniqueId", DBNull.Value))
            End If
            oCmd.Parameters.Add(GetSqlParameter(oCmd, "StationName", TagObs.StationName, False))
            oCmd.Parameters.Add(GetSqlParameter(oCmd, "ReaderId", TagObs.ReaderId, False))
            oCmd.Parameters.Add(GetSqlParameter(oCmd, "Antenna", TagObs.Antenna, False))
            oCmd.Parameters.Add(GetSqlParameter(oCmd, "SubscriptionID", TagObs.SubscriptionID))
            oCmd.Parameters.Add(GetSqlParameter(oCmd, "Location", TagObs.Location, False))
            oCmd.Parameters.Add(GetSqlParameter(oCmd, "UserId", TagObs.UserId, False))
            oCmd.Parameters.Add(GetSqlParameter(oCmd, "LocationCode", TagObs.LocationCode, False))
            oCmd.Parameters.Add(GetSqlParameter(oCmd, "DefectCode", TagObs.DefectCode, False))
            oCmd.Parameters.Add(GetSqlParameter(oCmd, "Comment", TagObs.Comment, False))
            oCmd.Parameters.Add(GetSqlParameter(oCmd, "ProviderBasedScrap", TagObs.ProviderBasedScrap))
            oCmd.Parameters.Add(GetSqlParameter(oCmd, "GroupId", TagObs.GroupId, False))
            oCmd.Parameters.Add(GetSqlParameter(oCmd, "Code3", TagObs.Code3, False))
            oCmd.Parameters.Add(GetSqlParameter(oCmd, "Code4", TagObs.Code4, False))

            ' SubCodes is always sent as DBNull; the sub-codes travel as text in SproutNonSprout
            ' instead.
            oCmd.Parameters.Add(GetSqlParameter(oCmd, "SubCodes", DBNull.Value))
            SproutNonSprout = "SopID "
            If TagObs.SubCodes IsNot Nothing Then
              If TagObs.SubCodes.Count > 0 Then
                ' An empty SubCodes list leaves the text as "SopID " and the expected count at 1.
                ExpectedRowCount += TagObs.SubCodes.Count
                SproutNonSprout &= "[from CTv4_2]"
                For Each CodeFlag As TagObservation.AWCCodeFlag In TagObs.SubCodes
                  SproutNonSprout &= String.Format("(Code1 {0}, Code2 {1}, Flag1 {2})", CodeFlag.Code1, CodeFlag.Code2, CodeFlag.Flag1) & ";"
                Next
                ' Drops the trailing ";": one sub-code with Code1 A, Code2 B and Flag1 True gives
                ' "SopID [from CTv4_2](Code1 A, Code2 B, Flag1 True)".
                SproutNonSprout = SproutNonSprout.Substring(0, SproutNonSprout.Length - 1)
              End If
            End If
            oCmd.Parameters.Add(GetSqlParameter(oCmd, "SproutNonSprout", SproutNonSprout))
            ' Any other count, including -1 under NOCOUNT, yields False even though rows may have
            ' been written.
            bRet = oCmd.ExecuteNonQuery() = ExpectedRowCount

          End Using
        End If
      End Using
    Catch ex As Exception
      Logger.Log(Logger.LogLevel.Alert, "DBManager.InsertTagObservation Error:{0}", ex)
    End Try
    If Not bRet Then
      If SproutNonSprout Is Nothing Then
        SproutNonSprout = String.Format("DBManager.InsertTagObservation - failed to add TagObservation [{0}] to CabineTRACK SQL Server Database (CabineTRACK). {1}",
                      TagObs, vbCrLf)
      End If
    End If
    Return bRet

  End Function

  ''' <summary>
  ''' UnpostedList is always replaced with a new list, so on failure the caller gets an empty list,
  ''' never Nothing; True means at least one observation was read.
  ''' </summary>
  Public Shared Function GetUnpostedTagObservations(ByVal NumTransactions As Integer, ByRef UnpostedList As List(Of TagObservation)) As Boolean

    UnpostedList = New List(Of TagObservation)
    Dim bRet As Boolean = False

    ' Keyed by RecordId, so the batch comes back in ascending RecordId order whatever order the
    ' reader returns; a repeated RecordId makes Add throw and the whole call returns False.
    Dim tagList As SortedList(Of Long, TagObservation) = New SortedList(Of Long, TagObservation)
    Try
      Using oConn As New SqlConnection(ConfigHelper.GetDefaultConnectionString())
        Dim ErrMsg As String = ""
        If TryOpenConnection(oConn, ErrMsg) Then
          Using oCmd As SqlCommand = New SqlCommand("spGetUnpostedTagObservations", oConn)
            With oCmd.Parameters
              oCmd.CommandType = CommandType.StoredProcedure
              .Add(GetSqlParameter(oCmd, "NumTransactions", NumTransactions))
              Using oDr As SqlDataReader = oCmd.ExecuteReader()
                While oDr.Read()
                  Dim Obs As New TagObservation
                  For i As Integer = 0 To oDr.FieldCount - 1 Step 1
                    Dim FieldName As String = oDr.GetName(i)
                    ' Columns are matched by name, so extra columns are ignored and missing ones
                    ' leave the TagObservation defaults.
                    Select Case FieldName
                      Case "RecordId"
                        Obs.RecordId = GetSqlInt64(oDr, FieldName)
                      Case "Timestamp"
                        Obs.Timestamp = GetSqlDate(oDr, FieldName)
                      Case "ObsType"
                        Obs.ObsType = CType(GetSqlInt16(oDr, FieldName), TagObservation.ObservationType)
                      Case "TagId"
                        Obs.TagId = GetSqlString(oDr, FieldName)
                      Case "StationName"
                        Obs.StationName = GetSqlString(oDr, FieldName)
                      Case "ReaderId"
                        Obs.ReaderId = GetSqlInt16(oDr, FieldName)
                      Case "Antenna"
                        Obs.Antenna = GetSqlInt16(oDr, FieldName)
                      Case "Location"
                        Obs.Location = GetSqlString(oDr, FieldName)
                      Case "UserId"
                        Obs.UserId = GetSqlString(oDr, FieldName)
                      Case "LocationCode"
                        Obs.LocationCode = GetSqlString(oDr, FieldName)
                      Case "DefectCode"
                        Obs.DefectCode = GetSqlString(oDr, FieldName)
                      Case "Comment"
                        Obs.Comment = GetSqlString(oDr, FieldName)
                      Case "GroupId"
                        Obs.GroupId = GetSqlString(oDr, FieldName)
                      Case "ProviderBasedScrap"
                        Obs.ProviderBasedScrap = GetSqlBoolean(oDr, FieldName)
                      Case "Code3"
                        Obs.Code3 = GetSqlString(oDr, FieldName)
                      Case "Code4"
                        Obs.Code4 = GetSqlString(oDr, FieldName)
                    End Select
                  Next

                  ' The observation reader is disposed before the sub-code queries run on the same
                  ' connection, which a single connection needs unless multiple active result sets
                  ' are enabled.
                  tagList.Add(Obs.RecordId, Obs)
                End While
              End Using
            End With
          End Using
          If tagList IsNot Nothing Then
            If tagList.Count > 0 Then
              ' One extra procedure call per observation: a batch of 10 costs 11 round trips in
              ' all.
              For Each pair In tagList
                Using oCmd As SqlCommand = New SqlCommand("spGetTagObSubCodes", oConn)
                  With oCmd.Parameters
                    oCmd.CommandType = CommandType.StoredProcedure
                    .Add(GetSqlParameter(oCmd, "RecordId", pair.Key))
                    Using oDr As SqlDataReader = oCmd.ExecuteReader()
                      ' SubCodes stays Nothing for observations without sub-code rows, matching
                      ' the Nothing check in InsertTagObservation.
                      If oDr.HasRows Then
                        pair.Value.SubCodes = New TagObservation.AWCCodeFlagList

                        While oDr.Read()
                          Dim CodeFlag As New TagObservation.AWCCodeFlag
                          For i As Integer = 0 To oDr.FieldCount - 1 Step 1
                            Dim FieldName As String = oDr.GetName(i)
                            Select Case FieldName
                              Case "Code1"
                                CodeFlag.Code1 = GetSqlString(oDr, FieldName)
                              Case "Code2"
                                CodeFlag.Code2 = GetSqlString(oDr, FieldName)
                              Case "Flag1"
                                CodeFlag.Flag1 = GetSqlBoolean(oDr, FieldName)
                            End Select
                          Next
                          pair.Value.SubCodes.Add(CodeFlag)
                        End While
                      End If
                    End Using
                  End With
                End Using
              Next
            End If
          End If
        End If
      End Using

      ' Runs only if nothing above threw, so a partial batch is never handed back.
      UnpostedList.AddRange(tagList.Values)
      ' UnpostedList was assigned at entry and is never Nothing here, so only the count decides
      ' the result.
      bRet = (UnpostedList IsNot Nothing) And (UnpostedList.Count > 0)
    Catch ex As Exception
      Logger.Log(Logger.LogLevel.Alert, "DBManager.GetUnpostedTagObservations - Error: {0}", ex)
    End Try

    Return bRet

  End Function

  ''' <summary>
  ''' Asks for a batch of one and hands back its single entry; TagObs is Nothing whenever the result
  ''' is False.
  ''' </summary>
  Public Shared Function GetNextUnpostedTagObservation(ByRef TagObs As TagObservation) As Boolean

    Dim TagList As List(Of TagObservation) = Nothing
    TagObs = Nothing
    If GetUnpostedTagObservations(1, TagList) Then
      TagObs = TagList(0)
    End If

    Return TagObs IsNot Nothing

  End Function

  ''' <summary>
  ''' True only when exactly one row was stamped, so an unknown RecordId returns False.
  ''' </summary>
  Public Shared Function UpdateTagObservationPostDate(ByVal RecordId As Long) As Boolean

    Dim bRet As Boolean = False
    Try
      Using oConn As New SqlConnection(ConfigHelper.GetDefaultConnectionString())
        Dim ErrMsg As String = ""
        If TryOpenConnection(oConn, ErrMsg) Then
          Using oCmd As SqlCommand = New SqlCommand("spUpdateTagObsPostTime", oConn)
            oCmd.CommandType = CommandType.StoredProcedure
            ' The post time is taken in UTC on this host, not on the database server.
            oCmd.Parameters.Add(GetSqlParameter(oCmd, "PostedTime", Date.UtcNow))
            oCmd.Parameters.Add(GetSqlParameter(oCmd, "RecordId", RecordId))
            bRet = oCmd.ExecuteNonQuery() = 1
          End Using
        End If
      End Using
    Catch ex As Exception
      Logger.Log(Logger.LogLevel.Alert, "DBManager.UpdateTagObservationPostDate: {0}", ex)
    End Try

    Return bRet

  End Function

End Class

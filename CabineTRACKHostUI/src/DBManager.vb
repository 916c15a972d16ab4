' Provides a single shared data-access object for station configuration records, tag observation
' post dates and event logging, built on the SqlConnectionManager base class. The connection
' string is decrypted once at construction and reused by every query. Each public database method
' opens its own connection inside a Using block, runs one resource-held SQL statement, and reports
' success only when exactly one row is affected. Failures are caught and logged, and the caller
' gets False or an empty list instead of an exception. A second, file-based LogEvent overload
' appends text to dated files in a log folder under the settings directory.
Imports RenleTro.Data
Imports RenleTro.Logger
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices
Imports CabineTRACKHostLibrary

Namespace CabineTRACK_Host_UI
Public Class DBManager
    Inherits SqlConnectionManager

    ''' <summary>
    ''' Decrypted connection string, passed to GetConnection by every database method.
    ''' </summary>
    Private mDBConnStr As String
    ''' <summary>
    ''' Set at construction to whether the decrypted string is non-empty, and passed into two of the
    ''' station parameters.
    ''' </summary>
    Private mDBConfigured As Boolean
    Private ReadOnly mLogDir As String
    ''' <summary>
    ''' Built when the type initializes, so GetInstance hands every caller this same object; the
    ''' Protected constructor leaves only derived classes able to create others.
    ''' </summary>
    Private Shared _instance As New DBManager()
    Protected Sub New()
        ' Decryption runs once here, so a changed setting takes effect only when the type
        ' initializes again.
        mDBConnStr = Library.Security.Encryption.DecryptString(My.Settings.DBConnString)
        mDBConfigured = Not String.IsNullOrEmpty(mDBConnStr)
        mLogDir = System.IO.Path.Combine(Global.App.Holders.SettingsFileLocator.GetSettingsFolder(), My.Resources.UIStrings.LogDirectoryName)
    End Sub

    ''' <summary>
    ''' Use this instead of New; all callers then share one lock for the Synchronized methods.
    ''' </summary>
    Public Shared Function GetInstance() As DBManager
        Return _instance
    End Function

    ''' <summary>
    ''' Synchronized locks on the instance, so only one database call per DBManager runs at a time
    ''' across threads.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function GetStationList() As List(Of StationConfig)
        Dim lst As New List(Of StationConfig)
        Try
            ' The Using block disposes the connection even when Return leaves from inside it.
            Using conn = GetConnection(mDBConnStr)
                Dim cmd = GetCommand(My.Resources.UIStrings.Sql_StationSelAll, conn)
                OpenConnection(conn)
                Return GetStationListCmd(cmd)
            End Using
        Catch ex As Exception
            LogError(LogLevel.Err, My.Resources.UIStrings.LogMsg_Exc_StationsLoadFailed, ex)
        End Try
        ' Reached only after an exception, so a failed load looks to the caller like a table with
        ' no stations.
        Return lst
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function UpdateStation(StnConfig As StationConfig) As Boolean
        Try
            Using conn = GetConnection(mDBConnStr)
                Dim cmd = GetCommand(My.Resources.UIStrings.Sql_StationUpd, conn)
                cmd.Parameters.AddRange(GetStationParams(StnConfig))
                OpenConnection(conn)
                ' Exactly one affected row counts as success; zero rows, for example an unmatched
                ' station, gives False.
                Return cmd.ExecuteNonQuery() = 1
            End Using
        Catch ex As Exception
            LogError(LogLevel.Err, My.Resources.UIStrings.LogMsg_Exc_StationUpdateFailed, ex)
        End Try
        ' The Integer 0 converts implicitly to False for the Boolean return.
        Return 0
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Private Function InsertStation(ByVal StnConfig As StationConfig) As Boolean
        Try
            Using conn = GetConnection(mDBConnStr)
                Dim cmd = GetCommand(My.Resources.UIStrings.Sql_StationIns, conn)
                cmd.Parameters.AddRange(GetStationParams(StnConfig))
                OpenConnection(conn)
                Return cmd.ExecuteNonQuery() = 1
            End Using
        Catch ex As Exception
            LogError(LogLevel.Err, My.Resources.UIStrings.LogMsg_Exc_StationInsertFailed, ex)
        End Try
        Return 0
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function DeleteStation(ByVal Name As String) As Boolean
        Try
            Using conn = GetConnection(mDBConnStr)
                Dim cmd = GetCommand(My.Resources.UIStrings.Sql_StationDel, conn)
                AddParam(cmd, My.Resources.UIStrings.Sql_StationDel_ParamStationName, Name)
                OpenConnection(conn)
                Return cmd.ExecuteNonQuery() = 1
            End Using
        Catch ex As Exception
            LogError(LogLevel.Err, My.Resources.UIStrings.LogMsg_Exc_StationDeleteFailed, ex)
        End Try
        Return 0
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function LogEvent(ByVal Timestamp As DateTime, ByVal Level As String, ByVal Message As String) As Boolean
        Try
            Using conn = GetConnection(mDBConnStr)
                Dim cmd = GetCommand(My.Resources.UIStrings.Sql_LogEventIns, conn)
                AddParam(cmd, My.Resources.UIStrings.Sql_LogEventIns_ParamName_Timestamp, Timestamp)
                AddParam(cmd, My.Resources.UIStrings.Sql_LogEventIns_ParamName_Level, Level)
                AddParam(cmd, My.Resources.UIStrings.Sql_LogEventIns_ParamName_Message, Message)
                OpenConnection(conn)
                Return cmd.ExecuteNonQuery() = 1
            End Using
        Catch ex As Exception
            LogError(LogLevel.Err, My.Resources.UIStrings.LogMsg_Exc_LogEventFailed, ex)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Expects an open connection on cmd; the reader is disposed when the loop ends.
    ''' </summary>
    Private Function GetStationListCmd(ByVal cmd As SqlCommand) As List(Of StationConfig)
        Dim lst As New List(Of StationConfig)
        Using rdr = cmd.ExecuteReader
            ' One StationConfig is built per result row, in the order the query returns them.
            Do While rdr.Read()
                Dim newStn As New StationConfig
                With newStn
                    ' Each column goes through CheckNull with a fallback of the matching type:
                    ' empty string for text, UInt32.MinValue (0) for the ID, False for flags, 0 or
                    ' 0.0 for the activity numbers.
                    .Name = CheckNull(rdr.Item(My.Resources.UIStrings.Sql_StationSelAll_KeyCommonName), String.Empty)
                    .Description = CheckNull(rdr.Item(My.Resources.UIStrings.Sql_StationSelAll_KeyDescription), String.Empty)
                    .StationIpAddress = CheckNull(rdr.Item(My.Resources.UIStrings.Sql_StationSelAll_KeyIPAddress), String.Empty)
                    .StationStatus = CheckNull(rdr.Item(My.Resources.UIStrings.Sql_StationSelAll_KeyStationStatus), String.Empty)
                    .StationId = CheckNull(rdr.Item(My.Resources.UIStrings.Sql_StationSelAll_KeyStationID), UInt32.MinValue)
                    .StationAlias = CheckNull(rdr.Item(My.Resources.UIStrings.Sql_StationSelAll_KeyStationAlias), String.Empty)
                    .AlarmNotificationsActive = CheckNull(rdr.Item(My.Resources.UIStrings.Sql_StationSelAll_KeyAlarmNotifications), False)
                    .DoNotMonitorAfterHours = CheckNull(rdr.Item(My.Resources.UIStrings.Sql_StationSelAll_KeyDoNotMonitorAfterHours), False)
                    .GroupName = CheckNull(rdr.Item(My.Resources.UIStrings.Sql_StationSelAll_KeyGroupName), String.Empty)
                    .TagActivityMin = CheckNull(rdr.Item(My.Resources.UIStrings.Sql_StationSelAll_KeyTagActivityMin), 0)
                    .TagActivityMax = CheckNull(rdr.Item(My.Resources.UIStrings.Sql_StationSelAll_KeyTagActivityMax), 0)
                    .TagActivityTimePeriod = CheckNull(rdr.Item(My.Resources.UIStrings.Sql_StationSelAll_KeyTagActivityTimePrd), 0.0)
                End With
                lst.Add(newStn)
            Loop
        End Using
        Return lst
    End Function

    Private Function GetStationParams(ByVal StnConfig As StationConfig) As SqlParameter()
        ' Bound 11 means 12 slots, 0 through 11. Every slot must be filled below, or AddRange gets
        ' Nothing.
        Dim params(11) As SqlParameter
        params(0) = AddParam(My.Resources.UIStrings.ParamName_Station_Name, StnConfig.Name)
        params(1) = AddParam(My.Resources.UIStrings.ParamName_Station_Description, StnConfig.Description)
        params(2) = AddParam(My.Resources.UIStrings.ParamName_Station_Status, StnConfig.StationStatus)
        params(3) = AddParam(My.Resources.UIStrings.ParamName_Station_ID, StnConfig.StationId)
        params(4) = AddParam(My.Resources.UIStrings.ParamName_Station_Alias, StnConfig.StationAlias, , mDBConfigured)
        ' Boolean flags are sent as Integer, so True becomes -1 and False becomes 0 under CType.
        params(5) = AddParam(My.Resources.UIStrings.ParamName_Station_AlarmNotifications, CType(StnConfig.AlarmNotificationsActive, Integer))
        params(6) = AddParam(My.Resources.UIStrings.ParamName_Station_NoMonitorAfterHours, CType(StnConfig.DoNotMonitorAfterHours, Integer))
        params(7) = AddParam(My.Resources.UIStrings.ParamName_Station_GroupName, StnConfig.GroupName, , mDBConfigured)
        params(8) = AddParam(My.Resources.UIStrings.ParamName_Station_ActivityMin, StnConfig.TagActivityMin)
        params(9) = AddParam(My.Resources.UIStrings.ParamName_Station_ActivityMax, StnConfig.TagActivityMax)
        params(10) = AddParam(My.Resources.UIStrings.ParamName_Station_ActivityPeriod, StnConfig.TagActivityTimePeriod)
        params(11) = AddParam(My.Resources.UIStrings.ParamName_Station_IPAddress, StnConfig.StationIpAddress)
        Return params
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function AddStation(ByVal StnConfig As StationConfig, ByVal SeqNum As Integer) As Boolean
        ' InsertStation is also Synchronized; the monitor is re-entrant, so the same thread takes
        ' the lock again without blocking.
        If InsertStation(StnConfig) Then
            Return 1
        End If
        Return 0
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function UpdateTagObservationPostDate(ByVal RecordId As Long) As Boolean
        Try
            Using conn = GetConnection(mDBConnStr)
                Dim cmd = GetCommand(My.Resources.UIStrings.Sql_TagObsUpd_PostDate, conn)
                ' The post date is stamped with the current UTC time, not local time.
                AddParam(cmd, My.Resources.UIStrings.Sql_TagObsUpd_PostDate_ParamPostDate, DateTime.UtcNow)
                AddParam(cmd, My.Resources.UIStrings.Sql_TagObsUpd_PostDate_ParamRecId, RecordId)
                OpenConnection(conn)
                Return cmd.ExecuteNonQuery() = 1
            End Using
        Catch ex As Exception
            LogError(LogLevel.Err, My.Resources.UIStrings.LogMsg_Exc_TagObsPostDateUpdateFailed, ex)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Sets the flag to True whenever GetInstance returns an object, logging an Info message only
    ''' when that changes it from False.
    ''' </summary>
    Private Function GetDatabaseConfigured() As Boolean
        If CabineTRACK_Host_UI.DBManager.GetInstance() IsNot Nothing Then
            If mDBConfigured = False Then
                LogError(LogLevel.Info, My.Resources.UIStrings.LogMsg_Info_DBConfigChanged)
            End If
            mDBConfigured = True
        Else
            mDBConfigured = False
        End If
        Return mDBConfigured
    End Function

#Region "Log"
    ''' <summary>
    ''' Routes debug text to the file-based LogEvent overload, using the debug file base name.
    ''' </summary>
    Private Sub LogDebug(ByVal LogText As String)
        LogEvent(My.Resources.UIStrings.EventLogFile_Debug, LogText)
    End Sub

    ''' <summary>
    ''' Same as LogDebug but uses the error file base name.
    ''' </summary>
    Private Sub LogErrorText(ByVal LogText As String)
        LogEvent(My.Resources.UIStrings.EventLogFile_Error, LogText)
    End Sub

    ''' <summary>
    ''' Two parameters select this overload over the database one, so callers passing a Timestamp
    ''' reach the database instead.
    ''' </summary>
    Private Sub LogEvent(ByVal LogFileName As String, ByVal LogText As String)
        Try
            ' Creating the folder first lets the StreamWriter open a file in a settings folder
            ' that has no log directory yet.
            If Not System.IO.Directory.Exists(mLogDir) Then
                System.IO.Directory.CreateDirectory(mLogDir)
            End If
            ' The name comes from the format resource applied to the base name and the current UTC
            ' time, so the time parts it uses decide when a new file begins.
            Dim logFile = System.IO.Path.Combine(mLogDir, String.Format(My.Resources.UIStrings.EventLogFile_NameFormat, LogFileName, DateTime.UtcNow))
            ' True opens in append mode, so earlier lines in the same file are kept.
            Using sw As New System.IO.StreamWriter(logFile, True, System.Text.Encoding.UTF8)
                sw.WriteLine(LogText)
            End Using
        Catch ex As Exception
            ' A write failure is logged rather than rethrown, so logging never interrupts the
            ' caller.
            LogError(LogLevel.Err, My.Resources.UIStrings.LogMsg_Exc_LogEventFileWriteFailed, ex)
        End Try
    End Sub
#End Region

End Class
End Namespace

' Records RFID export batches through one shared instance. InsertRFIDExportRecord builds a single
' SQL batch of stored-procedure calls for a record and its details. It runs the batch when UseDB2
' reports a working connection, and otherwise appends the batch text to a daily file under the
' application's RFIDImportedDB folder. UseDB2 tracks connection state across calls in
' blConnectionError, and every file write goes through the LogToFile overloads.
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Text
Imports RenleTro.Data
Imports RenleTro.Logger

Public Class DBManager2
    Inherits SqlConnectionManager

    ''' <summary>
    ''' Synchronized locks the instance, so concurrent callers cannot interleave query building,
    ''' execution and backup-file appends.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function InsertRFIDExportRecord(ByVal RFIDExport As RFIDExportRecord) As Boolean

        If RFIDExport Is Nothing Then Return False
        ' SentDate is stamped before sanitizing, so the same time goes to the database or to the
        ' backup file.
        RFIDExport.SentDate = Now

        ' Compare returns a value below 1 while the current time is at or before the configured
        ' stop time, so until then each record is also written to the DeleteRFIDExportRecord daily
        ' file.
        If DateTime.Compare(Now, App.Configuration.RFIDExportBackupLogStopTime) < 1 Then
            DeleteRFIDExportRecord(RFIDExport)
        End If

        Dim result As Boolean = False
        Dim query As String = Nothing
        ' The expected affected-row count starts at 30 and grows by one per detail, so with 2
        ' details the batch succeeds only if ExecuteNonQuery reports 32.
        Dim nRecords As Integer = 30

        Try
            'sanitize 
            Dim d() As String = {
                String_Sql(RFIDExport.MfrCode),
                String_Sql(RFIDExport.PlantCode),
                String_Sql(RFIDExport.StationId),
                Sql_Date(RFIDExport.ShiftDate),
                String_Sql(RFIDExport.Shift),
                String_Sql(RFIDExport.SerialNumber),
                Sql_Date(RFIDExport.TimeStamp),
                Number_Sql(RFIDExport.RecordType, 1, False),
                Number_Sql(RFIDExport.ReadLocation, 1, False),
                Number_Sql(RFIDExport.ItemNumber, 1, False),
                Number_Sql(RFIDExport.GroupId, 1, False),
                Number_Sql(RFIDExport.Code1, 1, False),
                Number_Sql(RFIDExport.Code2, 1, False),
                Text_Sql(RFIDExport.Flag1),
                Number_Sql(RFIDExport.UserId, 1, False),
                Sql_Date(RFIDExport.SentDate),
                Number_Sql(RFIDExport.Code3, 1, False),
                Number_Sql(RFIDExport.Code4, 1, False)
            }

            ' The values are joined as positional arguments, so their order in d must not change.
            query = String.Format("exec cabinetrack_sp_insert_rfid_exp {0}", String.Join(", ", d))

            If Not RFIDExport.Detail Is Nothing Then
                If RFIDExport.Detail.Count > 0 Then
                    nRecords += RFIDExport.Detail.Count
                    query &= vbCrLf
                    For Each tRecord As RFIDExportDetail In RFIDExport.Detail

                        ' Each detail becomes its own exec line after the header call and carries
                        ' only Code1, Code2 and Flag1.
                        query &= String.Format("exec cabinetrack_sp_insert_rfid_exp_detail {0}, {1}, {2}" & vbCrLf,
                                Number_Sql(tRecord.Code1, , True),
                                Number_Sql(tRecord.Code2, , True),
                                Text_Sql(tRecord.Flag1))

                    Next
                End If
            End If

            ' With a connection error, result stays False and the batch goes to the backup file
            ' instead.
            If UseDB2() Then
                ' A row count other than the expected total is also a failure and sends the batch
                ' to the backup file.
                result = (Me.ExecuteNonQuery(query) = nRecords)
            End If

        Catch ex As Exception
            ' An exception leaves result False, so whatever batch text was built is still backed
            ' up below.
            Logger.Log(LogLevel.Error, "DBManagerTemplate InsertRFIDExportRecord - {0}", ex)
        End Try

        If Not result Then
            ' The query is Nothing only if sanitizing threw, and RFIDExport cannot be Nothing here
            ' because of the early return.
            If (query Is Nothing) Then
                query = "DBManagerTemplate.VB InsertRFIDExportRecord called with invalid parameter: " & RFIDExport.ToString() & "."
            End If
            LogToFile(query)
        End If

        Return result

    End Function


    '--------------------------------------------------------
    Private Function UseDB2() As Boolean

        If Not m_instance.HasConnectionError() Then
            ' The restoration message is logged once, on the first successful check after an
            ' error.
            If blConnectionError Then
                Logger.Log(LogLevel.Information, "Data service successfully restored database connection.")
            End If

            blConnectionError = False
        Else
            blConnectionError = True
        End If

        ' The database is used while the connection has no error.
        Return Not blConnectionError

    End Function

    Private Sub DeleteRFIDExportRecord(ByVal RFIDexport As RFIDExportRecord)
        LogToFile("DeleteRFIDExportRecord", RFIDexport.ToString())
    End Sub

#Region "Logging"
    Private Sub LogToFile(ByVal Body As String)
        LogToFile("ExecuteNonQuery", Body)
    End Sub

    Private Sub LogToFile(ByVal UIdentity As String, ByVal Body As String)

        Try
            ' The folder is created on demand, so the first backup write does not fail.
            If Not Directory.Exists(BackupDirectory) Then
                Directory.CreateDirectory(BackupDirectory)
            End If

            Dim ExtendedText As String = "_log_offline_"
            Dim SourceFile As String
            Dim Stamp As DateTime = Now
            ' Files are split by caller label and by day, for example ExecuteNonQuery_log_offline_
            ' followed by the yyyyMMdd stamp.
            SourceFile = Path.Combine(BackupDirectory, UIdentity & ExtendedText & Stamp.ToString("yyyyMMdd") & ".txt")
            ' Append mode keeps earlier entries from the same day, and Using closes the file after
            ' each line.
            Using sw As New StreamWriter(SourceFile, True, Encoding.UTF8)
                sw.WriteLine(Body)
            End Using

        Catch ex As Exception
            ' Write failures are only logged and are not passed back to the caller.
            Logger.Log(LogLevel.Error, "DBManagerTemplate.vb LogToFile Error " & ex.ToString())
        End Try

    End Sub

#End Region

#Region "SQL.Stuff"
    ''' <summary>
    ''' Nothing on a Boolean is False, so the first successful check logs no restoration.
    ''' </summary>
    Private blConnectionError As Boolean = Nothing
    Private ReadOnly BackupDirectory As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.SetupInformation.ApplicationBase, "RFIDImportedDB"))
    ''' <summary>
    ''' This instance is created when the class is first used, and GetInstance returns it, since the
    ''' constructor is protected.
    ''' </summary>
    Private Shared m_instance As New DBManager2()

    Protected Sub New()
    End Sub

    Public Shared Function GetInstance() As DBManager2
        Return m_instance
    End Function

#End Region
End Class

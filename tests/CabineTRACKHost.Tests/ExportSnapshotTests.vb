Imports System.IO
Imports System.Reflection
Imports RenleTro.CabineTRACK.AWC
Imports CabineTRACKHostLibrary
Imports CabineTRACK_Host_Service

''' <summary>
''' The "Host" collection puts this class in one xunit collection with the other host test classes,
''' so their tests run one at a time and never share the service's fixed ports or the catalogs
''' concurrently.
''' </summary>
<Collection("Host")>
Public Class ExportSnapshotTests

    ''' <summary>
    ''' Prepare runs first so the database is up. Both observation tables and both export tables are
    ''' emptied, so the counts a test asserts see only the rows that test inserts.
    ''' </summary>
    Private Shared Sub ClearObservations()
        Prepare()
        Sql("CabineTRACK", "DELETE FROM TagObservations")
        Sql("CabineTRACK", "DELETE FROM TagObservationSubCodes")
        Sql("CabineTRACKWork", "DELETE FROM RFIDExport")
        Sql("CabineTRACKWork", "DELETE FROM RFIDExportDetail")
    End Sub

    ''' <summary>
    ''' Inserts one observation at station "Line", reader 23, antenna 4, for tag "T" &amp; Digits.
    ''' Each extra code becomes a subcode with Code2 "9" and Flag1 set, which lets the export test
    ''' count detail rows by Code2. With no codes, SubCodes stays unset.
    ''' </summary>
    Private Shared Function Observe(Digits As String, ParamArray Codes As String()) As Boolean
        Dim Obs As New TagObservation With {.Timestamp = Now, .TagId = "T" & Digits, .StationName = "Line", .ReaderId = 23, .Antenna = 4,
            .TagUniqueId = New TagUniqueId With {.Digits = Digits}}
        If Codes.Length > 0 Then
            Obs.SubCodes = New TagObservation.AWCCodeFlagList()
            For Each Code As String In Codes
                Obs.SubCodes.Add(New TagObservation.AWCCodeFlag With {.Code1 = Code, .Code2 = "9", .Flag1 = True})
            Next
        End If
        Return DBManager.InsertTagObservation(Obs)
    End Function

    ''' <summary>
    ''' ExecuteScalar gives row 1 column 1, so this only fits single-value queries such as COUNT(*).
    ''' </summary>
    Private Shared Function Count(Catalog As String, Text As String) As Integer
        Return CInt(Sql(Catalog, Text))
    End Function

    <Fact>
    Public Sub UnpostedObservationsAreExportedAndMarkedPosted()
        ClearObservations()
        Assert.True(Observe("1", "11", "12"))
        Assert.True(Observe("2"))
        Assert.True(Observe("3"))
        ' The export runs inside the started service. WaitFor polls every 200 ms for up to 20 s
        ' until no observation is left with a null PostedTime.
        HostedService.Run(
            Sub()
                Assert.True(WaitFor(Function() Count("CabineTRACK", "SELECT COUNT(*) FROM TagObservations WHERE PostedTime IS NULL") = 0))
                ' All three rows carry the read location that the conversion test below shows for
                ' reader 23, antenna 4 at a station: the station name, a dash, then "34".
                Assert.Equal(3, Count("CabineTRACKWork", "SELECT COUNT(*) FROM RFIDExport WHERE ReadLocation = 'Line-34'"))
                ' Only observation "1" had codes (11 and 12), so two detail lines are expected.
                ' Observations 2 and 3 add none.
                Assert.Equal(2, Count("CabineTRACKWork", "SELECT COUNT(*) FROM RFIDExportDetail WHERE Code2 = '9'"))
            End Sub)
    End Sub

    <Fact>
    Public Sub ARecordThatCannotBeWrittenGoesToTheBackupFileAndStaysUnposted()
        ClearObservations()
        ' The backup file has a daily name under the application base. It is deleted first, so the
        ' wait below only succeeds on a file written during this test.
        Dim Backup As String = Path.Combine(AppDomain.CurrentDomain.SetupInformation.ApplicationBase, "RFIDImportedDB",
                                            "ExecuteNonQuery_log_offline_" & Now.ToString("yyyyMMdd") & ".txt")
        If File.Exists(Backup) Then File.Delete(Backup)
        ' Renaming the procedure's row in __procs makes every call to
        ' cabinetrack_sp_insert_rfid_exp fail. The Finally block renames it back, so the next
        ' tests can export again.
        Sql("CabineTRACKWork", "UPDATE __procs SET name = 'off_' || name WHERE name = 'cabinetrack_sp_insert_rfid_exp'")
        Try
            Assert.True(Observe("7"))
            HostedService.Run(
                Sub()
                    Assert.True(WaitFor(Function() File.Exists(Backup)))
                    Assert.Contains("exec cabinetrack_sp_insert_rfid_exp", File.ReadAllText(Backup))
                    ' A failed write leaves the observation's PostedTime null.
                    Assert.Equal(1, Count("CabineTRACK", "SELECT COUNT(*) FROM TagObservations WHERE PostedTime IS NULL"))
                End Sub)
        Finally
            Sql("CabineTRACKWork", "UPDATE __procs SET name = 'cabinetrack_sp_insert_rfid_exp' WHERE name = 'off_cabinetrack_sp_insert_rfid_exp'")
        End Try
    End Sub

    <Fact>
    Public Sub AnObservationBecomesARecordWithItsReadLocationTypeAndDetailLines()
        Prepare()
        Dim Manager As RFIDExportDBManager = RFIDExportDBManager.CreateInstance()
        ' The conversion is a non-public instance method, so it is reached by reflection. An
        ' exception it throws comes out of Invoke wrapped in a TargetInvocationException.
        Dim Convert As MethodInfo = GetType(RFIDExportDBManager).GetMethod("TryConvertTagObservationToRFIDExportRecord", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim Obs As New TagObservation With {.Timestamp = #1/2/2026#, .StationName = "A", .ReaderId = 23, .Antenna = 4, .ObsType = TagObservation.ObservationType.Disconnected,
            .GroupId = "G", .ProviderBasedScrap = True, .SubCodes = New TagObservation.AWCCodeFlagList From {New TagObservation.AWCCodeFlag With {.Code1 = "5", .Code2 = "6"}}}
        Dim Record As RFIDExportRecord = CType(Convert.Invoke(Manager, {Obs}), RFIDExportRecord)
        ' Disconnected maps to "DN". GroupId is copied as it is, ProviderBasedScrap appears as
        ' Flag1, and the one subcode becomes one detail line, "5/6".
        Assert.Equal({"A-34", "DN", "G", "True", "5/6"}, {Record.ReadLocation, Record.RecordType, Record.GroupId, Record.Flag1.ToString(), Record.Detail.Single().Code1 & "/" & Record.Detail.Single().Code2})
        ' With the same reader 23, antenna 12 gives "A-3-" instead of "A-34", Sensed gives "S",
        ' and no subcodes gives a Detail of Nothing rather than an empty list.
        Obs.Antenna = 12
        Obs.ObsType = TagObservation.ObservationType.Sensed
        Obs.SubCodes = Nothing
        Record = CType(Convert.Invoke(Manager, {Obs}), RFIDExportRecord)
        Assert.Equal({"A-3-", "S"}, {Record.ReadLocation, Record.RecordType})
        Assert.Null(Record.Detail)
    End Sub

    <Fact>
    Public Sub AForcedSnapshotCopiesTheSourceTables()
        Prepare()
        ' The table is emptied before the service starts, and the rows are inserted only after
        ' connecting. Two rows in AWCSnapshot therefore show a copy made after the insert.
        Sql("CabineTRACKWork", "DELETE FROM ShopCalendar")
        HostedService.Run(
            Sub()
                Dim Ui As ICabineTRACKHostService = New Subscriber().Connect()
                Sql("CabineTRACKWork", "INSERT INTO ShopCalendar (ShopDate, Shift, IsWorkDay) VALUES ('2026-12-24 00:00:00', 1, 0), ('2026-12-28 00:00:00', 2, 1)")
                Ui.ForceSnapshotRefresh()
                Assert.True(WaitFor(Function() Count("AWCSnapshot", "SELECT COUNT(*) FROM ShopCalendar") = 2))
                ' Abort drops the channel without a close handshake, before Run's Finally stops
                ' the service.
                CType(Ui, ServiceModel.ICommunicationObject).Abort()
            End Sub)
    End Sub

    <Fact>
    Public Sub AFailedTableDoesNotStopTheOthersButFailsTheCopy()
        Prepare()
        Sql("CabineTRACKWork", "DELETE FROM MasterTable")
        Sql("CabineTRACKWork", "INSERT INTO MasterTable (MasterId, Name) VALUES (1, 'one')")
        ' A missing table is listed before a real one. The copy reports False, yet MasterTable's
        ' row still arrives, so one failed table does not end the loop.
        Dim Snapshot As New DataSnapshotManager(ConfigHelper.GetSevFloorConnectionString(), ConfigHelper.GetSnapshotConnectionString(), New List(Of String) From {"NoSuchTable", "MasterTable"})
        Assert.False(Snapshot.BulkCopySnapshotTables())
        Assert.Equal("one", Sql("AWCSnapshot", "SELECT Name FROM MasterTable"))
    End Sub

    <Fact>
    Public Sub TheNextDailyTimeIsClampedAndAtLeastTwoMinutesAhead()
        ' Empty connection strings are enough here, because the next-time calculation touches no
        ' database.
        Dim Snapshot As New DataSnapshotManager("", "")
        Dim NextTime As MethodInfo = GetType(DataSnapshotManager).GetMethod("GetNextDailyDSTime", BindingFlags.NonPublic Or BindingFlags.Instance)
        ' Each pair is (requested time of day, expected time of day): 00:00:30 is raised to 00:02,
        ' 20:00 is lowered to 12:00, and 06:00 is kept. Each result must also lie between 1.9
        ' minutes and a day after UtcNow.
        For Each Offset In {(New TimeSpan(0, 0, 30), New TimeSpan(0, 2, 0)), (New TimeSpan(20, 0, 0), New TimeSpan(12, 0, 0)), (New TimeSpan(6, 0, 0), New TimeSpan(6, 0, 0))}
            ' The method is invoked twice per pair. Ahead comes from the first call, and the
            ' TimeOfDay check comes from the second.
            Dim Ahead As TimeSpan = CDate(NextTime.Invoke(Snapshot, {Offset.Item1})) - Date.UtcNow
            Assert.Equal(Offset.Item2, CDate(NextTime.Invoke(Snapshot, {Offset.Item1})).TimeOfDay)
            Assert.InRange(Ahead.TotalMinutes, 1.9, 24 * 60)
        Next
    End Sub

End Class

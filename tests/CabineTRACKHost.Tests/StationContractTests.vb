Imports System.ServiceModel
Imports CabineTRACKHostLibrary
Imports RenleTro.CabineTRACK.AWC
Imports CabineTRACK_Host_Service

''' <summary>The service running for a class of tests; its station contract called from 127.0.0.1.</summary>
Public Class RunningService
    Implements IDisposable

    ''' <summary>
    ''' xunit creates this fixture once for StationContractTests and disposes it after the class's
    ''' last test, so every test shares one running service and one channel.
    ''' </summary>
    Public ReadOnly Service As New HostedService()
    Public ReadOnly Station As ICabineTRACKData

    Public Sub New()
        Prepare()
        Sql("CabineTRACK", "DELETE FROM Stations")
        Sql("CabineTRACK", "INSERT INTO Stations (StationName, Description, IPAddress, StationID, StationAlias) VALUES ('Here', 'This machine', '127.0.0.1', 301, NULL)")
        Service.Start()
        Station = New ChannelFactory(Of ICabineTRACKData)(New BasicHttpBinding(), "http://localhost:14230/CabineTRACKData").CreateChannel()
        Assert.True(WaitForPort(App.Configuration.ListenPort))
    End Sub

    ''' <summary>
    ''' The channel is aborted before the service is halted.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        CType(Station, ICommunicationObject).Abort()
        Service.Halt()
    End Sub
End Class

''' <summary>
''' This class shares the "Host" collection so it never runs alongside another test that starts the
''' service.
''' </summary>
<Collection("Host")>
Public Class StationContractTests
    Implements IClassFixture(Of RunningService)

    Private ReadOnly Station As ICabineTRACKData

    ''' <summary>
    ''' xunit passes in the class fixture, so every test here uses its one channel.
    ''' </summary>
    Public Sub New(Running As RunningService)
        Station = Running.Station
    End Sub

    ''' <summary>
    ''' This reads the service's station list in this process, not through the contract. Single
    ''' throws unless exactly one station is named "Here".
    ''' </summary>
    Private Shared Function StationHere() As StationInfo
        Return SystemManager.GetAllStations().Single(Function(s) s.StnConfig.Name = "Here")
    End Function

    <Fact>
    Public Sub LogOnStatusAndLogOffReachTheStation()
        ' The _v2 calls report an ErrCode. A successful log on also marks the station online.
        Dim Reply As StationLogOnReply = Station.StationLogOn_v2()
        Assert.Equal(ErrorCode.NoError, Reply.ErrCode)
        Assert.Equal({"Here", "This machine", "127.0.0.1", "301", "4"}, {Reply.Name, Reply.Description, Reply.IPAddress, Reply.StationId.ToString(), Reply.PlantCode.ToString()})
        Assert.True(StationHere().StnStatus.IsOnLine)

        ' The status change is waited for, not checked at once after the call returns.
        Assert.Equal(ErrorCode.NoError, Station.SetStationStatus_v2(New ClientStatus With {.IsEnabled = True, .IsRunning = True, .ReaderOnLine = True}).ErrCode)
        Assert.True(WaitFor(Function() StationHere().StnStatus.IsRunning AndAlso StationHere().StnStatus.ReaderIsOnLine))
        ' This is the v1 form, taking a TimeSpan and three flags. With the second flag False,
        ' IsRunning is expected to go off.
        Assert.False(Station.SetStationStatus(TimeSpan.Zero, True, False, True).IsError)
        Assert.True(WaitFor(Function() Not StationHere().StnStatus.IsRunning))

        ' The v1 log on reports failure through IsError and returns the station's name and address
        ' instead of a code.
        Dim V1 As StationReply = Station.StationLogOn()
        Assert.Equal({"False", "Here", "127.0.0.1"}, {V1.IsError.ToString(), V1.StationName, V1.StationIPAddress})
        Assert.False(Station.StationLogOff().IsError)
        Assert.False(StationHere().StnStatus.IsOnLine)
    End Sub

    <Fact>
    Public Sub ATagObservationIsSavedWithItsSubCodes()
        ' Both tables are emptied so the subcode count sees only this observation's two lines.
        Sql("CabineTRACK", "DELETE FROM TagObservations")
        Sql("CabineTRACK", "DELETE FROM TagObservationSubCodes")
        Dim Obs As New TagObservation With {.Timestamp = Now, .ObsType = TagObservation.ObservationType.Sensed, .ReaderId = 2, .Antenna = 1,
            .Tag = New AWCTag With {.UniqueId = 5001, .PartNo = "P"}, .SubCodes = New TagObservation.AWCCodeFlagList From {
                New TagObservation.AWCCodeFlag With {.Code1 = "10", .Code2 = "20", .Flag1 = True}, New TagObservation.AWCCodeFlag With {.Code1 = "11", .Code2 = "21"}}}
        ' The observation carries no station name. The saved row gets "Here" from the caller's
        ' address.
        Assert.Equal(ErrorCode.NoError, Station.LogTagObservation_v2(Obs).ErrCode)
        Assert.Equal("Here", Sql("CabineTRACK", "SELECT StationName FROM TagObservations WHERE TagUniqueId = 5001"))
        Assert.Equal(2, CInt(Sql("CabineTRACK", "SELECT COUNT(*) FROM TagObservationSubCodes")))
        ' After one observation with two subcodes, the repair count for the tag is 2.
        Assert.Equal(2, Station.GetTagRepairCount(5001))
        ' The v1 call accepts the same observation.
        Assert.False(Station.LogTagObservation(Obs).IsError)
        ' A tag whose 64-bit id has its top bit set is saved and counted too.
        Obs.Tag.UniqueId = &HF000000000000021UL
        Assert.Equal(ErrorCode.NoError, Station.LogTagObservation_v2(Obs).ErrCode)
        Assert.Equal(2, Station.GetTagRepairCount(&HF000000000000021UL))
    End Sub

    <Fact>
    Public Sub ALoadRequestForAnAllocatedTagIsADuplicate()
        ' Emptying AllocatedTags lets the first load request allocate the tag.
        Sql("CabineTRACK", "DELETE FROM AllocatedTags")
        Dim Watcher As New Subscriber()
        Dim Ui As ICabineTRACKHostService = Watcher.Connect()
        ' Subscribe registers this Subscriber for callbacks, including DuplicateTagProduced.
        Ui.Subscribe()
        Dim Load As New TagObservation With {.Timestamp = Now, .ObsType = TagObservation.ObservationType.TagLoadRequest,
            .Tag = New AWCTag With {.UniqueId = &HABCDUL, .EnvironmentId = 1, .PollId = 2, .AFI = 3, .PartNo = "PN", .SerialNo = 77, .MfdId = 4}}
        Assert.Equal(ErrorCode.NoError, Station.LogTagObservation_v2(Load).ErrCode)
        ' The second request for the same UniqueId is refused with the duplicate code and message.
        ' The callback's EpcString is expected to equal the tag's UniqueIdHex.
        Dim Second As StationReply_v2 = Station.LogTagObservation_v2(Load)
        Assert.Equal(ErrorCode.Client_Duplicate_Tag, Second.ErrCode)
        Assert.Equal(ErrorMessage.Failed_To_Allocate_Duplicate, Second.ErrMsg)
        Assert.True(WaitFor(Function() Watcher.Duplicates.Contains(Load.Tag.UniqueIdHex)))
        CType(Ui, ICommunicationObject).Abort()
    End Sub

    <Fact>
    Public Sub LookUpsReadTheItemBasesAndMergeAPalletsRows()
        Sql("CabineTRACK", "DELETE FROM RFIDItemBase")
        Sql("CabineTRACK", "INSERT INTO RFIDItemBase (ItemBase, Description, Length, Style) VALUES ('IB2', 'Door', 30.5, 'Shaker')")
        Sql("CabineTRACK", "INSERT INTO RFIDItemBase (ItemBase, Description) VALUES ('IB1', 'Drawer')")
        Sql("CabineTRACKWork", "DELETE FROM GlazePallets")
        ' P1 has two IB1 rows (Red 3, Blue 2) and one IB2 row (Red 1). P2's row must not appear in
        ' P1's list.
        Sql("CabineTRACKWork", "INSERT INTO GlazePallets (PalletID, ItemBase, Color, Quantity) VALUES ('P1', 'IB1', 'Red', 3), ('P1', 'IB1', 'Blue', 2), ('P1', 'IB2', 'Red', 1), ('P2', 'IB1', 'Red', 9)")

        Dim Record As RFIDItemBaseRecord = Station.GetItemBaseRecord("IB2")
        Assert.Equal({"IB2", "Door", "Shaker"}, {Record.ItemBase, Record.Description, Record.Style})
        Assert.Equal(30.5D, Record.Length)
        ' An unknown item base still returns a record, but with a Nothing ItemBase.
        Assert.Null(Station.GetItemBaseRecord("none").ItemBase)
        ' IB2 was inserted first, yet both lists come back in ItemBase order.
        Assert.Equal({"IB1", "IB2"}, Station.GetItemBaseTable().ItemBaseMasterList.Select(Function(r) r.ItemBase))
        Assert.Equal({"IB1", "IB2"}, Station.GetAllItemBaseNumbers())

        Dim Pallet As GlazePalletListResponse = Station.GetGlazePalletByPalletID("P1")
        Assert.Equal(ErrorCode.NoError, Pallet.ErrCode)
        ' The two IB1 rows merge into one: 3 + 2 = 5, shown with Red. IB2 stays a row of its own.
        Assert.Equal({"IB1:5:Red", "IB2:1:Red"}, Pallet.GlazePalletList.Select(Function(r) r.ItemBase & ":" & r.Quantity & ":" & r.Color))
        Assert.Equal(GetType(SvcMain).Assembly.GetName().Version.ToString(), Station.GetVersion())
    End Sub

    <Fact>
    Public Sub APalletWithoutItsDatabaseGetsTheCannotConnectCode()
        ' Nothing listens on port 1, so the pallet lookup cannot connect. App.Configuration is
        ' shared by the whole test process, so Finally puts the source back.
        Dim Source As String = App.Configuration.SQLDataSource_SnapshotSrc
        App.Configuration.SQLDataSource_SnapshotSrc = "127.0.0.1,1"
        Try
            Assert.Equal(ErrorCode.Glaze_Pallet_List_Cannot_Connect, Station.GetGlazePalletByPalletID("P1").ErrCode)
        Finally
            App.Configuration.SQLDataSource_SnapshotSrc = Source
        End Try
    End Sub

    <Fact>
    Public Sub AnUnknownStationGetsTheDoesNotExistReply()
        Sql("CabineTRACK", "UPDATE Stations SET IPAddress = '127.0.0.99'")
        Try
            ' The v1 message is built from the prefix, the caller's address, and the suffix.
            Dim Expected As String = ErrorMessage.StationPrefix & "127.0.0.1" & ErrorMessage.Doesnt_Exist
            Assert.Equal(ErrorCode.Station_Record_Does_Not_Exist, Station.StationLogOn_v2().ErrCode)
            Assert.Equal(ErrorCode.Station_Record_Does_Not_Exist, Station.SetStationStatus_v2(New ClientStatus()).ErrCode)
            Assert.Equal(ErrorCode.Station_Record_Does_Not_Exist, Station.LogTagObservation_v2(New TagObservation With {.Timestamp = Now}).ErrCode)
            Dim V1 As StationReply = Station.StationLogOn()
            Assert.True(V1.IsError)
            Assert.Equal(Expected, V1.ErrorMsg)
        Finally
            Sql("CabineTRACK", "UPDATE Stations SET IPAddress = '127.0.0.1'")
        End Try
    End Sub

End Class

Imports CabineTRACKHostLibrary
Imports CabineTRACK_Host_UI

''' <summary>
''' The station grid's rules: rows found by name and key, ordered from the settings, and painted
''' from the station's status.
''' </summary>
<Collection("MainForm")>
Public Class StationRowTests
    Inherits MainFormTest

    <Fact>
    Public Sub RowsAreFoundByKeySoUpdatesReplaceAndUnknownRemovalsDoNothing()
        Dim Form = ShowMainForm()
        ' A second Updated for A replaces its row instead of adding another one.
        Raise(Form, StationEventType.Updated, Station("A"))
        Raise(Form, StationEventType.Updated, Station("A", StationAlias:="Line 1"))
        ' "a" matches no row because the key comparison is case-sensitive, so nothing is removed.
        Raise(Form, StationEventType.Deleted, Station("a"))
        Assert.Equal("A", RowNames(Form))
        Assert.Equal("Line 1", Form.dgvStationStatus.Rows(0).Cells(Constants.GLOBAL_COLUMN_INDEX_ALIAS).Value)
        ' Deleting by the exact key removes the only row, and RowNames becomes empty.
        Raise(Form, StationEventType.Deleted, Station("A"))
        Assert.Equal("", RowNames(Form))
    End Sub

    <Fact>
    Public Sub RowsFollowTheOrderInTheSettingsAndTheRestKeepTheirs()
        ' The empty entry and X, which names no station, are skipped; B is not listed, so it comes
        ' after the listed stations.
        CabineTRACK_Host_UI.App.Configuration.StationViewOrder = "C;;X;A"
        Dim Form = ShowMainForm()
        For Each Name In {"A", "B", "C"}
            Raise(Form, StationEventType.Added, Station(Name))
        Next
        Assert.Equal("C;A;B", RowNames(Form))
    End Sub

    <Fact>
    Public Sub StatusCellsArePaintedWhileOnLineAndClearedWhenOffLine()
        Dim Form = ShowMainForm()
        ' While online, the linked and enabled cells are green, and running and reader-online are
        ' red because both flags are False.
        Raise(Form, StationEventType.Added, Station("A", Running:=False))
        Assert.Equal(Color.LimeGreen, CellColor(Form, 0, Constants.GLOBAL_COLUMN_INDEX_LINKAGESTATION_STATUS_IS_LINKED))
        Assert.Equal(Color.LimeGreen, CellColor(Form, 0, Constants.GLOBAL_COLUMN_INDEX_LINKAGESTATION_ENABLED))
        Assert.Equal(Color.Red, CellColor(Form, 0, Constants.GLOBAL_COLUMN_INDEX_LINKAGESTATION_IS_RUNNING))
        Assert.Equal(Color.Red, CellColor(Form, 0, Constants.GLOBAL_COLUMN_INDEX_LINKAGESTATION_READER_IS_ONLINE))
        Assert.Equal(Color.Black, CellColor(Form, 0, Constants.GLOBAL_COLUMN_INDEX_ALIAS))
        ' Going offline turns the linked cell red and clears the running cell to Color.Empty.
        Raise(Form, StationEventType.EnabledChanged, Station("A", OnLine:=False))
        Assert.Equal(Color.Red, CellColor(Form, 0, Constants.GLOBAL_COLUMN_INDEX_LINKAGESTATION_STATUS_IS_LINKED))
        Assert.Equal(Color.Empty, CellColor(Form, 0, Constants.GLOBAL_COLUMN_INDEX_LINKAGESTATION_IS_RUNNING))
    End Sub

End Class

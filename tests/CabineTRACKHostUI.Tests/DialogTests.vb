Imports CabineTRACK_Host_UI

''' <summary>
''' The Tools and Help menus' dialogs and commands, opened from the main window.
''' </summary>
<Collection("MainForm")>
Public Class DialogTests
    Inherits MainFormTest

    ''' <summary>The main window linked to the host service, on the endpoint the first start imports.</summary>
    Private Function ShowConnectedMainForm() As frmMain
        ' Set before the form is shown, so the form links to this endpoint.
        CabineTRACK_Host_UI.App.Configuration.CoreEndpointName = "NetTcpBinding_ICabineTRACKHostService"
        Dim Form = ShowMainForm()
        SetHostServiceRunning(True)
        ' The menu commands below reach the host only through this link, so the test waits for it
        ' first.
        Assert.True(PumpUntil(Function() Form.tsslHostServiceStatus.Text = "UI Connection: Running"))
        Return Form
    End Function

    Private Shared Sub AddStation(List As frmEditStations, Name As String, Address As String)
        ' PerformClick shows the editor modally; OnDialog fills it from inside that modal loop and
        ' returns only after the editor has closed.
        OnDialog(Of frmEditStation)(Sub() List.btnAdd.PerformClick(),
                                    Sub(Editor)
                                        Editor.txtName.Text = Name
                                        Editor.txtDescription.Text = Name & " station"
                                        Editor.txtIPAddress.Text = Address
                                        Editor.btnOK.PerformClick()
                                    End Sub)
    End Sub

    <Fact>
    Public Sub EditStationsSavesStationsAndHasTheHostReloadThem()
        Using Database As New SqlStandIn(), Host As New FakeHostService()
            Dim Form = ShowConnectedMainForm()
            ' The inner OnDialog calls run from within the outer dialog's modal loop, each on its
            ' own timer.
            OnDialog(Of frmEditStations)(Sub() Form.mnuToolsEditStations.PerformClick(),
                                         Sub(List)
                                             AddStation(List, "S1", "127.0.0.5")
                                             AddStation(List, "S2", "127.0.0.6")
                                             ' Index 0 is S1, the first one added; the expected
                                             ' row shows the alias went to it.
                                             List.lstStations.SelectedIndex = 0
                                             OnDialog(Of frmEditStation)(Sub() List.btnEdit.PerformClick(),
                                                                         Sub(Editor)
                                                                             Editor.cbEnableStationAlias.Checked = True
                                                                             Editor.txtStationAliasName.Text = "Line 1"
                                                                             Editor.btnOK.PerformClick()
                                                                         End Sub)
                                             List.lstStations.SelectedIndex = 1
                                             ' S2 is deleted, which leaves exactly one row.
                                             List.btnDelete.PerformClick()
                                             ' Closing the list ends its modal loop and returns
                                             ' control to this test.
                                             List.Close()
                                         End Sub)
            Assert.Equal("S1 127.0.0.5 Line 1", Database.Sql("SELECT StationName || ' ' || IPAddress || ' ' || StationAlias FROM Stations"))
            Assert.Equal(1, Database.Sql("SELECT COUNT(*) FROM Stations"))
            ' A single reload request for the whole dialog session, not one for each add, edit or
            ' delete.
            Assert.Equal(1, Host.StationListUpdates)
        End Using
    End Sub

    <Fact>
    Public Sub OptionsAreSavedToTheSettingsFile()
        Dim Form = ShowMainForm()
        OnDialog(Of frmOptions)(Sub() Form.mnuToolsOptions.PerformClick(),
                                Sub(Options)
                                    Options.txtSQLInitialCatalog.Text = "Other"
                                    Options.btnOK.PerformClick()
                                End Sub)
        ' A fresh StationConfiguration reads the settings file again, so this shows what OK wrote
        ' to disk, not what stays in memory.
        Dim Saved As New StationConfiguration()
        Saved.Initialize()
        Assert.Equal("Other", Saved.SQLInitialCatalog)
    End Sub

    <Fact>
    Public Sub AboutShowsTheProductAndItsVersion()
        Dim Form = ShowMainForm()
        Dim Shown As String = Nothing
        OnDialog(Of frmAbout)(Sub() Form.mnuHelpAbout.PerformClick(),
                              Sub(About)
                                  Shown = About.lblProduct.Text
                                  About.btnOK.PerformClick()
                              End Sub)
        ' The label holds two lines separated by CR LF.
        Assert.Equal("CabineTRACK Host UI" & vbCrLf & "Version 1.0.0.0", Shown)
    End Sub

    <Fact>
    Public Sub ForceDatabaseUpdateAndSetLogLevelReachTheHostService()
        Using Host As New FakeHostService()
            Dim Form = ShowConnectedMainForm()
            ' This command opens no dialog; it sends ForceSnapshotRefresh straight to the host.
            Form.ForceDatabaseUpdateToolStripMenuItem.PerformClick()
            ' The prompt is matched by its caption, and its controls are found by type: its only
            ' TextBox and the button labelled OK.
            OnDialog(Function(f) f.Text = "Set Log Level", Sub() Form.SetLogLevelToolStripMenuItem.PerformClick(),
                     Sub(Prompt)
                         Prompt.Controls.OfType(Of TextBox)().Single().Text = "5"
                         Prompt.Controls.OfType(Of Button)().First(Function(b) b.Text = "OK").PerformClick()
                     End Sub)
            Assert.Equal(1, Host.SnapshotsForced)
            ' The text "5" arrives at the host as the integer 5.
            Assert.Equal(5, Host.LogLevel)
        End Using
    End Sub

End Class

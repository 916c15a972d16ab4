Imports System.IO
Imports App.Holders
Imports CabineTRACKHostLibrary
Imports CabineTRACK_Host_UI

''' <summary>
''' The console's main window, as HostApplication starts it, under X. The tests share the window
''' settings and the host endpoint, so they run one at a time.
''' </summary>
<Collection("MainForm")>
Public Class MainFormTests
    Inherits MainFormTest

    <Fact>
    Public Sub StartImportsTheStoredSettingsAndTheWindowComesBackWhereItWasClosed()
        ' Main runs its own message loop on this thread, so the test only polls with WaitFor and
        ' reaches the form through Invoke.
        Dim Ui As New Threading.Thread(Sub() HostApplication.Main({}))
        Ui.Start()
        Dim Form As frmMain = Nothing
        Assert.True(WaitFor(Function()
                                Form = Application.OpenForms.OfType(Of frmMain)().FirstOrDefault()
                                Return Form IsNot Nothing AndAlso Form.Visible
                            End Function))
        Assert.Equal("127.0.0.1,14330", CabineTRACK_Host_UI.App.Configuration.SQLDataSource)
        Assert.False(CabineTRACK_Host_UI.App.Configuration.SQLIntegratedSecurity)
        Assert.Equal("NetTcpBinding_ICabineTRACKHostService", CabineTRACK_Host_UI.App.Configuration.CoreEndpointName)
        Dim Moved As New Rectangle(33, 44, 700, 500)
        ' Invoke runs this on the thread that owns the form; Exit ends Main and so lets the thread
        ' finish.
        Form.Invoke(Sub()
                        Form.Bounds = Moved
                        Form.mnuFileExit.PerformClick()
                    End Sub)
        Assert.True(Ui.Join(10000), "File > Exit ends the application")
        ' The bounds were saved as "33, 44, 700, 500" in the single .config file in the settings
        ' folder.
        Assert.Contains("33, 44, 700, 500", File.ReadAllText(Directory.GetFiles(SettingsFileLocator.GetSettingsFolder(), "*.config").Single()))
        ' A window shown again on this thread reads the same file back.
        Dim Again As frmMain = ShowMainForm()
        Assert.Equal(Moved, Again.Bounds)
        ' Items of the earlier layout whose names differ only by case stay two items.
        Assert.Equal("Active Instances 4", Again.activeInstancesToolStripMenuItem.Text & " " & Again.activeInstancesToolStripMenuItem.DropDownItems.Count)
    End Sub

    <Fact>
    Public Sub StatusBarShowsTheHostServiceRunningAndStoppedAndTheDatabaseNotConnected()
        Using Host As New FakeHostService()
            Dim Form = ShowMainForm()
            Assert.Contains("Stopped", Form.tsslDatabaseStatus.Text)
            ' No monitor lock file exists, so the monitor reads Stopped even though the host
            ' service is up.
            Assert.True(PumpUntil(Function() Form.tsslMonitorServiceStatus.Text = "Monitor: Stopped"))
            SetHostServiceRunning(True)
            Assert.True(PumpUntil(Function() Form.tsslHostServiceStatus.Text = "UI Connection: Running"))
            ' The private link object is read while it still runs, so it can still be checked
            ' after the form lets it go.
            Dim Link = CType(GetType(frmMain).GetField("_coreUiControl", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Form), CoreUIControl)
            SetHostServiceRunning(False)
            Assert.True(PumpUntil(Function() Form.tsslHostServiceStatus.Text = "UI: Stopped"))
            ' WaitOne(0) tests the signal without blocking: it must already be set.
            Assert.True(Link.ShutdownSignal.WaitOne(0), "the link to the stopped service is ended")
        End Using
    End Sub

    <Fact>
    Public Sub StationGridListsTheHostsStationsAndFollowsItsCallbacks()
        Using Host As New FakeHostService(Station("A"), Station("B"))
            Dim Form = ShowMainForm()
            SetHostServiceRunning(True)
            Assert.True(PumpUntil(Function() RowNames(Form) = "A;B"))
            ' B stays in its row; only its running cell turns red.
            Host.Notify(StationEventType.StationStatusChanged, Station("B", Running:=False))
            Assert.True(PumpUntil(Function() CellColor(Form, 1, Constants.GLOBAL_COLUMN_INDEX_LINKAGESTATION_IS_RUNNING) = Color.Red))
            Host.Notify(StationEventType.StationRemoved, Station("A"))
            Host.Notify(StationEventType.StationAdded, Station("C"))
            ' A's row is gone and C is added after B.
            Assert.True(PumpUntil(Function() RowNames(Form) = "B;C"))
            SetHostServiceRunning(False)
            Assert.True(PumpUntil(Function() Form.tsslHostServiceStatus.Text = "UI: Stopped"))
            ' Rows stay in the grid after the host stops.
            Assert.Equal("B;C", RowNames(Form))
        End Using
    End Sub

    ''' <summary>Minimizing itself needs a window manager, which Xvfb has not: the tray manager is checked instead.</summary>
    <Fact>
    Public Sub KeepOnTopAndTrayAreAppliedAndSaved()
        Dim Form = ShowMainForm()
        ' Both settings take effect at once, before the window closes.
        Form.chkKeepWindowOnTop.Checked = True
        Form.chkMinimizeToSysTray.Checked = True
        Assert.True(Form.TopMost, "on top")
        Assert.True(TrayManager(Form).MinimizeToSysTray, "to the tray")
        ' Closing saves both settings, which the next window reads back.
        Form.Close()
        Dim Again = ShowMainForm()
        Assert.True(Again.TopMost, "on top again")
        Assert.True(TrayManager(Again).MinimizeToSysTray AndAlso Again.chkMinimizeToSysTray.Checked, "to the tray again")
        ' Cleared so later tests that share the settings start with both unticked.
        Again.chkKeepWindowOnTop.Checked = False
        Again.chkMinimizeToSysTray.Checked = False
    End Sub

    Private Shared Function TrayManager(Form As frmMain) As NorthernApex.MinToSysTrayMgr
        ' Reads the form's private tray manager by reflection, since minimizing can't be observed
        ' here.
        Return CType(GetType(frmMain).GetField("_minToSysTrayManager", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Form), NorthernApex.MinToSysTrayMgr)
    End Function

    <Fact>
    Public Sub ExitIsRefusedWhileTheClosingStateIsY()
        Dim Form = ShowMainForm()
        ' While the closing state is "y", Exit leaves the window open; an empty state lets it
        ' close and dispose.
        Global.My.MySettings.Default.IsClosingState = "y"
        Form.mnuFileExit.PerformClick()
        Assert.True(Form.Visible)
        Global.My.MySettings.Default.IsClosingState = ""
        Form.mnuFileExit.PerformClick()
        Assert.True(Form.IsDisposed)
    End Sub

End Class

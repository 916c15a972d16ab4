Imports CabineTRACKHostLibrary
Imports CabineTRACK_Host_UI

''' <summary>
''' frmEditStation's rules: its validators, the duplicate checks against the other stations, and the
''' alias and monitoring panels. A form that saves closes itself.
''' </summary>
<Collection("MainForm")>
Public Class EditStationRulesTests
    Implements IDisposable

    Private Shared ReadOnly StationA As New StationConfig With {.Name = "A", .Description = "a", .StationIpAddress = "10.0.0.1", .StationId = 7600, .TagActivityMin = 3}
    Private Shared ReadOnly StationB As New StationConfig With {.Name = "B", .Description = "b", .StationIpAddress = "0.0.0.0", .StationId = 7601, .StationAlias = "Line B"}

    ''' <summary>
    ''' A Nothing station opens an empty editor for a new one. A and B are always the other
    ''' stations, and a given Name also fills a description and an address that neither of them
    ''' uses.
    ''' </summary>
    Private Shared Function Open(Station As StationConfig, Optional Name As String = Nothing) As frmEditStation
        Dim Editor As New frmEditStation(Station, New List(Of StationConfig) From {StationA, StationB})
        Editor.Show()
        If Name IsNot Nothing Then
            Editor.txtName.Text = Name
            Editor.txtDescription.Text = Name & " station"
            Editor.txtIPAddress.Text = "10.0.0.9"
        End If
        Return Editor
    End Function

    ''' <summary>
    ''' Gives the message box text, or Nothing when none appeared; Nothing together with IsDisposed
    ''' shows whether the form saved.
    ''' </summary>
    Private Shared Function ClickOK(Editor As frmEditStation) As String
        Return MessageOf(Sub() Editor.btnOK.PerformClick())
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' ToList takes a copy first, because closing a form changes OpenForms while the loop runs.
        For Each Editor In Application.OpenForms.OfType(Of frmEditStation)().ToList()
            Editor.Close()
        Next
    End Sub

    <Fact>
    Public Sub DuplicateNameAddressAndIdAreRefusedButTheSharedZeroAddressAndTheStationItselfAreNot()
        Dim Editor = Open(Nothing, "A")
        ' The name is checked first; the address and id are checked only once the name passes.
        Assert.Equal("This Station Name, 'A', has already been used on another station.", ClickOK(Editor))
        Editor.txtName.Text = "C"
        Editor.txtIPAddress.Text = "10.0.0.1"
        Assert.Equal("This IP Address, '10.0.0.1', has already been used on station 'A'.", ClickOK(Editor))
        Editor.txtIPAddress.Text = "0.0.0.0"
        Editor.txtStationId.Text = "7600"
        Assert.StartsWith("This StationID value, '7600', has already been used on station 'A'.", ClickOK(Editor))
        Editor.txtStationId.Text = "7700"
        ' 7700 is unused, so the form saves without a message and closes itself.
        Assert.Null(ClickOK(Editor))
        Assert.True(Editor.IsDisposed)
        Assert.Equal("C 0.0.0.0 7700", String.Join(" ", Editor.StnConfig.Name, Editor.StnConfig.StationIpAddress, Editor.StnConfig.StationId))
        ' A opened against a list that contains A: its own name, address and id do not count as
        ' duplicates.
        Dim Itself = Open(StationA)
        Assert.False(Itself.txtName.Enabled)
        Assert.Null(ClickOK(Itself))
        Assert.True(Itself.IsDisposed)
    End Sub

    <Fact>
    Public Sub AnEmptyDescriptionAndAnIdBelow7500AreRefusedAndAStoredOneIsShownEmpty()
        Dim Editor = Open(Nothing, "C")
        Editor.txtDescription.Text = ""
        ' With an empty description OK is disabled; a click on it anyway shows nothing and leaves
        ' the form open.
        Assert.False(Editor.btnOK.Enabled)
        Editor.txtIPAddress.Text = "10.0.0.8"
        Assert.Null(ClickOK(Editor))
        Assert.False(Editor.IsDisposed, "an empty description")
        Editor.txtDescription.Text = "c"
        ' 7499 is refused without any message; 7500, the lowest id accepted, saves.
        Editor.txtStationId.Text = "7499"
        Editor.txtIPAddress.Text = "10.0.0.7"
        Assert.Null(ClickOK(Editor))
        Assert.False(Editor.IsDisposed, "an id below 7500")
        Editor.txtStationId.Text = "7500"
        Assert.Null(ClickOK(Editor))
        Assert.Equal(7500UI, Editor.StnConfig.StationId)
        ' A stored id below 7500, here 12, is shown as an empty box.
        Assert.Equal("", Open(New StationConfig With {.Name = "D", .StationId = 12}).txtStationId.Text)
    End Sub

    <Fact>
    Public Sub TheAliasPanelRefusesAnEmptyAliasAndDropsTheStoredOneWhenUnticked()
        Dim Editor = Open(Nothing, "C")
        Editor.cbEnableStationAlias.Checked = True
        ' Ticking the alias box with no name gives this panel error, and the form stays open.
        Assert.StartsWith("An error has been detected in the 'Station Alias' panel.", ClickOK(Editor))
        Editor.txtStationAliasName.Text = "Line C"
        Assert.Null(ClickOK(Editor))
        Assert.Equal("Line C", Editor.StnConfig.StationAlias)
        Dim Stored = Open(StationB)
        Assert.Equal("Line B", Stored.txtStationAliasName.Text)
        ' B's stored alias is shown, and unticking drops it, so the saved alias is Nothing.
        Stored.cbEnableStationAlias.Checked = False
        Assert.Null(ClickOK(Stored))
        Assert.Null(Stored.StnConfig.StationAlias)
    End Sub

    <Fact>
    Public Sub TheMonitoringPanelIsCheckedOnlyWhileAlarmsAreActive()
        Dim Editor = Open(Nothing, "C")
        Editor.cbAlarmNotificationsActive.Checked = True
        Editor.txtTagActivityMin.Text = "x"
        Editor.txtGroupName.Text = "Glaze"
        Assert.StartsWith("An error has been detected in the 'Monitoring Details' panel.", ClickOK(Editor))
        ' On a panel error, focus goes to the box that failed.
        Assert.Same(Editor.txtTagActivityMin, Editor.ActiveControl)
        Editor.txtTagActivityMin.Text = "2"
        Editor.txtTagActivityMax.Text = "9"
        ' With the min fixed the panel passes and the form saves with all four values: True,
        ' Glaze, 2 and 9.
        Assert.Null(ClickOK(Editor))
        Assert.Equal("True Glaze 2 9", String.Join(" ", Editor.StnConfig.AlarmNotificationsActive, Editor.StnConfig.GroupName, Editor.StnConfig.TagActivityMin, Editor.StnConfig.TagActivityMax))
        Dim Inactive = Open(StationA)
        ' A has alarms inactive, so its panel is disabled; its stored TagActivityMin of 3 still
        ' survives the save.
        Assert.False(Inactive.grpMonitorDetails.Enabled)
        Assert.Null(ClickOK(Inactive))
        Assert.Equal("False 3", String.Join(" ", Inactive.StnConfig.AlarmNotificationsActive, Inactive.StnConfig.TagActivityMin))
        ' Text left in a box whose check went with the alarms is no number, and gives 0.
        Dim Unticked = Open(Nothing, "D")
        Unticked.cbAlarmNotificationsActive.Checked = True
        Unticked.txtTagActivityMin.Text = "x"
        Unticked.cbAlarmNotificationsActive.Checked = False
        Unticked.txtDescription.Text = "d"
        ' The unticked panel is not checked, so the "x" passes; it is saved as 0.
        Assert.Null(ClickOK(Unticked))
        Assert.Equal("False 0", String.Join(" ", Unticked.StnConfig.AlarmNotificationsActive, Unticked.StnConfig.TagActivityMin))
    End Sub

End Class

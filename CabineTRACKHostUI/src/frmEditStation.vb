' Shows a dialog that adds a new station or edits an existing one, checks its values against the
' other stations, and then hands back a newly built StationConfig. The constructor takes the
' station, or Nothing for a new one, and the list of existing stations. Loading the form fills the
' boxes and sets up FormValidator instances: one for the main fields, and one each for the alias
' and monitoring panels, which are built and dropped as their checkboxes change. OK runs the main
' validator, then SaveChanges, then CopyValuesToConfigRecord, and only then sets DialogResult.OK.
Imports RenleTro.Windows.Forms
Imports CabineTRACKHostLibrary

Namespace CabineTRACK_Host_UI
Public Class frmEditStation

    ''' <summary>
    ''' Lowest StationId the ID box is registered with; a stored ID below it, such as 0, is shown as
    ''' an empty box.
    ''' </summary>
    Private Const C_MINSTATIONIDVALUE As Integer = 7500

    ''' <summary>
    ''' Station being edited, or Nothing when adding; after OK it refers to a new object built from
    ''' the boxes, not the one passed in.
    ''' </summary>
    Private _StnConfig As StationConfig
    ''' <summary>
    ''' Stations that the name, IP address and StationId are checked against; this form only reads
    ''' it.
    ''' </summary>
    Private ReadOnly _StnList As List(Of StationConfig)

    Private _Validator As FormValidator
    ''' <summary>
    ''' Validator for the alias box, built at load or when the alias checkbox is ticked, and set
    ''' back to Nothing when it is unticked.
    ''' </summary>
    Private _ValidatorAliasName As FormValidator
    ''' <summary>
    ''' Validator for the monitoring boxes; it stays Nothing until alarm notifications are turned
    ''' on, and is cleared again when they are turned off.
    ''' </summary>
    Private _ValidatorGroupName As FormValidator

    ''' <summary>
    ''' Gets or sets the StationConfig object currently being displayed.
    ''' </summary>
    Public Property StnConfig As StationConfig
        Get
            Return _StnConfig

        End Get
        Set(value As StationConfig)
            _StnConfig = value

        End Set
    End Property

    ''' <summary>
    ''' Creates the form for the given station and the list of existing stations.
    ''' </summary>
    Public Sub New(StnConfig As StationConfig, StnList As List(Of StationConfig))

        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _StnConfig = StnConfig
        ' The list is held by reference, so SaveChanges checks against the caller's entries as
        ' they are when OK is pressed.
        _StnList = StnList

    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)

        MyBase.OnLoad(e)

        ' A missing config means a new station; the same test later decides that the name box is
        ' editable.
        Text = If(_StnConfig Is Nothing, My.Resources.AddNewStation, My.Resources.EditStation)

        Call RegisterControlsForValidation()

    End Sub

    ''' <summary>
    ''' Handles the button click for the OK button.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click

        ' Each stage can stop the close: the main validator first, then the cross-station and
        ' panel checks. The record is rebuilt only after both pass, so a failed check leaves
        ' StnConfig as it was.
        If _Validator.ValidateForm() Then
            If SaveChanges() Then
                Call CopyValuesToConfigRecord()

                ' Cancel never sets this, so the caller can tell an accepted edit from a closed
                ' dialog.
                DialogResult = DialogResult.OK

                Call Close()

            End If

        End If

    End Sub

    ''' <summary>
    ''' Handles the button click for the Cancel button.
    ''' </summary>
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click

        Call Close()

    End Sub

    Private Sub ControlValidated(ctl As Control, IsValid As Boolean)

        ' Every validator that wires this handler drives the same button, so the OK button follows
        ' whichever control was reported last, not the whole form.
        btnOK.Enabled = IsValid

    End Sub

    ''' <summary>
    ''' Registers the controls on the form for validation.
    ''' </summary>
    Private Sub RegisterControlsForValidation()

        _Validator = New FormValidator()

        AddHandler _Validator.ControlValidated, AddressOf ControlValidated

        ' SaveChanges treats the name as the station's identity, so it can only be typed when
        ' adding.
        txtName.Enabled = _StnConfig Is Nothing

        ' A blank StationConfig supplies starting values when adding, so the registrations below
        ' need no Nothing checks.
        Dim stnCfg As StationConfig = New StationConfig()

        If Me._StnConfig IsNot Nothing Then
            stnCfg = Me._StnConfig
        End If

        Call _Validator.RegisterTextBox(txtName, stnCfg.Name, "Name", True)

        Call _Validator.RegisterTextBox(txtDescription, stnCfg.Description, "Description", True)

        Call _Validator.RegisterTextBoxForIPAddress(txtIPAddress, stnCfg.StationIpAddress)

        Call _Validator.RegisterTextBoxForIntegerValueInRange(txtStationId, stnCfg.StationId, C_MINSTATIONIDVALUE, True, False)

        ' Example: a new station's ID of 0 is below 7500, so the box starts empty instead of
        ' showing a value under the minimum passed above.
        If stnCfg.StationId < C_MINSTATIONIDVALUE Then
            txtStationId.Text = ""
        End If

        ' The text is filled before the box is ticked. If the tick changes the state, the
        ' CheckedChanged handler builds the alias validator from text already in the box.
        If (Util.IsNotNullOrEmpty(stnCfg.StationAlias)) Then
            txtStationAliasName.Text = stnCfg.StationAlias
            pnlAliasName.Enabled = True
            cbEnableStationAlias.Checked = True
        Else
            cbEnableStationAlias.Checked = False
            pnlAliasName.Enabled = False

            ' Built while the panel is off. The checkbox handler only builds a validator when the
            ' field is Nothing, so a later tick reuses this one.
            _ValidatorAliasName = New FormValidator()

            Call _ValidatorAliasName.RegisterTextBox(txtStationAliasName, stnCfg.StationAlias, "Name", True)

        End If


        ' If alarms are off, the monitoring boxes are only filled with the stored values. Their
        ' validator is built when the checkbox is first ticked. Ticking it here runs its handler,
        ' whose validator this one replaces: the handler's is unwired, this one wired in its place.
        If stnCfg.AlarmNotificationsActive Then
            cbAlarmNotificationsActive.Checked = True
            grpMonitorDetails.Enabled = True

            cbDoNotMonitorAfterHours.Checked = stnCfg.DoNotMonitorAfterHours

            If _ValidatorGroupName IsNot Nothing Then RemoveHandler _ValidatorGroupName.ControlValidated, AddressOf ControlValidated
            _ValidatorGroupName = New FormValidator()
            Call _ValidatorGroupName.RegisterTextBox(txtGroupName, stnCfg.GroupName, AddressOf ValidateGroupName, True)

            Call _ValidatorGroupName.RegisterTextBoxForIntegerValueInRange(txtTagActivityMin, stnCfg.TagActivityMin)
            Call _ValidatorGroupName.RegisterTextBoxForIntegerValueInRange(txtTagActivityMax, stnCfg.TagActivityMax)
            Call _ValidatorGroupName.RegisterTextBoxForIntegerValueInRange(txtTagActivityTimePeriod, stnCfg.TagActivityTimePeriod)
            AddHandler _ValidatorGroupName.ControlValidated, AddressOf ControlValidated

        Else

            grpMonitorDetails.Enabled = False
            cbAlarmNotificationsActive.Checked = False
            cbDoNotMonitorAfterHours.Checked = False

            txtGroupName.Text = stnCfg.GroupName

            txtTagActivityMin.Text = stnCfg.TagActivityMin.ToString()
            txtTagActivityMax.Text = stnCfg.TagActivityMax.ToString()
            txtTagActivityTimePeriod.Text = stnCfg.TagActivityTimePeriod.ToString()

        End If

    End Sub

    Private Function SaveChanges() As Boolean

        ' Trimmed so that spaces around a name cannot make it look new.
        Dim stnName As String = Trim(txtName.Text)

        ' Only a new station is checked for a repeated name. When editing, the name box is locked
        ' and the station's own entry carries the same name.
        If txtName.Enabled Then

            For Each stnCfg As StationConfig In _StnList
                If stnName = stnCfg.Name Then
                    Const msg As String = "This Station Name, '{0}', has already been used on another station."
                    MessageBox.Show(String.Format(msg, stnName), My.Resources.Caption_Error, MessageBoxButtons.OK, MessageBoxIcon.Stop)
                    Return False

                End If
            Next

        End If

        Dim stnIpAddress As String = Trim(txtIPAddress.Text)

        If stnIpAddress <> "0.0.0.0" Then

            For Each stnCfg As StationConfig In _StnList
                If stnName <> stnCfg.Name Then
                    If stnIpAddress = stnCfg.StationIpAddress Then
                        Const msg As String = "This IP Address, '{0}', has already been used on station '{1}'."
                        MessageBox.Show(String.Format(msg, stnIpAddress, stnCfg.Name), My.Resources.Caption_Error, MessageBoxButtons.OK, MessageBoxIcon.Stop)
                        Return False

                    End If
                End If
            Next

        End If

        If Not String.IsNullOrEmpty(txtStationId.Text) Then

            ' SaveChanges runs only after the main validator has passed in btnOK_Click; that
            ' validator covers this box.
            Dim stnId As Integer = CInt(txtStationId.Text)

            For Each stnCfg As StationConfig In _StnList
                If stnName <> stnCfg.Name AndAlso stnId = stnCfg.StationId Then
                    Const msg As String = "This StationID value, '{0}', has already been used on station '{1}'. You must use a unique StationID for each station." & vbCrLf & vbCrLf _
                        & "No changes have been made."

                    MessageBox.Show(String.Format(msg, stnId, stnCfg.Name), My.Resources.Caption_Error, MessageBoxButtons.OK, MessageBoxIcon.Stop)
                    Return False

                End If
            Next

        End If

        ' A panel's validator is consulted only while that panel is switched on, so values left in
        ' a disabled panel never block the save.
        If cbEnableStationAlias.Checked Then
            If Not _ValidatorAliasName.ValidateForm() Then
                MessageBox.Show("An error has been detected in the 'Station Alias' panel." & vbCrLf & vbCrLf & "Make sure input values are in the valid range.", My.Resources.Caption_Error, MessageBoxButtons.OK, MessageBoxIcon.Error)

                txtStationAliasName.Focus()

                Return False

            End If
        End If

        If cbAlarmNotificationsActive.Checked Then
            If Not _ValidatorGroupName.ValidateForm() Then
                MessageBox.Show("An error has been detected in the 'Monitoring Details' panel." & vbCrLf & vbCrLf & "Make sure input values are in the valid range.", My.Resources.Caption_Error, MessageBoxButtons.OK, MessageBoxIcon.Error)

                ' Focus goes to the first failing monitoring box, so the user lands on the value
                ' to correct.
                _ValidatorGroupName.FirstInvalidControl.Focus()

                Return False

            End If
        End If

        Return True

    End Function

    Private Sub CopyValuesToConfigRecord()

        ' Validated again so a record is built only from boxes that pass; on failure _StnConfig
        ' keeps its previous object.
        If _Validator.ValidateForm Then

            ' A new object is filled rather than the stored one. Fields not set below keep
            ' StationConfig's defaults, and the object given to the constructor is not changed
            ' here.
            Me._StnConfig = New StationConfig()

            Me._StnConfig.Name = Trim(txtName.Text)
            Me._StnConfig.Description = Trim(txtDescription.Text)

            Me._StnConfig.StationIpAddress = Trim(txtIPAddress.Text)

            If Not String.IsNullOrEmpty(txtStationId.Text) Then
                Me._StnConfig.StationId = CInt(txtStationId.Text)
            Else
                ' An empty box stores Nothing, the default value of the StationId type.
                Me._StnConfig.StationId = Nothing

            End If

            ' With the alias off, StationAlias keeps its default rather than any text left in the
            ' box.
            If cbEnableStationAlias.Checked Then
                Me._StnConfig.StationAlias = Trim(txtStationAliasName.Text)
            End If

            Me._StnConfig.AlarmNotificationsActive = cbAlarmNotificationsActive.Checked
            Me._StnConfig.DoNotMonitorAfterHours = cbDoNotMonitorAfterHours.Checked
            ' Unlike the other text values, the group name is stored untrimmed.
            Me._StnConfig.GroupName = txtGroupName.Text

            ' These boxes are parsed whether or not alarms are active. When alarms are off, no
            ' validator checks them, so text that is no whole number gives 0.
            Integer.TryParse(txtTagActivityMin.Text, Me._StnConfig.TagActivityMin)
            Integer.TryParse(txtTagActivityMax.Text, Me._StnConfig.TagActivityMax)
            Integer.TryParse(txtTagActivityTimePeriod.Text, Me._StnConfig.TagActivityTimePeriod)

        End If

    End Sub

    Private Sub cbEnableStationAlias_CheckedChanged(sender As Object, e As EventArgs) Handles cbEnableStationAlias.CheckedChanged

        pnlAliasName.Enabled = cbEnableStationAlias.Checked

        If cbEnableStationAlias.Checked Then

            ' Built once per tick; it takes the box's current text as its starting value.
            If _ValidatorAliasName Is Nothing Then
                _ValidatorAliasName = New FormValidator()

                Call _ValidatorAliasName.RegisterTextBox(txtStationAliasName, txtStationAliasName.Text, "Name", True)

                AddHandler _ValidatorAliasName.ControlValidated, AddressOf ControlValidated

            End If

        ElseIf _ValidatorAliasName IsNot Nothing Then

            ' Unwired before it is dropped, so the discarded validator can no longer switch the OK
            ' button.
            RemoveHandler _ValidatorAliasName.ControlValidated, AddressOf ControlValidated

            _ValidatorAliasName = Nothing

        End If

    End Sub

    Private Sub cbAlarmNotificationsActive_CheckedChanged(sender As Object, e As EventArgs) Handles cbAlarmNotificationsActive.CheckedChanged

        grpMonitorDetails.Enabled = cbAlarmNotificationsActive.Checked

        If cbAlarmNotificationsActive.Checked Then

            If _ValidatorGroupName Is Nothing Then

                _ValidatorGroupName = New FormValidator()

                ' Values come from the stored station, or a blank one when adding. Each rebuild
                ' also resets the after-hours checkbox to the stored value.
                Dim stnCfg As StationConfig = If(_StnConfig, New StationConfig())

                cbDoNotMonitorAfterHours.Checked = stnCfg.DoNotMonitorAfterHours

                Call _ValidatorGroupName.RegisterTextBox(txtGroupName, stnCfg.GroupName, AddressOf ValidateGroupName, True)

                Call _ValidatorGroupName.RegisterTextBoxForIntegerValueInRange(txtTagActivityMin, stnCfg.TagActivityMin)
                Call _ValidatorGroupName.RegisterTextBoxForIntegerValueInRange(txtTagActivityMax, stnCfg.TagActivityMax)
                Call _ValidatorGroupName.RegisterTextBoxForIntegerValueInRange(txtTagActivityTimePeriod, stnCfg.TagActivityTimePeriod)

                AddHandler _ValidatorGroupName.ControlValidated, AddressOf ControlValidated

            End If

        ElseIf _ValidatorGroupName IsNot Nothing Then

            ' Dropping the validator makes the next tick build a fresh one from the stored values.
            RemoveHandler _ValidatorGroupName.ControlValidated, AddressOf ControlValidated

            _ValidatorGroupName = Nothing

        End If

    End Sub

    Private Function ValidateGroupName(ctl As Control) As Boolean

        ' Accepts any text, so this callback never fails the group name box.
        Return True

    End Function

End Class
End Namespace

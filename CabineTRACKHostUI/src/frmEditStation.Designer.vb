Namespace CabineTRACK_Host_UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditStation
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditStation))
        Me.lblName = New System.Windows.Forms.Label()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.txtDescription = New System.Windows.Forms.TextBox()
        Me.lblIPAddress = New System.Windows.Forms.Label()
        Me.txtIPAddress = New System.Windows.Forms.TextBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.lblSeparator = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtStationAliasName = New System.Windows.Forms.TextBox()
        Me.cbEnableStationAlias = New System.Windows.Forms.CheckBox()
        Me.pnlAliasName = New System.Windows.Forms.Panel()
        Me.grpMonitorDetails = New System.Windows.Forms.GroupBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtTagActivityTimePeriod = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtTagActivityMax = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtTagActivityMin = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtGroupName = New System.Windows.Forms.TextBox()
        Me.cbDoNotMonitorAfterHours = New System.Windows.Forms.CheckBox()
        Me.cbAlarmNotificationsActive = New System.Windows.Forms.CheckBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtStationId = New System.Windows.Forms.TextBox()
        Me.pnlAliasName.SuspendLayout()
        Me.grpMonitorDetails.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblName
        '
        Me.lblName.AutoSize = True
        Me.lblName.Location = New System.Drawing.Point(15, 42)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(40, 13)
        Me.lblName.TabIndex = 0
        Me.lblName.Text = "Name:"
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(113, 39)
        Me.txtName.MaxLength = 50
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(300, 20)
        Me.txtName.TabIndex = 1
        '
        'lblDescription
        '
        Me.lblDescription.AutoSize = True
        Me.lblDescription.Location = New System.Drawing.Point(15, 87)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(63, 13)
        Me.lblDescription.TabIndex = 2
        Me.lblDescription.Text = "Description:"
        '
        'txtDescription
        '
        Me.txtDescription.Location = New System.Drawing.Point(113, 84)
        Me.txtDescription.MaxLength = 100
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.Size = New System.Drawing.Size(300, 20)
        Me.txtDescription.TabIndex = 3
        '
        'lblIPAddress
        '
        Me.lblIPAddress.AutoSize = True
        Me.lblIPAddress.Location = New System.Drawing.Point(15, 129)
        Me.lblIPAddress.Name = "lblIPAddress"
        Me.lblIPAddress.Size = New System.Drawing.Size(61, 13)
        Me.lblIPAddress.TabIndex = 4
        Me.lblIPAddress.Text = "IP Address:"
        '
        'txtIPAddress
        '
        Me.txtIPAddress.Location = New System.Drawing.Point(113, 126)
        Me.txtIPAddress.MaxLength = 15
        Me.txtIPAddress.Name = "txtIPAddress"
        Me.txtIPAddress.Size = New System.Drawing.Size(300, 20)
        Me.txtIPAddress.TabIndex = 5
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(113, 466)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(141, 23)
        Me.btnOK.TabIndex = 8
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(272, 466)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(141, 23)
        Me.btnCancel.TabIndex = 9
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'lblSeparator
        '
        Me.lblSeparator.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSeparator.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSeparator.Location = New System.Drawing.Point(12, 212)
        Me.lblSeparator.Name = "lblSeparator"
        Me.lblSeparator.Size = New System.Drawing.Size(406, 2)
        Me.lblSeparator.TabIndex = 10
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 6)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(68, 13)
        Me.Label1.TabIndex = 11
        Me.Label1.Text = "Station Alias"
        '
        'txtStationAliasName
        '
        Me.txtStationAliasName.Location = New System.Drawing.Point(78, 3)
        Me.txtStationAliasName.MaxLength = 50
        Me.txtStationAliasName.Name = "txtStationAliasName"
        Me.txtStationAliasName.Size = New System.Drawing.Size(291, 20)
        Me.txtStationAliasName.TabIndex = 1
        '
        'cbEnableStationAlias
        '
        Me.cbEnableStationAlias.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbEnableStationAlias.AutoSize = True
        Me.cbEnableStationAlias.Location = New System.Drawing.Point(15, 175)
        Me.cbEnableStationAlias.Name = "cbEnableStationAlias"
        Me.cbEnableStationAlias.Size = New System.Drawing.Size(60, 17)
        Me.cbEnableStationAlias.TabIndex = 13
        Me.cbEnableStationAlias.Text = "Enable"
        Me.cbEnableStationAlias.UseVisualStyleBackColor = True
        '
        'pnlAliasName
        '
        Me.pnlAliasName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlAliasName.Controls.Add(Me.txtStationAliasName)
        Me.pnlAliasName.Controls.Add(Me.Label1)
        Me.pnlAliasName.Location = New System.Drawing.Point(178, 170)
        Me.pnlAliasName.Name = "pnlAliasName"
        Me.pnlAliasName.Size = New System.Drawing.Size(375, 30)
        Me.pnlAliasName.TabIndex = 14
        '
        'grpMonitorDetails
        '
        Me.grpMonitorDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpMonitorDetails.Controls.Add(Me.Label5)
        Me.grpMonitorDetails.Controls.Add(Me.txtTagActivityTimePeriod)
        Me.grpMonitorDetails.Controls.Add(Me.Label4)
        Me.grpMonitorDetails.Controls.Add(Me.txtTagActivityMax)
        Me.grpMonitorDetails.Controls.Add(Me.Label3)
        Me.grpMonitorDetails.Controls.Add(Me.txtTagActivityMin)
        Me.grpMonitorDetails.Controls.Add(Me.Label2)
        Me.grpMonitorDetails.Controls.Add(Me.txtGroupName)
        Me.grpMonitorDetails.Controls.Add(Me.cbDoNotMonitorAfterHours)
        Me.grpMonitorDetails.Location = New System.Drawing.Point(12, 245)
        Me.grpMonitorDetails.Name = "grpMonitorDetails"
        Me.grpMonitorDetails.Size = New System.Drawing.Size(406, 215)
        Me.grpMonitorDetails.TabIndex = 15
        Me.grpMonitorDetails.TabStop = False
        Me.grpMonitorDetails.Text = "Monitoring Details"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(5, 185)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(153, 13)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "Tag Activity - Time Period (mins)"
        '
        'txtTagActivityTimePeriod
        '
        Me.txtTagActivityTimePeriod.Location = New System.Drawing.Point(185, 182)
        Me.txtTagActivityTimePeriod.Name = "txtTagActivityTimePeriod"
        Me.txtTagActivityTimePeriod.Size = New System.Drawing.Size(111, 20)
        Me.txtTagActivityTimePeriod.TabIndex = 10
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 127)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(123, 13)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "Tag Activity - Maximum:"
        '
        'txtTagActivityMax
        '
        Me.txtTagActivityMax.Location = New System.Drawing.Point(185, 124)
        Me.txtTagActivityMax.Name = "txtTagActivityMax"
        Me.txtTagActivityMax.Size = New System.Drawing.Size(111, 20)
        Me.txtTagActivityMax.TabIndex = 8
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 91)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(120, 13)
        Me.Label3.TabIndex = 21
        Me.Label3.Text = "Tag Activity - Minimum:"
        '
        'txtTagActivityMin
        '
        Me.txtTagActivityMin.Location = New System.Drawing.Point(185, 88)
        Me.txtTagActivityMin.Name = "txtTagActivityMin"
        Me.txtTagActivityMin.Size = New System.Drawing.Size(111, 20)
        Me.txtTagActivityMin.TabIndex = 22
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(64, 13)
        Me.Label2.TabIndex = 20
        Me.Label2.Text = "Group Name"
        '
        'txtGroupName
        '
        Me.txtGroupName.Location = New System.Drawing.Point(185, 21)
        Me.txtGroupName.MaxLength = 50
        Me.txtGroupName.Name = "txtGroupName"
        Me.txtGroupName.Size = New System.Drawing.Size(211, 20)
        Me.txtGroupName.TabIndex = 19
        '
        'cbDoNotMonitorAfterHours
        '
        Me.cbDoNotMonitorAfterHours.AutoSize = True
        Me.cbDoNotMonitorAfterHours.Location = New System.Drawing.Point(185, 54)
        Me.cbDoNotMonitorAfterHours.Name = "cbDoNotMonitorAfterHours"
        Me.cbDoNotMonitorAfterHours.Size = New System.Drawing.Size(156, 17)
        Me.cbDoNotMonitorAfterHours.TabIndex = 18
        Me.cbDoNotMonitorAfterHours.Text = "Do Not Monitor After Hours"
        Me.cbDoNotMonitorAfterHours.UseVisualStyleBackColor = True
        '
        'cbAlarmNotificationsActive
        '
        Me.cbAlarmNotificationsActive.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbAlarmNotificationsActive.AutoSize = True
        Me.cbAlarmNotificationsActive.Location = New System.Drawing.Point(15, 222)
        Me.cbAlarmNotificationsActive.Name = "cbAlarmNotificationsActive"
        Me.cbAlarmNotificationsActive.Size = New System.Drawing.Size(154, 17)
        Me.cbAlarmNotificationsActive.TabIndex = 17
        Me.cbAlarmNotificationsActive.Text = "Alarm Notifications Active"
        Me.cbAlarmNotificationsActive.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(15, 15)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(64, 13)
        Me.Label6.TabIndex = 16
        Me.Label6.Text = "Station ID ***"
        '
        'txtStationId
        '
        Me.txtStationId.Location = New System.Drawing.Point(113, 12)
        Me.txtStationId.MaxLength = 9
        Me.txtStationId.Name = "txtStationId"
        Me.txtStationId.Size = New System.Drawing.Size(88, 20)
        Me.txtStationId.TabIndex = 17
        '
        'frmEditStation
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(559, 501)
        Me.ControlBox = False
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtStationId)
        Me.Controls.Add(Me.cbAlarmNotificationsActive)
        Me.Controls.Add(Me.grpMonitorDetails)
        Me.Controls.Add(Me.pnlAliasName)
        Me.Controls.Add(Me.cbEnableStationAlias)
        Me.Controls.Add(Me.lblName)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.lblDescription)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.lblIPAddress)
        Me.Controls.Add(Me.txtIPAddress)
        Me.Controls.Add(Me.lblSeparator)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmEditStation"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Add a New Station"
        Me.pnlAliasName.ResumeLayout(False)
        Me.pnlAliasName.PerformLayout()
        Me.grpMonitorDetails.ResumeLayout(False)
        Me.grpMonitorDetails.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents lblIPAddress As System.Windows.Forms.Label
    Friend WithEvents txtIPAddress As System.Windows.Forms.TextBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblSeparator As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtStationAliasName As System.Windows.Forms.TextBox
    Friend WithEvents cbEnableStationAlias As System.Windows.Forms.CheckBox
    Friend WithEvents pnlAliasName As System.Windows.Forms.Panel
    Friend WithEvents grpMonitorDetails As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtTagActivityMin As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtGroupName As System.Windows.Forms.TextBox
    Friend WithEvents cbDoNotMonitorAfterHours As System.Windows.Forms.CheckBox
    Friend WithEvents cbAlarmNotificationsActive As System.Windows.Forms.CheckBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtTagActivityTimePeriod As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtTagActivityMax As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtStationId As System.Windows.Forms.TextBox
End Class
End Namespace

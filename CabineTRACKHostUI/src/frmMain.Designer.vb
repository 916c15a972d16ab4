Namespace CabineTRACK_Host_UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Public Sub New()
        InitializeComponent()
        _minToSysTrayManager = New NorthernApex.MinToSysTrayMgr(Me)
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso _components IsNot Nothing Then
            _components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents lblAgentStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblInstances As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblCustomers As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents UcPropLink1 As NorthernApex.ucPropLink
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ManageFundsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ServiceSettingsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DatabaseConnectionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CustomisationsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImportCustomerDataToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenLogsFolderToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CustomerManagementToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ViewLicensesInDatabaseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents activeInstancesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ActiveInstancesToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OnlineToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OfflineToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DueForUpdateToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CreateUpgradeScriptToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ViewTaskQueueToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PushToAllOnlineLicensesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ImportInstancesFromDatabaseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PushCustomerDataUpdateTasksToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PushInstanceUpdateTasksToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ChangePasswordToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InstancesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ViewInstanceDetailsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RunSQLToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SendInstanceRestartToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AttachAnotherInstanceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UpdateInstanceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InstanceToolStripComboBox1 As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents VersionInformationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowChangeLogToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CheckForUpdatesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OnlineToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OfflineToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AllToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DueForUpdateToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DataGrid_Instances As System.Windows.Forms.DataGridView
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents cmdRestoreLicenseFile As NorthernApex.ucXPButton
    Friend WithEvents ucXPButton7 As NorthernApex.ucXPButton
    Friend WithEvents cmdInstanceDetails As NorthernApex.ucXPButton
    Friend WithEvents cmdRefreshInstances As NorthernApex.ucXPButton
    Friend WithEvents cmdClick As NorthernApex.ucXPButton
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents CustomerGrid As System.Windows.Forms.DataGridView
    Friend WithEvents ColCustID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colBusinessName As System.Windows.Forms.DataGridViewLinkColumn
    Friend WithEvents ColtrueName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColAddressLine1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColAddressLine2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColPostCode As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColPhoneNumber As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColEmailAddress As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColDeveloper As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColSystemFileLocation As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColDataFileLocation As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColNotes As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColSummary As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColbReduced As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents ColdtReduced As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ucXPButton8 As NorthernApex.ucXPButton
    Friend WithEvents cmdDelActivation As NorthernApex.ucXPButton
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents LogFileListbox As System.Windows.Forms.ListBox
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents JobGrid As System.Windows.Forms.DataGridView
    Friend WithEvents ColInstanceID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColJobType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColSql As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColBatchData As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColPositiveUpdate As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents JobGridContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents PushTaskToSelectedInstancesOnlyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdUnfinishedTasksOnly As System.Windows.Forms.CheckBox
    Friend WithEvents cmdAddJob As NorthernApex.ucXPButton
    Friend WithEvents cmdRefreshJobs As NorthernApex.ucXPButton
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents EnterpriseGrid As System.Windows.Forms.DataGridView
    Friend WithEvents gColEnterpriseID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents gColAvailableInstances As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents gColProduct As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents gColEndDate As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents gColValid As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents gColLastUpdated As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents gColNotes As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents addEnterprise As NorthernApex.ucXPButton
    Friend WithEvents UcXPButton3 As NorthernApex.ucXPButton
    Friend WithEvents HTMLStatusDisplay1 As NorthernApex.ucHTMLStatusDisplay
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents lblServiceStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblInstanceStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents FrameStationsList As System.Windows.Forms.GroupBox
    Friend WithEvents colAlias As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colConfig As System.Windows.Forms.DataGridViewTextBoxColumn
    'Other names of the station grid and of the status labels.

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.lblAgentStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lblInstances = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lblCustomers = New System.Windows.Forms.ToolStripStatusLabel()
        Me.UcPropLink1 = New NorthernApex.ucPropLink()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ManageFundsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ServiceSettingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DatabaseConnectionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CustomisationsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImportCustomerDataToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenLogsFolderToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CustomerManagementToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ViewLicensesInDatabaseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.activeInstancesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OnlineToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OfflineToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DueForUpdateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CreateUpgradeScriptToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ViewTaskQueueToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.PushToAllOnlineLicensesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.ImportInstancesFromDatabaseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.PushCustomerDataUpdateTasksToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PushInstanceUpdateTasksToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.ChangePasswordToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InstancesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ViewInstanceDetailsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RunSQLToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SendInstanceRestartToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AttachAnotherInstanceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UpdateInstanceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InstanceToolStripComboBox1 = New System.Windows.Forms.ToolStripComboBox()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.VersionInformationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowChangeLogToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CheckForUpdatesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ActiveInstancesToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.OnlineToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.OfflineToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.AllToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.DueForUpdateToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.DataGrid_Instances = New System.Windows.Forms.DataGridView()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.cmdRestoreLicenseFile = New NorthernApex.ucXPButton()
        Me.ucXPButton7 = New NorthernApex.ucXPButton()
        Me.cmdInstanceDetails = New NorthernApex.ucXPButton()
        Me.cmdRefreshInstances = New NorthernApex.ucXPButton()
        Me.cmdClick = New NorthernApex.ucXPButton()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.CustomerGrid = New System.Windows.Forms.DataGridView()
        Me.ColCustID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colBusinessName = New System.Windows.Forms.DataGridViewLinkColumn()
        Me.ColtrueName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColAddressLine1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColAddressLine2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColPostCode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColPhoneNumber = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColEmailAddress = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColDeveloper = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColSystemFileLocation = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColDataFileLocation = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColNotes = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColSummary = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColbReduced = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.ColdtReduced = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ucXPButton8 = New NorthernApex.ucXPButton()
        Me.cmdDelActivation = New NorthernApex.ucXPButton()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.LogFileListbox = New System.Windows.Forms.ListBox()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.JobGrid = New System.Windows.Forms.DataGridView()
        Me.ColInstanceID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColJobType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColSql = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColBatchData = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColPositiveUpdate = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.JobGridContextMenu = New System.Windows.Forms.ContextMenuStrip(Me._components)
        Me.PushTaskToSelectedInstancesOnlyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdUnfinishedTasksOnly = New System.Windows.Forms.CheckBox()
        Me.cmdAddJob = New NorthernApex.ucXPButton()
        Me.cmdRefreshJobs = New NorthernApex.ucXPButton()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.EnterpriseGrid = New System.Windows.Forms.DataGridView()
        Me.gColEnterpriseID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.gColAvailableInstances = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.gColProduct = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.gColEndDate = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.gColValid = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.gColLastUpdated = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.gColNotes = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.addEnterprise = New NorthernApex.ucXPButton()
        Me.UcXPButton3 = New NorthernApex.ucXPButton()
        Me.HTMLStatusDisplay1 = New NorthernApex.ucHTMLStatusDisplay()
        Me.Timer1 = New System.Windows.Forms.Timer(Me._components)
        Me.lblServiceStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lblInstanceStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.MenuBar = New System.Windows.Forms.MenuStrip()
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTools = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuToolsEditStations = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuToolsOptions = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ForceDatabaseUpdateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SetLogLevelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.StatusBar = New System.Windows.Forms.StatusStrip()
        Me.tsslDatabaseStatus2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsslDatabaseStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsslHostServiceStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsslMonitorServiceStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.FrameStationsList = New System.Windows.Forms.GroupBox()
        Me.dgvStationStatus = New System.Windows.Forms.DataGridView()
        Me.colName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colAlias = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDescription = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colIPStatus = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colState = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colStatus = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colAlarm = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colReader = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colConfig = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pnlStationStatus = New System.Windows.Forms.Panel()
        Me.chkKeepWindowOnTop = New System.Windows.Forms.CheckBox()
        Me.chkMinimizeToSysTray = New System.Windows.Forms.CheckBox()
        Me.MenuBar.SuspendLayout()
        Me.StatusBar.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.FrameStationsList.SuspendLayout()
        CType(Me.dgvStationStatus, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlStationStatus.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.DataGrid_Instances, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        CType(Me.CustomerGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage3.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        CType(Me.JobGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.JobGridContextMenu.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        CType(Me.EnterpriseGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblAgentStatus, Me.lblInstances, Me.lblCustomers, Me.lblServiceStatus, Me.lblInstanceStatus})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 971)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(1587, 31)
        Me.StatusStrip1.TabIndex = 0
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'lblAgentStatus
        '
        Me.lblAgentStatus.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.lblAgentStatus.BorderStyle = System.Windows.Forms.Border3DStyle.Sunken
        Me.lblAgentStatus.Font = New System.Drawing.Font("Palatino Linotype", 13.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAgentStatus.Margin = New System.Windows.Forms.Padding(5, 3, 5, 5)
        Me.lblAgentStatus.Name = "lblAgentStatus"
        Me.lblAgentStatus.Size = New System.Drawing.Size(360, 23)
        '
        'lblInstances
        '
        Me.lblInstances.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.lblInstances.BorderStyle = System.Windows.Forms.Border3DStyle.Sunken
        Me.lblInstances.Font = New System.Drawing.Font("Palatino Linotype", 13.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInstances.Margin = New System.Windows.Forms.Padding(5, 3, 5, 5)
        Me.lblInstances.Name = "lblInstances"
        Me.lblInstances.Size = New System.Drawing.Size(144, 23)
        '
        'lblCustomers
        '
        Me.lblCustomers.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.lblCustomers.BorderStyle = System.Windows.Forms.Border3DStyle.Sunken
        Me.lblCustomers.Font = New System.Drawing.Font("Palatino Linotype", 13.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCustomers.Margin = New System.Windows.Forms.Padding(5, 3, 5, 5)
        Me.lblCustomers.Name = "lblCustomers"
        Me.lblCustomers.Size = New System.Drawing.Size(140, 23)
        '
        'UcPropLink1
        '
        Me.UcPropLink1.Location = New System.Drawing.Point(848, 12)
        Me.UcPropLink1.Name = "UcPropLink1"
        Me.UcPropLink1.Size = New System.Drawing.Size(214, 40)
        Me.UcPropLink1.TabIndex = 1
        '
        'MenuStrip1
        '
        Me.MenuStrip1.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.CustomerManagementToolStripMenuItem, Me.InstancesToolStripMenuItem, Me.AboutToolStripMenuItem, Me.ActiveInstancesToolStripMenuItem1})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(1587, 35)
        Me.MenuStrip1.TabIndex = 2
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ManageFundsToolStripMenuItem, Me.CustomisationsToolStripMenuItem, Me.ToolStripSeparator2, Me.PushToAllOnlineLicensesToolStripMenuItem, Me.ToolStripSeparator3, Me.ImportInstancesFromDatabaseToolStripMenuItem, Me.ToolStripSeparator4, Me.PushCustomerDataUpdateTasksToolStripMenuItem, Me.PushInstanceUpdateTasksToolStripMenuItem, Me.ToolStripSeparator6, Me.ChangePasswordToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(46, 31)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'ManageFundsToolStripMenuItem
        '
        Me.ManageFundsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ServiceSettingsToolStripMenuItem, Me.DatabaseConnectionsToolStripMenuItem})
        Me.ManageFundsToolStripMenuItem.Name = "ManageFundsToolStripMenuItem"
        Me.ManageFundsToolStripMenuItem.Size = New System.Drawing.Size(253, 32)
        Me.ManageFundsToolStripMenuItem.Text = "Service Configuration"
        '
        'ServiceSettingsToolStripMenuItem
        '
        Me.ServiceSettingsToolStripMenuItem.Name = "ServiceSettingsToolStripMenuItem"
        Me.ServiceSettingsToolStripMenuItem.Size = New System.Drawing.Size(265, 32)
        Me.ServiceSettingsToolStripMenuItem.Text = "Service Settings"
        '
        'DatabaseConnectionsToolStripMenuItem
        '
        Me.DatabaseConnectionsToolStripMenuItem.Name = "DatabaseConnectionsToolStripMenuItem"
        Me.DatabaseConnectionsToolStripMenuItem.Size = New System.Drawing.Size(265, 32)
        Me.DatabaseConnectionsToolStripMenuItem.Text = "Database Connections"
        '
        'CustomisationsToolStripMenuItem
        '
        Me.CustomisationsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ImportCustomerDataToolStripMenuItem, Me.OpenLogsFolderToolStripMenuItem})
        Me.CustomisationsToolStripMenuItem.Name = "CustomisationsToolStripMenuItem"
        Me.CustomisationsToolStripMenuItem.Size = New System.Drawing.Size(253, 32)
        Me.CustomisationsToolStripMenuItem.Text = "File Locations"
        '
        'ImportCustomerDataToolStripMenuItem
        '
        Me.ImportCustomerDataToolStripMenuItem.Name = "ImportCustomerDataToolStripMenuItem"
        Me.ImportCustomerDataToolStripMenuItem.Size = New System.Drawing.Size(260, 32)
        Me.ImportCustomerDataToolStripMenuItem.Text = "Customer Data"
        '
        'OpenLogsFolderToolStripMenuItem
        '
        Me.OpenLogsFolderToolStripMenuItem.Name = "OpenLogsFolderToolStripMenuItem"
        Me.OpenLogsFolderToolStripMenuItem.Size = New System.Drawing.Size(260, 32)
        Me.OpenLogsFolderToolStripMenuItem.Text = "Logs Folder"
        '
        'CustomerManagementToolStripMenuItem
        '
        Me.CustomerManagementToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ViewLicensesInDatabaseToolStripMenuItem, Me.activeInstancesToolStripMenuItem})
        Me.CustomerManagementToolStripMenuItem.Name = "CustomerManagementToolStripMenuItem"
        Me.CustomerManagementToolStripMenuItem.Size = New System.Drawing.Size(74, 31)
        Me.CustomerManagementToolStripMenuItem.Text = "Refresh"
        '
        'ViewLicensesInDatabaseToolStripMenuItem
        '
        Me.ViewLicensesInDatabaseToolStripMenuItem.Name = "ViewLicensesInDatabaseToolStripMenuItem"
        Me.ViewLicensesInDatabaseToolStripMenuItem.Size = New System.Drawing.Size(264, 32)
        Me.ViewLicensesInDatabaseToolStripMenuItem.Text = "ALL Local Licenses"
        '
        'activeInstancesToolStripMenuItem
        '
        Me.activeInstancesToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OnlineToolStripMenuItem, Me.OfflineToolStripMenuItem, Me.AllToolStripMenuItem, Me.DueForUpdateToolStripMenuItem})
        Me.activeInstancesToolStripMenuItem.Name = "activeInstancesToolStripMenuItem"
        Me.activeInstancesToolStripMenuItem.Size = New System.Drawing.Size(264, 32)
        Me.activeInstancesToolStripMenuItem.Text = "Active Instances"
        '
        'OnlineToolStripMenuItem
        '
        Me.OnlineToolStripMenuItem.Name = "OnlineToolStripMenuItem"
        Me.OnlineToolStripMenuItem.Size = New System.Drawing.Size(223, 32)
        Me.OnlineToolStripMenuItem.Text = "Online"
        '
        'OfflineToolStripMenuItem
        '
        Me.OfflineToolStripMenuItem.Name = "OfflineToolStripMenuItem"
        Me.OfflineToolStripMenuItem.Size = New System.Drawing.Size(223, 32)
        Me.OfflineToolStripMenuItem.Text = "Offline"
        '
        'AllToolStripMenuItem
        '
        Me.AllToolStripMenuItem.Name = "AllToolStripMenuItem"
        Me.AllToolStripMenuItem.Size = New System.Drawing.Size(223, 32)
        Me.AllToolStripMenuItem.Text = "All"
        '
        'DueForUpdateToolStripMenuItem
        '
        Me.DueForUpdateToolStripMenuItem.Name = "DueForUpdateToolStripMenuItem"
        Me.DueForUpdateToolStripMenuItem.Size = New System.Drawing.Size(223, 32)
        Me.DueForUpdateToolStripMenuItem.Text = "Due For Update"
        '
        'ToolsToolStripMenuItem
        '
        Me.ToolsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CreateUpgradeScriptToolStripMenuItem, Me.ViewTaskQueueToolStripMenuItem})
        Me.ToolsToolStripMenuItem.Name = "ToolsToolStripMenuItem"
        Me.ToolsToolStripMenuItem.Size = New System.Drawing.Size(0, 0)
        '
        'CreateUpgradeScriptToolStripMenuItem
        '
        Me.CreateUpgradeScriptToolStripMenuItem.Name = "CreateUpgradeScriptToolStripMenuItem"
        Me.CreateUpgradeScriptToolStripMenuItem.Size = New System.Drawing.Size(0, 0)
        '
        'ViewTaskQueueToolStripMenuItem
        '
        Me.ViewTaskQueueToolStripMenuItem.Name = "ViewTaskQueueToolStripMenuItem"
        Me.ViewTaskQueueToolStripMenuItem.Size = New System.Drawing.Size(0, 0)
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(250, 6)
        '
        'PushToAllOnlineLicensesToolStripMenuItem
        '
        Me.PushToAllOnlineLicensesToolStripMenuItem.Name = "PushToAllOnlineLicensesToolStripMenuItem"
        Me.PushToAllOnlineLicensesToolStripMenuItem.Size = New System.Drawing.Size(253, 32)
        Me.PushToAllOnlineLicensesToolStripMenuItem.Text = "Push To All Online Licenses"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(250, 6)
        '
        'ImportInstancesFromDatabaseToolStripMenuItem
        '
        Me.ImportInstancesFromDatabaseToolStripMenuItem.Name = "ImportInstancesFromDatabaseToolStripMenuItem"
        Me.ImportInstancesFromDatabaseToolStripMenuItem.Size = New System.Drawing.Size(253, 32)
        Me.ImportInstancesFromDatabaseToolStripMenuItem.Text = "Import New Instances"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(250, 6)
        '
        'PushCustomerDataUpdateTasksToolStripMenuItem
        '
        Me.PushCustomerDataUpdateTasksToolStripMenuItem.Name = "PushCustomerDataUpdateTasksToolStripMenuItem"
        Me.PushCustomerDataUpdateTasksToolStripMenuItem.Size = New System.Drawing.Size(253, 32)
        Me.PushCustomerDataUpdateTasksToolStripMenuItem.Text = "Sync All Customer Data"
        '
        'PushInstanceUpdateTasksToolStripMenuItem
        '
        Me.PushInstanceUpdateTasksToolStripMenuItem.Name = "PushInstanceUpdateTasksToolStripMenuItem"
        Me.PushInstanceUpdateTasksToolStripMenuItem.Size = New System.Drawing.Size(253, 32)
        Me.PushInstanceUpdateTasksToolStripMenuItem.Text = "Sync All Instance Data"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(250, 6)
        '
        'ChangePasswordToolStripMenuItem
        '
        Me.ChangePasswordToolStripMenuItem.Name = "ChangePasswordToolStripMenuItem"
        Me.ChangePasswordToolStripMenuItem.Size = New System.Drawing.Size(253, 32)
        Me.ChangePasswordToolStripMenuItem.Text = "Change Password"
        '
        'InstancesToolStripMenuItem
        '
        Me.InstancesToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ViewInstanceDetailsToolStripMenuItem, Me.RunSQLToolStripMenuItem, Me.SendInstanceRestartToolStripMenuItem, Me.AttachAnotherInstanceToolStripMenuItem, Me.UpdateInstanceToolStripMenuItem, Me.InstanceToolStripComboBox1})
        Me.InstancesToolStripMenuItem.Name = "InstancesToolStripMenuItem"
        Me.InstancesToolStripMenuItem.Size = New System.Drawing.Size(76, 31)
        Me.InstancesToolStripMenuItem.Text = "Instances"
        '
        'ViewInstanceDetailsToolStripMenuItem
        '
        Me.ViewInstanceDetailsToolStripMenuItem.Name = "ViewInstanceDetailsToolStripMenuItem"
        Me.ViewInstanceDetailsToolStripMenuItem.Size = New System.Drawing.Size(445, 34)
        Me.ViewInstanceDetailsToolStripMenuItem.Text = "View Instance Details"
        '
        'RunSQLToolStripMenuItem
        '
        Me.RunSQLToolStripMenuItem.Name = "RunSQLToolStripMenuItem"
        Me.RunSQLToolStripMenuItem.Size = New System.Drawing.Size(445, 34)
        Me.RunSQLToolStripMenuItem.Text = "Queue SQL on All Instances"
        '
        'SendInstanceRestartToolStripMenuItem
        '
        Me.SendInstanceRestartToolStripMenuItem.Name = "SendInstanceRestartToolStripMenuItem"
        Me.SendInstanceRestartToolStripMenuItem.Size = New System.Drawing.Size(445, 34)
        Me.SendInstanceRestartToolStripMenuItem.Text = "Restart All Instances"
        '
        'AttachAnotherInstanceToolStripMenuItem
        '
        Me.AttachAnotherInstanceToolStripMenuItem.Name = "AttachAnotherInstanceToolStripMenuItem"
        Me.AttachAnotherInstanceToolStripMenuItem.Size = New System.Drawing.Size(445, 34)
        Me.AttachAnotherInstanceToolStripMenuItem.Text = "Attach to New Instance..."
        '
        'UpdateInstanceToolStripMenuItem
        '
        Me.UpdateInstanceToolStripMenuItem.Name = "UpdateInstanceToolStripMenuItem"
        Me.UpdateInstanceToolStripMenuItem.Size = New System.Drawing.Size(445, 34)
        Me.UpdateInstanceToolStripMenuItem.Text = "Update Instance..."
        '
        'InstanceToolStripComboBox1
        '
        Me.InstanceToolStripComboBox1.Name = "InstanceToolStripComboBox1"
        Me.InstanceToolStripComboBox1.Size = New System.Drawing.Size(121, 23)
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.VersionInformationToolStripMenuItem, Me.ShowChangeLogToolStripMenuItem, Me.CheckForUpdatesToolStripMenuItem})
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(64, 31)
        Me.AboutToolStripMenuItem.Text = "About"
        '
        'VersionInformationToolStripMenuItem
        '
        Me.VersionInformationToolStripMenuItem.Name = "VersionInformationToolStripMenuItem"
        Me.VersionInformationToolStripMenuItem.Size = New System.Drawing.Size(292, 32)
        Me.VersionInformationToolStripMenuItem.Text = "About"
        '
        'ShowChangeLogToolStripMenuItem
        '
        Me.ShowChangeLogToolStripMenuItem.Name = "ShowChangeLogToolStripMenuItem"
        Me.ShowChangeLogToolStripMenuItem.Size = New System.Drawing.Size(292, 32)
        Me.ShowChangeLogToolStripMenuItem.Text = "Show ChangeLog"
        '
        'CheckForUpdatesToolStripMenuItem
        '
        Me.CheckForUpdatesToolStripMenuItem.Name = "CheckForUpdatesToolStripMenuItem"
        Me.CheckForUpdatesToolStripMenuItem.Size = New System.Drawing.Size(292, 32)
        Me.CheckForUpdatesToolStripMenuItem.Text = "Check For Updates"
        '
        'ActiveInstancesToolStripMenuItem1
        '
        Me.ActiveInstancesToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OnlineToolStripMenuItem1, Me.OfflineToolStripMenuItem1, Me.AllToolStripMenuItem1, Me.DueForUpdateToolStripMenuItem1})
        Me.ActiveInstancesToolStripMenuItem1.Name = "ActiveInstancesToolStripMenuItem1"
        Me.ActiveInstancesToolStripMenuItem1.Size = New System.Drawing.Size(118, 31)
        Me.ActiveInstancesToolStripMenuItem1.Text = "View Instances"
        '
        'OnlineToolStripMenuItem1
        '
        Me.OnlineToolStripMenuItem1.Name = "OnlineToolStripMenuItem1"
        Me.OnlineToolStripMenuItem1.Size = New System.Drawing.Size(223, 32)
        Me.OnlineToolStripMenuItem1.Text = "Online"
        '
        'OfflineToolStripMenuItem1
        '
        Me.OfflineToolStripMenuItem1.Name = "OfflineToolStripMenuItem1"
        Me.OfflineToolStripMenuItem1.Size = New System.Drawing.Size(223, 32)
        Me.OfflineToolStripMenuItem1.Text = "Offline"
        '
        'AllToolStripMenuItem1
        '
        Me.AllToolStripMenuItem1.Name = "AllToolStripMenuItem1"
        Me.AllToolStripMenuItem1.Size = New System.Drawing.Size(223, 32)
        Me.AllToolStripMenuItem1.Text = "All"
        '
        'DueForUpdateToolStripMenuItem1
        '
        Me.DueForUpdateToolStripMenuItem1.Name = "DueForUpdateToolStripMenuItem1"
        Me.DueForUpdateToolStripMenuItem1.Size = New System.Drawing.Size(223, 32)
        Me.DueForUpdateToolStripMenuItem1.Text = "Due For Update"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Location = New System.Drawing.Point(4, 39)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(1577, 929)
        Me.TabControl1.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.TableLayoutPanel1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 32)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(1569, 893)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Current Instances"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.DataGrid_Instances, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.FlowLayoutPanel1, 0, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 54.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(1569, 893)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'DataGrid_Instances
        '
        Me.DataGrid_Instances.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGrid_Instances.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGrid_Instances.Location = New System.Drawing.Point(3, 3)
        Me.DataGrid_Instances.Name = "DataGrid_Instances"
        Me.DataGrid_Instances.Size = New System.Drawing.Size(1563, 833)
        Me.DataGrid_Instances.TabIndex = 0
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Controls.Add(Me.cmdRestoreLicenseFile)
        Me.FlowLayoutPanel1.Controls.Add(Me.ucXPButton7)
        Me.FlowLayoutPanel1.Controls.Add(Me.cmdInstanceDetails)
        Me.FlowLayoutPanel1.Controls.Add(Me.cmdRefreshInstances)
        Me.FlowLayoutPanel1.Controls.Add(Me.cmdClick)
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(3, 842)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(1563, 48)
        Me.FlowLayoutPanel1.TabIndex = 1
        '
        'cmdRestoreLicenseFile
        '
        Me.cmdRestoreLicenseFile.ImageIndex = 7
        Me.cmdRestoreLicenseFile.Location = New System.Drawing.Point(3, 3)
        Me.cmdRestoreLicenseFile.Name = "cmdRestoreLicenseFile"
        Me.cmdRestoreLicenseFile.Size = New System.Drawing.Size(346, 42)
        Me.cmdRestoreLicenseFile.TabIndex = 9
        Me.cmdRestoreLicenseFile.Text = "Restore License File"
        '
        'ucXPButton7
        '
        Me.ucXPButton7.ImageIndex = 1
        Me.ucXPButton7.Location = New System.Drawing.Point(355, 3)
        Me.ucXPButton7.Name = "ucXPButton7"
        Me.ucXPButton7.Size = New System.Drawing.Size(395, 42)
        Me.ucXPButton7.TabIndex = 7
        Me.ucXPButton7.Text = "Delete Activation"
        '
        'cmdInstanceDetails
        '
        Me.cmdInstanceDetails.ImageIndex = 0
        Me.cmdInstanceDetails.Location = New System.Drawing.Point(756, 3)
        Me.cmdInstanceDetails.Name = "cmdInstanceDetails"
        Me.cmdInstanceDetails.Size = New System.Drawing.Size(333, 42)
        Me.cmdInstanceDetails.TabIndex = 7
        Me.cmdInstanceDetails.Text = "Instance Details..."
        '
        'cmdRefreshInstances
        '
        Me.cmdRefreshInstances.ImageIndex = 0
        Me.cmdRefreshInstances.Location = New System.Drawing.Point(1095, 3)
        Me.cmdRefreshInstances.Name = "cmdRefreshInstances"
        Me.cmdRefreshInstances.Size = New System.Drawing.Size(333, 42)
        Me.cmdRefreshInstances.TabIndex = 7
        Me.cmdRefreshInstances.Text = "Refresh Instances"
        '
        'cmdClick
        '
        Me.cmdClick.ImageIndex = 0
        Me.cmdClick.Location = New System.Drawing.Point(1434, 3)
        Me.cmdClick.Name = "cmdClick"
        Me.cmdClick.Size = New System.Drawing.Size(121, 42)
        Me.cmdClick.TabIndex = 7
        Me.cmdClick.Text = "Queue Task"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.TableLayoutPanel2)
        Me.TabPage2.Location = New System.Drawing.Point(4, 32)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(1569, 893)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Customer Grid"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 1
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.CustomerGrid, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.ucXPButton8, 0, 1)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 2
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 38.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(1569, 893)
        Me.TableLayoutPanel2.TabIndex = 0
        '
        'CustomerGrid
        '
        Me.CustomerGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.CustomerGrid.ColumnHeadersVisible = False
        Me.CustomerGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColCustID, Me.colBusinessName, Me.ColtrueName, Me.ColAddressLine1, Me.ColAddressLine2, Me.ColPostCode, Me.ColPhoneNumber, Me.ColEmailAddress, Me.ColDeveloper, Me.ColSystemFileLocation, Me.ColDataFileLocation, Me.ColNotes, Me.ColSummary, Me.Column1, Me.Column2, Me.Column3, Me.Column4, Me.Column5, Me.ColbReduced, Me.ColdtReduced})
        Me.CustomerGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CustomerGrid.Location = New System.Drawing.Point(3, 3)
        Me.CustomerGrid.Name = "CustomerGrid"
        Me.CustomerGrid.Size = New System.Drawing.Size(1563, 849)
        Me.CustomerGrid.TabIndex = 0
        '
        'ColCustID
        '
        Me.ColCustID.DataPropertyName = "iCustID"
        Me.ColCustID.HeaderText = "ID"
        Me.ColCustID.Name = "ColCustID"
        Me.ColCustID.Visible = False
        '
        'colBusinessName
        '
        Me.colBusinessName.DataPropertyName = "ClientName"
        Me.colBusinessName.FillWeight = 200.0!
        Me.colBusinessName.HeaderText = "Business Name"
        Me.colBusinessName.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.colBusinessName.Name = "colBusinessName"
        Me.colBusinessName.Width = 200
        '
        'ColtrueName
        '
        Me.ColtrueName.DataPropertyName = "trueName"
        Me.ColtrueName.HeaderText = "trueName"
        Me.ColtrueName.Name = "ColtrueName"
        Me.ColtrueName.Visible = False
        '
        'ColAddressLine1
        '
        Me.ColAddressLine1.DataPropertyName = "AddressLine1"
        Me.ColAddressLine1.HeaderText = "AddressLine1"
        Me.ColAddressLine1.Name = "ColAddressLine1"
        Me.ColAddressLine1.Visible = False
        '
        'ColAddressLine2
        '
        Me.ColAddressLine2.DataPropertyName = "AddressLine2"
        Me.ColAddressLine2.HeaderText = "AddressLine2"
        Me.ColAddressLine2.Name = "ColAddressLine2"
        Me.ColAddressLine2.Visible = False
        '
        'ColPostCode
        '
        Me.ColPostCode.DataPropertyName = "PostCode"
        Me.ColPostCode.HeaderText = "PostCode"
        Me.ColPostCode.Name = "ColPostCode"
        Me.ColPostCode.Visible = False
        '
        'ColPhoneNumber
        '
        Me.ColPhoneNumber.DataPropertyName = "PhoneNumber"
        Me.ColPhoneNumber.HeaderText = "PhoneNumber"
        Me.ColPhoneNumber.Name = "ColPhoneNumber"
        Me.ColPhoneNumber.Visible = False
        '
        'ColEmailAddress
        '
        Me.ColEmailAddress.DataPropertyName = "EmailAddress"
        Me.ColEmailAddress.HeaderText = "EmailAddress"
        Me.ColEmailAddress.Name = "ColEmailAddress"
        Me.ColEmailAddress.Visible = False
        '
        'ColDeveloper
        '
        Me.ColDeveloper.DataPropertyName = "Developer"
        Me.ColDeveloper.HeaderText = "Developer"
        Me.ColDeveloper.Name = "ColDeveloper"
        Me.ColDeveloper.Visible = False
        '
        'ColSystemFileLocation
        '
        Me.ColSystemFileLocation.DataPropertyName = "SystemFileLocation"
        Me.ColSystemFileLocation.HeaderText = "SystemFileLocation"
        Me.ColSystemFileLocation.Name = "ColSystemFileLocation"
        Me.ColSystemFileLocation.Visible = False
        '
        'ColDataFileLocation
        '
        Me.ColDataFileLocation.DataPropertyName = "DataFileLocation"
        Me.ColDataFileLocation.HeaderText = "DataFileLocation"
        Me.ColDataFileLocation.Name = "ColDataFileLocation"
        Me.ColDataFileLocation.Visible = False
        '
        'ColNotes
        '
        Me.ColNotes.DataPropertyName = "Notes"
        Me.ColNotes.HeaderText = "Notes"
        Me.ColNotes.Name = "ColNotes"
        Me.ColNotes.Visible = False
        '
        'ColSummary
        '
        Me.ColSummary.DataPropertyName = "Summary"
        Me.ColSummary.HeaderText = "Summary"
        Me.ColSummary.Name = "ColSummary"
        Me.ColSummary.Visible = False
        '
        'Column1
        '
        Me.Column1.DataPropertyName = "IncludeLocalSecurity"
        Me.Column1.HeaderText = "IncludeLocalSecurity"
        Me.Column1.Name = "Column1"
        Me.Column1.Visible = False
        '
        'Column2
        '
        Me.Column2.DataPropertyName = "UseZestInvoices"
        Me.Column2.HeaderText = "UseZestInvoices"
        Me.Column2.Name = "Column2"
        Me.Column2.Visible = False
        '
        'Column3
        '
        Me.Column3.DataPropertyName = "UseZestOrders"
        Me.Column3.HeaderText = "UseZestOrders"
        Me.Column3.Name = "Column3"
        Me.Column3.Visible = False
        '
        'Column4
        '
        Me.Column4.DataPropertyName = "HideGlobalCustomers"
        Me.Column4.HeaderText = "HideGlobalCustomers"
        Me.Column4.Name = "Column4"
        Me.Column4.Visible = False
        '
        'Column5
        '
        Me.Column5.DataPropertyName = "HideAllImportButtons"
        Me.Column5.HeaderText = "HideAllImportButtons"
        Me.Column5.Name = "Column5"
        Me.Column5.Visible = False
        '
        'ColbReduced
        '
        Me.ColbReduced.DataPropertyName = "bReduced"
        Me.ColbReduced.HeaderText = "PCI Compliant Network"
        Me.ColbReduced.Name = "ColbReduced"
        Me.ColbReduced.Visible = False
        '
        'ColdtReduced
        '
        Me.ColdtReduced.DataPropertyName = "dtReduced"
        Me.ColdtReduced.HeaderText = "dtReduced"
        Me.ColdtReduced.Name = "ColdtReduced"
        Me.ColdtReduced.Visible = False
        '
        'ucXPButton8
        '
        Me.ucXPButton8.ImageIndex = 0
        Me.ucXPButton8.Location = New System.Drawing.Point(3, 858)
        Me.ucXPButton8.Name = "ucXPButton8"
        Me.ucXPButton8.Size = New System.Drawing.Size(1563, 32)
        Me.ucXPButton8.TabIndex = 9
        Me.ucXPButton8.Text = "Show Hidden Fields"
        '
        'cmdDelActivation
        '
        Me.cmdDelActivation.Location = New System.Drawing.Point(0, 578)
        Me.cmdDelActivation.Name = "cmdDelActivation"
        Me.cmdDelActivation.Size = New System.Drawing.Size(328, 65)
        Me.cmdDelActivation.TabIndex = 3
        Me.cmdDelActivation.Text = "Delete Activation"
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.LogFileListbox)
        Me.TabPage3.Location = New System.Drawing.Point(4, 32)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(1569, 893)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "History"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'LogFileListbox
        '
        Me.LogFileListbox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LogFileListbox.FormattingEnabled = True
        Me.LogFileListbox.ItemHeight = 26
        Me.LogFileListbox.Location = New System.Drawing.Point(0, 0)
        Me.LogFileListbox.Name = "LogFileListbox"
        Me.LogFileListbox.ScrollAlwaysVisible = True
        Me.LogFileListbox.Size = New System.Drawing.Size(1569, 893)
        Me.LogFileListbox.TabIndex = 0
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.JobGrid)
        Me.TabPage4.Controls.Add(Me.cmdUnfinishedTasksOnly)
        Me.TabPage4.Controls.Add(Me.cmdAddJob)
        Me.TabPage4.Controls.Add(Me.cmdRefreshJobs)
        Me.TabPage4.Location = New System.Drawing.Point(4, 32)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(1569, 893)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "Queue"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'JobGrid
        '
        Me.JobGrid.AllowUserToAddRows = False
        Me.JobGrid.AllowUserToDeleteRows = False
        Me.JobGrid.AllowUserToResizeRows = False
        Me.JobGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.JobGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColInstanceID, Me.ColJobType, Me.ColSql, Me.ColBatchData, Me.ColPositiveUpdate})
        Me.JobGrid.ContextMenuStrip = Me.JobGridContextMenu
        Me.JobGrid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.JobGrid.Location = New System.Drawing.Point(3, 46)
        Me.JobGrid.Name = "JobGrid"
        Me.JobGrid.Size = New System.Drawing.Size(1563, 836)
        Me.JobGrid.TabIndex = 1
        '
        'ColInstanceID
        '
        Me.ColInstanceID.DataPropertyName = "ForInstanceId"
        Me.ColInstanceID.HeaderText = "Instance ID"
        Me.ColInstanceID.Name = "ColInstanceID"
        '
        'ColJobType
        '
        Me.ColJobType.DataPropertyName = "JobType"
        Me.ColJobType.HeaderText = "Job Type"
        Me.ColJobType.Name = "ColJobType"
        '
        'ColSql
        '
        Me.ColSql.DataPropertyName = "SqlText"
        Me.ColSql.HeaderText = "Sql"
        Me.ColSql.Name = "ColSql"
        '
        'ColBatchData
        '
        Me.ColBatchData.DataPropertyName = "BatchData"
        Me.ColBatchData.HeaderText = "Data"
        Me.ColBatchData.Name = "ColBatchData"
        '
        'ColPositiveUpdate
        '
        Me.ColPositiveUpdate.DataPropertyName = "PositiveUpdate"
        Me.ColPositiveUpdate.HeaderText = "Update"
        Me.ColPositiveUpdate.Name = "ColPositiveUpdate"
        '
        'JobGridContextMenu
        '
        Me.JobGridContextMenu.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.JobGridContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PushTaskToSelectedInstancesOnlyToolStripMenuItem})
        Me.JobGridContextMenu.Name = "JobGridContextMenu"
        Me.JobGridContextMenu.Size = New System.Drawing.Size(367, 30)
        '
        'PushTaskToSelectedInstancesOnlyToolStripMenuItem
        '
        Me.PushTaskToSelectedInstancesOnlyToolStripMenuItem.Name = "PushTaskToSelectedInstancesOnlyToolStripMenuItem"
        Me.PushTaskToSelectedInstancesOnlyToolStripMenuItem.Size = New System.Drawing.Size(366, 26)
        Me.PushTaskToSelectedInstancesOnlyToolStripMenuItem.Text = "Push Task To Selected Instances Only"
        '
        'cmdUnfinishedTasksOnly
        '
        Me.cmdUnfinishedTasksOnly.Appearance = System.Windows.Forms.Appearance.Button
        Me.cmdUnfinishedTasksOnly.Checked = True
        Me.cmdUnfinishedTasksOnly.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cmdUnfinishedTasksOnly.Location = New System.Drawing.Point(871, 5)
        Me.cmdUnfinishedTasksOnly.Name = "cmdUnfinishedTasksOnly"
        Me.cmdUnfinishedTasksOnly.Size = New System.Drawing.Size(250, 39)
        Me.cmdUnfinishedTasksOnly.TabIndex = 11
        Me.cmdUnfinishedTasksOnly.Text = "Show Only Unfinished Tasks"
        Me.cmdUnfinishedTasksOnly.UseVisualStyleBackColor = True
        '
        'cmdAddJob
        '
        Me.cmdAddJob.ImageIndex = 0
        Me.cmdAddJob.Location = New System.Drawing.Point(1291, 0)
        Me.cmdAddJob.Name = "cmdAddJob"
        Me.cmdAddJob.Size = New System.Drawing.Size(275, 42)
        Me.cmdAddJob.TabIndex = 10
        Me.cmdAddJob.Text = "Add Job"
        '
        'cmdRefreshJobs
        '
        Me.cmdRefreshJobs.ImageIndex = 0
        Me.cmdRefreshJobs.Location = New System.Drawing.Point(1127, 0)
        Me.cmdRefreshJobs.Name = "cmdRefreshJobs"
        Me.cmdRefreshJobs.Size = New System.Drawing.Size(158, 42)
        Me.cmdRefreshJobs.TabIndex = 8
        Me.cmdRefreshJobs.Text = "Refresh"
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.EnterpriseGrid)
        Me.TabPage5.Controls.Add(Me.addEnterprise)
        Me.TabPage5.Location = New System.Drawing.Point(4, 32)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Size = New System.Drawing.Size(1569, 893)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Text = "Enterprise Licensing"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'EnterpriseGrid
        '
        Me.EnterpriseGrid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EnterpriseGrid.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.EnterpriseGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.EnterpriseGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.gColEnterpriseID, Me.gColAvailableInstances, Me.gColProduct, Me.gColEndDate, Me.gColValid, Me.gColLastUpdated, Me.gColNotes})
        Me.EnterpriseGrid.Location = New System.Drawing.Point(3, 45)
        Me.EnterpriseGrid.Name = "EnterpriseGrid"
        Me.EnterpriseGrid.ReadOnly = True
        Me.EnterpriseGrid.RowHeadersVisible = False
        Me.EnterpriseGrid.Size = New System.Drawing.Size(1563, 845)
        Me.EnterpriseGrid.TabIndex = 0
        '
        'gColEnterpriseID
        '
        Me.gColEnterpriseID.DataPropertyName = "iEnterpriseID"
        Me.gColEnterpriseID.HeaderText = "ID"
        Me.gColEnterpriseID.Name = "gColEnterpriseID"
        Me.gColEnterpriseID.ReadOnly = True
        '
        'gColAvailableInstances
        '
        Me.gColAvailableInstances.DataPropertyName = "iInstancesLimit"
        Me.gColAvailableInstances.HeaderText = "Instances"
        Me.gColAvailableInstances.Name = "gColAvailableInstances"
        Me.gColAvailableInstances.ReadOnly = True
        '
        'gColProduct
        '
        Me.gColProduct.DataPropertyName = "Product"
        Me.gColProduct.HeaderText = "Product"
        Me.gColProduct.Name = "gColProduct"
        Me.gColProduct.ReadOnly = True
        '
        'gColEndDate
        '
        Me.gColEndDate.DataPropertyName = "dtEnd"
        Me.gColEndDate.HeaderText = "End Date"
        Me.gColEndDate.Name = "gColEndDate"
        Me.gColEndDate.ReadOnly = True
        '
        'gColValid
        '
        Me.gColValid.DataPropertyName = "bValid"
        Me.gColValid.HeaderText = "Active"
        Me.gColValid.Name = "gColValid"
        Me.gColValid.ReadOnly = True
        '
        'gColLastUpdated
        '
        Me.gColLastUpdated.DataPropertyName = "dtUpdated"
        Me.gColLastUpdated.HeaderText = "Last Updated"
        Me.gColLastUpdated.Name = "gColLastUpdated"
        Me.gColLastUpdated.ReadOnly = True
        '
        'gColNotes
        '
        Me.gColNotes.DataPropertyName = "NotWhole"
        Me.gColNotes.HeaderText = "Notes"
        Me.gColNotes.Name = "gColNotes"
        Me.gColNotes.ReadOnly = True
        '
        'addEnterprise
        '
        Me.addEnterprise.ImageIndex = 9
        Me.addEnterprise.Location = New System.Drawing.Point(3, 3)
        Me.addEnterprise.Name = "addEnterprise"
        Me.addEnterprise.Size = New System.Drawing.Size(346, 42)
        Me.addEnterprise.TabIndex = 1
        Me.addEnterprise.Text = "Add Enterprise Activation"
        '
        'UcXPButton3
        '
        Me.UcXPButton3.Location = New System.Drawing.Point(0, 501)
        Me.UcXPButton3.Name = "UcXPButton3"
        Me.UcXPButton3.Size = New System.Drawing.Size(324, 65)
        Me.UcXPButton3.TabIndex = 3
        '
        'HTMLStatusDisplay1
        '
        Me.HTMLStatusDisplay1.Location = New System.Drawing.Point(3, 87)
        Me.HTMLStatusDisplay1.Name = "HTMLStatusDisplay1"
        Me.HTMLStatusDisplay1.Size = New System.Drawing.Size(212, 214)
        Me.HTMLStatusDisplay1.TabIndex = 4
        '
        'lblServiceStatus
        '
        Me.lblServiceStatus.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.lblServiceStatus.BorderStyle = System.Windows.Forms.Border3DStyle.Sunken
        Me.lblServiceStatus.Font = New System.Drawing.Font("Palatino Linotype", 13.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblServiceStatus.Margin = New System.Windows.Forms.Padding(5, 3, 5, 5)
        Me.lblServiceStatus.Name = "lblServiceStatus"
        Me.lblServiceStatus.Size = New System.Drawing.Size(280, 23)
        '
        'lblInstanceStatus
        '
        Me.lblInstanceStatus.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.lblInstanceStatus.BorderStyle = System.Windows.Forms.Border3DStyle.Sunken
        Me.lblInstanceStatus.Font = New System.Drawing.Font("Palatino Linotype", 13.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInstanceStatus.Margin = New System.Windows.Forms.Padding(5, 3, 5, 5)
        Me.lblInstanceStatus.Name = "lblInstanceStatus"
        Me.lblInstanceStatus.Size = New System.Drawing.Size(280, 23)
        '
        'MenuBar
        '
        Me.MenuBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuTools, Me.mnuHelp})
        Me.MenuBar.Name = "MenuBar"
        Me.MenuBar.Size = New System.Drawing.Size(1587, 38)
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFileExit})
        Me.mnuFile.Text = "&File"
        Me.mnuFileExit.Text = "E&xit"
        Me.mnuTools.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuToolsEditStations, Me.mnuToolsOptions, Me.ToolStripMenuItem1, Me.ForceDatabaseUpdateToolStripMenuItem, Me.SetLogLevelToolStripMenuItem})
        Me.mnuTools.Text = "&Tools"
        Me.mnuToolsEditStations.Text = "&Edit Stations..."
        Me.mnuToolsOptions.Text = "&Options..."
        Me.ForceDatabaseUpdateToolStripMenuItem.Text = "Force Database Update"
        Me.SetLogLevelToolStripMenuItem.Text = "Set Log Level"
        Me.mnuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuHelpAbout})
        Me.mnuHelp.Text = "&Help"
        Me.mnuHelpAbout.Text = "&About..."
        '
        'StatusBar
        '
        Me.StatusBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsslDatabaseStatus2, Me.tsslDatabaseStatus, Me.tsslHostServiceStatus, Me.tsslMonitorServiceStatus})
        Me.StatusBar.Name = "StatusBar"
        Me.tsslDatabaseStatus2.Text = "Database"
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.SplitContainer1.Panel1.Controls.Add(Me.FrameStationsList)
        Me.SplitContainer1.Panel2.Controls.Add(Me.pnlStationStatus)
        Me.SplitContainer1.Size = New System.Drawing.Size(1587, 936)
        Me.SplitContainer1.SplitterDistance = 800
        '
        'FrameStationsList
        '
        Me.FrameStationsList.Controls.Add(Me.dgvStationStatus)
        Me.FrameStationsList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FrameStationsList.Text = "Stations"
        '
        'dgvStationStatus
        '
        Me.dgvStationStatus.AllowUserToAddRows = False
        Me.dgvStationStatus.AllowUserToDeleteRows = False
        Me.dgvStationStatus.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvStationStatus.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colName, Me.colAlias, Me.colDescription, Me.colIPStatus, Me.colState, Me.colStatus, Me.colAlarm, Me.colReader, Me.colConfig})
        Me.dgvStationStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvStationStatus.ReadOnly = True
        Me.dgvStationStatus.RowHeadersVisible = False
        AddHandler Me.dgvStationStatus.CellClick, AddressOf OnAlarmGridCellClick
        Me.colName.HeaderText = "Name"
        Me.colAlias.HeaderText = "Alias"
        Me.colDescription.FillWeight = 200.0!
        Me.colDescription.HeaderText = "Description"
        Me.colIPStatus.HeaderText = "On-line"
        Me.colState.HeaderText = "Enabled"
        Me.colStatus.HeaderText = "Running"
        Me.colAlarm.HeaderText = "Alarm"
        Me.colReader.HeaderText = "Reader"
        Me.colConfig.Visible = False
        '
        'pnlStationStatus
        '
        Me.pnlStationStatus.Controls.Add(Me.chkKeepWindowOnTop)
        Me.pnlStationStatus.Controls.Add(Me.chkMinimizeToSysTray)
        Me.pnlStationStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkKeepWindowOnTop.AutoSize = True
        Me.chkKeepWindowOnTop.Location = New System.Drawing.Point(12, 12)
        Me.chkKeepWindowOnTop.Text = "Keep window on top"
        Me.chkMinimizeToSysTray.AutoSize = True
        Me.chkMinimizeToSysTray.Location = New System.Drawing.Point(12, 52)
        Me.chkMinimizeToSysTray.Text = "Minimize to system tray"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(10.0!, 22.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1587, 1002)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.MenuBar)
        Me.Controls.Add(Me.StatusBar)
        Me.MainMenuStrip = Me.MenuBar
        'The controls of the earlier layout stay built but are not shown.
        Me.TabControl1.Visible = False
        Me.MenuStrip1.Visible = False
        Me.StatusStrip1.Visible = False
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMain"
        Me.Text = "CabineTRACK Host Service Configuration"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.DataGrid_Instances, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        CType(Me.CustomerGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        CType(Me.JobGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.JobGridContextMenu.ResumeLayout(False)
        Me.TabPage5.ResumeLayout(False)
        CType(Me.EnterpriseGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuBar.ResumeLayout(False)
        Me.MenuBar.PerformLayout()
        Me.StatusBar.ResumeLayout(False)
        Me.StatusBar.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.FrameStationsList.ResumeLayout(False)
        CType(Me.dgvStationStatus, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlStationStatus.ResumeLayout(False)
        Me.pnlStationStatus.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace

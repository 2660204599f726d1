Partial Class Form1
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim ListViewItem17 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"Packages"}, -1, System.Drawing.Color.Empty, System.Drawing.Color.White, Nothing)
        Dim ListViewItem18 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"Procedures"}, -1, System.Drawing.Color.Empty, System.Drawing.Color.White, Nothing)
        Dim ListViewItem19 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("Views")
        Dim ListViewItem20 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("Functions")
        Dim ListViewItem21 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("Tables")
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.sDataGridEnvironments = New System.Windows.Forms.DataGridView()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabDeploy = New System.Windows.Forms.TabPage()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cbDeployManagerProject = New System.Windows.Forms.ComboBox()
        Me.TabControl2 = New System.Windows.Forms.TabControl()
        Me.TabDeployManagerCurrUser = New System.Windows.Forms.TabPage()
        Me.GroupBoxDatabase = New System.Windows.Forms.GroupBox()
        Me.TreeViewDatabase = New System.Windows.Forms.TreeView()
        Me.txTrialWarningSourceObj = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cbDeployManagerSourceDatabaseEnvironment = New System.Windows.Forms.ComboBox()
        Me.targetPanel = New System.Windows.Forms.Panel()
        Me.btDependencyManagerDatabase = New System.Windows.Forms.Button()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.lvList = New System.Windows.Forms.ListView()
        Me.Objects = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.dtDDLDevChgDate = New System.Windows.Forms.DateTimePicker()
        Me.imDDLObjectRefresh = New System.Windows.Forms.PictureBox()
        Me.txProgressBarObjectCompLabel = New System.Windows.Forms.Label()
        Me.ProgressBarObjectComp = New System.Windows.Forms.ProgressBar()
        Me.btDeployManagerCreateTest = New System.Windows.Forms.Button()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.btDeployManagerScriptCompare = New System.Windows.Forms.Button()
        Me.btDeployManagerDatabase = New System.Windows.Forms.Button()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cbDeployManagerTargetDatabaseEnvironment = New System.Windows.Forms.ComboBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.sDataGridEnvironmentsComparison = New System.Windows.Forms.DataGridView()
        Me.ObjectType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ObjectName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DEV = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TEST = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PROD = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DEV_INVALID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TEST_INVALID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PROD_INVALID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.testPanel = New System.Windows.Forms.Panel()
        Me.bttestOverwriteParam = New System.Windows.Forms.Button()
        Me.chkFetchOutputCursorRowCount = New System.Windows.Forms.CheckBox()
        Me.tbTestCurrentSQL = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.btTestExecutionCancel = New System.Windows.Forms.Button()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.txTestResultProgressBar = New System.Windows.Forms.Label()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.SaveTestChanges = New System.Windows.Forms.Button()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.btProcTesterExecuteTest = New System.Windows.Forms.Button()
        Me.sDataGridTestConfigChild = New System.Windows.Forms.DataGridView()
        Me.sDataGridTestConfig = New System.Windows.Forms.DataGridView()
        Me.txPersonalScriptFolder = New System.Windows.Forms.Label()
        Me.txTrialWarningEnvironComparison = New System.Windows.Forms.Label()
        Me.WebBrowser1 = New System.Windows.Forms.WebBrowser()
        Me.TextBlockStatus = New System.Windows.Forms.Label()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.rbProcedureTester = New System.Windows.Forms.RadioButton()
        Me.imDeployManagerButtonRefresh = New System.Windows.Forms.PictureBox()
        Me.rbDatabase = New System.Windows.Forms.RadioButton()
        Me.rbScripts = New System.Windows.Forms.RadioButton()
        Me.lblSource = New System.Windows.Forms.Label()
        Me.GroupBoxDeployScripts = New System.Windows.Forms.GroupBox()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.filterModuleWithAll = New System.Windows.Forms.CheckBox()
        Me.filterStatusesAllchk = New System.Windows.Forms.CheckBox()
        Me.filterModuleWithLike = New System.Windows.Forms.CheckBox()
        Me.filterModule = New System.Windows.Forms.ComboBox()
        Me.filterLastUpd15 = New System.Windows.Forms.Button()
        Me.filterLastUpd7 = New System.Windows.Forms.Button()
        Me.filterLastUpd3 = New System.Windows.Forms.Button()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.btnRefreshScriptWorkGrid = New System.Windows.Forms.Button()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.filterDEVDeployDateTo = New System.Windows.Forms.DateTimePicker()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.filterDEVDeployDateFrom = New System.Windows.Forms.DateTimePicker()
        Me.filterLastUpdDateTo = New System.Windows.Forms.DateTimePicker()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.filterLastUpdDateFrom = New System.Windows.Forms.DateTimePicker()
        Me.DataGridViewScripts = New System.Windows.Forms.DataGridView()
        Me.filterStatus = New System.Windows.Forms.ComboBox()
        Me.btnNewScriptWork = New System.Windows.Forms.Button()
        Me.filterContributor = New System.Windows.Forms.ComboBox()
        Me.TabEnvironments = New System.Windows.Forms.TabPage()
        Me.txCopyProjectName = New System.Windows.Forms.TextBox()
        Me.rbCopyAllEnvironments = New System.Windows.Forms.RadioButton()
        Me.rbCopyOneEnvironment = New System.Windows.Forms.RadioButton()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.pbCopy = New System.Windows.Forms.PictureBox()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.btNewEnvironment = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TabAppUsers = New System.Windows.Forms.TabPage()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.txUserAdminErorMsg = New System.Windows.Forms.Label()
        Me.btUserAdminAddNewUserContributorSave = New System.Windows.Forms.Button()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.btUserAdminAddNew = New System.Windows.Forms.Button()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.sDataGridUsers = New System.Windows.Forms.DataGridView()
        Me.btUserAdminAddNewProjContributor = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.sDataGridContributingUsers = New System.Windows.Forms.DataGridView()
        Me.TabLicence = New System.Windows.Forms.TabPage()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.panelLicense = New System.Windows.Forms.Panel()
        Me.ButtonValidate = New System.Windows.Forms.Button()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.TextBoxKey = New System.Windows.Forms.TextBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.TextBoxClientName = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.txStepsRecorder = New System.Windows.Forms.LinkLabel()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.txContactUsForm = New System.Windows.Forms.LinkLabel()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.aboutWinmergeLink = New System.Windows.Forms.LinkLabel()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.aboutYoutubeLink = New System.Windows.Forms.LinkLabel()
        Me.txLicenceInfo = New System.Windows.Forms.Label()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.txAppVersion = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.txAppName = New System.Windows.Forms.Label()
        Me.testRunWorker = New System.ComponentModel.BackgroundWorker()
        Me.loadRunWorker = New System.ComponentModel.BackgroundWorker()
        Me.loadRunWorkerObjectsComparison = New System.ComponentModel.BackgroundWorker()
        Me.Timer1 = New System.Windows.Forms.Timer(Me._components)
        Me.loadRunSplash = New System.ComponentModel.BackgroundWorker()
        Me.ttCopyTo = New System.Windows.Forms.ToolTip(Me._components)
        CType(Me.sDataGridEnvironments, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl1.SuspendLayout()
        Me.TabDeploy.SuspendLayout()
        Me.TabControl2.SuspendLayout()
        Me.TabDeployManagerCurrUser.SuspendLayout()
        Me.GroupBoxDatabase.SuspendLayout()
        Me.targetPanel.SuspendLayout()
        CType(Me.imDDLObjectRefresh, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sDataGridEnvironmentsComparison, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.testPanel.SuspendLayout()
        CType(Me.sDataGridTestConfigChild, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sDataGridTestConfig, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imDeployManagerButtonRefresh, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxDeployScripts.SuspendLayout()
        CType(Me.DataGridViewScripts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabEnvironments.SuspendLayout()
        CType(Me.pbCopy, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabAppUsers.SuspendLayout()
        CType(Me.sDataGridUsers, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sDataGridContributingUsers, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabLicence.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panelLicense.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'sDataGridEnvironments
        '
        Me.sDataGridEnvironments.AllowUserToAddRows = False
        Me.sDataGridEnvironments.AllowUserToDeleteRows = False
        Me.sDataGridEnvironments.AllowUserToResizeRows = False
        Me.sDataGridEnvironments.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.sDataGridEnvironments.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.sDataGridEnvironments.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.sDataGridEnvironments.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.sDataGridEnvironments.Location = New System.Drawing.Point(19, 96)
        Me.sDataGridEnvironments.Margin = New System.Windows.Forms.Padding(4)
        Me.sDataGridEnvironments.Name = "sDataGridEnvironments"
        Me.sDataGridEnvironments.ReadOnly = True
        Me.sDataGridEnvironments.RowHeadersVisible = False
        Me.sDataGridEnvironments.Size = New System.Drawing.Size(1361, 646)
        Me.sDataGridEnvironments.TabIndex = 0
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabDeploy)
        Me.TabControl1.Controls.Add(Me.TabEnvironments)
        Me.TabControl1.Controls.Add(Me.TabAppUsers)
        Me.TabControl1.Controls.Add(Me.TabLicence)
        Me.TabControl1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabControl1.ItemSize = New System.Drawing.Size(102, 20)
        Me.TabControl1.Location = New System.Drawing.Point(3, 5)
        Me.TabControl1.Margin = New System.Windows.Forms.Padding(4)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(1877, 785)
        Me.TabControl1.TabIndex = 2
        '
        'TabDeploy
        '
        Me.TabDeploy.Controls.Add(Me.Label4)
        Me.TabDeploy.Controls.Add(Me.cbDeployManagerProject)
        Me.TabDeploy.Controls.Add(Me.TabControl2)
        Me.TabDeploy.Location = New System.Drawing.Point(4, 24)
        Me.TabDeploy.Margin = New System.Windows.Forms.Padding(4)
        Me.TabDeploy.Name = "TabDeploy"
        Me.TabDeploy.Padding = New System.Windows.Forms.Padding(4)
        Me.TabDeploy.Size = New System.Drawing.Size(1869, 757)
        Me.TabDeploy.TabIndex = 1
        Me.TabDeploy.Text = "Deploy Manager"
        Me.TabDeploy.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label4.Location = New System.Drawing.Point(35, 46)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(55, 18)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Project"
        '
        'cbDeployManagerProject
        '
        Me.cbDeployManagerProject.DisplayMember = "PROJECT_NAME"
        Me.cbDeployManagerProject.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbDeployManagerProject.FormattingEnabled = True
        Me.cbDeployManagerProject.Location = New System.Drawing.Point(111, 43)
        Me.cbDeployManagerProject.Margin = New System.Windows.Forms.Padding(4)
        Me.cbDeployManagerProject.Name = "cbDeployManagerProject"
        Me.cbDeployManagerProject.Size = New System.Drawing.Size(288, 26)
        Me.cbDeployManagerProject.TabIndex = 7
        Me.cbDeployManagerProject.ValueMember = "PROJECT_ID"
        '
        'TabControl2
        '
        Me.TabControl2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TabControl2.Controls.Add(Me.TabDeployManagerCurrUser)
        Me.TabControl2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabControl2.ItemSize = New System.Drawing.Size(45, 15)
        Me.TabControl2.Location = New System.Drawing.Point(8, 7)
        Me.TabControl2.Margin = New System.Windows.Forms.Padding(4)
        Me.TabControl2.Name = "TabControl2"
        Me.TabControl2.SelectedIndex = 0
        Me.TabControl2.Size = New System.Drawing.Size(1863, 748)
        Me.TabControl2.TabIndex = 6
        '
        'TabDeployManagerCurrUser
        '
        Me.TabDeployManagerCurrUser.BackColor = System.Drawing.Color.Transparent
        Me.TabDeployManagerCurrUser.Controls.Add(Me.GroupBoxDatabase)
        Me.TabDeployManagerCurrUser.Controls.Add(Me.txPersonalScriptFolder)
        Me.TabDeployManagerCurrUser.Controls.Add(Me.txTrialWarningEnvironComparison)
        Me.TabDeployManagerCurrUser.Controls.Add(Me.WebBrowser1)
        Me.TabDeployManagerCurrUser.Controls.Add(Me.TextBlockStatus)
        Me.TabDeployManagerCurrUser.Controls.Add(Me.Button6)
        Me.TabDeployManagerCurrUser.Controls.Add(Me.rbProcedureTester)
        Me.TabDeployManagerCurrUser.Controls.Add(Me.imDeployManagerButtonRefresh)
        Me.TabDeployManagerCurrUser.Controls.Add(Me.rbDatabase)
        Me.TabDeployManagerCurrUser.Controls.Add(Me.rbScripts)
        Me.TabDeployManagerCurrUser.Controls.Add(Me.lblSource)
        Me.TabDeployManagerCurrUser.Controls.Add(Me.GroupBoxDeployScripts)
        Me.TabDeployManagerCurrUser.Location = New System.Drawing.Point(4, 19)
        Me.TabDeployManagerCurrUser.Margin = New System.Windows.Forms.Padding(4)
        Me.TabDeployManagerCurrUser.Name = "TabDeployManagerCurrUser"
        Me.TabDeployManagerCurrUser.Padding = New System.Windows.Forms.Padding(4)
        Me.TabDeployManagerCurrUser.Size = New System.Drawing.Size(1855, 725)
        Me.TabDeployManagerCurrUser.TabIndex = 0
        Me.TabDeployManagerCurrUser.Text = "user"
        '
        'GroupBoxDatabase
        '
        Me.GroupBoxDatabase.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.GroupBoxDatabase.BackColor = System.Drawing.Color.Transparent
        Me.GroupBoxDatabase.Controls.Add(Me.TreeViewDatabase)
        Me.GroupBoxDatabase.Controls.Add(Me.txTrialWarningSourceObj)
        Me.GroupBoxDatabase.Controls.Add(Me.Label6)
        Me.GroupBoxDatabase.Controls.Add(Me.cbDeployManagerSourceDatabaseEnvironment)
        Me.GroupBoxDatabase.Controls.Add(Me.targetPanel)
        Me.GroupBoxDatabase.Controls.Add(Me.testPanel)
        Me.GroupBoxDatabase.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBoxDatabase.Location = New System.Drawing.Point(8, 101)
        Me.GroupBoxDatabase.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBoxDatabase.Name = "GroupBoxDatabase"
        Me.GroupBoxDatabase.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBoxDatabase.Size = New System.Drawing.Size(1851, 619)
        Me.GroupBoxDatabase.TabIndex = 5
        Me.GroupBoxDatabase.TabStop = False
        Me.GroupBoxDatabase.Text = " Select an database object"
        '
        'TreeViewDatabase
        '
        Me.TreeViewDatabase.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TreeViewDatabase.BackColor = System.Drawing.Color.White
        Me.TreeViewDatabase.CheckBoxes = True
        Me.TreeViewDatabase.HotTracking = True
        Me.TreeViewDatabase.Location = New System.Drawing.Point(8, 84)
        Me.TreeViewDatabase.Margin = New System.Windows.Forms.Padding(4)
        Me.TreeViewDatabase.Name = "TreeViewDatabase"
        Me.TreeViewDatabase.Size = New System.Drawing.Size(415, 526)
        Me.TreeViewDatabase.TabIndex = 4
        '
        'txTrialWarningSourceObj
        '
        Me.txTrialWarningSourceObj.AutoSize = True
        Me.txTrialWarningSourceObj.ForeColor = System.Drawing.Color.DimGray
        Me.txTrialWarningSourceObj.Location = New System.Drawing.Point(13, 21)
        Me.txTrialWarningSourceObj.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.txTrialWarningSourceObj.Name = "txTrialWarningSourceObj"
        Me.txTrialWarningSourceObj.Size = New System.Drawing.Size(0, 18)
        Me.txTrialWarningSourceObj.TabIndex = 23
        Me.txTrialWarningSourceObj.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label6.Location = New System.Drawing.Point(51, 44)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(68, 20)
        Me.Label6.TabIndex = 18
        Me.Label6.Text = "Source"
        '
        'cbDeployManagerSourceDatabaseEnvironment
        '
        Me.cbDeployManagerSourceDatabaseEnvironment.DisplayMember = "ENVIRONMENT_NAME"
        Me.cbDeployManagerSourceDatabaseEnvironment.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbDeployManagerSourceDatabaseEnvironment.FormattingEnabled = True
        Me.cbDeployManagerSourceDatabaseEnvironment.Location = New System.Drawing.Point(144, 44)
        Me.cbDeployManagerSourceDatabaseEnvironment.Margin = New System.Windows.Forms.Padding(4)
        Me.cbDeployManagerSourceDatabaseEnvironment.Name = "cbDeployManagerSourceDatabaseEnvironment"
        Me.cbDeployManagerSourceDatabaseEnvironment.Size = New System.Drawing.Size(232, 26)
        Me.cbDeployManagerSourceDatabaseEnvironment.TabIndex = 9
        Me.cbDeployManagerSourceDatabaseEnvironment.ValueMember = "ENVIRONMENT_ID"
        '
        'targetPanel
        '
        Me.targetPanel.Controls.Add(Me.btDependencyManagerDatabase)
        Me.targetPanel.Controls.Add(Me.Label46)
        Me.targetPanel.Controls.Add(Me.Label39)
        Me.targetPanel.Controls.Add(Me.Label36)
        Me.targetPanel.Controls.Add(Me.Label37)
        Me.targetPanel.Controls.Add(Me.lvList)
        Me.targetPanel.Controls.Add(Me.dtDDLDevChgDate)
        Me.targetPanel.Controls.Add(Me.imDDLObjectRefresh)
        Me.targetPanel.Controls.Add(Me.txProgressBarObjectCompLabel)
        Me.targetPanel.Controls.Add(Me.ProgressBarObjectComp)
        Me.targetPanel.Controls.Add(Me.btDeployManagerCreateTest)
        Me.targetPanel.Controls.Add(Me.Label14)
        Me.targetPanel.Controls.Add(Me.Label24)
        Me.targetPanel.Controls.Add(Me.btDeployManagerScriptCompare)
        Me.targetPanel.Controls.Add(Me.btDeployManagerDatabase)
        Me.targetPanel.Controls.Add(Me.Label23)
        Me.targetPanel.Controls.Add(Me.Label2)
        Me.targetPanel.Controls.Add(Me.cbDeployManagerTargetDatabaseEnvironment)
        Me.targetPanel.Controls.Add(Me.Label13)
        Me.targetPanel.Controls.Add(Me.sDataGridEnvironmentsComparison)
        Me.targetPanel.Location = New System.Drawing.Point(421, 11)
        Me.targetPanel.Margin = New System.Windows.Forms.Padding(4)
        Me.targetPanel.Name = "targetPanel"
        Me.targetPanel.Size = New System.Drawing.Size(1424, 599)
        Me.targetPanel.TabIndex = 21
        '
        'btDependencyManagerDatabase
        '
        Me.btDependencyManagerDatabase.BackColor = System.Drawing.SystemColors.Control
        Me.btDependencyManagerDatabase.BackgroundImage = Global.Deployment.LocalizedResources.btCoolCompareCodeDependency
        Me.btDependencyManagerDatabase.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btDependencyManagerDatabase.ForeColor = System.Drawing.Color.Black
        Me.btDependencyManagerDatabase.Location = New System.Drawing.Point(40, 329)
        Me.btDependencyManagerDatabase.Margin = New System.Windows.Forms.Padding(0)
        Me.btDependencyManagerDatabase.Name = "btDependencyManagerDatabase"
        Me.btDependencyManagerDatabase.Padding = New System.Windows.Forms.Padding(0, 0, 27, 4)
        Me.btDependencyManagerDatabase.Size = New System.Drawing.Size(164, 32)
        Me.btDependencyManagerDatabase.TabIndex = 60
        Me.btDependencyManagerDatabase.Text = "Dependency"
        Me.btDependencyManagerDatabase.UseVisualStyleBackColor = False
        '
        'Label46
        '
        Me.Label46.AutoSize = True
        Me.Label46.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label46.Location = New System.Drawing.Point(65, 304)
        Me.Label46.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label46.Name = "Label46"
        Me.Label46.Size = New System.Drawing.Size(116, 18)
        Me.Label46.TabIndex = 59
        Me.Label46.Text = "Source vs target"
        '
        'Label39
        '
        Me.Label39.AutoSize = True
        Me.Label39.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label39.Location = New System.Drawing.Point(59, 197)
        Me.Label39.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(134, 18)
        Me.Label39.TabIndex = 58
        Me.Label39.Text = "Compare && Deploy"
        '
        'Label36
        '
        Me.Label36.AutoSize = True
        Me.Label36.Location = New System.Drawing.Point(866, 6)
        Me.Label36.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(26, 18)
        Me.Label36.TabIndex = 55
        Me.Label36.Text = ">="
        '
        'Label37
        '
        Me.Label37.AutoSize = True
        Me.Label37.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label37.Location = New System.Drawing.Point(694, 4)
        Me.Label37.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(172, 18)
        Me.Label37.TabIndex = 57
        Me.Label37.Text = "Last chg. date (any env.):"
        Me.Label37.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lvList
        '
        Me.lvList.BackColor = System.Drawing.Color.White
        Me.lvList.CheckBoxes = True
        Me.lvList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.Objects})
        ListViewItem17.StateImageIndex = 0
        ListViewItem18.StateImageIndex = 0
        ListViewItem19.StateImageIndex = 0
        ListViewItem20.StateImageIndex = 0
        ListViewItem21.StateImageIndex = 0
        Me.lvList.Items.AddRange(New System.Windows.Forms.ListViewItem() {ListViewItem17, ListViewItem18, ListViewItem19, ListViewItem20, ListViewItem21})
        Me.lvList.Location = New System.Drawing.Point(540, 2)
        Me.lvList.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.lvList.Name = "lvList"
        Me.lvList.Scrollable = False
        Me.lvList.Size = New System.Drawing.Size(144, 164)
        Me.lvList.TabIndex = 56
        Me.lvList.UseCompatibleStateImageBehavior = False
        Me.lvList.View = System.Windows.Forms.View.Details
        '
        'Objects
        '
        Me.Objects.Text = "Objects Included"
        Me.Objects.Width = 184
        '
        'dtDDLDevChgDate
        '
        Me.dtDDLDevChgDate.Checked = False
        Me.dtDDLDevChgDate.CustomFormat = "dd.MM.yyyy"
        Me.dtDDLDevChgDate.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtDDLDevChgDate.Location = New System.Drawing.Point(892, 2)
        Me.dtDDLDevChgDate.Margin = New System.Windows.Forms.Padding(4)
        Me.dtDDLDevChgDate.MaxDate = New Date(2099, 5, 30, 0, 0, 0, 0)
        Me.dtDDLDevChgDate.MinDate = New Date(2016, 5, 30, 0, 0, 0, 0)
        Me.dtDDLDevChgDate.Name = "dtDDLDevChgDate"
        Me.dtDDLDevChgDate.ShowCheckBox = True
        Me.dtDDLDevChgDate.Size = New System.Drawing.Size(151, 24)
        Me.dtDDLDevChgDate.TabIndex = 54
        Me.dtDDLDevChgDate.Value = New Date(2016, 5, 30, 0, 0, 0, 0)
        '
        'imDDLObjectRefresh
        '
        Me.imDDLObjectRefresh.Cursor = System.Windows.Forms.Cursors.Hand
        Me.imDDLObjectRefresh.Image = Global.Deployment.LocalizedResources.btCoolRefresh
        Me.imDDLObjectRefresh.Location = New System.Drawing.Point(1047, 2)
        Me.imDDLObjectRefresh.Margin = New System.Windows.Forms.Padding(4)
        Me.imDDLObjectRefresh.Name = "imDDLObjectRefresh"
        Me.imDDLObjectRefresh.Size = New System.Drawing.Size(33, 26)
        Me.imDDLObjectRefresh.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.imDDLObjectRefresh.TabIndex = 18
        Me.imDDLObjectRefresh.TabStop = False
        '
        'txProgressBarObjectCompLabel
        '
        Me.txProgressBarObjectCompLabel.AutoSize = True
        Me.txProgressBarObjectCompLabel.BackColor = System.Drawing.SystemColors.Highlight
        Me.txProgressBarObjectCompLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txProgressBarObjectCompLabel.ForeColor = System.Drawing.Color.Black
        Me.txProgressBarObjectCompLabel.Location = New System.Drawing.Point(429, 7)
        Me.txProgressBarObjectCompLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.txProgressBarObjectCompLabel.Name = "txProgressBarObjectCompLabel"
        Me.txProgressBarObjectCompLabel.Size = New System.Drawing.Size(59, 18)
        Me.txProgressBarObjectCompLabel.TabIndex = 48
        Me.txProgressBarObjectCompLabel.Text = "Label15"
        Me.txProgressBarObjectCompLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ProgressBarObjectComp
        '
        Me.ProgressBarObjectComp.Location = New System.Drawing.Point(393, 5)
        Me.ProgressBarObjectComp.Margin = New System.Windows.Forms.Padding(4)
        Me.ProgressBarObjectComp.Name = "ProgressBarObjectComp"
        Me.ProgressBarObjectComp.Size = New System.Drawing.Size(128, DefaultPageSize)
        Me.ProgressBarObjectComp.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.ProgressBarObjectComp.TabIndex = 47
        '
        'btDeployManagerCreateTest
        '
        Me.btDeployManagerCreateTest.BackColor = System.Drawing.SystemColors.Control
        Me.btDeployManagerCreateTest.BackgroundImage = Global.Deployment.LocalizedResources.btCoolCompareAddTest
        Me.btDeployManagerCreateTest.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btDeployManagerCreateTest.ForeColor = System.Drawing.Color.Black
        Me.btDeployManagerCreateTest.Location = New System.Drawing.Point(40, 423)
        Me.btDeployManagerCreateTest.Margin = New System.Windows.Forms.Padding(0)
        Me.btDeployManagerCreateTest.Name = "btDeployManagerCreateTest"
        Me.btDeployManagerCreateTest.Padding = New System.Windows.Forms.Padding(0, 0, 27, 4)
        Me.btDeployManagerCreateTest.Size = New System.Drawing.Size(164, 32)
        Me.btDeployManagerCreateTest.TabIndex = 46
        Me.btDeployManagerCreateTest.Text = "Create test"
        Me.btDeployManagerCreateTest.UseVisualStyleBackColor = False
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label14.Location = New System.Drawing.Point(DefaultPageSize, 397)
        Me.Label14.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(188, 18)
        Me.Label14.TabIndex = 45
        Me.Label14.Text = "Source object performance"
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label24.Location = New System.Drawing.Point(65, 215)
        Me.Label24.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(115, 18)
        Me.Label24.TabIndex = 44
        Me.Label24.Text = "Source -> target"
        '
        'btDeployManagerScriptCompare
        '
        Me.btDeployManagerScriptCompare.BackColor = System.Drawing.SystemColors.Control
        Me.btDeployManagerScriptCompare.BackgroundImage = Global.Deployment.LocalizedResources.btCoolCompareCode
        Me.btDeployManagerScriptCompare.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btDeployManagerScriptCompare.ForeColor = System.Drawing.Color.White
        Me.btDeployManagerScriptCompare.Location = New System.Drawing.Point(40, 134)
        Me.btDeployManagerScriptCompare.Margin = New System.Windows.Forms.Padding(0)
        Me.btDeployManagerScriptCompare.Name = "btDeployManagerScriptCompare"
        Me.btDeployManagerScriptCompare.Padding = New System.Windows.Forms.Padding(0, 0, 27, 4)
        Me.btDeployManagerScriptCompare.Size = New System.Drawing.Size(164, 32)
        Me.btDeployManagerScriptCompare.TabIndex = 42
        Me.btDeployManagerScriptCompare.Text = "Compare"
        Me.btDeployManagerScriptCompare.UseVisualStyleBackColor = False
        '
        'btDeployManagerDatabase
        '
        Me.btDeployManagerDatabase.BackColor = System.Drawing.SystemColors.Control
        Me.btDeployManagerDatabase.BackgroundImage = Global.Deployment.LocalizedResources.btCoolCompareDeploy
        Me.btDeployManagerDatabase.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btDeployManagerDatabase.ForeColor = System.Drawing.Color.White
        Me.btDeployManagerDatabase.Location = New System.Drawing.Point(40, 241)
        Me.btDeployManagerDatabase.Margin = New System.Windows.Forms.Padding(0)
        Me.btDeployManagerDatabase.Name = "btDeployManagerDatabase"
        Me.btDeployManagerDatabase.Padding = New System.Windows.Forms.Padding(0, 0, 27, 4)
        Me.btDeployManagerDatabase.Size = New System.Drawing.Size(164, 32)
        Me.btDeployManagerDatabase.TabIndex = 41
        Me.btDeployManagerDatabase.Text = "Deploy"
        Me.btDeployManagerDatabase.UseVisualStyleBackColor = False
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label23.Location = New System.Drawing.Point(268, 7)
        Me.Label23.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(114, 18)
        Me.Label23.TabIndex = 39
        Me.Label23.Text = "Last DDL dates:"
        Me.Label23.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label2.Location = New System.Drawing.Point(83, 7)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(63, 20)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Target"
        '
        'cbDeployManagerTargetDatabaseEnvironment
        '
        Me.cbDeployManagerTargetDatabaseEnvironment.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbDeployManagerTargetDatabaseEnvironment.FormattingEnabled = True
        Me.cbDeployManagerTargetDatabaseEnvironment.Location = New System.Drawing.Point(9, 33)
        Me.cbDeployManagerTargetDatabaseEnvironment.Margin = New System.Windows.Forms.Padding(4)
        Me.cbDeployManagerTargetDatabaseEnvironment.Name = "cbDeployManagerTargetDatabaseEnvironment"
        Me.cbDeployManagerTargetDatabaseEnvironment.Size = New System.Drawing.Size(232, 26)
        Me.cbDeployManagerTargetDatabaseEnvironment.TabIndex = 11
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label13.Location = New System.Drawing.Point(65, 108)
        Me.Label13.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(116, 18)
        Me.Label13.TabIndex = 19
        Me.Label13.Text = "Source vs target"
        '
        'sDataGridEnvironmentsComparison
        '
        Me.sDataGridEnvironmentsComparison.AllowUserToAddRows = False
        Me.sDataGridEnvironmentsComparison.AllowUserToDeleteRows = False
        Me.sDataGridEnvironmentsComparison.AllowUserToResizeRows = False
        Me.sDataGridEnvironmentsComparison.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.sDataGridEnvironmentsComparison.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.sDataGridEnvironmentsComparison.BackgroundColor = System.Drawing.SystemColors.Control
        Me.sDataGridEnvironmentsComparison.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.sDataGridEnvironmentsComparison.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        Me.sDataGridEnvironmentsComparison.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.sDataGridEnvironmentsComparison.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ObjectType, Me.ObjectName, Me.DEV, Me.TEST, Me.PROD, Me.DEV_INVALID, Me.TEST_INVALID, Me.PROD_INVALID})
        Me.sDataGridEnvironmentsComparison.GridColor = System.Drawing.SystemColors.Control
        Me.sDataGridEnvironmentsComparison.Location = New System.Drawing.Point(261, 32)
        Me.sDataGridEnvironmentsComparison.Margin = New System.Windows.Forms.Padding(4)
        Me.sDataGridEnvironmentsComparison.Name = "sDataGridEnvironmentsComparison"
        Me.sDataGridEnvironmentsComparison.RowHeadersVisible = False
        Me.sDataGridEnvironmentsComparison.ScrollBars = System.Windows.Forms.ScrollBars.Horizontal
        Me.sDataGridEnvironmentsComparison.Size = New System.Drawing.Size(1044, 564)
        Me.sDataGridEnvironmentsComparison.TabIndex = 38
        '
        'ObjectType
        '
        Me.ObjectType.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ObjectType.DataPropertyName = "OBJECT_TYPE"
        Me.ObjectType.HeaderText = "Type"
        Me.ObjectType.Name = "ObjectType"
        Me.ObjectType.Width = 69
        '
        'ObjectName
        '
        Me.ObjectName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ObjectName.DataPropertyName = "OBJECT_NAME"
        Me.ObjectName.HeaderText = "Object name"
        Me.ObjectName.Name = "ObjectName"
        Me.ObjectName.Width = 121
        '
        'DEV
        '
        Me.DEV.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DEV.DataPropertyName = "DEV"
        Me.DEV.HeaderText = "DEV"
        Me.DEV.Name = "DEV"
        Me.DEV.Width = 67
        '
        'TEST
        '
        Me.TEST.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.TEST.DataPropertyName = "TEST"
        Me.TEST.HeaderText = "TEST"
        Me.TEST.Name = "TEST"
        Me.TEST.Width = 75
        '
        'PROD
        '
        Me.PROD.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.PROD.DataPropertyName = "PROD"
        Me.PROD.HeaderText = "PROD"
        Me.PROD.Name = "PROD"
        Me.PROD.Width = 81
        '
        'DEV_INVALID
        '
        Me.DEV_INVALID.DataPropertyName = "DEV_INVALID"
        Me.DEV_INVALID.HeaderText = "DEV_INVALID"
        Me.DEV_INVALID.Name = "DEV_INVALID"
        Me.DEV_INVALID.Visible = False
        Me.DEV_INVALID.Width = 108
        '
        'TEST_INVALID
        '
        Me.TEST_INVALID.DataPropertyName = "TEST_INVALID"
        Me.TEST_INVALID.HeaderText = "TEST_INVALID"
        Me.TEST_INVALID.Name = "TEST_INVALID"
        Me.TEST_INVALID.Visible = False
        Me.TEST_INVALID.Width = 114
        '
        'PROD_INVALID
        '
        Me.PROD_INVALID.DataPropertyName = "PROD_INVALID"
        Me.PROD_INVALID.HeaderText = "PROD_INVALID"
        Me.PROD_INVALID.Name = "PROD_INVALID"
        Me.PROD_INVALID.Visible = False
        Me.PROD_INVALID.Width = 119
        '
        'testPanel
        '
        Me.testPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.testPanel.Controls.Add(Me.bttestOverwriteParam)
        Me.testPanel.Controls.Add(Me.chkFetchOutputCursorRowCount)
        Me.testPanel.Controls.Add(Me.tbTestCurrentSQL)
        Me.testPanel.Controls.Add(Me.Label20)
        Me.testPanel.Controls.Add(Me.Label22)
        Me.testPanel.Controls.Add(Me.Label21)
        Me.testPanel.Controls.Add(Me.Label19)
        Me.testPanel.Controls.Add(Me.btTestExecutionCancel)
        Me.testPanel.Controls.Add(Me.Label18)
        Me.testPanel.Controls.Add(Me.txTestResultProgressBar)
        Me.testPanel.Controls.Add(Me.ProgressBar1)
        Me.testPanel.Controls.Add(Me.SaveTestChanges)
        Me.testPanel.Controls.Add(Me.Label17)
        Me.testPanel.Controls.Add(Me.Label16)
        Me.testPanel.Controls.Add(Me.btProcTesterExecuteTest)
        Me.testPanel.Controls.Add(Me.sDataGridTestConfigChild)
        Me.testPanel.Controls.Add(Me.sDataGridTestConfig)
        Me.testPanel.Location = New System.Drawing.Point(23, 81)
        Me.testPanel.Margin = New System.Windows.Forms.Padding(4)
        Me.testPanel.Name = "testPanel"
        Me.testPanel.Size = New System.Drawing.Size(1827, 538)
        Me.testPanel.TabIndex = 22
        Me.testPanel.Visible = False
        '
        'bttestOverwriteParam
        '
        Me.bttestOverwriteParam.BackColor = System.Drawing.Color.PowderBlue
        Me.bttestOverwriteParam.Location = New System.Drawing.Point(693, DefaultPageSize)
        Me.bttestOverwriteParam.Margin = New System.Windows.Forms.Padding(0)
        Me.bttestOverwriteParam.Name = "bttestOverwriteParam"
        Me.bttestOverwriteParam.Size = New System.Drawing.Size(183, 34)
        Me.bttestOverwriteParam.TabIndex = 32
        Me.bttestOverwriteParam.Text = "Overwrite parameters"
        Me.bttestOverwriteParam.UseVisualStyleBackColor = False
        '
        'chkFetchOutputCursorRowCount
        '
        Me.chkFetchOutputCursorRowCount.AutoSize = True
        Me.chkFetchOutputCursorRowCount.Location = New System.Drawing.Point(487, 4)
        Me.chkFetchOutputCursorRowCount.Margin = New System.Windows.Forms.Padding(4)
        Me.chkFetchOutputCursorRowCount.Name = "chkFetchOutputCursorRowCount"
        Me.chkFetchOutputCursorRowCount.Size = New System.Drawing.Size(229, 22)
        Me.chkFetchOutputCursorRowCount.TabIndex = 38
        Me.chkFetchOutputCursorRowCount.Text = "Fetch output cursor row count"
        Me.chkFetchOutputCursorRowCount.UseVisualStyleBackColor = True
        '
        'tbTestCurrentSQL
        '
        Me.tbTestCurrentSQL.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.tbTestCurrentSQL.BackColor = System.Drawing.Color.White
        Me.tbTestCurrentSQL.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.tbTestCurrentSQL.Location = New System.Drawing.Point(24, 364)
        Me.tbTestCurrentSQL.Margin = New System.Windows.Forms.Padding(4)
        Me.tbTestCurrentSQL.Multiline = True
        Me.tbTestCurrentSQL.Name = "tbTestCurrentSQL"
        Me.tbTestCurrentSQL.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tbTestCurrentSQL.Size = New System.Drawing.Size(887, 165)
        Me.tbTestCurrentSQL.TabIndex = 36
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.Location = New System.Drawing.Point(653, 31)
        Me.Label20.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(41, DefaultPageSize)
        Me.Label20.TabIndex = 34
        Me.Label20.Text = "= >"
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label22.Location = New System.Drawing.Point(28, 338)
        Me.Label22.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(164, 18)
        Me.Label22.TabIndex = 37
        Me.Label22.Text = "Current SQL statement:"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.Location = New System.Drawing.Point(643, 38)
        Me.Label21.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(18, 18)
        Me.Label21.TabIndex = 35
        Me.Label21.Text = "||"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(877, 30)
        Me.Label19.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(41, DefaultPageSize)
        Me.Label19.TabIndex = 33
        Me.Label19.Text = "= >"
        '
        'btTestExecutionCancel
        '
        Me.btTestExecutionCancel.BackColor = System.Drawing.Color.Salmon
        Me.btTestExecutionCancel.Location = New System.Drawing.Point(481, 30)
        Me.btTestExecutionCancel.Margin = New System.Windows.Forms.Padding(4)
        Me.btTestExecutionCancel.Name = "btTestExecutionCancel"
        Me.btTestExecutionCancel.Size = New System.Drawing.Size(132, 28)
        Me.btTestExecutionCancel.TabIndex = 30
        Me.btTestExecutionCancel.Text = "Cancel"
        Me.btTestExecutionCancel.UseVisualStyleBackColor = False
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label18.Location = New System.Drawing.Point(167, 9)
        Me.Label18.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(171, 18)
        Me.Label18.TabIndex = 31
        Me.Label18.Text = "Test execution progress:"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txTestResultProgressBar
        '
        Me.txTestResultProgressBar.AutoSize = True
        Me.txTestResultProgressBar.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txTestResultProgressBar.Location = New System.Drawing.Point(380, 9)
        Me.txTestResultProgressBar.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.txTestResultProgressBar.Name = "txTestResultProgressBar"
        Me.txTestResultProgressBar.Size = New System.Drawing.Size(84, 18)
        Me.txTestResultProgressBar.TabIndex = 29
        Me.txTestResultProgressBar.Text = "Executing..."
        Me.txTestResultProgressBar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ProgressBar1
        '
        Me.ProgressBar1.BackColor = System.Drawing.SystemColors.Control
        Me.ProgressBar1.Location = New System.Drawing.Point(163, 32)
        Me.ProgressBar1.Margin = New System.Windows.Forms.Padding(4)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(311, DefaultPageSize)
        Me.ProgressBar1.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.ProgressBar1.TabIndex = 28
        '
        'SaveTestChanges
        '
        Me.SaveTestChanges.BackColor = System.Drawing.Color.Transparent
        Me.SaveTestChanges.BackgroundImage = Global.Deployment.LocalizedResources.btCoolTestSaveChanges
        Me.SaveTestChanges.Location = New System.Drawing.Point(748, 330)
        Me.SaveTestChanges.Margin = New System.Windows.Forms.Padding(0)
        Me.SaveTestChanges.Name = "SaveTestChanges"
        Me.SaveTestChanges.Padding = New System.Windows.Forms.Padding(0, 0, 27, 4)
        Me.SaveTestChanges.Size = New System.Drawing.Size(164, 32)
        Me.SaveTestChanges.TabIndex = 27
        Me.SaveTestChanges.Text = "Save changes"
        Me.SaveTestChanges.UseVisualStyleBackColor = False
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label17.Location = New System.Drawing.Point(937, 5)
        Me.Label17.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(255, 18)
        Me.Label17.TabIndex = 26
        Me.Label17.Text = "Test procedure / package parameters"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label16.Location = New System.Drawing.Point(11, 32)
        Me.Label16.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(109, 18)
        Me.Label16.TabIndex = 6
        Me.Label16.Text = "Configuration"
        '
        'btProcTesterExecuteTest
        '
        Me.btProcTesterExecuteTest.BackColor = System.Drawing.Color.LightGreen
        Me.btProcTesterExecuteTest.Location = New System.Drawing.Point(481, 31)
        Me.btProcTesterExecuteTest.Margin = New System.Windows.Forms.Padding(4)
        Me.btProcTesterExecuteTest.Name = "btProcTesterExecuteTest"
        Me.btProcTesterExecuteTest.Size = New System.Drawing.Size(132, 28)
        Me.btProcTesterExecuteTest.TabIndex = 22
        Me.btProcTesterExecuteTest.Text = "Begin test"
        Me.btProcTesterExecuteTest.UseVisualStyleBackColor = False
        '
        'sDataGridTestConfigChild
        '
        Me.sDataGridTestConfigChild.AllowUserToAddRows = False
        Me.sDataGridTestConfigChild.AllowUserToDeleteRows = False
        Me.sDataGridTestConfigChild.AllowUserToResizeRows = False
        Me.sDataGridTestConfigChild.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.sDataGridTestConfigChild.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.sDataGridTestConfigChild.BackgroundColor = System.Drawing.SystemColors.Control
        Me.sDataGridTestConfigChild.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.sDataGridTestConfigChild.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        Me.sDataGridTestConfigChild.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle5.NullValue = Nothing
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.sDataGridTestConfigChild.DefaultCellStyle = DataGridViewCellStyle5
        Me.sDataGridTestConfigChild.Location = New System.Drawing.Point(928, 27)
        Me.sDataGridTestConfigChild.Margin = New System.Windows.Forms.Padding(4)
        Me.sDataGridTestConfigChild.Name = "sDataGridTestConfigChild"
        Me.sDataGridTestConfigChild.RowHeadersVisible = False
        Me.sDataGridTestConfigChild.Size = New System.Drawing.Size(891, 507)
        Me.sDataGridTestConfigChild.TabIndex = DefaultPageSize
        '
        'sDataGridTestConfig
        '
        Me.sDataGridTestConfig.AllowUserToAddRows = False
        Me.sDataGridTestConfig.AllowUserToDeleteRows = False
        Me.sDataGridTestConfig.AllowUserToResizeRows = False
        Me.sDataGridTestConfig.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.sDataGridTestConfig.BackgroundColor = System.Drawing.SystemColors.Control
        Me.sDataGridTestConfig.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.sDataGridTestConfig.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        Me.sDataGridTestConfig.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.sDataGridTestConfig.Location = New System.Drawing.Point(4, 62)
        Me.sDataGridTestConfig.Margin = New System.Windows.Forms.Padding(4)
        Me.sDataGridTestConfig.Name = "sDataGridTestConfig"
        Me.sDataGridTestConfig.RowHeadersVisible = False
        Me.sDataGridTestConfig.Size = New System.Drawing.Size(908, 265)
        Me.sDataGridTestConfig.TabIndex = 24
        '
        'txPersonalScriptFolder
        '
        Me.txPersonalScriptFolder.AutoSize = True
        Me.txPersonalScriptFolder.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txPersonalScriptFolder.Location = New System.Drawing.Point(477, 7)
        Me.txPersonalScriptFolder.Name = "txPersonalScriptFolder"
        Me.txPersonalScriptFolder.Size = New System.Drawing.Size(152, 18)
        Me.txPersonalScriptFolder.TabIndex = DefaultPageSize
        Me.txPersonalScriptFolder.Text = "Personal script folder:"
        '
        'txTrialWarningEnvironComparison
        '
        Me.txTrialWarningEnvironComparison.AutoSize = True
        Me.txTrialWarningEnvironComparison.ForeColor = System.Drawing.Color.DimGray
        Me.txTrialWarningEnvironComparison.Location = New System.Drawing.Point(728, 69)
        Me.txTrialWarningEnvironComparison.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.txTrialWarningEnvironComparison.Name = "txTrialWarningEnvironComparison"
        Me.txTrialWarningEnvironComparison.Size = New System.Drawing.Size(0, 18)
        Me.txTrialWarningEnvironComparison.TabIndex = 24
        Me.txTrialWarningEnvironComparison.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'WebBrowser1
        '
        Me.WebBrowser1.Location = New System.Drawing.Point(1372, -16)
        Me.WebBrowser1.Margin = New System.Windows.Forms.Padding(4)
        Me.WebBrowser1.MinimumSize = New System.Drawing.Size(27, DefaultPageSize)
        Me.WebBrowser1.Name = "WebBrowser1"
        Me.WebBrowser1.Size = New System.Drawing.Size(315, 159)
        Me.WebBrowser1.TabIndex = 18
        Me.WebBrowser1.Visible = False
        '
        'TextBlockStatus
        '
        Me.TextBlockStatus.AutoSize = True
        Me.TextBlockStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBlockStatus.Location = New System.Drawing.Point(732, 39)
        Me.TextBlockStatus.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.TextBlockStatus.Name = "TextBlockStatus"
        Me.TextBlockStatus.Size = New System.Drawing.Size(0, DefaultPageSize)
        Me.TextBlockStatus.TabIndex = 17
        '
        'Button6
        '
        Me.Button6.Image = Global.Deployment.LocalizedResources.PayPal_Donate
        Me.Button6.Location = New System.Drawing.Point(1695, 7)
        Me.Button6.Margin = New System.Windows.Forms.Padding(4)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(127, 59)
        Me.Button6.TabIndex = 16
        Me.Button6.UseVisualStyleBackColor = True
        '
        'rbProcedureTester
        '
        Me.rbProcedureTester.AutoSize = True
        Me.rbProcedureTester.BackColor = System.Drawing.Color.Transparent
        Me.rbProcedureTester.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbProcedureTester.Location = New System.Drawing.Point(423, 58)
        Me.rbProcedureTester.Margin = New System.Windows.Forms.Padding(4)
        Me.rbProcedureTester.Name = "rbProcedureTester"
        Me.rbProcedureTester.Size = New System.Drawing.Size(174, 24)
        Me.rbProcedureTester.TabIndex = 15
        Me.rbProcedureTester.Text = "Performance tester"
        Me.rbProcedureTester.UseVisualStyleBackColor = False
        '
        'imDeployManagerButtonRefresh
        '
        Me.imDeployManagerButtonRefresh.Cursor = System.Windows.Forms.Cursors.Hand
        Me.imDeployManagerButtonRefresh.Image = Global.Deployment.LocalizedResources.btCoolRefresh
        Me.imDeployManagerButtonRefresh.Location = New System.Drawing.Point(393, 11)
        Me.imDeployManagerButtonRefresh.Margin = New System.Windows.Forms.Padding(4)
        Me.imDeployManagerButtonRefresh.Name = "imDeployManagerButtonRefresh"
        Me.imDeployManagerButtonRefresh.Size = New System.Drawing.Size(37, 31)
        Me.imDeployManagerButtonRefresh.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.imDeployManagerButtonRefresh.TabIndex = 14
        Me.imDeployManagerButtonRefresh.TabStop = False
        '
        'rbDatabase
        '
        Me.rbDatabase.AutoSize = True
        Me.rbDatabase.Checked = True
        Me.rbDatabase.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbDatabase.Location = New System.Drawing.Point(117, 58)
        Me.rbDatabase.Margin = New System.Windows.Forms.Padding(4)
        Me.rbDatabase.Name = "rbDatabase"
        Me.rbDatabase.Size = New System.Drawing.Size(102, 24)
        Me.rbDatabase.TabIndex = 0
        Me.rbDatabase.TabStop = True
        Me.rbDatabase.Text = "Database"
        Me.rbDatabase.UseVisualStyleBackColor = True
        '
        'rbScripts
        '
        Me.rbScripts.AutoSize = True
        Me.rbScripts.BackColor = System.Drawing.Color.Transparent
        Me.rbScripts.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbScripts.Location = New System.Drawing.Point(251, 58)
        Me.rbScripts.Margin = New System.Windows.Forms.Padding(4)
        Me.rbScripts.Name = "rbScripts"
        Me.rbScripts.Size = New System.Drawing.Size(138, 24)
        Me.rbScripts.TabIndex = 2
        Me.rbScripts.Text = "Scripts / tasks"
        Me.rbScripts.UseVisualStyleBackColor = False
        '
        'lblSource
        '
        Me.lblSource.AutoSize = True
        Me.lblSource.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblSource.Location = New System.Drawing.Point(41, 59)
        Me.lblSource.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblSource.Name = "lblSource"
        Me.lblSource.Size = New System.Drawing.Size(62, 20)
        Me.lblSource.TabIndex = 1
        Me.lblSource.Text = "Source"
        Me.lblSource.Visible = False
        '
        'GroupBoxDeployScripts
        '
        Me.GroupBoxDeployScripts.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.GroupBoxDeployScripts.AutoSize = True
        Me.GroupBoxDeployScripts.Controls.Add(Me.Label38)
        Me.GroupBoxDeployScripts.Controls.Add(Me.filterModuleWithAll)
        Me.GroupBoxDeployScripts.Controls.Add(Me.filterStatusesAllchk)
        Me.GroupBoxDeployScripts.Controls.Add(Me.filterModuleWithLike)
        Me.GroupBoxDeployScripts.Controls.Add(Me.filterModule)
        Me.GroupBoxDeployScripts.Controls.Add(Me.filterLastUpd15)
        Me.GroupBoxDeployScripts.Controls.Add(Me.filterLastUpd7)
        Me.GroupBoxDeployScripts.Controls.Add(Me.filterLastUpd3)
        Me.GroupBoxDeployScripts.Controls.Add(Me.Label11)
        Me.GroupBoxDeployScripts.Controls.Add(Me.Label12)
        Me.GroupBoxDeployScripts.Controls.Add(Me.btnRefreshScriptWorkGrid)
        Me.GroupBoxDeployScripts.Controls.Add(Me.Label10)
        Me.GroupBoxDeployScripts.Controls.Add(Me.Label9)
        Me.GroupBoxDeployScripts.Controls.Add(Me.filterDEVDeployDateTo)
        Me.GroupBoxDeployScripts.Controls.Add(Me.Label8)
        Me.GroupBoxDeployScripts.Controls.Add(Me.filterDEVDeployDateFrom)
        Me.GroupBoxDeployScripts.Controls.Add(Me.filterLastUpdDateTo)
        Me.GroupBoxDeployScripts.Controls.Add(Me.Label7)
        Me.GroupBoxDeployScripts.Controls.Add(Me.filterLastUpdDateFrom)
        Me.GroupBoxDeployScripts.Controls.Add(Me.DataGridViewScripts)
        Me.GroupBoxDeployScripts.Controls.Add(Me.filterStatus)
        Me.GroupBoxDeployScripts.Controls.Add(Me.btnNewScriptWork)
        Me.GroupBoxDeployScripts.Controls.Add(Me.filterContributor)
        Me.GroupBoxDeployScripts.Location = New System.Drawing.Point(27, 87)
        Me.GroupBoxDeployScripts.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBoxDeployScripts.Name = "GroupBoxDeployScripts"
        Me.GroupBoxDeployScripts.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBoxDeployScripts.Size = New System.Drawing.Size(1835, 662)
        Me.GroupBoxDeployScripts.TabIndex = 5
        Me.GroupBoxDeployScripts.TabStop = False
        Me.GroupBoxDeployScripts.Visible = False
        '
        'Label38
        '
        Me.Label38.AutoSize = True
        Me.Label38.Location = New System.Drawing.Point(697, 110)
        Me.Label38.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(68, 18)
        Me.Label38.TabIndex = 30
        Me.Label38.Text = "days ago"
        '
        'filterModuleWithAll
        '
        Me.filterModuleWithAll.AutoSize = True
        Me.filterModuleWithAll.Checked = True
        Me.filterModuleWithAll.CheckState = System.Windows.Forms.CheckState.Checked
        Me.filterModuleWithAll.Location = New System.Drawing.Point(471, 75)
        Me.filterModuleWithAll.Margin = New System.Windows.Forms.Padding(4)
        Me.filterModuleWithAll.Name = "filterModuleWithAll"
        Me.filterModuleWithAll.Size = New System.Drawing.Size(45, 22)
        Me.filterModuleWithAll.TabIndex = 29
        Me.filterModuleWithAll.Text = "All"
        Me.filterModuleWithAll.UseVisualStyleBackColor = True
        '
        'filterStatusesAllchk
        '
        Me.filterStatusesAllchk.AutoSize = True
        Me.filterStatusesAllchk.Location = New System.Drawing.Point(469, 20)
        Me.filterStatusesAllchk.Margin = New System.Windows.Forms.Padding(4)
        Me.filterStatusesAllchk.Name = "filterStatusesAllchk"
        Me.filterStatusesAllchk.Size = New System.Drawing.Size(45, 22)
        Me.filterStatusesAllchk.TabIndex = 28
        Me.filterStatusesAllchk.Text = "All"
        Me.filterStatusesAllchk.UseVisualStyleBackColor = True
        '
        'filterModuleWithLike
        '
        Me.filterModuleWithLike.AutoSize = True
        Me.filterModuleWithLike.Location = New System.Drawing.Point(471, 54)
        Me.filterModuleWithLike.Margin = New System.Windows.Forms.Padding(4)
        Me.filterModuleWithLike.Name = "filterModuleWithLike"
        Me.filterModuleWithLike.Size = New System.Drawing.Size(57, 22)
        Me.filterModuleWithLike.TabIndex = 27
        Me.filterModuleWithLike.Text = "Like"
        Me.filterModuleWithLike.UseVisualStyleBackColor = True
        '
        'filterModule
        '
        Me.filterModule.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.filterModule.FormattingEnabled = True
        Me.filterModule.Location = New System.Drawing.Point(20, 60)
        Me.filterModule.Margin = New System.Windows.Forms.Padding(4)
        Me.filterModule.Name = "filterModule"
        Me.filterModule.Size = New System.Drawing.Size(440, 26)
        Me.filterModule.TabIndex = 26
        '
        'filterLastUpd15
        '
        Me.filterLastUpd15.BackColor = System.Drawing.Color.Wheat
        Me.filterLastUpd15.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.filterLastUpd15.Location = New System.Drawing.Point(648, 105)
        Me.filterLastUpd15.Margin = New System.Windows.Forms.Padding(4)
        Me.filterLastUpd15.Name = "filterLastUpd15"
        Me.filterLastUpd15.Size = New System.Drawing.Size(44, DefaultPageSize)
        Me.filterLastUpd15.TabIndex = DefaultPageSize
        Me.filterLastUpd15.Text = "15"
        Me.filterLastUpd15.UseVisualStyleBackColor = False
        '
        'filterLastUpd7
        '
        Me.filterLastUpd7.BackColor = System.Drawing.Color.Wheat
        Me.filterLastUpd7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.filterLastUpd7.Location = New System.Drawing.Point(611, 105)
        Me.filterLastUpd7.Margin = New System.Windows.Forms.Padding(4)
        Me.filterLastUpd7.Name = "filterLastUpd7"
        Me.filterLastUpd7.Size = New System.Drawing.Size(29, DefaultPageSize)
        Me.filterLastUpd7.TabIndex = 24
        Me.filterLastUpd7.Text = "7"
        Me.filterLastUpd7.UseVisualStyleBackColor = False
        '
        'filterLastUpd3
        '
        Me.filterLastUpd3.BackColor = System.Drawing.Color.Wheat
        Me.filterLastUpd3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.filterLastUpd3.Location = New System.Drawing.Point(573, 105)
        Me.filterLastUpd3.Margin = New System.Windows.Forms.Padding(4)
        Me.filterLastUpd3.Name = "filterLastUpd3"
        Me.filterLastUpd3.Size = New System.Drawing.Size(29, DefaultPageSize)
        Me.filterLastUpd3.TabIndex = 23
        Me.filterLastUpd3.Text = "3"
        Me.filterLastUpd3.UseVisualStyleBackColor = False
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(796, 76)
        Me.Label11.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(17, 18)
        Me.Label11.TabIndex = 21
        Me.Label11.Text = "<"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(787, 46)
        Me.Label12.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(26, 18)
        Me.Label12.TabIndex = 20
        Me.Label12.Text = ">="
        '
        'btnRefreshScriptWorkGrid
        '
        Me.btnRefreshScriptWorkGrid.BackColor = System.Drawing.SystemColors.Control
        Me.btnRefreshScriptWorkGrid.BackgroundImage = Global.Deployment.LocalizedResources.btCoolApplyFilters
        Me.btnRefreshScriptWorkGrid.ForeColor = System.Drawing.Color.Black
        Me.btnRefreshScriptWorkGrid.Location = New System.Drawing.Point(280, 96)
        Me.btnRefreshScriptWorkGrid.Margin = New System.Windows.Forms.Padding(0)
        Me.btnRefreshScriptWorkGrid.Name = "btnRefreshScriptWorkGrid"
        Me.btnRefreshScriptWorkGrid.Padding = New System.Windows.Forms.Padding(0, 0, 27, 4)
        Me.btnRefreshScriptWorkGrid.Size = New System.Drawing.Size(164, 32)
        Me.btnRefreshScriptWorkGrid.TabIndex = 19
        Me.btnRefreshScriptWorkGrid.Text = "Apply filters"
        Me.btnRefreshScriptWorkGrid.UseVisualStyleBackColor = False
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(559, 76)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(17, 18)
        Me.Label10.TabIndex = 18
        Me.Label10.Text = "<"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(549, 46)
        Me.Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(26, 18)
        Me.Label9.TabIndex = 17
        Me.Label9.Text = ">="
        '
        'filterDEVDeployDateTo
        '
        Me.filterDEVDeployDateTo.Checked = False
        Me.filterDEVDeployDateTo.CustomFormat = "dd.MM.yyyy"
        Me.filterDEVDeployDateTo.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.filterDEVDeployDateTo.Location = New System.Drawing.Point(816, 73)
        Me.filterDEVDeployDateTo.Margin = New System.Windows.Forms.Padding(4)
        Me.filterDEVDeployDateTo.MaxDate = New Date(2099, 5, 30, 0, 0, 0, 0)
        Me.filterDEVDeployDateTo.MinDate = New Date(2016, 6, 1, 0, 0, 0, 0)
        Me.filterDEVDeployDateTo.Name = "filterDEVDeployDateTo"
        Me.filterDEVDeployDateTo.ShowCheckBox = True
        Me.filterDEVDeployDateTo.Size = New System.Drawing.Size(184, 24)
        Me.filterDEVDeployDateTo.TabIndex = 16
        Me.filterDEVDeployDateTo.Value = New Date(2016, 6, 6, 0, 0, 0, 0)
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(825, 14)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(125, 18)
        Me.Label8.TabIndex = 15
        Me.Label8.Text = "Deployed on DEV"
        '
        'filterDEVDeployDateFrom
        '
        Me.filterDEVDeployDateFrom.Checked = False
        Me.filterDEVDeployDateFrom.CustomFormat = "dd.MM.yyyy"
        Me.filterDEVDeployDateFrom.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.filterDEVDeployDateFrom.Location = New System.Drawing.Point(816, 41)
        Me.filterDEVDeployDateFrom.Margin = New System.Windows.Forms.Padding(4)
        Me.filterDEVDeployDateFrom.MaxDate = New Date(2099, 5, 30, 0, 0, 0, 0)
        Me.filterDEVDeployDateFrom.MinDate = New Date(2016, 5, 30, 0, 0, 0, 0)
        Me.filterDEVDeployDateFrom.Name = "filterDEVDeployDateFrom"
        Me.filterDEVDeployDateFrom.ShowCheckBox = True
        Me.filterDEVDeployDateFrom.Size = New System.Drawing.Size(184, 24)
        Me.filterDEVDeployDateFrom.TabIndex = 14
        Me.filterDEVDeployDateFrom.Value = New Date(2016, 5, 30, 0, 0, 0, 0)
        '
        'filterLastUpdDateTo
        '
        Me.filterLastUpdDateTo.Checked = False
        Me.filterLastUpdDateTo.CustomFormat = "dd.MM.yyyy"
        Me.filterLastUpdDateTo.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.filterLastUpdDateTo.Location = New System.Drawing.Point(577, 73)
        Me.filterLastUpdDateTo.Margin = New System.Windows.Forms.Padding(4)
        Me.filterLastUpdDateTo.MaxDate = New Date(2099, 5, 30, 0, 0, 0, 0)
        Me.filterLastUpdDateTo.MinDate = New Date(2016, 6, 1, 0, 0, 0, 0)
        Me.filterLastUpdDateTo.Name = "filterLastUpdDateTo"
        Me.filterLastUpdDateTo.ShowCheckBox = True
        Me.filterLastUpdDateTo.Size = New System.Drawing.Size(184, 24)
        Me.filterLastUpdDateTo.TabIndex = 13
        Me.filterLastUpdDateTo.Value = New Date(2016, 6, 6, 0, 0, 0, 0)
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(577, 17)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(92, 18)
        Me.Label7.TabIndex = 12
        Me.Label7.Text = "Last updated"
        '
        'filterLastUpdDateFrom
        '
        Me.filterLastUpdDateFrom.Checked = False
        Me.filterLastUpdDateFrom.CustomFormat = "dd.MM.yyyy"
        Me.filterLastUpdDateFrom.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.filterLastUpdDateFrom.Location = New System.Drawing.Point(577, 41)
        Me.filterLastUpdDateFrom.Margin = New System.Windows.Forms.Padding(4)
        Me.filterLastUpdDateFrom.MaxDate = New Date(2099, 5, 30, 0, 0, 0, 0)
        Me.filterLastUpdDateFrom.MinDate = New Date(2016, 6, 1, 0, 0, 0, 0)
        Me.filterLastUpdDateFrom.Name = "filterLastUpdDateFrom"
        Me.filterLastUpdDateFrom.ShowCheckBox = True
        Me.filterLastUpdDateFrom.Size = New System.Drawing.Size(184, 24)
        Me.filterLastUpdDateFrom.TabIndex = 11
        Me.filterLastUpdDateFrom.Value = New Date(2016, 6, 1, 0, 0, 0, 0)
        '
        'DataGridViewScripts
        '
        Me.DataGridViewScripts.AllowUserToAddRows = False
        Me.DataGridViewScripts.AllowUserToDeleteRows = False
        Me.DataGridViewScripts.AllowUserToOrderColumns = True
        Me.DataGridViewScripts.AllowUserToResizeRows = False
        Me.DataGridViewScripts.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.DataGridViewScripts.BackgroundColor = System.Drawing.SystemColors.Control
        Me.DataGridViewScripts.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataGridViewScripts.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridViewScripts.Location = New System.Drawing.Point(0, 138)
        Me.DataGridViewScripts.Margin = New System.Windows.Forms.Padding(4)
        Me.DataGridViewScripts.Name = "DataGridViewScripts"
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.ActiveCaption
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewScripts.RowHeadersDefaultCellStyle = DataGridViewCellStyle6
        Me.DataGridViewScripts.RowHeadersVisible = False
        Me.DataGridViewScripts.Size = New System.Drawing.Size(1827, 491)
        Me.DataGridViewScripts.TabIndex = 10
        '
        'filterStatus
        '
        Me.filterStatus.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.filterStatus.FormattingEnabled = True
        Me.filterStatus.Location = New System.Drawing.Point(259, 20)
        Me.filterStatus.Margin = New System.Windows.Forms.Padding(4)
        Me.filterStatus.Name = "filterStatus"
        Me.filterStatus.Size = New System.Drawing.Size(201, 26)
        Me.filterStatus.TabIndex = 9
        '
        'btnNewScriptWork
        '
        Me.btnNewScriptWork.BackColor = System.Drawing.SystemColors.Control
        Me.btnNewScriptWork.BackgroundImage = Global.Deployment.LocalizedResources.btCoolNew
        Me.btnNewScriptWork.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnNewScriptWork.ForeColor = System.Drawing.Color.White
        Me.btnNewScriptWork.Location = New System.Drawing.Point(44, 97)
        Me.btnNewScriptWork.Margin = New System.Windows.Forms.Padding(4)
        Me.btnNewScriptWork.Name = "btnNewScriptWork"
        Me.btnNewScriptWork.Padding = New System.Windows.Forms.Padding(0, 0, 27, 4)
        Me.btnNewScriptWork.Size = New System.Drawing.Size(164, 32)
        Me.btnNewScriptWork.TabIndex = 8
        Me.btnNewScriptWork.Text = "New task"
        Me.btnNewScriptWork.UseVisualStyleBackColor = False
        '
        'filterContributor
        '
        Me.filterContributor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.filterContributor.FormattingEnabled = True
        Me.filterContributor.Location = New System.Drawing.Point(20, 20)
        Me.filterContributor.Margin = New System.Windows.Forms.Padding(4)
        Me.filterContributor.Name = "filterContributor"
        Me.filterContributor.Size = New System.Drawing.Size(217, 26)
        Me.filterContributor.TabIndex = 7
        '
        'TabEnvironments
        '
        Me.TabEnvironments.AutoScroll = True
        Me.TabEnvironments.Controls.Add(Me.sDataGridEnvironments)
        Me.TabEnvironments.Controls.Add(Me.txCopyProjectName)
        Me.TabEnvironments.Controls.Add(Me.rbCopyAllEnvironments)
        Me.TabEnvironments.Controls.Add(Me.rbCopyOneEnvironment)
        Me.TabEnvironments.Controls.Add(Me.Label45)
        Me.TabEnvironments.Controls.Add(Me.Label44)
        Me.TabEnvironments.Controls.Add(Me.pbCopy)
        Me.TabEnvironments.Controls.Add(Me.Label40)
        Me.TabEnvironments.Controls.Add(Me.btNewEnvironment)
        Me.TabEnvironments.Controls.Add(Me.Label1)
        Me.TabEnvironments.Location = New System.Drawing.Point(4, 24)
        Me.TabEnvironments.Margin = New System.Windows.Forms.Padding(4)
        Me.TabEnvironments.Name = "TabEnvironments"
        Me.TabEnvironments.Padding = New System.Windows.Forms.Padding(4)
        Me.TabEnvironments.Size = New System.Drawing.Size(1869, 757)
        Me.TabEnvironments.TabIndex = 0
        Me.TabEnvironments.Text = "Environments"
        Me.TabEnvironments.UseVisualStyleBackColor = True
        '
        'txCopyProjectName
        '
        Me.txCopyProjectName.Location = New System.Drawing.Point(677, 46)
        Me.txCopyProjectName.Margin = New System.Windows.Forms.Padding(4)
        Me.txCopyProjectName.Name = "txCopyProjectName"
        Me.txCopyProjectName.Size = New System.Drawing.Size(217, 24)
        Me.txCopyProjectName.TabIndex = 9
        Me.txCopyProjectName.Text = "PROJECT-X"
        '
        'rbCopyAllEnvironments
        '
        Me.rbCopyAllEnvironments.AutoSize = True
        Me.rbCopyAllEnvironments.Location = New System.Drawing.Point(416, 46)
        Me.rbCopyAllEnvironments.Margin = New System.Windows.Forms.Padding(4)
        Me.rbCopyAllEnvironments.Name = "rbCopyAllEnvironments"
        Me.rbCopyAllEnvironments.Size = New System.Drawing.Size(234, 22)
        Me.rbCopyAllEnvironments.TabIndex = 8
        Me.rbCopyAllEnvironments.Text = "All environments to new project"
        Me.rbCopyAllEnvironments.UseVisualStyleBackColor = True
        '
        'rbCopyOneEnvironment
        '
        Me.rbCopyOneEnvironment.AutoSize = True
        Me.rbCopyOneEnvironment.Checked = True
        Me.rbCopyOneEnvironment.Location = New System.Drawing.Point(416, 16)
        Me.rbCopyOneEnvironment.Margin = New System.Windows.Forms.Padding(4)
        Me.rbCopyOneEnvironment.Name = "rbCopyOneEnvironment"
        Me.rbCopyOneEnvironment.Size = New System.Drawing.Size(287, 22)
        Me.rbCopyOneEnvironment.TabIndex = 7
        Me.rbCopyOneEnvironment.TabStop = True
        Me.rbCopyOneEnvironment.Text = "Selected environment to current project"
        Me.rbCopyOneEnvironment.UseVisualStyleBackColor = True
        '
        'Label45
        '
        Me.Label45.AutoSize = True
        Me.Label45.Location = New System.Drawing.Point(215, 70)
        Me.Label45.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(64, 18)
        Me.Label45.TabIndex = 6
        Me.Label45.Text = "Add new"
        '
        'Label44
        '
        Me.Label44.AutoSize = True
        Me.Label44.Location = New System.Drawing.Point(325, 71)
        Me.Label44.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label44.Name = "Label44"
        Me.Label44.Size = New System.Drawing.Size(69, 18)
        Me.Label44.TabIndex = 5
        Me.Label44.Text = "Duplicate"
        '
        'pbCopy
        '
        Me.pbCopy.Image = Global.Deployment.LocalizedResources.copy
        Me.pbCopy.Location = New System.Drawing.Point(328, 11)
        Me.pbCopy.Margin = New System.Windows.Forms.Padding(4)
        Me.pbCopy.Name = "pbCopy"
        Me.pbCopy.Size = New System.Drawing.Size(69, 62)
        Me.pbCopy.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbCopy.TabIndex = 4
        Me.pbCopy.TabStop = False
        Me.ttCopyTo.SetToolTip(Me.pbCopy, "Copy an environment")
        '
        'Label40
        '
        Me.Label40.AutoSize = True
        Me.Label40.Location = New System.Drawing.Point(829, 74)
        Me.Label40.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(665, 18)
        Me.Label40.TabIndex = 3
        Me.Label40.Text = "* Double click on an environment to edit. Use with caution since it would change " &
    "for all project users."
        '
        'btNewEnvironment
        '
        Me.btNewEnvironment.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btNewEnvironment.Image = Global.Deployment.LocalizedResources.repo_new
        Me.btNewEnvironment.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btNewEnvironment.Location = New System.Drawing.Point(223, 14)
        Me.btNewEnvironment.Margin = New System.Windows.Forms.Padding(4)
        Me.btNewEnvironment.Name = "btNewEnvironment"
        Me.btNewEnvironment.Padding = New System.Windows.Forms.Padding(7, 0, 0, 0)
        Me.btNewEnvironment.Size = New System.Drawing.Size(61, 53)
        Me.btNewEnvironment.TabIndex = 2
        Me.btNewEnvironment.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(23, 55)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(158, 18)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Manage environments:"
        '
        'TabAppUsers
        '
        Me.TabAppUsers.Controls.Add(Me.Label41)
        Me.TabAppUsers.Controls.Add(Me.txUserAdminErorMsg)
        Me.TabAppUsers.Controls.Add(Me.btUserAdminAddNewUserContributorSave)
        Me.TabAppUsers.Controls.Add(Me.Label25)
        Me.TabAppUsers.Controls.Add(Me.btUserAdminAddNew)
        Me.TabAppUsers.Controls.Add(Me.Label15)
        Me.TabAppUsers.Controls.Add(Me.sDataGridUsers)
        Me.TabAppUsers.Controls.Add(Me.btUserAdminAddNewProjContributor)
        Me.TabAppUsers.Controls.Add(Me.Label3)
        Me.TabAppUsers.Controls.Add(Me.sDataGridContributingUsers)
        Me.TabAppUsers.Location = New System.Drawing.Point(4, 24)
        Me.TabAppUsers.Margin = New System.Windows.Forms.Padding(4)
        Me.TabAppUsers.Name = "TabAppUsers"
        Me.TabAppUsers.Size = New System.Drawing.Size(1869, 757)
        Me.TabAppUsers.TabIndex = 2
        Me.TabAppUsers.Text = "User administration"
        Me.TabAppUsers.UseVisualStyleBackColor = True
        '
        'Label41
        '
        Me.Label41.AutoSize = True
        Me.Label41.Location = New System.Drawing.Point(505, 16)
        Me.Label41.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(274, 18)
        Me.Label41.TabIndex = 30
        Me.Label41.Text = "* Before adding, select a user to the right"
        '
        'txUserAdminErorMsg
        '
        Me.txUserAdminErorMsg.AutoSize = True
        Me.txUserAdminErorMsg.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txUserAdminErorMsg.ForeColor = System.Drawing.Color.Black
        Me.txUserAdminErorMsg.Location = New System.Drawing.Point(692, 65)
        Me.txUserAdminErorMsg.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.txUserAdminErorMsg.Name = "txUserAdminErorMsg"
        Me.txUserAdminErorMsg.Size = New System.Drawing.Size(13, 18)
        Me.txUserAdminErorMsg.TabIndex = 29
        Me.txUserAdminErorMsg.Text = " "
        '
        'btUserAdminAddNewUserContributorSave
        '
        Me.btUserAdminAddNewUserContributorSave.BackColor = System.Drawing.Color.Transparent
        Me.btUserAdminAddNewUserContributorSave.BackgroundImage = Global.Deployment.LocalizedResources.btCoolTestSaveChanges
        Me.btUserAdminAddNewUserContributorSave.Location = New System.Drawing.Point(509, 59)
        Me.btUserAdminAddNewUserContributorSave.Margin = New System.Windows.Forms.Padding(0)
        Me.btUserAdminAddNewUserContributorSave.Name = "btUserAdminAddNewUserContributorSave"
        Me.btUserAdminAddNewUserContributorSave.Padding = New System.Windows.Forms.Padding(0, 0, 27, 4)
        Me.btUserAdminAddNewUserContributorSave.Size = New System.Drawing.Size(164, 32)
        Me.btUserAdminAddNewUserContributorSave.TabIndex = 28
        Me.btUserAdminAddNewUserContributorSave.Text = "Save changes"
        Me.btUserAdminAddNewUserContributorSave.UseVisualStyleBackColor = False
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(505, 34)
        Me.Label25.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(328, 18)
        Me.Label25.TabIndex = 9
        Me.Label25.Text = "** Double-click to edit contributor's file repository"
        '
        'btUserAdminAddNew
        '
        Me.btUserAdminAddNew.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btUserAdminAddNew.Image = Global.Deployment.LocalizedResources.repo_new
        Me.btUserAdminAddNew.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btUserAdminAddNew.Location = New System.Drawing.Point(1647, 30)
        Me.btUserAdminAddNew.Margin = New System.Windows.Forms.Padding(4)
        Me.btUserAdminAddNew.Name = "btUserAdminAddNew"
        Me.btUserAdminAddNew.Padding = New System.Windows.Forms.Padding(7, 0, 0, 0)
        Me.btUserAdminAddNew.Size = New System.Drawing.Size(156, 53)
        Me.btUserAdminAddNew.TabIndex = 8
        Me.btUserAdminAddNew.Text = "     ADD NEW"
        Me.btUserAdminAddNew.UseVisualStyleBackColor = True
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(1224, 64)
        Me.Label15.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(368, 18)
        Me.Label15.TabIndex = 7
        Me.Label15.Text = "Available users  (added automatically after first app run)"
        '
        'sDataGridUsers
        '
        Me.sDataGridUsers.AllowUserToAddRows = False
        Me.sDataGridUsers.AllowUserToDeleteRows = False
        Me.sDataGridUsers.AllowUserToResizeRows = False
        Me.sDataGridUsers.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.sDataGridUsers.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.sDataGridUsers.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.sDataGridUsers.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.sDataGridUsers.Location = New System.Drawing.Point(1203, 95)
        Me.sDataGridUsers.Margin = New System.Windows.Forms.Padding(4)
        Me.sDataGridUsers.Name = "sDataGridUsers"
        Me.sDataGridUsers.RowHeadersVisible = False
        Me.sDataGridUsers.Size = New System.Drawing.Size(660, 646)
        Me.sDataGridUsers.TabIndex = 6
        '
        'btUserAdminAddNewProjContributor
        '
        Me.btUserAdminAddNewProjContributor.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btUserAdminAddNewProjContributor.Image = Global.Deployment.LocalizedResources.repo_new
        Me.btUserAdminAddNewProjContributor.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btUserAdminAddNewProjContributor.Location = New System.Drawing.Point(332, 34)
        Me.btUserAdminAddNewProjContributor.Margin = New System.Windows.Forms.Padding(4)
        Me.btUserAdminAddNewProjContributor.Name = "btUserAdminAddNewProjContributor"
        Me.btUserAdminAddNewProjContributor.Padding = New System.Windows.Forms.Padding(7, 0, 0, 0)
        Me.btUserAdminAddNewProjContributor.Size = New System.Drawing.Size(156, 53)
        Me.btUserAdminAddNewProjContributor.TabIndex = 5
        Me.btUserAdminAddNewProjContributor.Text = "     ADD NEW"
        Me.btUserAdminAddNewProjContributor.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(20, 64)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(257, 18)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Users contributing on selected project"
        '
        'sDataGridContributingUsers
        '
        Me.sDataGridContributingUsers.AllowUserToAddRows = False
        Me.sDataGridContributingUsers.AllowUserToDeleteRows = False
        Me.sDataGridContributingUsers.AllowUserToResizeRows = False
        Me.sDataGridContributingUsers.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.sDataGridContributingUsers.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.sDataGridContributingUsers.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.sDataGridContributingUsers.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.sDataGridContributingUsers.Location = New System.Drawing.Point(16, 95)
        Me.sDataGridContributingUsers.Margin = New System.Windows.Forms.Padding(4)
        Me.sDataGridContributingUsers.Name = "sDataGridContributingUsers"
        Me.sDataGridContributingUsers.RowHeadersVisible = False
        Me.sDataGridContributingUsers.Size = New System.Drawing.Size(1179, 646)
        Me.sDataGridContributingUsers.TabIndex = 3
        '
        'TabLicence
        '
        Me.TabLicence.Controls.Add(Me.PictureBox2)
        Me.TabLicence.Controls.Add(Me.panelLicense)
        Me.TabLicence.Controls.Add(Me.Panel1)
        Me.TabLicence.Location = New System.Drawing.Point(4, 24)
        Me.TabLicence.Margin = New System.Windows.Forms.Padding(4)
        Me.TabLicence.Name = "TabLicence"
        Me.TabLicence.Size = New System.Drawing.Size(1869, 757)
        Me.TabLicence.TabIndex = 3
        Me.TabLicence.Text = "About"
        Me.TabLicence.UseVisualStyleBackColor = True
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = Global.Deployment.LocalizedResources.ObjectRelation
        Me.PictureBox2.Location = New System.Drawing.Point(36, 230)
        Me.PictureBox2.Margin = New System.Windows.Forms.Padding(4)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(1189, 521)
        Me.PictureBox2.TabIndex = 2
        Me.PictureBox2.TabStop = False
        '
        'panelLicense
        '
        Me.panelLicense.Controls.Add(Me.ButtonValidate)
        Me.panelLicense.Controls.Add(Me.Label28)
        Me.panelLicense.Controls.Add(Me.TextBoxKey)
        Me.panelLicense.Controls.Add(Me.Label27)
        Me.panelLicense.Controls.Add(Me.TextBoxClientName)
        Me.panelLicense.Controls.Add(Me.Label5)
        Me.panelLicense.Location = New System.Drawing.Point(791, 4)
        Me.panelLicense.Margin = New System.Windows.Forms.Padding(4)
        Me.panelLicense.Name = "panelLicense"
        Me.panelLicense.Size = New System.Drawing.Size(433, 219)
        Me.panelLicense.TabIndex = 1
        '
        'ButtonValidate
        '
        Me.ButtonValidate.Location = New System.Drawing.Point(155, 177)
        Me.ButtonValidate.Margin = New System.Windows.Forms.Padding(4)
        Me.ButtonValidate.Name = "ButtonValidate"
        Me.ButtonValidate.Size = New System.Drawing.Size(100, 28)
        Me.ButtonValidate.TabIndex = 5
        Me.ButtonValidate.Text = "Validate"
        Me.ButtonValidate.UseVisualStyleBackColor = True
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Location = New System.Drawing.Point(31, 110)
        Me.Label28.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(93, 18)
        Me.Label28.TabIndex = 4
        Me.Label28.Text = "Provided key"
        '
        'TextBoxKey
        '
        Me.TextBoxKey.Location = New System.Drawing.Point(45, 134)
        Me.TextBoxKey.Margin = New System.Windows.Forms.Padding(4)
        Me.TextBoxKey.Name = "TextBoxKey"
        Me.TextBoxKey.Size = New System.Drawing.Size(339, 24)
        Me.TextBoxKey.TabIndex = 3
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(31, 49)
        Me.Label27.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(159, 18)
        Me.Label27.TabIndex = 2
        Me.Label27.Text = "Customer identification"
        '
        'TextBoxClientName
        '
        Me.TextBoxClientName.Location = New System.Drawing.Point(45, 74)
        Me.TextBoxClientName.Margin = New System.Windows.Forms.Padding(4)
        Me.TextBoxClientName.Name = "TextBoxClientName"
        Me.TextBoxClientName.ReadOnly = True
        Me.TextBoxClientName.Size = New System.Drawing.Size(339, 24)
        Me.TextBoxClientName.TabIndex = 1
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(148, 5)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(101, 29)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "License"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label43)
        Me.Panel1.Controls.Add(Me.Label42)
        Me.Panel1.Controls.Add(Me.txStepsRecorder)
        Me.Panel1.Controls.Add(Me.Label26)
        Me.Panel1.Controls.Add(Me.txContactUsForm)
        Me.Panel1.Controls.Add(Me.Label35)
        Me.Panel1.Controls.Add(Me.aboutWinmergeLink)
        Me.Panel1.Controls.Add(Me.Label34)
        Me.Panel1.Controls.Add(Me.Label33)
        Me.Panel1.Controls.Add(Me.Label32)
        Me.Panel1.Controls.Add(Me.aboutYoutubeLink)
        Me.Panel1.Controls.Add(Me.txLicenceInfo)
        Me.Panel1.Controls.Add(Me.Label31)
        Me.Panel1.Controls.Add(Me.PictureBox1)
        Me.Panel1.Controls.Add(Me.Label30)
        Me.Panel1.Controls.Add(Me.txAppVersion)
        Me.Panel1.Controls.Add(Me.Label29)
        Me.Panel1.Controls.Add(Me.txAppName)
        Me.Panel1.Location = New System.Drawing.Point(0, 4)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(4)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(783, 219)
        Me.Panel1.TabIndex = 0
        '
        'Label43
        '
        Me.Label43.AutoSize = True
        Me.Label43.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label43.Location = New System.Drawing.Point(529, 128)
        Me.Label43.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label43.Name = "Label43"
        Me.Label43.Size = New System.Drawing.Size(153, DefaultPageSize)
        Me.Label43.TabIndex = 18
        Me.Label43.Text = "Having trouble ?"
        '
        'Label42
        '
        Me.Label42.AutoSize = True
        Me.Label42.Location = New System.Drawing.Point(528, 160)
        Me.Label42.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(227, 18)
        Me.Label42.TabIndex = 16
        Me.Label42.Text = "Record and send us the problem:"
        '
        'txStepsRecorder
        '
        Me.txStepsRecorder.AutoSize = True
        Me.txStepsRecorder.Location = New System.Drawing.Point(531, 182)
        Me.txStepsRecorder.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.txStepsRecorder.Name = "txStepsRecorder"
        Me.txStepsRecorder.Size = New System.Drawing.Size(106, 18)
        Me.txStepsRecorder.TabIndex = 17
        Me.txStepsRecorder.TabStop = True
        Me.txStepsRecorder.Tag = ""
        Me.txStepsRecorder.Text = "Steps recorder"
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(224, 160)
        Me.Label26.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(84, 18)
        Me.Label26.TabIndex = 14
        Me.Label26.Text = "Contact us:"
        '
        'txContactUsForm
        '
        Me.txContactUsForm.AutoSize = True
        Me.txContactUsForm.Location = New System.Drawing.Point(224, 182)
        Me.txContactUsForm.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.txContactUsForm.Name = "txContactUsForm"
        Me.txContactUsForm.Size = New System.Drawing.Size(182, 18)
        Me.txContactUsForm.TabIndex = 15
        Me.txContactUsForm.TabStop = True
        Me.txContactUsForm.Tag = ""
        Me.txContactUsForm.Text = "Questions and license info"
        '
        'Label35
        '
        Me.Label35.AutoSize = True
        Me.Label35.Location = New System.Drawing.Point(533, 49)
        Me.Label35.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(220, 18)
        Me.Label35.TabIndex = 12
        Me.Label35.Text = "Winmerge, open-source diff tool"
        '
        'aboutWinmergeLink
        '
        Me.aboutWinmergeLink.AutoSize = True
        Me.aboutWinmergeLink.Location = New System.Drawing.Point(533, 71)
        Me.aboutWinmergeLink.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.aboutWinmergeLink.Name = "aboutWinmergeLink"
        Me.aboutWinmergeLink.Size = New System.Drawing.Size(134, 18)
        Me.aboutWinmergeLink.TabIndex = 13
        Me.aboutWinmergeLink.TabStop = True
        Me.aboutWinmergeLink.Tag = "http://winmerge.org/about/"
        Me.aboutWinmergeLink.Text = "Winmerge Website"
        '
        'Label34
        '
        Me.Label34.AutoSize = True
        Me.Label34.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label34.Location = New System.Drawing.Point(529, 17)
        Me.Label34.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(99, DefaultPageSize)
        Me.Label34.TabIndex = 11
        Me.Label34.Text = "Thanks to"
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.Location = New System.Drawing.Point(57, 160)
        Me.Label33.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(69, 18)
        Me.Label33.TabIndex = 6
        Me.Label33.Text = "Tutorials:"
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label32.Location = New System.Drawing.Point(27, 128)
        Me.Label32.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(138, DefaultPageSize)
        Me.Label32.TabIndex = 6
        Me.Label32.Text = "Getting started"
        '
        'aboutYoutubeLink
        '
        Me.aboutYoutubeLink.AutoSize = True
        Me.aboutYoutubeLink.Location = New System.Drawing.Point(57, 182)
        Me.aboutYoutubeLink.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.aboutYoutubeLink.Name = "aboutYoutubeLink"
        Me.aboutYoutubeLink.Size = New System.Drawing.Size(117, 18)
        Me.aboutYoutubeLink.TabIndex = 10
        Me.aboutYoutubeLink.TabStop = True
        Me.aboutYoutubeLink.Tag = "https://www.youtube.com/channel/EXAMPLE-CHANNEL-ID"
        Me.aboutYoutubeLink.Text = "Youtube channel"
        '
        'txLicenceInfo
        '
        Me.txLicenceInfo.AutoSize = True
        Me.txLicenceInfo.Location = New System.Drawing.Point(127, 101)
        Me.txLicenceInfo.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.txLicenceInfo.Name = "txLicenceInfo"
        Me.txLicenceInfo.Size = New System.Drawing.Size(338, 18)
        Me.txLicenceInfo.TabIndex = 9
        Me.txLicenceInfo.Text = "*******************************************************"
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label31.Location = New System.Drawing.Point(125, 12)
        Me.Label31.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(126, 15)
        Me.Label31.TabIndex = 8
        Me.Label31.Text = "Database developer's"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = Global.Deployment.LocalizedResources.LogoNew
        Me.PictureBox1.Location = New System.Drawing.Point(32, 17)
        Me.PictureBox1.Margin = New System.Windows.Forms.Padding(4)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(85, 84)
        Me.PictureBox1.TabIndex = 7
        Me.PictureBox1.TabStop = False
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Location = New System.Drawing.Point(127, 79)
        Me.Label30.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(347, 18)
        Me.Label30.TabIndex = 6
        Me.Label30.Text = "Copyright © 2017. Sample Author. All rights reserved."
        '
        'txAppVersion
        '
        Me.txAppVersion.AutoSize = True
        Me.txAppVersion.Location = New System.Drawing.Point(191, 58)
        Me.txAppVersion.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.txAppVersion.Name = "txAppVersion"
        Me.txAppVersion.Size = New System.Drawing.Size(13, 18)
        Me.txAppVersion.TabIndex = 5
        Me.txAppVersion.Text = "-"
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Location = New System.Drawing.Point(127, 58)
        Me.Label29.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(58, 18)
        Me.Label29.TabIndex = 4
        Me.Label29.Text = "Version"
        '
        'txAppName
        '
        Me.txAppName.AutoSize = True
        Me.txAppName.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txAppName.Location = New System.Drawing.Point(121, 26)
        Me.txAppName.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.txAppName.Name = "txAppName"
        Me.txAppName.Size = New System.Drawing.Size(248, 29)
        Me.txAppName.TabIndex = 1
        Me.txAppName.Text = "DEPLOY MANAGER"
        '
        'testRunWorker
        '
        Me.testRunWorker.WorkerReportsProgress = True
        Me.testRunWorker.WorkerSupportsCancellation = True
        '
        'loadRunWorker
        '
        Me.loadRunWorker.WorkerReportsProgress = True
        '
        'loadRunWorkerObjectsComparison
        '
        Me.loadRunWorkerObjectsComparison.WorkerReportsProgress = True
        '
        'loadRunSplash
        '
        Me.loadRunSplash.WorkerReportsProgress = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(1883, 791)
        Me.Controls.Add(Me.TabControl1)
        Me.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Deploy Manager for Oracle"
        Me.TransparencyKey = System.Drawing.Color.Red
        CType(Me.sDataGridEnvironments, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl1.ResumeLayout(False)
        Me.TabDeploy.ResumeLayout(False)
        Me.TabDeploy.PerformLayout()
        Me.TabControl2.ResumeLayout(False)
        Me.TabDeployManagerCurrUser.ResumeLayout(False)
        Me.TabDeployManagerCurrUser.PerformLayout()
        Me.GroupBoxDatabase.ResumeLayout(False)
        Me.GroupBoxDatabase.PerformLayout()
        Me.targetPanel.ResumeLayout(False)
        Me.targetPanel.PerformLayout()
        CType(Me.imDDLObjectRefresh, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sDataGridEnvironmentsComparison, System.ComponentModel.ISupportInitialize).EndInit()
        Me.testPanel.ResumeLayout(False)
        Me.testPanel.PerformLayout()
        CType(Me.sDataGridTestConfigChild, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sDataGridTestConfig, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imDeployManagerButtonRefresh, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBoxDeployScripts.ResumeLayout(False)
        Me.GroupBoxDeployScripts.PerformLayout()
        CType(Me.DataGridViewScripts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabEnvironments.ResumeLayout(False)
        Me.TabEnvironments.PerformLayout()
        CType(Me.pbCopy, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabAppUsers.ResumeLayout(False)
        Me.TabAppUsers.PerformLayout()
        CType(Me.sDataGridUsers, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sDataGridContributingUsers, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabLicence.ResumeLayout(False)
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panelLicense.ResumeLayout(False)
        Me.panelLicense.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class

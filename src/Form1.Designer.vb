Partial Class Form1
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.btnUpdateDatabase = New System.Windows.Forms.Button()
        Me.prgState = New System.Windows.Forms.ProgressBar()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.boxDBUpdate = New System.Windows.Forms.GroupBox()
        Me.boxSettings = New System.Windows.Forms.GroupBox()
        Me.chkSW = New System.Windows.Forms.CheckBox()
        Me.chkSC = New System.Windows.Forms.CheckBox()
        Me.chkSE = New System.Windows.Forms.CheckBox()
        Me.chkNE = New System.Windows.Forms.CheckBox()
        Me.chkPC = New System.Windows.Forms.CheckBox()
        Me.chkAK = New System.Windows.Forms.CheckBox()
        Me.chkEC = New System.Windows.Forms.CheckBox()
        Me.chkNC = New System.Windows.Forms.CheckBox()
        Me.chkNW = New System.Windows.Forms.CheckBox()
        Me.PictureBox4 = New System.Windows.Forms.PictureBox()
        Me.boxTasks = New System.Windows.Forms.GroupBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.PictureBox7 = New System.Windows.Forms.PictureBox()
        Me.lblDirectories = New System.Windows.Forms.LinkLabel()
        Me.PictureBox6 = New System.Windows.Forms.PictureBox()
        Me.lblEverything = New System.Windows.Forms.LinkLabel()
        Me.PictureBox5 = New System.Windows.Forms.PictureBox()
        Me.lblCreate = New System.Windows.Forms.LinkLabel()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.lblSettings = New System.Windows.Forms.LinkLabel()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.lblSync = New System.Windows.Forms.LinkLabel()
        Me.lblDatabase = New System.Windows.Forms.LinkLabel()
        Me.boxSync = New System.Windows.Forms.GroupBox()
        Me.lblRegion = New System.Windows.Forms.Label()
        Me.lblProgress = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.prgSync = New System.Windows.Forms.ProgressBar()
        Me.btnSync = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnBrowseSync = New System.Windows.Forms.Button()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.boxCreate = New System.Windows.Forms.GroupBox()
        Me.lblAirport = New System.Windows.Forms.Label()
        Me.lblCreateProgress = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.prgCreate = New System.Windows.Forms.ProgressBar()
        Me.btnCreate = New System.Windows.Forms.Button()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.btnBrowseCreate = New System.Windows.Forms.Button()
        Me.boxDirectories = New System.Windows.Forms.GroupBox()
        Me.txtSyncDir = New System.Windows.Forms.TextBox()
        Me.txtOutputDir = New System.Windows.Forms.TextBox()
        Me.boxWelcome = New System.Windows.Forms.GroupBox()
        Me.lblHomePage = New System.Windows.Forms.LinkLabel()
        Me.lblTPPSyncVersion = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.boxDBUpdate.SuspendLayout()
        Me.boxSettings.SuspendLayout()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.boxTasks.SuspendLayout()
        CType(Me.PictureBox7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.boxSync.SuspendLayout()
        Me.boxCreate.SuspendLayout()
        Me.boxDirectories.SuspendLayout()
        Me.boxWelcome.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnUpdateDatabase
        '
        Me.btnUpdateDatabase.Location = New System.Drawing.Point(87, 79)
        Me.btnUpdateDatabase.Name = "btnUpdateDatabase"
        Me.btnUpdateDatabase.Size = New System.Drawing.Size(112, 23)
        Me.btnUpdateDatabase.TabIndex = 1
        Me.btnUpdateDatabase.Text = "Update Database"
        Me.btnUpdateDatabase.UseVisualStyleBackColor = True
        '
        'prgState
        '
        Me.prgState.Location = New System.Drawing.Point(10, 40)
        Me.prgState.Name = "prgState"
        Me.prgState.Size = New System.Drawing.Size(261, 23)
        Me.prgState.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(112, 21)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(61, 16)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Parsing"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'boxDBUpdate
        '
        Me.boxDBUpdate.Controls.Add(Me.btnUpdateDatabase)
        Me.boxDBUpdate.Controls.Add(Me.prgState)
        Me.boxDBUpdate.Controls.Add(Me.Label1)
        Me.boxDBUpdate.Location = New System.Drawing.Point(129, 72)
        Me.boxDBUpdate.Name = "boxDBUpdate"
        Me.boxDBUpdate.Size = New System.Drawing.Size(284, 115)
        Me.boxDBUpdate.TabIndex = 6
        Me.boxDBUpdate.TabStop = False
        Me.boxDBUpdate.Text = "Database Update"
        Me.boxDBUpdate.Visible = False
        '
        'boxSettings
        '
        Me.boxSettings.Controls.Add(Me.chkSW)
        Me.boxSettings.Controls.Add(Me.chkSC)
        Me.boxSettings.Controls.Add(Me.chkSE)
        Me.boxSettings.Controls.Add(Me.chkNE)
        Me.boxSettings.Controls.Add(Me.chkPC)
        Me.boxSettings.Controls.Add(Me.chkAK)
        Me.boxSettings.Controls.Add(Me.chkEC)
        Me.boxSettings.Controls.Add(Me.chkNC)
        Me.boxSettings.Controls.Add(Me.chkNW)
        Me.boxSettings.Controls.Add(Me.PictureBox4)
        Me.boxSettings.Location = New System.Drawing.Point(135, 12)
        Me.boxSettings.Name = "boxSettings"
        Me.boxSettings.Size = New System.Drawing.Size(278, 244)
        Me.boxSettings.TabIndex = 8
        Me.boxSettings.TabStop = False
        Me.boxSettings.Text = "Settings"
        Me.boxSettings.Visible = False
        '
        'chkSW
        '
        Me.chkSW.AutoSize = True
        Me.chkSW.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkSW.Checked = My.MySettings.Default.SWSync
        Me.chkSW.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "SWSync", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.chkSW.Location = New System.Drawing.Point(44, 113)
        Me.chkSW.Name = "chkSW"
        Me.chkSW.Size = New System.Drawing.Size(15, 14)
        Me.chkSW.TabIndex = 13
        Me.chkSW.UseVisualStyleBackColor = True
        '
        'chkSC
        '
        Me.chkSC.AutoSize = True
        Me.chkSC.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkSC.Checked = My.MySettings.Default.SCSync
        Me.chkSC.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "SCSync", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.chkSC.Location = New System.Drawing.Point(130, 144)
        Me.chkSC.Name = "chkSC"
        Me.chkSC.Size = New System.Drawing.Size(15, 14)
        Me.chkSC.TabIndex = 12
        Me.chkSC.UseVisualStyleBackColor = True
        '
        'chkSE
        '
        Me.chkSE.AutoSize = True
        Me.chkSE.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkSE.Checked = My.MySettings.Default.SESync
        Me.chkSE.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "SESync", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.chkSE.Location = New System.Drawing.Point(192, 125)
        Me.chkSE.Name = "chkSE"
        Me.chkSE.Size = New System.Drawing.Size(15, 14)
        Me.chkSE.TabIndex = 11
        Me.chkSE.UseVisualStyleBackColor = True
        '
        'chkNE
        '
        Me.chkNE.AutoSize = True
        Me.chkNE.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkNE.Checked = My.MySettings.Default.NESync
        Me.chkNE.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "NESync", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.chkNE.Location = New System.Drawing.Point(217, 72)
        Me.chkNE.Name = "chkNE"
        Me.chkNE.Size = New System.Drawing.Size(15, 14)
        Me.chkNE.TabIndex = 10
        Me.chkNE.UseVisualStyleBackColor = True
        '
        'chkPC
        '
        Me.chkPC.AutoSize = True
        Me.chkPC.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkPC.Checked = My.MySettings.Default.PCSync
        Me.chkPC.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "PCSync", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.chkPC.Location = New System.Drawing.Point(92, 207)
        Me.chkPC.Name = "chkPC"
        Me.chkPC.Size = New System.Drawing.Size(15, 14)
        Me.chkPC.TabIndex = 9
        Me.chkPC.UseVisualStyleBackColor = True
        '
        'chkAK
        '
        Me.chkAK.AutoSize = True
        Me.chkAK.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkAK.Checked = My.MySettings.Default.AKSync
        Me.chkAK.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "AKSync", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.chkAK.Location = New System.Drawing.Point(32, 196)
        Me.chkAK.Name = "chkAK"
        Me.chkAK.Size = New System.Drawing.Size(15, 14)
        Me.chkAK.TabIndex = 0
        Me.chkAK.UseVisualStyleBackColor = True
        '
        'chkEC
        '
        Me.chkEC.AutoSize = True
        Me.chkEC.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkEC.Checked = My.MySettings.Default.ECSync
        Me.chkEC.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "ECSync", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.chkEC.Location = New System.Drawing.Point(178, 83)
        Me.chkEC.Name = "chkEC"
        Me.chkEC.Size = New System.Drawing.Size(15, 14)
        Me.chkEC.TabIndex = 1
        Me.chkEC.UseVisualStyleBackColor = True
        '
        'chkNC
        '
        Me.chkNC.AutoSize = True
        Me.chkNC.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkNC.Checked = My.MySettings.Default.NCSync
        Me.chkNC.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "NCSync", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.chkNC.Location = New System.Drawing.Point(122, 72)
        Me.chkNC.Name = "chkNC"
        Me.chkNC.Size = New System.Drawing.Size(15, 14)
        Me.chkNC.TabIndex = 2
        Me.chkNC.UseVisualStyleBackColor = True
        '
        'chkNW
        '
        Me.chkNW.AutoSize = True
        Me.chkNW.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkNW.Checked = My.MySettings.Default.NWSync
        Me.chkNW.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "NWSync", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.chkNW.Location = New System.Drawing.Point(44, 50)
        Me.chkNW.Name = "chkNW"
        Me.chkNW.Size = New System.Drawing.Size(15, 14)
        Me.chkNW.TabIndex = 4
        Me.chkNW.UseVisualStyleBackColor = True
        '
        'PictureBox4
        '
        Me.PictureBox4.BackgroundImage = My.Resources.Resources.map_us_bulletins
        Me.PictureBox4.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PictureBox4.Location = New System.Drawing.Point(7, 20)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(258, 209)
        Me.PictureBox4.TabIndex = 8
        Me.PictureBox4.TabStop = False
        '
        'boxTasks
        '
        Me.boxTasks.Controls.Add(Me.Label7)
        Me.boxTasks.Controls.Add(Me.Label6)
        Me.boxTasks.Controls.Add(Me.PictureBox7)
        Me.boxTasks.Controls.Add(Me.lblDirectories)
        Me.boxTasks.Controls.Add(Me.PictureBox6)
        Me.boxTasks.Controls.Add(Me.lblEverything)
        Me.boxTasks.Controls.Add(Me.PictureBox5)
        Me.boxTasks.Controls.Add(Me.lblCreate)
        Me.boxTasks.Controls.Add(Me.PictureBox3)
        Me.boxTasks.Controls.Add(Me.lblSettings)
        Me.boxTasks.Controls.Add(Me.PictureBox2)
        Me.boxTasks.Controls.Add(Me.PictureBox1)
        Me.boxTasks.Controls.Add(Me.lblSync)
        Me.boxTasks.Controls.Add(Me.lblDatabase)
        Me.boxTasks.Location = New System.Drawing.Point(3, 5)
        Me.boxTasks.Name = "boxTasks"
        Me.boxTasks.Size = New System.Drawing.Size(120, 251)
        Me.boxTasks.TabIndex = 7
        Me.boxTasks.TabStop = False
        Me.boxTasks.Text = "Tasks"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(7, 144)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(56, 13)
        Me.Label7.TabIndex = 13
        Me.Label7.Text = "Advanced"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(7, 58)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(45, 13)
        Me.Label6.TabIndex = 12
        Me.Label6.Text = "Settings"
        '
        'PictureBox7
        '
        Me.PictureBox7.BackgroundImage = My.Resources.Resources.folder
        Me.PictureBox7.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PictureBox7.Location = New System.Drawing.Point(8, 77)
        Me.PictureBox7.Name = "PictureBox7"
        Me.PictureBox7.Size = New System.Drawing.Size(20, 20)
        Me.PictureBox7.TabIndex = 11
        Me.PictureBox7.TabStop = False
        '
        'lblDirectories
        '
        Me.lblDirectories.AutoSize = True
        Me.lblDirectories.Location = New System.Drawing.Point(28, 80)
        Me.lblDirectories.Name = "lblDirectories"
        Me.lblDirectories.Size = New System.Drawing.Size(57, 13)
        Me.lblDirectories.TabIndex = 10
        Me.lblDirectories.TabStop = True
        Me.lblDirectories.Text = "Directories"
        '
        'PictureBox6
        '
        Me.PictureBox6.BackgroundImage = My.Resources.Resources.magic_wand
        Me.PictureBox6.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PictureBox6.Location = New System.Drawing.Point(7, 23)
        Me.PictureBox6.Name = "PictureBox6"
        Me.PictureBox6.Size = New System.Drawing.Size(20, 20)
        Me.PictureBox6.TabIndex = 9
        Me.PictureBox6.TabStop = False
        '
        'lblEverything
        '
        Me.lblEverything.AutoSize = True
        Me.lblEverything.Location = New System.Drawing.Point(27, 26)
        Me.lblEverything.Name = "lblEverything"
        Me.lblEverything.Size = New System.Drawing.Size(36, 13)
        Me.lblEverything.TabIndex = 8
        Me.lblEverything.TabStop = True
        Me.lblEverything.Text = "Magic"
        '
        'PictureBox5
        '
        Me.PictureBox5.BackgroundImage = My.Resources.Resources.cut
        Me.PictureBox5.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PictureBox5.Location = New System.Drawing.Point(7, 215)
        Me.PictureBox5.Name = "PictureBox5"
        Me.PictureBox5.Size = New System.Drawing.Size(20, 20)
        Me.PictureBox5.TabIndex = 7
        Me.PictureBox5.TabStop = False
        '
        'lblCreate
        '
        Me.lblCreate.AutoSize = True
        Me.lblCreate.Location = New System.Drawing.Point(27, 218)
        Me.lblCreate.Name = "lblCreate"
        Me.lblCreate.Size = New System.Drawing.Size(75, 13)
        Me.lblCreate.TabIndex = 6
        Me.lblCreate.TabStop = True
        Me.lblCreate.Text = "Create Groups"
        '
        'PictureBox3
        '
        Me.PictureBox3.BackgroundImage = My.Resources.Resources.checkmark
        Me.PictureBox3.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PictureBox3.Location = New System.Drawing.Point(7, 101)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(20, 20)
        Me.PictureBox3.TabIndex = 5
        Me.PictureBox3.TabStop = False
        '
        'lblSettings
        '
        Me.lblSettings.AutoSize = True
        Me.lblSettings.Location = New System.Drawing.Point(27, 104)
        Me.lblSettings.Name = "lblSettings"
        Me.lblSettings.Size = New System.Drawing.Size(47, 13)
        Me.lblSettings.TabIndex = 4
        Me.lblSettings.TabStop = True
        Me.lblSettings.Text = "Volumes"
        '
        'PictureBox2
        '
        Me.PictureBox2.BackgroundImage = My.Resources.Resources.gear
        Me.PictureBox2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PictureBox2.Location = New System.Drawing.Point(7, 163)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(20, 20)
        Me.PictureBox2.TabIndex = 3
        Me.PictureBox2.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.BackgroundImage = My.Resources.Resources.download
        Me.PictureBox1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PictureBox1.Location = New System.Drawing.Point(7, 189)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(20, 20)
        Me.PictureBox1.TabIndex = 2
        Me.PictureBox1.TabStop = False
        '
        'lblSync
        '
        Me.lblSync.AutoSize = True
        Me.lblSync.Location = New System.Drawing.Point(27, 192)
        Me.lblSync.Name = "lblSync"
        Me.lblSync.Size = New System.Drawing.Size(64, 13)
        Me.lblSync.TabIndex = 1
        Me.lblSync.TabStop = True
        Me.lblSync.Text = "Sync Charts"
        '
        'lblDatabase
        '
        Me.lblDatabase.AutoSize = True
        Me.lblDatabase.Location = New System.Drawing.Point(27, 166)
        Me.lblDatabase.Name = "lblDatabase"
        Me.lblDatabase.Size = New System.Drawing.Size(91, 13)
        Me.lblDatabase.TabIndex = 0
        Me.lblDatabase.TabStop = True
        Me.lblDatabase.Text = "Update Database"
        '
        'boxSync
        '
        Me.boxSync.Controls.Add(Me.lblRegion)
        Me.boxSync.Controls.Add(Me.lblProgress)
        Me.boxSync.Controls.Add(Me.Label2)
        Me.boxSync.Controls.Add(Me.prgSync)
        Me.boxSync.Controls.Add(Me.btnSync)
        Me.boxSync.Controls.Add(Me.Label5)
        Me.boxSync.Location = New System.Drawing.Point(132, 65)
        Me.boxSync.Name = "boxSync"
        Me.boxSync.Size = New System.Drawing.Size(268, 114)
        Me.boxSync.TabIndex = 6
        Me.boxSync.TabStop = False
        Me.boxSync.Text = "Sync Charts"
        Me.boxSync.Visible = False
        '
        'lblRegion
        '
        Me.lblRegion.AutoSize = True
        Me.lblRegion.Location = New System.Drawing.Point(72, 26)
        Me.lblRegion.Name = "lblRegion"
        Me.lblRegion.Size = New System.Drawing.Size(0, 13)
        Me.lblRegion.TabIndex = 8
        '
        'lblProgress
        '
        Me.lblProgress.Location = New System.Drawing.Point(176, 89)
        Me.lblProgress.Name = "lblProgress"
        Me.lblProgress.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.lblProgress.Size = New System.Drawing.Size(83, 13)
        Me.lblProgress.TabIndex = 10
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(134, 77)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(0, 13)
        Me.Label2.TabIndex = 9
        '
        'prgSync
        '
        Me.prgSync.Location = New System.Drawing.Point(7, 49)
        Me.prgSync.Name = "prgSync"
        Me.prgSync.Size = New System.Drawing.Size(255, 23)
        Me.prgSync.TabIndex = 6
        '
        'btnSync
        '
        Me.btnSync.Location = New System.Drawing.Point(95, 83)
        Me.btnSync.Name = "btnSync"
        Me.btnSync.Size = New System.Drawing.Size(75, 23)
        Me.btnSync.TabIndex = 0
        Me.btnSync.Text = "Sync Charts"
        Me.btnSync.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(9, 23)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(62, 16)
        Me.Label5.TabIndex = 7
        Me.Label5.Text = "Region:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(70, 29)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(109, 16)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Sync Directory"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'btnBrowseSync
        '
        Me.btnBrowseSync.Location = New System.Drawing.Point(226, 46)
        Me.btnBrowseSync.Name = "btnBrowseSync"
        Me.btnBrowseSync.Size = New System.Drawing.Size(24, 23)
        Me.btnBrowseSync.TabIndex = 2
        Me.btnBrowseSync.Text = "..."
        Me.btnBrowseSync.UseVisualStyleBackColor = True
        '
        'Timer1
        '
        Me.Timer1.Interval = 50
        '
        'boxCreate
        '
        Me.boxCreate.Controls.Add(Me.lblAirport)
        Me.boxCreate.Controls.Add(Me.lblCreateProgress)
        Me.boxCreate.Controls.Add(Me.Label8)
        Me.boxCreate.Controls.Add(Me.Label9)
        Me.boxCreate.Controls.Add(Me.prgCreate)
        Me.boxCreate.Controls.Add(Me.btnCreate)
        Me.boxCreate.Location = New System.Drawing.Point(132, 65)
        Me.boxCreate.Name = "boxCreate"
        Me.boxCreate.Size = New System.Drawing.Size(268, 114)
        Me.boxCreate.TabIndex = 12
        Me.boxCreate.TabStop = False
        Me.boxCreate.Text = "Create Groups"
        Me.boxCreate.Visible = False
        '
        'lblAirport
        '
        Me.lblAirport.AutoSize = True
        Me.lblAirport.Location = New System.Drawing.Point(72, 26)
        Me.lblAirport.Name = "lblAirport"
        Me.lblAirport.Size = New System.Drawing.Size(0, 13)
        Me.lblAirport.TabIndex = 8
        '
        'lblCreateProgress
        '
        Me.lblCreateProgress.Location = New System.Drawing.Point(181, 89)
        Me.lblCreateProgress.Name = "lblCreateProgress"
        Me.lblCreateProgress.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.lblCreateProgress.Size = New System.Drawing.Size(78, 13)
        Me.lblCreateProgress.TabIndex = 10
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(134, 77)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(0, 13)
        Me.Label8.TabIndex = 9
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(9, 23)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(125, 16)
        Me.Label9.TabIndex = 7
        Me.Label9.Text = "Airport Progress:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'prgCreate
        '
        Me.prgCreate.Location = New System.Drawing.Point(7, 49)
        Me.prgCreate.Name = "prgCreate"
        Me.prgCreate.Size = New System.Drawing.Size(255, 23)
        Me.prgCreate.TabIndex = 6
        '
        'btnCreate
        '
        Me.btnCreate.Location = New System.Drawing.Point(88, 82)
        Me.btnCreate.Name = "btnCreate"
        Me.btnCreate.Size = New System.Drawing.Size(93, 23)
        Me.btnCreate.TabIndex = 0
        Me.btnCreate.Text = "Create Groups"
        Me.btnCreate.UseVisualStyleBackColor = True
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(70, 76)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(119, 16)
        Me.Label10.TabIndex = 5
        Me.Label10.Text = "Output Directory"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'btnBrowseCreate
        '
        Me.btnBrowseCreate.Location = New System.Drawing.Point(226, 93)
        Me.btnBrowseCreate.Name = "btnBrowseCreate"
        Me.btnBrowseCreate.Size = New System.Drawing.Size(24, 23)
        Me.btnBrowseCreate.TabIndex = 2
        Me.btnBrowseCreate.Text = "..."
        Me.btnBrowseCreate.UseVisualStyleBackColor = True
        '
        'boxDirectories
        '
        Me.boxDirectories.Controls.Add(Me.Label3)
        Me.boxDirectories.Controls.Add(Me.txtSyncDir)
        Me.boxDirectories.Controls.Add(Me.Label10)
        Me.boxDirectories.Controls.Add(Me.txtOutputDir)
        Me.boxDirectories.Controls.Add(Me.btnBrowseSync)
        Me.boxDirectories.Controls.Add(Me.btnBrowseCreate)
        Me.boxDirectories.Location = New System.Drawing.Point(130, 55)
        Me.boxDirectories.Name = "boxDirectories"
        Me.boxDirectories.Size = New System.Drawing.Size(278, 143)
        Me.boxDirectories.TabIndex = 14
        Me.boxDirectories.TabStop = False
        Me.boxDirectories.Text = "Directories"
        Me.boxDirectories.Visible = False
        '
        'txtSyncDir
        '
        Me.txtSyncDir.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "SyncDirectory", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtSyncDir.Location = New System.Drawing.Point(14, 48)
        Me.txtSyncDir.Name = "txtSyncDir"
        Me.txtSyncDir.Size = New System.Drawing.Size(206, 20)
        Me.txtSyncDir.TabIndex = 1
        Me.txtSyncDir.Text = My.MySettings.Default.SyncDirectory
        '
        'txtOutputDir
        '
        Me.txtOutputDir.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "AirportSyncDirectory", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtOutputDir.Location = New System.Drawing.Point(14, 95)
        Me.txtOutputDir.Name = "txtOutputDir"
        Me.txtOutputDir.Size = New System.Drawing.Size(206, 20)
        Me.txtOutputDir.TabIndex = 1
        Me.txtOutputDir.Text = My.MySettings.Default.AirportSyncDirectory
        '
        'boxWelcome
        '
        Me.boxWelcome.Controls.Add(Me.lblHomePage)
        Me.boxWelcome.Controls.Add(Me.lblTPPSyncVersion)
        Me.boxWelcome.Controls.Add(Me.Label4)
        Me.boxWelcome.Controls.Add(Me.Label13)
        Me.boxWelcome.Controls.Add(Me.Label12)
        Me.boxWelcome.Controls.Add(Me.Label11)
        Me.boxWelcome.Location = New System.Drawing.Point(135, 13)
        Me.boxWelcome.Name = "boxWelcome"
        Me.boxWelcome.Size = New System.Drawing.Size(278, 237)
        Me.boxWelcome.TabIndex = 15
        Me.boxWelcome.TabStop = False
        Me.boxWelcome.Text = "Welcome"
        '
        'lblHomePage
        '
        Me.lblHomePage.AutoSize = True
        Me.lblHomePage.Location = New System.Drawing.Point(20, 151)
        Me.lblHomePage.Name = "lblHomePage"
        Me.lblHomePage.Size = New System.Drawing.Size(140, 13)
        Me.lblHomePage.TabIndex = 10
        Me.lblHomePage.TabStop = True
        Me.lblHomePage.Text = "http://www.aviationtools.example"
        '
        'lblTPPSyncVersion
        '
        Me.lblTPPSyncVersion.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "TPPSyncVersion", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.lblTPPSyncVersion.Location = New System.Drawing.Point(92, 197)
        Me.lblTPPSyncVersion.Name = "lblTPPSyncVersion"
        Me.lblTPPSyncVersion.Size = New System.Drawing.Size(91, 13)
        Me.lblTPPSyncVersion.TabIndex = 9
        Me.lblTPPSyncVersion.Text = My.MySettings.Default.TPPSyncVersion
        Me.lblTPPSyncVersion.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(89, 177)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(99, 16)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Sync Version"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(15, 119)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(247, 30)
        Me.Label13.TabIndex = 2
        Me.Label13.Text = "Once everything is configure just click ""Magic"" to download and build the charts." & _
    ""
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(18, 71)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(247, 55)
        Me.Label12.TabIndex = 1
        Me.Label12.Text = "If this is your first time using the software be sure to click on ""Directories"" a" & _
    "nd ""Settings"" to configure the program."
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.ForeColor = System.Drawing.Color.DarkSlateBlue
        Me.Label11.Location = New System.Drawing.Point(14, 27)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(250, 20)
        Me.Label11.TabIndex = 0
        Me.Label11.Text = "Welcome to NACO Chart Sync"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(421, 261)
        Me.Controls.Add(Me.boxSettings)
        Me.Controls.Add(Me.boxTasks)
        Me.Controls.Add(Me.boxDBUpdate)
        Me.Controls.Add(Me.boxCreate)
        Me.Controls.Add(Me.boxSync)
        Me.Controls.Add(Me.boxDirectories)
        Me.Controls.Add(Me.boxWelcome)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "Form1"
        Me.Text = "NACO Chart Sync"
        Me.boxDBUpdate.ResumeLayout(False)
        Me.boxDBUpdate.PerformLayout()
        Me.boxSettings.ResumeLayout(False)
        Me.boxSettings.PerformLayout()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.boxTasks.ResumeLayout(False)
        Me.boxTasks.PerformLayout()
        CType(Me.PictureBox7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.boxSync.ResumeLayout(False)
        Me.boxSync.PerformLayout()
        Me.boxCreate.ResumeLayout(False)
        Me.boxCreate.PerformLayout()
        Me.boxDirectories.ResumeLayout(False)
        Me.boxDirectories.PerformLayout()
        Me.boxWelcome.ResumeLayout(False)
        Me.boxWelcome.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class

Partial Class Form1
    Inherits System.Windows.Forms.Form


    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.btnConvert = New System.Windows.Forms.Button
        Me.txtSource = New System.Windows.Forms.TextBox
        Me.txtDestination = New System.Windows.Forms.TextBox
        Me.lblSource = New System.Windows.Forms.Label
        Me.lblDestination = New System.Windows.Forms.Label
        Me.OPD = New System.Windows.Forms.OpenFileDialog
        Me.SVD = New System.Windows.Forms.SaveFileDialog
        Me.btnSource = New System.Windows.Forms.Button
        Me.btnDestination = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.chkSyncFolders = New System.Windows.Forms.CheckBox
        Me.btnLoadValuesSource = New System.Windows.Forms.Button
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.lblRatio = New System.Windows.Forms.Label
        Me.lblAlpha2 = New System.Windows.Forms.Label
        Me.lblAlpha1 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.lblStep = New System.Windows.Forms.Label
        Me.lblStop = New System.Windows.Forms.Label
        Me.lblStart = New System.Windows.Forms.Label
        Me.lstValues = New System.Windows.Forms.ListBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.btnLoadValuesDestination = New System.Windows.Forms.Button
        Me.Tab = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnMultiConvert = New System.Windows.Forms.Button
        Me.cmbTypes = New System.Windows.Forms.ComboBox
        Me.lstMultiSelect = New System.Windows.Forms.ListBox
        Me.btnMultipleBrowse = New System.Windows.Forms.Button
        Me.MainMenu = New System.Windows.Forms.MainMenu(Me.components)
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.MenuItem9 = New System.Windows.Forms.MenuItem
        Me.MenuItem10 = New System.Windows.Forms.MenuItem
        Me.MenuItem15 = New System.Windows.Forms.MenuItem
        Me.MenuItem17 = New System.Windows.Forms.MenuItem
        Me.MenuItem18 = New System.Windows.Forms.MenuItem
        Me.MenuItem21 = New System.Windows.Forms.MenuItem
        Me.MenuItem24 = New System.Windows.Forms.MenuItem
        Me.MenuItem19 = New System.Windows.Forms.MenuItem
        Me.MenuItem23 = New System.Windows.Forms.MenuItem
        Me.MenuItem25 = New System.Windows.Forms.MenuItem
        Me.MenuItem22 = New System.Windows.Forms.MenuItem
        Me.MenuTopMost = New System.Windows.Forms.MenuItem
        Me.MenuSuppress = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.MenuItem16 = New System.Windows.Forms.MenuItem
        Me.MenuItem11 = New System.Windows.Forms.MenuItem
        Me.MenuItem20 = New System.Windows.Forms.MenuItem
        Me.MenuItem12 = New System.Windows.Forms.MenuItem
        Me.MenuItem7 = New System.Windows.Forms.MenuItem
        Me.MenuItem13 = New System.Windows.Forms.MenuItem
        Me.MenuItem14 = New System.Windows.Forms.MenuItem
        Me.MenuItem8 = New System.Windows.Forms.MenuItem
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnApply = New System.Windows.Forms.Button
        Me.btnHide = New System.Windows.Forms.Button
        Me.Button1 = New System.Windows.Forms.Button
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.TabOptions = New System.Windows.Forms.TabControl
        Me.TabPage3 = New System.Windows.Forms.TabPage
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.CheckBoxDefaultWL = New System.Windows.Forms.CheckBox
        Me.ComboWL = New System.Windows.Forms.ComboBox
        Me.lblremember = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.txtRatio = New System.Windows.Forms.TextBox
        Me.txtalpha2 = New System.Windows.Forms.TextBox
        Me.txtalpha1 = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.TabPage4 = New System.Windows.Forms.TabPage
        Me.Label27 = New System.Windows.Forms.Label
        Me.Label24 = New System.Windows.Forms.Label
        Me.Label23 = New System.Windows.Forms.Label
        Me.lblflipXY = New System.Windows.Forms.Label
        Me.checkboxFlipXY = New System.Windows.Forms.CheckBox
        Me.lblLinestoIgnore = New System.Windows.Forms.Label
        Me.numericColumnstoIgnore = New System.Windows.Forms.NumericUpDown
        Me.numericLinestoIgnore = New System.Windows.Forms.NumericUpDown
        Me.TabPreSuf = New System.Windows.Forms.TabPage
        Me.btnPreSufApply = New System.Windows.Forms.Button
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.txtSuffix = New System.Windows.Forms.TextBox
        Me.txtPrefix = New System.Windows.Forms.TextBox
        Me.btnPreSufReset = New System.Windows.Forms.Button
        Me.PreSufCheck = New System.Windows.Forms.CheckBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.TabPage5 = New System.Windows.Forms.TabPage
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Label22 = New System.Windows.Forms.Label
        Me.CheckBoxLPCorrection = New System.Windows.Forms.CheckBox
        Me.CheckBox5 = New System.Windows.Forms.CheckBox
        Me.Label21 = New System.Windows.Forms.Label
        Me.Label20 = New System.Windows.Forms.Label
        Me.comboAnodeTo = New System.Windows.Forms.ComboBox
        Me.comboAnodeFrom = New System.Windows.Forms.ComboBox
        Me.CheckBox4 = New System.Windows.Forms.CheckBox
        Me.CheckBox3 = New System.Windows.Forms.CheckBox
        Me.CheckBox2 = New System.Windows.Forms.CheckBox
        Me.CheckBox1 = New System.Windows.Forms.CheckBox
        Me.Label19 = New System.Windows.Forms.Label
        Me.comboType = New System.Windows.Forms.ComboBox
        Me.Label15 = New System.Windows.Forms.Label
        Me.spinDx = New System.Windows.Forms.NumericUpDown
        Me.Label16 = New System.Windows.Forms.Label
        Me.spinXMax = New System.Windows.Forms.NumericUpDown
        Me.Label17 = New System.Windows.Forms.Label
        Me.spinXMin = New System.Windows.Forms.NumericUpDown
        Me.Label18 = New System.Windows.Forms.Label
        Me.btnOutput = New System.Windows.Forms.Button
        Me.btnInput = New System.Windows.Forms.Button
        Me.TabPage6 = New System.Windows.Forms.TabPage
        Me.Label26 = New System.Windows.Forms.Label
        Me.grpIntensity = New System.Windows.Forms.GroupBox
        Me.rbcounts2cps = New System.Windows.Forms.RadioButton
        Me.rbcps2counts = New System.Windows.Forms.RadioButton
        Me.Label25 = New System.Windows.Forms.Label
        Me.txtCpsCounts = New System.Windows.Forms.TextBox
        Me.TabPage7 = New System.Windows.Forms.TabPage
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.RadioButtonRaw = New System.Windows.Forms.RadioButton
        Me.RadioButtonXY = New System.Windows.Forms.RadioButton
        Me.chkEnableRadioButtons = New System.Windows.Forms.CheckBox
        Me.TabPage8 = New System.Windows.Forms.TabPage
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.Label29 = New System.Windows.Forms.Label
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel
        Me.Label28 = New System.Windows.Forms.Label
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripProgressBar1 = New System.Windows.Forms.ToolStripProgressBar
        Me.lblShowDefaultWL = New System.Windows.Forms.Label
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.Tab.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabOptions.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        CType(Me.numericColumnstoIgnore, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numericLinestoIgnore, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPreSuf.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.spinDx, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.spinXMax, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.spinXMin, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage6.SuspendLayout()
        Me.grpIntensity.SuspendLayout()
        Me.TabPage7.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.TabPage8.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnConvert
        '
        Me.btnConvert.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnConvert.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnConvert.Location = New System.Drawing.Point(8, 123)
        Me.btnConvert.Name = "btnConvert"
        Me.btnConvert.Size = New System.Drawing.Size(392, 32)
        Me.btnConvert.TabIndex = 0
        Me.btnConvert.Text = "Convert"
        '
        'txtSource
        '
        Me.txtSource.Location = New System.Drawing.Point(8, 30)
        Me.txtSource.Name = "txtSource"
        Me.txtSource.Size = New System.Drawing.Size(312, 20)
        Me.txtSource.TabIndex = 1
        '
        'txtDestination
        '
        Me.txtDestination.Location = New System.Drawing.Point(8, 83)
        Me.txtDestination.Name = "txtDestination"
        Me.txtDestination.Size = New System.Drawing.Size(312, 20)
        Me.txtDestination.TabIndex = 3
        '
        'lblSource
        '
        Me.lblSource.Location = New System.Drawing.Point(8, 14)
        Me.lblSource.Name = "lblSource"
        Me.lblSource.Size = New System.Drawing.Size(360, 16)
        Me.lblSource.TabIndex = 4
        Me.lblSource.Text = "Source"
        '
        'lblDestination
        '
        Me.lblDestination.Location = New System.Drawing.Point(8, 67)
        Me.lblDestination.Name = "lblDestination"
        Me.lblDestination.Size = New System.Drawing.Size(352, 16)
        Me.lblDestination.TabIndex = 5
        Me.lblDestination.Text = "Destination"
        '
        'OPD
        '
        Me.OPD.InitialDirectory = "c:\"
        '
        'SVD
        '
        Me.SVD.Filter = "Cpi Files (*.cpi)|*.cpi| XY files (*.xy)|*.xy|BDW Files (*.dbw)|*.dbw|XDD Files " & _
            "(*.xdd)|*.xdd|XDA files (*.xda)|*.xda|MDI files (*.mdi)|*.mdi|UXD files (*.uxd)|" & _
            "*.uxd|GSAS files (*.gsas)|*.gsas"
        Me.SVD.InitialDirectory = "c:\"
        '
        'btnSource
        '
        Me.btnSource.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnSource.Location = New System.Drawing.Point(328, 30)
        Me.btnSource.Name = "btnSource"
        Me.btnSource.Size = New System.Drawing.Size(58, 20)
        Me.btnSource.TabIndex = 2
        Me.btnSource.Text = "Open"
        '
        'btnDestination
        '
        Me.btnDestination.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnDestination.Location = New System.Drawing.Point(328, 83)
        Me.btnDestination.Name = "btnDestination"
        Me.btnDestination.Size = New System.Drawing.Size(58, 20)
        Me.btnDestination.TabIndex = 4
        Me.btnDestination.Text = "Save as"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.chkSyncFolders)
        Me.GroupBox1.Controls.Add(Me.lblDestination)
        Me.GroupBox1.Controls.Add(Me.lblSource)
        Me.GroupBox1.Controls.Add(Me.txtDestination)
        Me.GroupBox1.Controls.Add(Me.btnDestination)
        Me.GroupBox1.Controls.Add(Me.btnSource)
        Me.GroupBox1.Controls.Add(Me.txtSource)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(392, 117)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        '
        'chkSyncFolders
        '
        Me.chkSyncFolders.AutoSize = True
        Me.chkSyncFolders.Checked = True
        Me.chkSyncFolders.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSyncFolders.Location = New System.Drawing.Point(239, 50)
        Me.chkSyncFolders.Name = "chkSyncFolders"
        Me.chkSyncFolders.Size = New System.Drawing.Size(82, 17)
        Me.chkSyncFolders.TabIndex = 6
        Me.chkSyncFolders.Text = "sync folders"
        Me.chkSyncFolders.UseVisualStyleBackColor = True
        '
        'btnLoadValuesSource
        '
        Me.btnLoadValuesSource.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnLoadValuesSource.Location = New System.Drawing.Point(8, 168)
        Me.btnLoadValuesSource.Name = "btnLoadValuesSource"
        Me.btnLoadValuesSource.Size = New System.Drawing.Size(192, 24)
        Me.btnLoadValuesSource.TabIndex = 5
        Me.btnLoadValuesSource.Text = "Load values from source file"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.lblRatio)
        Me.GroupBox2.Controls.Add(Me.lblAlpha2)
        Me.GroupBox2.Controls.Add(Me.lblAlpha1)
        Me.GroupBox2.Controls.Add(Me.Label10)
        Me.GroupBox2.Controls.Add(Me.Label9)
        Me.GroupBox2.Controls.Add(Me.Label8)
        Me.GroupBox2.Controls.Add(Me.lblStep)
        Me.GroupBox2.Controls.Add(Me.lblStop)
        Me.GroupBox2.Controls.Add(Me.lblStart)
        Me.GroupBox2.Controls.Add(Me.lstValues)
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Location = New System.Drawing.Point(8, 200)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(392, 136)
        Me.GroupBox2.TabIndex = 15
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Loaded Values"
        '
        'lblRatio
        '
        Me.lblRatio.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.lblRatio.Location = New System.Drawing.Point(64, 112)
        Me.lblRatio.Name = "lblRatio"
        Me.lblRatio.Size = New System.Drawing.Size(100, 16)
        Me.lblRatio.TabIndex = 12
        '
        'lblAlpha2
        '
        Me.lblAlpha2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.lblAlpha2.Location = New System.Drawing.Point(64, 96)
        Me.lblAlpha2.Name = "lblAlpha2"
        Me.lblAlpha2.Size = New System.Drawing.Size(100, 16)
        Me.lblAlpha2.TabIndex = 11
        '
        'lblAlpha1
        '
        Me.lblAlpha1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.lblAlpha1.Location = New System.Drawing.Point(64, 80)
        Me.lblAlpha1.Name = "lblAlpha1"
        Me.lblAlpha1.Size = New System.Drawing.Size(100, 16)
        Me.lblAlpha1.TabIndex = 10
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(16, 112)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(56, 16)
        Me.Label10.TabIndex = 9
        Me.Label10.Text = "WLRatio:"
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(16, 96)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(40, 16)
        Me.Label9.TabIndex = 8
        Me.Label9.Text = "WL2:"
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(16, 80)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(48, 16)
        Me.Label8.TabIndex = 7
        Me.Label8.Text = "WL1:"
        '
        'lblStep
        '
        Me.lblStep.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.lblStep.Location = New System.Drawing.Point(64, 56)
        Me.lblStep.Name = "lblStep"
        Me.lblStep.Size = New System.Drawing.Size(100, 16)
        Me.lblStep.TabIndex = 6
        '
        'lblStop
        '
        Me.lblStop.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.lblStop.Location = New System.Drawing.Point(64, 40)
        Me.lblStop.Name = "lblStop"
        Me.lblStop.Size = New System.Drawing.Size(100, 16)
        Me.lblStop.TabIndex = 5
        '
        'lblStart
        '
        Me.lblStart.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.lblStart.Location = New System.Drawing.Point(64, 24)
        Me.lblStart.Name = "lblStart"
        Me.lblStart.Size = New System.Drawing.Size(100, 16)
        Me.lblStart.TabIndex = 4
        '
        'lstValues
        '
        Me.lstValues.Location = New System.Drawing.Point(200, 11)
        Me.lstValues.Name = "lstValues"
        Me.lstValues.Size = New System.Drawing.Size(184, 95)
        Me.lstValues.TabIndex = 0
        '
        'Label7
        '
        Me.Label7.ForeColor = System.Drawing.Color.Navy
        Me.Label7.Location = New System.Drawing.Point(16, 56)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(48, 16)
        Me.Label7.TabIndex = 2
        Me.Label7.Text = "Step:"
        '
        'Label6
        '
        Me.Label6.ForeColor = System.Drawing.Color.Navy
        Me.Label6.Location = New System.Drawing.Point(16, 40)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(48, 16)
        Me.Label6.TabIndex = 1
        Me.Label6.Text = "Stop:"
        '
        'Label5
        '
        Me.Label5.ForeColor = System.Drawing.Color.Navy
        Me.Label5.Location = New System.Drawing.Point(16, 24)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(48, 16)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "Start:"
        '
        'btnLoadValuesDestination
        '
        Me.btnLoadValuesDestination.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnLoadValuesDestination.Location = New System.Drawing.Point(208, 168)
        Me.btnLoadValuesDestination.Name = "btnLoadValuesDestination"
        Me.btnLoadValuesDestination.Size = New System.Drawing.Size(192, 24)
        Me.btnLoadValuesDestination.TabIndex = 6
        Me.btnLoadValuesDestination.Text = "Load values from destination  file"
        '
        'Tab
        '
        Me.Tab.Appearance = System.Windows.Forms.TabAppearance.FlatButtons
        Me.Tab.Controls.Add(Me.TabPage1)
        Me.Tab.Controls.Add(Me.TabPage2)
        Me.Tab.HotTrack = True
        Me.Tab.Location = New System.Drawing.Point(3, 8)
        Me.Tab.Name = "Tab"
        Me.Tab.SelectedIndex = 0
        Me.Tab.Size = New System.Drawing.Size(416, 368)
        Me.Tab.TabIndex = 19
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.btnConvert)
        Me.TabPage1.Controls.Add(Me.GroupBox1)
        Me.TabPage1.Controls.Add(Me.btnLoadValuesSource)
        Me.TabPage1.Controls.Add(Me.btnLoadValuesDestination)
        Me.TabPage1.Controls.Add(Me.GroupBox2)
        Me.TabPage1.Location = New System.Drawing.Point(4, 25)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(408, 339)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Convert Single File"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.Label1)
        Me.TabPage2.Controls.Add(Me.btnMultiConvert)
        Me.TabPage2.Controls.Add(Me.cmbTypes)
        Me.TabPage2.Controls.Add(Me.lstMultiSelect)
        Me.TabPage2.Controls.Add(Me.btnMultipleBrowse)
        Me.TabPage2.Location = New System.Drawing.Point(4, 25)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(408, 339)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Convert Multiple Files"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 219)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(392, 16)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Select export format:"
        '
        'btnMultiConvert
        '
        Me.btnMultiConvert.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnMultiConvert.Location = New System.Drawing.Point(8, 267)
        Me.btnMultiConvert.Name = "btnMultiConvert"
        Me.btnMultiConvert.Size = New System.Drawing.Size(392, 64)
        Me.btnMultiConvert.TabIndex = 3
        Me.btnMultiConvert.Text = "Convert all files"
        '
        'cmbTypes
        '
        Me.cmbTypes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTypes.Items.AddRange(New Object() {"Bruker/Siemens RAW (*.raw)", "Philips RD (*.rd)", "Scintag ARD (*.ard)", "Sietronics CPI (*.cpi)", "Riet7 DAT (*.dat)", "DBW (*.dbw)", "GSAS STD (*.gsas)", "GSAS ESD (*.gsa)", "Jade MDI (*.mdi)", "Rigaku ASC (*.asc)", "Philips UDF (*.udf)", "UXD (*.uxd)", "XDA (*.xda)", "XDD (*.xdd)", "XRDML (*.xrdml)", "XY Files (*.xy)", "Excel Multi-XY File (*.xls)", "EDRXD (*.edx)", "CIN Input for EDX (*.cin)", "PLV (*.plv)"})
        Me.cmbTypes.Location = New System.Drawing.Point(8, 235)
        Me.cmbTypes.Name = "cmbTypes"
        Me.cmbTypes.Size = New System.Drawing.Size(392, 21)
        Me.cmbTypes.TabIndex = 2
        '
        'lstMultiSelect
        '
        Me.lstMultiSelect.AllowDrop = True
        Me.lstMultiSelect.Location = New System.Drawing.Point(8, 40)
        Me.lstMultiSelect.Name = "lstMultiSelect"
        Me.lstMultiSelect.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lstMultiSelect.Size = New System.Drawing.Size(392, 147)
        Me.lstMultiSelect.TabIndex = 1
        '
        'btnMultipleBrowse
        '
        Me.btnMultipleBrowse.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnMultipleBrowse.Location = New System.Drawing.Point(8, 8)
        Me.btnMultipleBrowse.Name = "btnMultipleBrowse"
        Me.btnMultipleBrowse.Size = New System.Drawing.Size(392, 24)
        Me.btnMultipleBrowse.TabIndex = 0
        Me.btnMultipleBrowse.Text = "Select Files (ctrl or shift)"
        '
        'MainMenu
        '
        Me.MainMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1, Me.MenuItem6, Me.MenuItem3, Me.MenuItem7})
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 0
        Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem2})
        Me.MenuItem1.Text = "File"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 0
        Me.MenuItem2.Text = "Exit"
        '
        'MenuItem6
        '
        Me.MenuItem6.Index = 1
        Me.MenuItem6.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem9, Me.MenuItem10, Me.MenuItem15, Me.MenuItem17, Me.MenuItem18, Me.MenuItem21, Me.MenuItem24, Me.MenuItem19, Me.MenuItem23, Me.MenuItem25, Me.MenuItem22, Me.MenuTopMost, Me.MenuSuppress})
        Me.MenuItem6.Text = "Options"
        '
        'MenuItem9
        '
        Me.MenuItem9.Index = 0
        Me.MenuItem9.Text = "Set default K-alpha values"
        '
        'MenuItem10
        '
        Me.MenuItem10.Index = 1
        Me.MenuItem10.Text = "Ask for K-alpha values"
        '
        'MenuItem15
        '
        Me.MenuItem15.Index = 2
        Me.MenuItem15.Text = "Ask user before overwriting destination files"
        '
        'MenuItem17
        '
        Me.MenuItem17.Index = 3
        Me.MenuItem17.Text = "Replace 0 with 0.001 counts (CIF, XYE)"
        '
        'MenuItem18
        '
        Me.MenuItem18.Index = 4
        Me.MenuItem18.Text = "XY input manipulation (ignore header / flip XY)"
        '
        'MenuItem21
        '
        Me.MenuItem21.Index = 5
        Me.MenuItem21.Text = "Add Prefix and/or Suffix to destination file"
        '
        'MenuItem24
        '
        Me.MenuItem24.Index = 6
        Me.MenuItem24.Text = "Convert counts <-> cps "
        '
        'MenuItem19
        '
        Me.MenuItem19.Index = 7
        Me.MenuItem19.Text = "-"
        '
        'MenuItem23
        '
        Me.MenuItem23.Index = 8
        Me.MenuItem23.Text = "Modify pattern (!)"
        '
        'MenuItem25
        '
        Me.MenuItem25.Index = 9
        Me.MenuItem25.Text = "Treat my files as XY (two columns)"
        '
        'MenuItem22
        '
        Me.MenuItem22.Index = 10
        Me.MenuItem22.Text = "-"
        '
        'MenuTopMost
        '
        Me.MenuTopMost.Index = 11
        Me.MenuTopMost.Text = "Stay on top"
        '
        'MenuSuppress
        '
        Me.MenuSuppress.Index = 12
        Me.MenuSuppress.Text = "Suppress messages"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 2
        Me.MenuItem3.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem4, Me.MenuItem5, Me.MenuItem16, Me.MenuItem11, Me.MenuItem20, Me.MenuItem12})
        Me.MenuItem3.Text = "View"
        '
        'MenuItem4
        '
        Me.MenuItem4.Checked = True
        Me.MenuItem4.Index = 0
        Me.MenuItem4.Text = "Single File"
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 1
        Me.MenuItem5.Text = "Multiple Files"
        '
        'MenuItem16
        '
        Me.MenuItem16.Index = 2
        Me.MenuItem16.Text = "EDXRD Module"
        '
        'MenuItem11
        '
        Me.MenuItem11.Index = 3
        Me.MenuItem11.Text = "HDF Module"
        '
        'MenuItem20
        '
        Me.MenuItem20.Index = 4
        Me.MenuItem20.Text = "-"
        '
        'MenuItem12
        '
        Me.MenuItem12.Index = 5
        Me.MenuItem12.Text = "Pattern Preview"
        '
        'MenuItem7
        '
        Me.MenuItem7.Index = 3
        Me.MenuItem7.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem13, Me.MenuItem14, Me.MenuItem8})
        Me.MenuItem7.Text = "Help"
        '
        'MenuItem13
        '
        Me.MenuItem13.Index = 0
        Me.MenuItem13.Text = "Check for Updates"
        '
        'MenuItem14
        '
        Me.MenuItem14.Index = 1
        Me.MenuItem14.Text = "-"
        '
        'MenuItem8
        '
        Me.MenuItem8.Index = 2
        Me.MenuItem8.Text = "About..."
        '
        'btnApply
        '
        Me.btnApply.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnApply.Location = New System.Drawing.Point(8, 221)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.Size = New System.Drawing.Size(82, 24)
        Me.btnApply.TabIndex = 7
        Me.btnApply.Text = "Apply"
        Me.ToolTip1.SetToolTip(Me.btnApply, "Press this button to apply changes")
        '
        'btnHide
        '
        Me.btnHide.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnHide.Location = New System.Drawing.Point(96, 221)
        Me.btnHide.Name = "btnHide"
        Me.btnHide.Size = New System.Drawing.Size(82, 24)
        Me.btnHide.TabIndex = 6
        Me.btnHide.Text = "Reset"
        Me.ToolTip1.SetToolTip(Me.btnHide, "Hide this without saving values")
        '
        'Button1
        '
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button1.Location = New System.Drawing.Point(392, 8)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(16, 24)
        Me.Button1.TabIndex = 22
        Me.Button1.Text = ">"
        '
        'TabOptions
        '
        Me.TabOptions.Controls.Add(Me.TabPage3)
        Me.TabOptions.Controls.Add(Me.TabPage4)
        Me.TabOptions.Controls.Add(Me.TabPreSuf)
        Me.TabOptions.Controls.Add(Me.TabPage5)
        Me.TabOptions.Controls.Add(Me.TabPage6)
        Me.TabOptions.Controls.Add(Me.TabPage7)
        Me.TabOptions.Controls.Add(Me.TabPage8)
        Me.TabOptions.Location = New System.Drawing.Point(422, 8)
        Me.TabOptions.Multiline = True
        Me.TabOptions.Name = "TabOptions"
        Me.TabOptions.SelectedIndex = 0
        Me.TabOptions.Size = New System.Drawing.Size(202, 361)
        Me.TabOptions.TabIndex = 23
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.GroupBox3)
        Me.TabPage3.Location = New System.Drawing.Point(4, 58)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(194, 299)
        Me.TabPage3.TabIndex = 0
        Me.TabPage3.Text = "Wavelength"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.CheckBoxDefaultWL)
        Me.GroupBox3.Controls.Add(Me.ComboWL)
        Me.GroupBox3.Controls.Add(Me.lblremember)
        Me.GroupBox3.Controls.Add(Me.Label11)
        Me.GroupBox3.Controls.Add(Me.btnApply)
        Me.GroupBox3.Controls.Add(Me.btnHide)
        Me.GroupBox3.Controls.Add(Me.txtRatio)
        Me.GroupBox3.Controls.Add(Me.txtalpha2)
        Me.GroupBox3.Controls.Add(Me.txtalpha1)
        Me.GroupBox3.Controls.Add(Me.Label4)
        Me.GroupBox3.Controls.Add(Me.Label3)
        Me.GroupBox3.Controls.Add(Me.Label2)
        Me.GroupBox3.Location = New System.Drawing.Point(0, 4)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(188, 328)
        Me.GroupBox3.TabIndex = 22
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Set Wavelength"
        '
        'CheckBoxDefaultWL
        '
        Me.CheckBoxDefaultWL.AutoSize = True
        Me.CheckBoxDefaultWL.Checked = True
        Me.CheckBoxDefaultWL.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxDefaultWL.Location = New System.Drawing.Point(11, 192)
        Me.CheckBoxDefaultWL.Name = "CheckBoxDefaultWL"
        Me.CheckBoxDefaultWL.Size = New System.Drawing.Size(163, 17)
        Me.CheckBoxDefaultWL.TabIndex = 11
        Me.CheckBoxDefaultWL.Text = "Keep these values as default"
        Me.CheckBoxDefaultWL.UseVisualStyleBackColor = True
        '
        'ComboWL
        '
        Me.ComboWL.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboWL.FormattingEnabled = True
        Me.ComboWL.Items.AddRange(New Object() {"Cu | Ka1:1.54056 | Ka2:1.54439", "Co | Ka1:1.78897 | Ka2:1.79285", "Fe | Ka1:1.93604 | Ka2:1.93998", "Cr | Ka1:2.28970 | Ka2:2.29361", "Mo | Ka1:0.7093 | Ka2:0.71359", "Ag | Ka1:0.55941 | Ka2:0.56740", "Other"})
        Me.ComboWL.Location = New System.Drawing.Point(6, 26)
        Me.ComboWL.Name = "ComboWL"
        Me.ComboWL.Size = New System.Drawing.Size(176, 21)
        Me.ComboWL.TabIndex = 10
        '
        'lblremember
        '
        Me.lblremember.Location = New System.Drawing.Point(8, 251)
        Me.lblremember.Name = "lblremember"
        Me.lblremember.Size = New System.Drawing.Size(174, 58)
        Me.lblremember.TabIndex = 9
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(8, 54)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(144, 16)
        Me.Label11.TabIndex = 8
        Me.Label11.Text = "Current values:"
        '
        'txtRatio
        '
        Me.txtRatio.Location = New System.Drawing.Point(8, 164)
        Me.txtRatio.Name = "txtRatio"
        Me.txtRatio.Size = New System.Drawing.Size(174, 20)
        Me.txtRatio.TabIndex = 5
        '
        'txtalpha2
        '
        Me.txtalpha2.Location = New System.Drawing.Point(8, 125)
        Me.txtalpha2.Name = "txtalpha2"
        Me.txtalpha2.Size = New System.Drawing.Size(174, 20)
        Me.txtalpha2.TabIndex = 4
        '
        'txtalpha1
        '
        Me.txtalpha1.Location = New System.Drawing.Point(8, 86)
        Me.txtalpha1.Name = "txtalpha1"
        Me.txtalpha1.Size = New System.Drawing.Size(174, 20)
        Me.txtalpha1.TabIndex = 3
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(8, 148)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(144, 16)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "Ratio:"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(8, 109)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(128, 16)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "KAlpha2:"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 70)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(136, 16)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "KAlpha1:"
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.Label27)
        Me.TabPage4.Controls.Add(Me.Label24)
        Me.TabPage4.Controls.Add(Me.Label23)
        Me.TabPage4.Controls.Add(Me.lblflipXY)
        Me.TabPage4.Controls.Add(Me.checkboxFlipXY)
        Me.TabPage4.Controls.Add(Me.lblLinestoIgnore)
        Me.TabPage4.Controls.Add(Me.numericColumnstoIgnore)
        Me.TabPage4.Controls.Add(Me.numericLinestoIgnore)
        Me.TabPage4.Location = New System.Drawing.Point(4, 58)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage4.Size = New System.Drawing.Size(194, 299)
        Me.TabPage4.TabIndex = 1
        Me.TabPage4.Text = "XY(E)"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'Label27
        '
        Me.Label27.Location = New System.Drawing.Point(2, 58)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(189, 44)
        Me.Label27.TabIndex = 27
        Me.Label27.Text = "Number of data columns to ignore: e.g. to ignore columns 3-5 select 5. The defaul" & _
            "t value is 3."
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(3, 12)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(163, 13)
        Me.Label24.TabIndex = 27
        Me.Label24.Text = "Number of header lines to ignore:"
        '
        'Label23
        '
        Me.Label23.ForeColor = System.Drawing.Color.DarkBlue
        Me.Label23.Location = New System.Drawing.Point(18, 201)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(159, 9)
        Me.Label23.TabIndex = 26
        Me.Label23.Text = "||||||||||||||||||||||||||||||||||||||||||||||||||||||"
        Me.Label23.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblflipXY
        '
        Me.lblflipXY.Location = New System.Drawing.Point(6, 226)
        Me.lblflipXY.Name = "lblflipXY"
        Me.lblflipXY.Size = New System.Drawing.Size(182, 66)
        Me.lblflipXY.TabIndex = 3
        '
        'checkboxFlipXY
        '
        Me.checkboxFlipXY.AutoSize = True
        Me.checkboxFlipXY.Location = New System.Drawing.Point(6, 241)
        Me.checkboxFlipXY.Name = "checkboxFlipXY"
        Me.checkboxFlipXY.Size = New System.Drawing.Size(101, 17)
        Me.checkboxFlipXY.TabIndex = 2
        Me.checkboxFlipXY.Text = "Read Y-X input "
        Me.checkboxFlipXY.UseVisualStyleBackColor = True
        '
        'lblLinestoIgnore
        '
        Me.lblLinestoIgnore.Location = New System.Drawing.Point(6, 141)
        Me.lblLinestoIgnore.Name = "lblLinestoIgnore"
        Me.lblLinestoIgnore.Size = New System.Drawing.Size(182, 75)
        Me.lblLinestoIgnore.TabIndex = 1
        '
        'numericColumnstoIgnore
        '
        Me.numericColumnstoIgnore.Location = New System.Drawing.Point(4, 105)
        Me.numericColumnstoIgnore.Minimum = New Decimal(New Integer() {3, 0, 0, 0})
        Me.numericColumnstoIgnore.Name = "numericColumnstoIgnore"
        Me.numericColumnstoIgnore.Size = New System.Drawing.Size(183, 20)
        Me.numericColumnstoIgnore.TabIndex = 0
        Me.numericColumnstoIgnore.Value = New Decimal(New Integer() {3, 0, 0, 0})
        '
        'numericLinestoIgnore
        '
        Me.numericLinestoIgnore.Location = New System.Drawing.Point(4, 29)
        Me.numericLinestoIgnore.Name = "numericLinestoIgnore"
        Me.numericLinestoIgnore.Size = New System.Drawing.Size(183, 20)
        Me.numericLinestoIgnore.TabIndex = 0
        '
        'TabPreSuf
        '
        Me.TabPreSuf.Controls.Add(Me.btnPreSufApply)
        Me.TabPreSuf.Controls.Add(Me.Label14)
        Me.TabPreSuf.Controls.Add(Me.Label13)
        Me.TabPreSuf.Controls.Add(Me.txtSuffix)
        Me.TabPreSuf.Controls.Add(Me.txtPrefix)
        Me.TabPreSuf.Controls.Add(Me.btnPreSufReset)
        Me.TabPreSuf.Controls.Add(Me.PreSufCheck)
        Me.TabPreSuf.Controls.Add(Me.Label12)
        Me.TabPreSuf.Location = New System.Drawing.Point(4, 58)
        Me.TabPreSuf.Name = "TabPreSuf"
        Me.TabPreSuf.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPreSuf.Size = New System.Drawing.Size(194, 299)
        Me.TabPreSuf.TabIndex = 2
        Me.TabPreSuf.Text = "Prefix/Suffix"
        Me.TabPreSuf.UseVisualStyleBackColor = True
        '
        'btnPreSufApply
        '
        Me.btnPreSufApply.Location = New System.Drawing.Point(3, 255)
        Me.btnPreSufApply.Name = "btnPreSufApply"
        Me.btnPreSufApply.Size = New System.Drawing.Size(188, 25)
        Me.btnPreSufApply.TabIndex = 5
        Me.btnPreSufApply.Text = "Apply"
        Me.btnPreSufApply.UseVisualStyleBackColor = True
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(8, 113)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(33, 13)
        Me.Label14.TabIndex = 4
        Me.Label14.Text = "Suffix"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(8, 87)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(33, 13)
        Me.Label13.TabIndex = 4
        Me.Label13.Text = "Prefix"
        '
        'txtSuffix
        '
        Me.txtSuffix.Location = New System.Drawing.Point(46, 110)
        Me.txtSuffix.Name = "txtSuffix"
        Me.txtSuffix.Size = New System.Drawing.Size(142, 20)
        Me.txtSuffix.TabIndex = 2
        '
        'txtPrefix
        '
        Me.txtPrefix.Location = New System.Drawing.Point(46, 84)
        Me.txtPrefix.Name = "txtPrefix"
        Me.txtPrefix.Size = New System.Drawing.Size(142, 20)
        Me.txtPrefix.TabIndex = 1
        '
        'btnPreSufReset
        '
        Me.btnPreSufReset.Location = New System.Drawing.Point(3, 223)
        Me.btnPreSufReset.Name = "btnPreSufReset"
        Me.btnPreSufReset.Size = New System.Drawing.Size(188, 25)
        Me.btnPreSufReset.TabIndex = 4
        Me.btnPreSufReset.Text = "Reset Preffix and Suffix to Null"
        Me.btnPreSufReset.UseVisualStyleBackColor = True
        '
        'PreSufCheck
        '
        Me.PreSufCheck.Checked = True
        Me.PreSufCheck.CheckState = System.Windows.Forms.CheckState.Checked
        Me.PreSufCheck.Location = New System.Drawing.Point(9, 145)
        Me.PreSufCheck.Name = "PreSufCheck"
        Me.PreSufCheck.Size = New System.Drawing.Size(182, 33)
        Me.PreSufCheck.TabIndex = 3
        Me.PreSufCheck.Text = "Save these settings as default"
        Me.PreSufCheck.UseVisualStyleBackColor = True
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(6, 27)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(182, 36)
        Me.Label12.TabIndex = 0
        Me.Label12.Text = "Insert Prefix and/or Suffix for the converted files."
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.Panel1)
        Me.TabPage5.Location = New System.Drawing.Point(4, 58)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Size = New System.Drawing.Size(194, 299)
        Me.TabPage5.TabIndex = 3
        Me.TabPage5.Text = "Modify Pattern"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label22)
        Me.Panel1.Controls.Add(Me.CheckBoxLPCorrection)
        Me.Panel1.Controls.Add(Me.CheckBox5)
        Me.Panel1.Controls.Add(Me.Label21)
        Me.Panel1.Controls.Add(Me.Label20)
        Me.Panel1.Controls.Add(Me.comboAnodeTo)
        Me.Panel1.Controls.Add(Me.comboAnodeFrom)
        Me.Panel1.Controls.Add(Me.CheckBox4)
        Me.Panel1.Controls.Add(Me.CheckBox3)
        Me.Panel1.Controls.Add(Me.CheckBox2)
        Me.Panel1.Controls.Add(Me.CheckBox1)
        Me.Panel1.Controls.Add(Me.Label19)
        Me.Panel1.Controls.Add(Me.comboType)
        Me.Panel1.Controls.Add(Me.Label15)
        Me.Panel1.Controls.Add(Me.spinDx)
        Me.Panel1.Controls.Add(Me.Label16)
        Me.Panel1.Controls.Add(Me.spinXMax)
        Me.Panel1.Controls.Add(Me.Label17)
        Me.Panel1.Controls.Add(Me.spinXMin)
        Me.Panel1.Controls.Add(Me.Label18)
        Me.Panel1.Controls.Add(Me.btnOutput)
        Me.Panel1.Controls.Add(Me.btnInput)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.MinimumSize = New System.Drawing.Size(220, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(220, 299)
        Me.Panel1.TabIndex = 1
        '
        'Label22
        '
        Me.Label22.ForeColor = System.Drawing.Color.DarkBlue
        Me.Label22.Location = New System.Drawing.Point(9, 215)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(159, 10)
        Me.Label22.TabIndex = 25
        Me.Label22.Text = "||||||||||||||||||||||||||||||||||||||||||||||||||||||"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'CheckBoxLPCorrection
        '
        Me.CheckBoxLPCorrection.AutoSize = True
        Me.CheckBoxLPCorrection.Enabled = False
        Me.CheckBoxLPCorrection.Location = New System.Drawing.Point(8, 281)
        Me.CheckBoxLPCorrection.Name = "CheckBoxLPCorrection"
        Me.CheckBoxLPCorrection.Size = New System.Drawing.Size(179, 17)
        Me.CheckBoxLPCorrection.TabIndex = 24
        Me.CheckBoxLPCorrection.Text = "Apply LP correction to intensities"
        Me.CheckBoxLPCorrection.UseVisualStyleBackColor = True
        '
        'CheckBox5
        '
        Me.CheckBox5.AutoSize = True
        Me.CheckBox5.Location = New System.Drawing.Point(156, 234)
        Me.CheckBox5.Name = "CheckBox5"
        Me.CheckBox5.Size = New System.Drawing.Size(15, 14)
        Me.CheckBox5.TabIndex = 23
        Me.CheckBox5.UseVisualStyleBackColor = True
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.BackColor = System.Drawing.Color.Transparent
        Me.Label21.Location = New System.Drawing.Point(88, 258)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(19, 13)
        Me.Label21.TabIndex = 22
        Me.Label21.Text = "-->"
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(8, 236)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(105, 13)
        Me.Label20.TabIndex = 21
        Me.Label20.Text = "Change Wavelength"
        '
        'comboAnodeTo
        '
        Me.comboAnodeTo.Enabled = False
        Me.comboAnodeTo.FormattingEnabled = True
        Me.comboAnodeTo.Items.AddRange(New Object() {"Cu K-alpha1", "Co K-alpha1", "Fe K-alpha1"})
        Me.comboAnodeTo.Location = New System.Drawing.Point(108, 256)
        Me.comboAnodeTo.Name = "comboAnodeTo"
        Me.comboAnodeTo.Size = New System.Drawing.Size(80, 21)
        Me.comboAnodeTo.TabIndex = 20
        '
        'comboAnodeFrom
        '
        Me.comboAnodeFrom.Enabled = False
        Me.comboAnodeFrom.FormattingEnabled = True
        Me.comboAnodeFrom.Items.AddRange(New Object() {"Cu K-alpha1", "Co K-alpha1", "Fe K-alpha1", "Mo K-alpha1", "Other"})
        Me.comboAnodeFrom.Location = New System.Drawing.Point(5, 256)
        Me.comboAnodeFrom.Name = "comboAnodeFrom"
        Me.comboAnodeFrom.Size = New System.Drawing.Size(80, 21)
        Me.comboAnodeFrom.TabIndex = 19
        '
        'CheckBox4
        '
        Me.CheckBox4.AutoSize = True
        Me.CheckBox4.Location = New System.Drawing.Point(156, 183)
        Me.CheckBox4.Name = "CheckBox4"
        Me.CheckBox4.Size = New System.Drawing.Size(15, 14)
        Me.CheckBox4.TabIndex = 18
        Me.CheckBox4.UseVisualStyleBackColor = True
        '
        'CheckBox3
        '
        Me.CheckBox3.AutoSize = True
        Me.CheckBox3.Location = New System.Drawing.Point(156, 147)
        Me.CheckBox3.Name = "CheckBox3"
        Me.CheckBox3.Size = New System.Drawing.Size(15, 14)
        Me.CheckBox3.TabIndex = 17
        Me.CheckBox3.UseVisualStyleBackColor = True
        '
        'CheckBox2
        '
        Me.CheckBox2.AutoSize = True
        Me.CheckBox2.Location = New System.Drawing.Point(156, 111)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(15, 14)
        Me.CheckBox2.TabIndex = 16
        Me.CheckBox2.UseVisualStyleBackColor = True
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(156, 74)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(15, 14)
        Me.CheckBox1.TabIndex = 15
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(9, 19)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(182, 46)
        Me.Label19.TabIndex = 14
        Me.Label19.Text = "Modify the original parameters of the patterns. Use with extreme caution!" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'comboType
        '
        Me.comboType.Enabled = False
        Me.comboType.FormattingEnabled = True
        Me.comboType.Items.AddRange(New Object() {"Y", "sqrt(Y)", "log(Y)"})
        Me.comboType.Location = New System.Drawing.Point(67, 181)
        Me.comboType.Name = "comboType"
        Me.comboType.Size = New System.Drawing.Size(76, 21)
        Me.comboType.TabIndex = 13
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(8, 184)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(43, 13)
        Me.Label15.TabIndex = 12
        Me.Label15.Text = "Y (int)= "
        '
        'spinDx
        '
        Me.spinDx.DecimalPlaces = 3
        Me.spinDx.Enabled = False
        Me.spinDx.Increment = New Decimal(New Integer() {1, 0, 0, 196608})
        Me.spinDx.Location = New System.Drawing.Point(67, 146)
        Me.spinDx.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.spinDx.Name = "spinDx"
        Me.spinDx.Size = New System.Drawing.Size(76, 20)
        Me.spinDx.TabIndex = 11
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(8, 148)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(49, 13)
        Me.Label16.TabIndex = 10
        Me.Label16.Text = "dX (step)"
        '
        'spinXMax
        '
        Me.spinXMax.DecimalPlaces = 1
        Me.spinXMax.Enabled = False
        Me.spinXMax.Location = New System.Drawing.Point(67, 109)
        Me.spinXMax.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.spinXMax.Name = "spinXMax"
        Me.spinXMax.Size = New System.Drawing.Size(76, 20)
        Me.spinXMax.TabIndex = 9
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(8, 111)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(55, 13)
        Me.Label17.TabIndex = 8
        Me.Label17.Text = "Max (2Th)"
        '
        'spinXMin
        '
        Me.spinXMin.DecimalPlaces = 1
        Me.spinXMin.Enabled = False
        Me.spinXMin.Location = New System.Drawing.Point(67, 72)
        Me.spinXMin.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.spinXMin.Name = "spinXMin"
        Me.spinXMin.Size = New System.Drawing.Size(76, 20)
        Me.spinXMin.TabIndex = 7
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(8, 74)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(52, 13)
        Me.Label18.TabIndex = 6
        Me.Label18.Text = "Min (2Th)"
        '
        'btnOutput
        '
        Me.btnOutput.Location = New System.Drawing.Point(207, 79)
        Me.btnOutput.Name = "btnOutput"
        Me.btnOutput.Size = New System.Drawing.Size(33, 30)
        Me.btnOutput.TabIndex = 5
        Me.btnOutput.Text = "..."
        Me.btnOutput.UseVisualStyleBackColor = True
        '
        'btnInput
        '
        Me.btnInput.Location = New System.Drawing.Point(207, 19)
        Me.btnInput.Name = "btnInput"
        Me.btnInput.Size = New System.Drawing.Size(33, 30)
        Me.btnInput.TabIndex = 2
        Me.btnInput.Text = "..."
        Me.btnInput.UseVisualStyleBackColor = True
        '
        'TabPage6
        '
        Me.TabPage6.Controls.Add(Me.Label26)
        Me.TabPage6.Controls.Add(Me.grpIntensity)
        Me.TabPage6.Controls.Add(Me.Label25)
        Me.TabPage6.Controls.Add(Me.txtCpsCounts)
        Me.TabPage6.Location = New System.Drawing.Point(4, 58)
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage6.Size = New System.Drawing.Size(194, 299)
        Me.TabPage6.TabIndex = 4
        Me.TabPage6.Text = "Counts<->CPS"
        Me.TabPage6.UseVisualStyleBackColor = True
        '
        'Label26
        '
        Me.Label26.Location = New System.Drawing.Point(15, 151)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(153, 81)
        Me.Label26.TabIndex = 3
        Me.Label26.Text = "Hint: Consider adding a prefix or suffix to the name of the file (e.g., file1_CPS" & _
            ".raw) "
        '
        'grpIntensity
        '
        Me.grpIntensity.Controls.Add(Me.rbcounts2cps)
        Me.grpIntensity.Controls.Add(Me.rbcps2counts)
        Me.grpIntensity.Enabled = False
        Me.grpIntensity.Location = New System.Drawing.Point(12, 59)
        Me.grpIntensity.Name = "grpIntensity"
        Me.grpIntensity.Size = New System.Drawing.Size(157, 82)
        Me.grpIntensity.TabIndex = 2
        Me.grpIntensity.TabStop = False
        Me.grpIntensity.Text = "Intensity"
        '
        'rbcounts2cps
        '
        Me.rbcounts2cps.AutoSize = True
        Me.rbcounts2cps.Location = New System.Drawing.Point(9, 49)
        Me.rbcounts2cps.Name = "rbcounts2cps"
        Me.rbcounts2cps.Size = New System.Drawing.Size(94, 17)
        Me.rbcounts2cps.TabIndex = 1
        Me.rbcounts2cps.TabStop = True
        Me.rbcounts2cps.Text = "Counts -> CPS"
        Me.rbcounts2cps.UseVisualStyleBackColor = True
        '
        'rbcps2counts
        '
        Me.rbcps2counts.AutoSize = True
        Me.rbcps2counts.Location = New System.Drawing.Point(10, 22)
        Me.rbcps2counts.Name = "rbcps2counts"
        Me.rbcps2counts.Size = New System.Drawing.Size(94, 17)
        Me.rbcps2counts.TabIndex = 0
        Me.rbcps2counts.TabStop = True
        Me.rbcps2counts.Text = "CPS -> Counts"
        Me.rbcps2counts.UseVisualStyleBackColor = True
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(21, 22)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(54, 13)
        Me.Label25.TabIndex = 1
        Me.Label25.Text = "time/step:"
        '
        'txtCpsCounts
        '
        Me.txtCpsCounts.Location = New System.Drawing.Point(81, 19)
        Me.txtCpsCounts.Name = "txtCpsCounts"
        Me.txtCpsCounts.Size = New System.Drawing.Size(84, 20)
        Me.txtCpsCounts.TabIndex = 0
        '
        'TabPage7
        '
        Me.TabPage7.Controls.Add(Me.GroupBox4)
        Me.TabPage7.Controls.Add(Me.chkEnableRadioButtons)
        Me.TabPage7.Location = New System.Drawing.Point(4, 58)
        Me.TabPage7.Name = "TabPage7"
        Me.TabPage7.Size = New System.Drawing.Size(194, 299)
        Me.TabPage7.TabIndex = 5
        Me.TabPage7.Text = "Bypass file format"
        Me.TabPage7.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.RadioButtonRaw)
        Me.GroupBox4.Controls.Add(Me.RadioButtonXY)
        Me.GroupBox4.Enabled = False
        Me.GroupBox4.Location = New System.Drawing.Point(21, 90)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(155, 112)
        Me.GroupBox4.TabIndex = 2
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Choose the file format (independent of extension)." & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'RadioButtonRaw
        '
        Me.RadioButtonRaw.AutoSize = True
        Me.RadioButtonRaw.Location = New System.Drawing.Point(13, 71)
        Me.RadioButtonRaw.Name = "RadioButtonRaw"
        Me.RadioButtonRaw.Size = New System.Drawing.Size(139, 17)
        Me.RadioButtonRaw.TabIndex = 1
        Me.RadioButtonRaw.TabStop = True
        Me.RadioButtonRaw.Text = "RAW (multiple file types)"
        Me.RadioButtonRaw.UseVisualStyleBackColor = True
        '
        'RadioButtonXY
        '
        Me.RadioButtonXY.AutoSize = True
        Me.RadioButtonXY.Location = New System.Drawing.Point(13, 48)
        Me.RadioButtonXY.Name = "RadioButtonXY"
        Me.RadioButtonXY.Size = New System.Drawing.Size(96, 17)
        Me.RadioButtonXY.TabIndex = 0
        Me.RadioButtonXY.TabStop = True
        Me.RadioButtonXY.Text = "XY (2 columns)"
        Me.RadioButtonXY.UseVisualStyleBackColor = True
        '
        'chkEnableRadioButtons
        '
        Me.chkEnableRadioButtons.Location = New System.Drawing.Point(3, 3)
        Me.chkEnableRadioButtons.Name = "chkEnableRadioButtons"
        Me.chkEnableRadioButtons.Size = New System.Drawing.Size(188, 93)
        Me.chkEnableRadioButtons.TabIndex = 1
        Me.chkEnableRadioButtons.Text = "Check this box to force PowDLL to ignore the file extension of the input file. Th" & _
            "en, input files are identified as either .xy or .raw." & Global.Microsoft.VisualBasic.ChrW(10)
        Me.chkEnableRadioButtons.UseVisualStyleBackColor = True
        '
        'TabPage8
        '
        Me.TabPage8.Controls.Add(Me.PictureBox1)
        Me.TabPage8.Controls.Add(Me.Label29)
        Me.TabPage8.Controls.Add(Me.LinkLabel1)
        Me.TabPage8.Controls.Add(Me.Label28)
        Me.TabPage8.Location = New System.Drawing.Point(4, 58)
        Me.TabPage8.Name = "TabPage8"
        Me.TabPage8.Size = New System.Drawing.Size(194, 299)
        Me.TabPage8.TabIndex = 6
        Me.TabPage8.Text = "Buy me a coffee!"
        Me.TabPage8.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(15, 140)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(155, 138)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox1.TabIndex = 3
        Me.PictureBox1.TabStop = False
        '
        'Label29
        '
        Me.Label29.Location = New System.Drawing.Point(12, 74)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(152, 38)
        Me.Label29.TabIndex = 2
        Me.Label29.Text = "Click on the following link or scan the QR code"
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Location = New System.Drawing.Point(12, 112)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(174, 13)
        Me.LinkLabel1.TabIndex = 1
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "www.buymeacoffee.com/example"
        '
        'Label28
        '
        Me.Label28.BackColor = System.Drawing.Color.Yellow
        Me.Label28.Location = New System.Drawing.Point(12, 17)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(174, 33)
        Me.Label28.TabIndex = 0
        Me.Label28.Text = "Think about getting me a coffee if you enjoy using PowDLL!"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.AutoSize = False
        Me.StatusStrip1.GripMargin = New System.Windows.Forms.Padding(0)
        Me.StatusStrip1.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.ToolStripProgressBar1})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 381)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.StatusStrip1.Size = New System.Drawing.Size(422, 26)
        Me.StatusStrip1.SizingGrip = False
        Me.StatusStrip1.TabIndex = 24
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(556, 21)
        Me.ToolStripStatusLabel1.Spring = True
        Me.ToolStripStatusLabel1.Text = "P:  |  S: "
        Me.ToolStripStatusLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ToolStripProgressBar1
        '
        Me.ToolStripProgressBar1.Name = "ToolStripProgressBar1"
        Me.ToolStripProgressBar1.Size = New System.Drawing.Size(100, 20)
        '
        'lblShowDefaultWL
        '
        Me.lblShowDefaultWL.AutoSize = True
        Me.lblShowDefaultWL.BackColor = System.Drawing.SystemColors.Control
        Me.lblShowDefaultWL.ForeColor = System.Drawing.Color.Navy
        Me.lblShowDefaultWL.Location = New System.Drawing.Point(250, 12)
        Me.lblShowDefaultWL.Name = "lblShowDefaultWL"
        Me.lblShowDefaultWL.Size = New System.Drawing.Size(10, 13)
        Me.lblShowDefaultWL.TabIndex = 25
        Me.lblShowDefaultWL.Text = " "
        '
        'Form1
        '
        Me.AllowDrop = True
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(422, 407)
        Me.Controls.Add(Me.lblShowDefaultWL)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.TabOptions)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Tab)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Menu = Me.MainMenu
        Me.Name = "Form1"
        Me.Text = "PowDLL Converter"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.Tab.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabOptions.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage4.PerformLayout()
        CType(Me.numericColumnstoIgnore, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numericLinestoIgnore, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPreSuf.ResumeLayout(False)
        Me.TabPreSuf.PerformLayout()
        Me.TabPage5.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.spinDx, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.spinXMax, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.spinXMin, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage6.ResumeLayout(False)
        Me.TabPage6.PerformLayout()
        Me.grpIntensity.ResumeLayout(False)
        Me.grpIntensity.PerformLayout()
        Me.TabPage7.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.TabPage8.ResumeLayout(False)
        Me.TabPage8.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class

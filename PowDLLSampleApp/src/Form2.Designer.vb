Partial Class Form2
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    '
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    '
    Friend WithEvents C1Chart1 As C1.Win.C1Chart.C1Chart
    Friend WithEvents ChartMenu As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem9 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem10 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem12 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem13 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem14 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem15 As System.Windows.Forms.MenuItem
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents propertyGrid1 As System.Windows.Forms.PropertyGrid
    Friend WithEvents tabForm2 As System.Windows.Forms.TabControl
    Friend WithEvents mnuCu As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCr As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFe As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCo As System.Windows.Forms.MenuItem
    Friend WithEvents mnuNi As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMo As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAg As System.Windows.Forms.MenuItem
    Friend WithEvents mnuW As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFile As System.Windows.Forms.MenuItem
    Friend WithEvents mnuView As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAnode As System.Windows.Forms.MenuItem
    Friend WithEvents StatusBar1 As System.Windows.Forms.StatusBar
    Friend WithEvents StatusBarPanel1 As System.Windows.Forms.StatusBarPanel
    Friend WithEvents StatusBarPanel2 As System.Windows.Forms.StatusBarPanel
    Friend WithEvents StatusBarPanel3 As System.Windows.Forms.StatusBarPanel
    Friend WithEvents StatusBarPanel4 As System.Windows.Forms.StatusBarPanel
    Friend WithEvents StatusBarPanel5 As System.Windows.Forms.StatusBarPanel
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form2))
        Me.C1Chart1 = New C1.Win.C1Chart.C1Chart
        Me.ChartMenu = New System.Windows.Forms.MainMenu(Me.components)
        Me.mnuFile = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.MenuItem7 = New System.Windows.Forms.MenuItem
        Me.MenuItem14 = New System.Windows.Forms.MenuItem
        Me.MenuItem15 = New System.Windows.Forms.MenuItem
        Me.MenuItem8 = New System.Windows.Forms.MenuItem
        Me.MenuItem9 = New System.Windows.Forms.MenuItem
        Me.MenuItem10 = New System.Windows.Forms.MenuItem
        Me.mnuView = New System.Windows.Forms.MenuItem
        Me.MenuItem12 = New System.Windows.Forms.MenuItem
        Me.MenuItem13 = New System.Windows.Forms.MenuItem
        Me.mnuAnode = New System.Windows.Forms.MenuItem
        Me.mnuCu = New System.Windows.Forms.MenuItem
        Me.mnuCr = New System.Windows.Forms.MenuItem
        Me.mnuFe = New System.Windows.Forms.MenuItem
        Me.mnuCo = New System.Windows.Forms.MenuItem
        Me.mnuNi = New System.Windows.Forms.MenuItem
        Me.mnuMo = New System.Windows.Forms.MenuItem
        Me.mnuAg = New System.Windows.Forms.MenuItem
        Me.mnuW = New System.Windows.Forms.MenuItem
        Me.tabForm2 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.propertyGrid1 = New System.Windows.Forms.PropertyGrid
        Me.Splitter1 = New System.Windows.Forms.Splitter
        Me.StatusBar1 = New System.Windows.Forms.StatusBar
        Me.StatusBarPanel1 = New System.Windows.Forms.StatusBarPanel
        Me.StatusBarPanel2 = New System.Windows.Forms.StatusBarPanel
        Me.StatusBarPanel3 = New System.Windows.Forms.StatusBarPanel
        Me.StatusBarPanel4 = New System.Windows.Forms.StatusBarPanel
        Me.StatusBarPanel5 = New System.Windows.Forms.StatusBarPanel
        CType(Me.C1Chart1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabForm2.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatusBarPanel2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatusBarPanel3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatusBarPanel4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatusBarPanel5, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'C1Chart1
        '
        Me.C1Chart1.BackColor = System.Drawing.Color.White
        Me.C1Chart1.DataSource = Nothing
        Me.C1Chart1.Interaction.Enabled = True
        Me.C1Chart1.Interaction.RotateData = "AxesXY;Alt;Left"
        Me.C1Chart1.Interaction.ScaleData = "AxesXY;Control;Left"
        Me.C1Chart1.Interaction.TranslationData = "AxesXY;Shift;Left"
        Me.C1Chart1.Interaction.ZoomData = "AxesXY;None;Left"
        Me.C1Chart1.Location = New System.Drawing.Point(328, 8)
        Me.C1Chart1.Name = "C1Chart1"
        Me.C1Chart1.PropBag = resources.GetString("C1Chart1.PropBag")
        Me.C1Chart1.Size = New System.Drawing.Size(208, 296)
        Me.C1Chart1.TabIndex = 0
        '
        'ChartMenu
        '
        Me.ChartMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFile, Me.mnuView, Me.mnuAnode})
        '
        'mnuFile
        '
        Me.mnuFile.Index = 0
        Me.mnuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem2, Me.MenuItem3, Me.MenuItem4, Me.MenuItem5, Me.MenuItem6, Me.MenuItem8, Me.MenuItem9, Me.MenuItem10})
        Me.mnuFile.Text = "File"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 0
        Me.MenuItem2.Text = "Open..."
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 1
        Me.MenuItem3.Text = "Save..."
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 2
        Me.MenuItem4.Text = "Save Image As..."
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 3
        Me.MenuItem5.Text = "-"
        '
        'MenuItem6
        '
        Me.MenuItem6.Index = 4
        Me.MenuItem6.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem7, Me.MenuItem14, Me.MenuItem15})
        Me.MenuItem6.Text = "Print"
        '
        'MenuItem7
        '
        Me.MenuItem7.Index = 0
        Me.MenuItem7.Text = "Default"
        '
        'MenuItem14
        '
        Me.MenuItem14.Index = 1
        Me.MenuItem14.Text = "Scale To Max"
        '
        'MenuItem15
        '
        Me.MenuItem15.Index = 2
        Me.MenuItem15.Text = "Scale to Fit"
        '
        'MenuItem8
        '
        Me.MenuItem8.Index = 5
        Me.MenuItem8.Text = "Page Setup..."
        '
        'MenuItem9
        '
        Me.MenuItem9.Index = 6
        Me.MenuItem9.Text = "-"
        '
        'MenuItem10
        '
        Me.MenuItem10.Index = 7
        Me.MenuItem10.Text = "Close"
        '
        'mnuView
        '
        Me.mnuView.Index = 1
        Me.mnuView.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem12, Me.MenuItem13})
        Me.mnuView.Text = "View"
        '
        'MenuItem12
        '
        Me.MenuItem12.Index = 0
        Me.MenuItem12.Text = "Chart Properties"
        '
        'MenuItem13
        '
        Me.MenuItem13.Index = 1
        Me.MenuItem13.Text = "AntiAlias"
        '
        'mnuAnode
        '
        Me.mnuAnode.Index = 2
        Me.mnuAnode.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuCu, Me.mnuCr, Me.mnuFe, Me.mnuCo, Me.mnuNi, Me.mnuMo, Me.mnuAg, Me.mnuW})
        Me.mnuAnode.Text = "Anode"
        '
        'mnuCu
        '
        Me.mnuCu.Checked = True
        Me.mnuCu.Index = 0
        Me.mnuCu.Text = "Cu"
        '
        'mnuCr
        '
        Me.mnuCr.Index = 1
        Me.mnuCr.Text = "Cr"
        '
        'mnuFe
        '
        Me.mnuFe.Index = 2
        Me.mnuFe.Text = "Fe"
        '
        'mnuCo
        '
        Me.mnuCo.Index = 3
        Me.mnuCo.Text = "Co"
        '
        'mnuNi
        '
        Me.mnuNi.Index = 4
        Me.mnuNi.Text = "Ni"
        '
        'mnuMo
        '
        Me.mnuMo.Index = 5
        Me.mnuMo.Text = "Mo"
        '
        'mnuAg
        '
        Me.mnuAg.Index = 6
        Me.mnuAg.Text = "Ag"
        '
        'mnuW
        '
        Me.mnuW.Index = 7
        Me.mnuW.Text = "W"
        '
        'tabForm2
        '
        Me.tabForm2.Controls.Add(Me.TabPage1)
        Me.tabForm2.Dock = System.Windows.Forms.DockStyle.Left
        Me.tabForm2.Location = New System.Drawing.Point(0, 0)
        Me.tabForm2.Name = "tabForm2"
        Me.tabForm2.SelectedIndex = 0
        Me.tabForm2.Size = New System.Drawing.Size(192, 395)
        Me.tabForm2.TabIndex = 6
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.propertyGrid1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(184, 369)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Chart Properties"
        '
        'propertyGrid1
        '
        Me.propertyGrid1.Cursor = System.Windows.Forms.Cursors.HSplit
        Me.propertyGrid1.Dock = System.Windows.Forms.DockStyle.Top
        Me.propertyGrid1.LineColor = System.Drawing.SystemColors.ScrollBar
        Me.propertyGrid1.Location = New System.Drawing.Point(0, 0)
        Me.propertyGrid1.Name = "propertyGrid1"
        Me.propertyGrid1.Size = New System.Drawing.Size(184, 321)
        Me.propertyGrid1.TabIndex = 4
        '
        'Splitter1
        '
        Me.Splitter1.Location = New System.Drawing.Point(192, 0)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(3, 395)
        Me.Splitter1.TabIndex = 7
        Me.Splitter1.TabStop = False
        '
        'StatusBar1
        '
        Me.StatusBar1.Location = New System.Drawing.Point(195, 373)
        Me.StatusBar1.Name = "StatusBar1"
        Me.StatusBar1.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.StatusBarPanel1, Me.StatusBarPanel2, Me.StatusBarPanel3, Me.StatusBarPanel4, Me.StatusBarPanel5})
        Me.StatusBar1.ShowPanels = True
        Me.StatusBar1.Size = New System.Drawing.Size(447, 22)
        Me.StatusBar1.TabIndex = 8
        '
        'StatusBarPanel1
        '
        Me.StatusBarPanel1.MinWidth = 50
        Me.StatusBarPanel1.Name = "StatusBarPanel1"
        Me.StatusBarPanel1.Width = 80
        '
        'StatusBarPanel2
        '
        Me.StatusBarPanel2.MinWidth = 50
        Me.StatusBarPanel2.Name = "StatusBarPanel2"
        '
        'StatusBarPanel3
        '
        Me.StatusBarPanel3.MinWidth = 20
        Me.StatusBarPanel3.Name = "StatusBarPanel3"
        Me.StatusBarPanel3.Width = 90
        '
        'StatusBarPanel4
        '
        Me.StatusBarPanel4.Name = "StatusBarPanel4"
        Me.StatusBarPanel4.Width = 30
        '
        'StatusBarPanel5
        '
        Me.StatusBarPanel5.Name = "StatusBarPanel5"
        Me.StatusBarPanel5.Width = 250
        '
        'Form2
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(642, 395)
        Me.Controls.Add(Me.StatusBar1)
        Me.Controls.Add(Me.Splitter1)
        Me.Controls.Add(Me.tabForm2)
        Me.Controls.Add(Me.C1Chart1)
        Me.Menu = Me.ChartMenu
        Me.Name = "Form2"
        Me.Text = "PowDLL - Pattern Preview"
        CType(Me.C1Chart1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabForm2.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatusBarPanel2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatusBarPanel3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatusBarPanel4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatusBarPanel5, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class

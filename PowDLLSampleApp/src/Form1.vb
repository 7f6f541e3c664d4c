' Holds the state of the Form1 window. It has shared channel values and two text defaults that
' every Form1 instance reads from one place, a private launch counter, and a shared reference to a
' Form1. It also holds the controls, menu items, dialogs and timer, all declared WithEvents so
' handler methods can attach to them with Handles clauses. Shared fields exist once per
' application domain, so a value written through one window is what every other window sees, while
' control fields belong to each window. The Imports let the threading, C1Chart and PowDLL
' namespaces be used by short names throughout the class.
Imports System.Threading

Imports C1.Win.C1Chart
Imports PowDLL


Partial Public Class Form1
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Public Shared, so any code in or outside the assembly can read or overwrite it without a
    ''' Form1 instance. Decimal keeps base-10 values exact, and the field starts at 0 until
    ''' something assigns it.
    ''' </summary>
    Public Shared ChannelA As Decimal = 0
    Public Shared ChannelB As Decimal = 0
    ''' <summary>
    ''' Starts as "x_axis" and is not ReadOnly, so any caller can replace it. The new text is then
    ''' seen by every Form1 because the field is Shared; yHDF below follows the same rule with
    ''' "nxdata".
    ''' </summary>
    Public Shared xHDF As String = "x_axis"
    Public Shared yHDF As String = "nxdata"
    ''' <summary>
    ''' Private Shared, so it lives for the whole process and is not reset when a new Form1 is
    ''' created. VB checks integer overflow by default, so adding past 2,147,483,647 would throw
    ''' OverflowException.
    ''' </summary>
    Private Shared launchCount As Integer = 0


    ''' <summary>
    ''' Each WithEvents field is wrapped by VB in a property. Assigning a new control removes the
    ''' Handles-bound handlers from the old object and attaches them to the new one, and assigning
    ''' Nothing detaches them. Friend makes these fields visible to the whole assembly.
    ''' </summary>
    Friend WithEvents MenuItem15 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem16 As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' A System.Windows.Forms.Timer raises Tick on the UI thread, so its handlers can touch
    ''' controls directly. They also block the window while they run, unlike a System.Threading
    ''' timer.
    ''' </summary>
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents MenuItem17 As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' A TabPage field only shows once it has been added to a TabControl's TabPages collection.
    ''' Declaring TabPage3 or TabPage4 here does not place it in TabOptions.
    ''' </summary>
    Friend WithEvents TabOptions As System.Windows.Forms.TabControl
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents lblremember As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents btnApply As System.Windows.Forms.Button
    Friend WithEvents btnHide As System.Windows.Forms.Button
    Friend WithEvents txtRatio As System.Windows.Forms.TextBox
    Friend WithEvents txtalpha2 As System.Windows.Forms.TextBox
    Friend WithEvents txtalpha1 As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents lblLinestoIgnore As System.Windows.Forms.Label
    ''' <summary>
    ''' NumericUpDown.Value is a Decimal that must stay within Minimum and Maximum. Setting it
    ''' outside that range in code throws ArgumentOutOfRangeException, while typed input is clamped.
    ''' </summary>
    Friend WithEvents numericLinestoIgnore As System.Windows.Forms.NumericUpDown
    Friend WithEvents MenuItem18 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem19 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuTopMost As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem20 As System.Windows.Forms.MenuItem
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    ''' <summary>
    ''' The progress bar's Value must lie between its Minimum and Maximum. With the default range of
    ''' 0 to 100, a value of 101 throws ArgumentOutOfRangeException.
    ''' </summary>
    Friend WithEvents ToolStripProgressBar1 As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents TabPreSuf As System.Windows.Forms.TabPage
    ''' <summary>
    ''' Checked is a Boolean that defaults to False, and the CheckedChanged event fires only when
    ''' the value actually changes.
    ''' </summary>
    Friend WithEvents PreSufCheck As System.Windows.Forms.CheckBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents btnPreSufReset As System.Windows.Forms.Button
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtSuffix As System.Windows.Forms.TextBox
    Friend WithEvents txtPrefix As System.Windows.Forms.TextBox
    Friend WithEvents MenuItem21 As System.Windows.Forms.MenuItem
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    ''' <summary>
    ''' SelectedIndex is -1 and SelectedItem is Nothing while no entry is chosen, so code reading a
    ''' combo box should handle that case.
    ''' </summary>
    Friend WithEvents comboType As System.Windows.Forms.ComboBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents spinDx As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents spinXMax As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents spinXMin As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents btnOutput As System.Windows.Forms.Button
    Friend WithEvents btnInput As System.Windows.Forms.Button
    Friend WithEvents CheckBox4 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox3 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents MenuItem23 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem22 As System.Windows.Forms.MenuItem
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents comboAnodeTo As System.Windows.Forms.ComboBox
    Friend WithEvents comboAnodeFrom As System.Windows.Forms.ComboBox
    Friend WithEvents CheckBox5 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxLPCorrection As System.Windows.Forms.CheckBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents ComboWL As System.Windows.Forms.ComboBox
    Friend WithEvents CheckBoxDefaultWL As System.Windows.Forms.CheckBox
    Friend WithEvents btnPreSufApply As System.Windows.Forms.Button
    Friend WithEvents lblShowDefaultWL As System.Windows.Forms.Label
    Friend WithEvents lblflipXY As System.Windows.Forms.Label
    Friend WithEvents checkboxFlipXY As System.Windows.Forms.CheckBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents chkSyncFolders As System.Windows.Forms.CheckBox
    Friend WithEvents TabPage6 As System.Windows.Forms.TabPage
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents txtCpsCounts As System.Windows.Forms.TextBox
    Friend WithEvents grpIntensity As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' RadioButtons that share a parent container uncheck each other automatically. rbcounts2cps
    ''' and rbcps2counts stay mutually exclusive only while they sit in the same container.
    ''' </summary>
    Friend WithEvents rbcounts2cps As System.Windows.Forms.RadioButton
    Friend WithEvents rbcps2counts As System.Windows.Forms.RadioButton
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents MenuItem24 As System.Windows.Forms.MenuItem
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents numericColumnstoIgnore As System.Windows.Forms.NumericUpDown
    Friend WithEvents MenuItem25 As System.Windows.Forms.MenuItem
    Friend WithEvents TabPage7 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage8 As System.Windows.Forms.TabPage
    Friend WithEvents Label28 As System.Windows.Forms.Label
    ''' <summary>
    ''' Clicking a LinkLabel only raises LinkClicked and opens nothing on its own, so any navigation
    ''' has to be done by a handler.
    ''' </summary>
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents chkEnableRadioButtons As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButtonRaw As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonXY As System.Windows.Forms.RadioButton
    Friend WithEvents MenuSuppress As System.Windows.Forms.MenuItem


#Region " Windows Form Designer generated code "

    'Requise par le Concepteur Windows Form 
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' OpenFileDialog.FileName and FileNames hold a useful value only when ShowDialog returns
    ''' DialogResult.OK. FileNames returns more than one path only when Multiselect is True.
    ''' </summary>
    Friend WithEvents OPD As System.Windows.Forms.OpenFileDialog
    ''' <summary>
    ''' SaveFileDialog only returns a chosen path and does not create or write the file. By default
    ''' it also asks the user before allowing an existing file to be overwritten.
    ''' </summary>
    Friend WithEvents SVD As System.Windows.Forms.SaveFileDialog
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lblStart As System.Windows.Forms.Label
    Friend WithEvents lblStop As System.Windows.Forms.Label
    Friend WithEvents lblStep As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents lblAlpha2 As System.Windows.Forms.Label
    Friend WithEvents lblAlpha1 As System.Windows.Forms.Label
    Friend WithEvents btnSource As System.Windows.Forms.Button
    Friend WithEvents btnDestination As System.Windows.Forms.Button
    Friend WithEvents lblSource As System.Windows.Forms.Label
    Friend WithEvents lblDestination As System.Windows.Forms.Label
    Friend WithEvents txtSource As System.Windows.Forms.TextBox
    Friend WithEvents txtDestination As System.Windows.Forms.TextBox
    Friend WithEvents btnConvert As System.Windows.Forms.Button
    Friend WithEvents btnLoadValuesSource As System.Windows.Forms.Button
    Friend WithEvents btnLoadValuesDestination As System.Windows.Forms.Button
    ''' <summary>
    ''' Items in a ListBox are Objects shown through ToString. SelectedIndex is -1 when nothing is
    ''' selected.
    ''' </summary>
    Friend WithEvents lstValues As System.Windows.Forms.ListBox
    Friend WithEvents lblRatio As System.Windows.Forms.Label
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents Tab As System.Windows.Forms.TabControl
    Friend WithEvents btnMultipleBrowse As System.Windows.Forms.Button
    Friend WithEvents lstMultiSelect As System.Windows.Forms.ListBox
    Friend WithEvents cmbTypes As System.Windows.Forms.ComboBox
    Friend WithEvents btnMultiConvert As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    ''' <summary>
    ''' MainMenu and MenuItem are the older WinForms menu classes, and each menu item's action comes
    ''' from its Click event.
    ''' </summary>
    Friend WithEvents MainMenu As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem9 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem10 As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' A single ToolTip component serves many controls, with the text for each control set through
    ''' SetToolTip.
    ''' </summary>
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents MenuItem11 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem12 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem13 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem14 As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' Nothing until assigned. While it holds a Form1 that form stays reachable, and it is not
    ''' collected even after being closed until the field is cleared.
    ''' </summary>
    Private Shared m_GlobalForm As Form1

#End Region

End Class

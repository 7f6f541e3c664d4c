Imports System.IO
Imports System.Reflection
Imports PowDLL
Imports PowDLLSampleApp

''' <summary>
''' The program's jobs through its main window, as a user drives them. Each test starts with no
''' per-user settings (the run has a HOME of its own), only the Pow.xml shipped beside the program.
''' </summary>
<Collection("Program")>
Public Class ProgramTests
    Implements IDisposable

    ''' <summary>
    ''' The shipped settings file beside the program, and the per-user file that closing the main
    ''' window writes.
    ''' </summary>
    Private ReadOnly programSettings As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Pow.xml")
    Private ReadOnly userSettings As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "PowDLL", "Pow.xml")
    Private main As Form1

    Public Sub New()
        ' Removing the per-user file and resetting the statics that the forms and the library
        ' share gives each test the same starting values, whatever the last test saved. The window
        ' is opened only after these resets.
        If File.Exists(userSettings) Then File.Delete(userSettings)
        Form1.xHDF = "x_axis" : Form1.yHDF = "nxdata"
        Form1.ChannelA = 0 : Form1.ChannelB = 0
        PowderFileTypes.DefaultAlpha1 = 0 : PowderFileTypes.DefaultAlpha2 = 0 : PowderFileTypes.DefaultRatio = 0
        main = Start()
    End Sub

    ''' <summary>
    ''' A test may already have closed the window or replaced it with a new one. Pumping the events
    ''' lets the close finish before the next test starts.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not main.IsDisposed Then main.Close()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Shows a new main window and pumps the message queue once, so its start-up handlers run
    ''' before the test looks at it.
    ''' </summary>
    Private Shared Function Start() As Form1
        Dim f As New Form1
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    ''' <summary>A control, menu item or other part of a form, by its field name.</summary>
    Private Shared Function Part(Of T)(ByVal f As Form, ByVal name As String) As T
        ' Visual Basic turns WithEvents fields into properties, which is why GetProperty finds the
        ' form's controls. Non-public members are included because designer fields are Friend.
        Return CType(f.GetType().GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(f), T)
    End Function

    Private Shared Sub Click(ByVal f As Form, ByVal name As String)
        Dim item As Object = Part(Of Object)(f, name)
        ' Only menu items and buttons can be clicked this way; any other part fails at the cast.
        ' Pumping afterwards lets work that the click posted run too.
        If TypeOf item Is MenuItem Then CType(item, MenuItem).PerformClick() Else CType(item, Button).PerformClick()
        Application.DoEvents()
    End Sub

    Private Shared Sub ClickClosingDialogs(ByVal f As Form, ByVal name As String, ByVal look As Action(Of Form))
        ClosingDialogs(f, Sub() Click(f, name), look)
    End Sub

    ''' <summary>
    ''' Runs act while closing, every 100 ms, each window other than the main window and f that is
    ''' open (a modal dialog or message box would block the test); look sees each before it closes.
    ''' </summary>
    Private Shared Sub ClosingDialogs(ByVal f As Form, ByVal act As Action, ByVal look As Action(Of Form))
        ' A Windows Forms timer ticks on the UI thread only while messages are pumped. A modal
        ' dialog's own loop does that pumping, so the timer can close the dialog that act is
        ' blocked on.
        Dim closer As New Timer With {.Interval = 100}
        AddHandler closer.Tick, Sub()
                                    ' The open forms are copied first, because closing one changes
                                    ' the collection during the loop.
                                    For Each d As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                        ' Every Form1 is left open, not only the test's own
                                        ' window.
                                        If d IsNot f AndAlso Not TypeOf d Is Form1 Then look(d) : d.Close()
                                    Next
                                End Sub
        closer.Start()
        Try
            act()
        Finally
            ' Stopping the timer in Finally keeps it from closing windows in later tests when act
            ' throws.
            closer.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub TheMainWindowOpensWithItsDefaultsAndAgainAfterAClose()
        ' The second pass checks a window started after the first one closed, from a folder
        ' without the library.
        For pass As Integer = 1 To 2
            Assert.True(main.Visible)
            Assert.Equal({"File", "Options", "View", "Help"}, main.Menu.MenuItems.Cast(Of MenuItem)().Select(Function(m) m.Text).ToArray())
            Assert.Equal({"Convert Single File", "Convert Multiple Files"}, Part(Of TabControl)(main, "Tab").TabPages.Cast(Of TabPage)().Select(Function(p) p.Text).ToArray())
            Assert.Equal(0, Part(Of ComboBox)(main, "ComboWL").SelectedIndex)
            Assert.Equal("1.54056", Part(Of TextBox)(main, "txtalpha1").Text)
            main.Close()
            ' Closing the window is what writes the per-user settings file.
            Assert.True(File.Exists(userSettings))
            ' The next window starts from another working folder, one without PowDLL.dll.
            Dim folder As String = Environment.CurrentDirectory
            ' Only the start-up needs the other folder, and the old folder is put back even if
            ' Start throws.
            Environment.CurrentDirectory = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile)
            Try
                main = Start()
            Finally
                Environment.CurrentDirectory = folder
            End Try
        Next
    End Sub

    <Fact>
    Public Sub SettingsSurviveACloseAndANewWindow()
        ' A first session without Apply: the shipped Pow.xml beside the program keeps the
        ' wavelengths saved later readable at every start.
        Assert.True(File.Exists(programSettings))
        ' Restarting without Apply gives a session that still finds the shipped Pow.xml.
        main.Close()
        main = Start()

        main.Location = New Point(150, 120)
        Click(main, "MenuItem9")
        ' Wavelength choice 1 with the default box ticked sets the library's defaults when Apply
        ' is clicked.
        Part(Of ComboBox)(main, "ComboWL").SelectedIndex = 1
        Part(Of CheckBox)(main, "CheckBoxDefaultWL").Checked = True
        Click(main, "btnApply")
        ' The defaults are Singles, so the expected numbers are Single literals.
        Assert.Equal({1.78897F, 1.79285F, 0.5F}, {PowderFileTypes.DefaultAlpha1, PowderFileTypes.DefaultAlpha2, PowderFileTypes.DefaultRatio})
        Assert.StartsWith("Current Ka: 1.788 Å (", Part(Of Label)(main, "lblShowDefaultWL").Text)
        Click(main, "MenuItem18")
        ' These statics and the prefix change after Apply, so they can come back only if closing
        ' the window saves them.
        Form1.xHDF = "two_theta"
        Form1.ChannelA = 0.02D
        Part(Of TextBox)(main, "txtPrefix").Text = "a_"
        main.Close()

        ' Each saved value is cleared before the restart, so the asserts below pass only if the
        ' value was read back from the settings file.
        Form1.xHDF = "x_axis"
        Form1.ChannelA = 0
        PowderFileTypes.DefaultAlpha1 = 0
        main = Start()
        Assert.Equal(1, Part(Of ComboBox)(main, "ComboWL").SelectedIndex)
        Assert.Equal("1.78897", Part(Of TextBox)(main, "txtalpha1").Text)
        Assert.Equal(1.78897F, PowderFileTypes.DefaultAlpha1)
        Assert.StartsWith("Current Ka: 1.788 Å (", Part(Of Label)(main, "lblShowDefaultWL").Text)
        ' The options tab picked earlier and the window's position are restored as well.
        Assert.Equal(1, Part(Of TabControl)(main, "TabOptions").SelectedIndex)
        Assert.Equal(New Point(150, 120), main.Location)
        Assert.Equal("two_theta", Form1.xHDF)
        Assert.Equal(0.02D, Form1.ChannelA)
        Assert.Equal("a_", Part(Of TextBox)(main, "txtPrefix").Text)

        ' A wavelength shorter than five characters is applied, kept, and shown at the next start
        ' and by Reset.
        Part(Of TabControl)(main, "TabOptions").SelectedIndex = 0
        ' Choice 6 takes its values from the three text boxes, and 1.5 is only three characters
        ' long.
        Part(Of ComboBox)(main, "ComboWL").SelectedIndex = 6
        For Each box As String In {"txtalpha1", "txtalpha2", "txtRatio"} : Part(Of TextBox)(main, box).Text = "1.5" : Next
        Part(Of CheckBox)(main, "CheckBoxDefaultWL").Checked = True
        Dim shown As New List(Of Form)
        ' Any message box that Apply raised would be recorded in shown and closed, so an empty
        ' list means Apply raised none.
        ClickClosingDialogs(main, "btnApply", AddressOf shown.Add)
        Assert.Empty(shown)
        main.Close()
        main = Start()
        Assert.StartsWith("Current Ka: 1.5 Å (", Part(Of Label)(main, "lblShowDefaultWL").Text)
        Part(Of TabControl)(main, "TabOptions").SelectedIndex = 0
        Click(main, "btnHide")
        Assert.Equal(1.5F, PowderFileTypes.DefaultAlpha1)
        Assert.StartsWith("Current Ka: 1.5 Å (", Part(Of Label)(main, "lblShowDefaultWL").Text)
    End Sub

    <Fact>
    Public Sub HdfModuleOkSetsTheFieldNames()
        Click(main, "MenuItem11")
        ' The module opens as Form5's shared GlobalForm instance. Its OK button copies both boxes
        ' into Form1's statics and unticks the menu item.
        Dim hdf As Form5 = Form5.GlobalForm
        Assert.True(hdf.Visible)
        Part(Of TextBox)(hdf, "txtNexX").Text = "two_theta"
        Part(Of TextBox)(hdf, "txtNexY").Text = "counts"
        Click(hdf, "btnNexOK")
        Assert.Equal({"two_theta", "counts"}, {Form1.xHDF, Form1.yHDF})
        Assert.False(Part(Of MenuItem)(main, "MenuItem11").Checked)
    End Sub

    <Fact>
    Public Sub EdxrdModuleOkSetsTheChannelFactors()
        Click(main, "MenuItem16")
        Dim edx As Form4 = Form4.GlobalForm
        Assert.True(edx.Visible)
        Part(Of TextBox)(edx, "txtEdxA").Text = "0.02"
        Part(Of TextBox)(edx, "txtEdxB").Text = "0.1"
        ' OK parses both factors into Form1's statics and unticks the module's menu item.
        Click(edx, "btnEdxOK")
        Assert.Equal({0.02D, 0.1D}, {Form1.ChannelA, Form1.ChannelB})
        Assert.False(Part(Of MenuItem)(main, "MenuItem16").Checked)

        ' A factor that is no number shows the message and keeps the module open.
        Click(main, "MenuItem16")
        ' The module is fetched again, since the earlier OK may have closed it.
        edx = Form4.GlobalForm
        Part(Of TextBox)(edx, "txtEdxA").Text = ""
        Dim shown As New List(Of Form)
        ' edx is passed as f, so the closer leaves the module itself open and closes only the
        ' message.
        ClickClosingDialogs(edx, "btnEdxOK", AddressOf shown.Add)
        Assert.NotEmpty(shown)
        Assert.True(edx.Visible)
        Assert.Equal(0.02D, Form1.ChannelA)
        edx.Close()
    End Sub

    <Fact>
    Public Sub PrefixAndSuffixShowInTheStatusStrip()
        Part(Of TextBox)(main, "txtPrefix").Text = "a_"
        Part(Of TextBox)(main, "txtSuffix").Text = "_b"
        ' Each box updates the label as soon as it changes, with two spaces on each side of the
        ' bar.
        Assert.Equal("P: a_  |  S: _b", Part(Of ToolStripStatusLabel)(main, "ToolStripStatusLabel1").Text)
    End Sub

    <Fact>
    Public Sub SaveAsOpensItsDialogWithNoSourceOrOneWithoutADot()
        ' An empty source and a path named scan in the program folder, which has no extension,
        ' both bring up a dialog, and the closer shuts it.
        For Each source As String In {"", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "scan")}
            Part(Of TextBox)(main, "txtSource").Text = source
            Dim shown As New List(Of Form)
            ClickClosingDialogs(main, "btnDestination", AddressOf shown.Add)
            Assert.NotEmpty(shown)
        Next
    End Sub

    <Fact>
    Public Sub PatternPreviewOpensAndClosingItUnticksTheMenu()
        ' The menu item opens the preview as Form2's shared instance and ticks itself.
        Click(main, "MenuItem12")
        Dim preview As Form2 = Form2.GlobalForm
        Assert.True(preview.Visible)
        Assert.True(Part(Of MenuItem)(main, "MenuItem12").Checked)
        Assert.Equal({"File", "View", "Anode"}, preview.Menu.MenuItems.Cast(Of MenuItem)().Select(Function(m) m.Text).ToArray())

        ' A file that fails to load draws nothing: source (the library's message), destination and list.
        Dim missing As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "missing.xy")
        Part(Of TextBox)(main, "txtSource").Text = missing
        Part(Of TextBox)(main, "txtDestination").Text = missing
        Dim shown As New List(Of Form)
        ' The preview is passed as f, so the closer leaves it open while it records the source's
        ' message.
        ClosingDialogs(preview, Sub() Click(main, "btnLoadValuesSource"), AddressOf shown.Add)
        Click(main, "btnLoadValuesDestination")
        Dim list As ListBox = Part(Of ListBox)(main, "lstMultiSelect")
        ' Selecting the added entry is what makes the list load it.
        list.Items.Add(missing)
        ClosingDialogs(preview, Sub() list.SetSelected(0, True), AddressOf shown.Add)
        ' Only one window appeared across all three loads: the source's message.
        Assert.Single(shown)
        Assert.True(preview.Visible)
        preview.Close()
        ' Pumping lets the preview's close reach the main window's menu before the check.
        Application.DoEvents()
        Assert.False(Part(Of MenuItem)(main, "MenuItem12").Checked)
    End Sub
    <Fact>
    Public Sub OptionsReachTheLibrarysSettings()
        ' These three menu clicks turn on the library switches checked below. The same clicks at
        ' the end of the test undo them, since the statics outlast the test.
        Click(main, "MenuItem15")
        Click(main, "MenuItem17")
        Click(main, "MenuItem25")
        Assert.True(PowderFileTypes.ProtectOverwrite And PowderFileTypes.Correct0to1counts And PowderFileTypes.alwaysXY)
        ' With XY on, the convert button's text says so.
        Assert.Equal("Convert (now files are treated as XY)", Part(Of Button)(main, "btnConvert").Text)
        ' The spin box and the checkbox reach the library as soon as they change, with no Apply.
        Part(Of NumericUpDown)(main, "numericLinestoIgnore").Value = 2
        Part(Of CheckBox)(main, "checkboxFlipXY").Checked = True
        Assert.Equal(2, PowderFileTypes.LinesToIgnoreXY)
        Assert.True(PowderFileTypes.FlipXY)

        Part(Of CheckBox)(main, "CheckBox3").Checked = True
        Part(Of NumericUpDown)(main, "spinDx").Value = 0.05D
        Part(Of CheckBox)(main, "CheckBox4").Checked = True
        Part(Of ComboBox)(main, "comboType").SelectedIndex = 1
        ' The Boolean is turned into 1.0 or 0.0 so that all three values can be compared in one
        ' array of Doubles.
        Assert.Equal({0.05, 1.0, 1.0}, {PowderFileTypes.DeltaX, CDbl(PowderFileTypes.itype), If(PowderFileTypes.Transform, 1.0, 0.0)})
        ' Unticking one box keeps the transform while another is still ticked.
        Part(Of CheckBox)(main, "CheckBox4").Checked = False
        Assert.True(PowderFileTypes.Transform)
        Part(Of CheckBox)(main, "CheckBox5").Checked = True
        ' Anode choice 2 is passed on as iAnodeTypeTo 2, and once the anode change is on,
        ' Transform is off.
        Part(Of ComboBox)(main, "comboAnodeTo").SelectedIndex = 2
        Assert.True(PowderFileTypes.DoChangeAnode)
        Assert.False(PowderFileTypes.Transform)
        Assert.Equal(2, PowderFileTypes.iAnodeTypeTo)

        ' Counts to cps stays chosen when the time per step is changed afterwards.
        Dim time As TextBox = Part(Of TextBox)(main, "txtCpsCounts")
        time.Text = "2"
        ' The radio button is set after a time of 2, then the time is changed to 4 to check that a
        ' later edit still reaches TimePerStep.
        Part(Of RadioButton)(main, "rbcounts2cps").Checked = True
        time.Text = "4"
        Assert.Equal(4.0F, PowderFileTypes.TimePerStep)
        Assert.True(PowderFileTypes.COUNTS2CPS)
        Assert.False(PowderFileTypes.CPS2COUNTS)
        ' A lone separator, which the key filter lets through, shows a message and keeps the time.
        Dim shown As New List(Of Form)
        ' The text is set inside ClosingDialogs because the message box it raises is modal and
        ' would block the test.
        ClosingDialogs(main, Sub() time.Text = ".", AddressOf shown.Add)
        Assert.NotEmpty(shown)
        Assert.Equal(4.0F, PowderFileTypes.TimePerStep)
        ' An empty time falls back to 1 and turns both conversions off.
        time.Text = ""
        Assert.Equal(1.0F, PowderFileTypes.TimePerStep)
        Assert.False(PowderFileTypes.COUNTS2CPS Or PowderFileTypes.CPS2COUNTS)
        For Each item As String In {"MenuItem15", "MenuItem17", "MenuItem25"} : Click(main, item) : Next
        For Each box As String In {"CheckBox3", "CheckBox4", "CheckBox5", "checkboxFlipXY"} : Part(Of CheckBox)(main, box).Checked = False : Next
    End Sub

    <Fact>
    Public Sub AboutAndCheckForUpdatesShowTheRunningVersions()
        ' The expected texts come from the running assemblies, so they follow whatever version is
        ' built.
        Dim version As String = GetType(Form1).Assembly.GetName().Version.ToString()
        Dim seen As New List(Of String)
        Dim labels As Action(Of Form) = Sub(d) seen.AddRange(d.Controls.OfType(Of Label)().Select(Function(l) l.Text))
        ' Both dialogs are modal, and the closer records each one's label texts before closing it.
        ClickClosingDialogs(main, "MenuItem8", labels)
        ClickClosingDialogs(main, "MenuItem13", labels)
        Assert.Contains("PowDLLSampleApp", seen)
        Assert.Contains("Version " & version, seen)
        Assert.Contains("PowDLLSampleApp: " & version, seen)
        Assert.Contains("PowDLL.dll: " & GetType(PowderFileTypes).Assembly.GetName().Version.ToString(), seen)
    End Sub
End Class

' Converts one powder diffraction file between formats, shows its values and optional chart, and
' saves and restores the window's settings. btnConvert_Click and btnLoadValuesSource_Click check
' the source and destination extensions, set shared PowDLL.PowderFileTypes flags, then call
' powderFiles to convert or load. A load that succeeds fills the labels and list and, if the chart
' form is open, passes the intensities to SetUpChart. Form1_Load seeds Pow.xml, forces the en-US
' culture and calls LoadCSettings. Form1_FormClosing writes the same keys back, so both methods
' must use matching key names and value formats.
Imports System.IO
Imports PowDLL
Imports System.Globalization
Imports C1.Win.C1Chart
Imports System.Reflection

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub btnConvert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConvert.Click
        Dim TargetFile As String = Nothing

        ' Transform is set to False only when all four of CheckBox1 to CheckBox4 are clear.
        ' Nothing here sets it back to True, and the same holds for DoChangeAnode with CheckBox5.
        If CheckBox1.Checked = False And CheckBox2.Checked = False And CheckBox3.Checked = False And CheckBox4.Checked = False Then
            PowDLL.PowderFileTypes.Transform = False
        End If
        If CheckBox5.Checked Then PowDLL.PowderFileTypes.DoChangeAnode = True

        ' When either path box is empty the click does nothing and shows no message.
        If Not txtSource.Text = "" And Not txtDestination.Text = "" Then
            ' Each rule compares library-extracted extensions. An inel source may only go to xy,
            ' and a gsa target needs an xye source because only that format carries the ESD
            ' values.
            If PowDLL.PowderFileTypes.ExtractFileExtention(txtSource.Text) = "inel" And PowDLL.PowderFileTypes.ExtractFileExtention(txtDestination.Text) <> "xy" And txtDestination.Text.Length > 0 Then
                MsgBox("Inel files can only be converted to XY format")
                Exit Sub
            ElseIf PowDLL.PowderFileTypes.ExtractFileExtention(txtDestination.Text) = "gsa" And Not PowDLL.PowderFileTypes.ExtractFileExtention(txtSource.Text) = "xye" And txtDestination.Text.Length > 0 Then
                MsgBox("GSAS ESD Files need ESD values that are available only to XYE format")
                Exit Sub

            Else
                ' The library handles cin and edx sources only in the multiple-file path, so the
                ' single-file conversion stops here.
                If PowDLL.PowderFileTypes.ExtractFileExtention(txtSource.Text) = "cin" Or PowDLL.PowderFileTypes.ExtractFileExtention(txtSource.Text) = "edx" Then
                    MessageBox.Show("This conversion cannot be done here. Please use 'Convert Multiple Files'", Me.Text)
                    Exit Sub
                End If

                If PowDLL.PowderFileTypes.ExtractFileExtention(txtSource.Text) = "nex" Then

                    ' NeXus sources need the HDF paths, which come from the X_HDF and Y_HDF
                    ' settings. They are pushed to the library before the conversion reads the
                    ' file.
                    PowDLL.PowderFileTypes.XHdfPath = xHDF
                    PowDLL.PowderFileTypes.YHdfPath = yHDF

                End If

                'ASK FOR K_ALPHA CONVERSIONS
                If MenuItem10.Checked = False Then
                    ' AskForALPHA mirrors the MenuItem10 check on every conversion, not only at
                    ' startup.
                    PowDLL.PowderFileTypes.AskForALPHA = False
                Else
                    PowDLL.PowderFileTypes.AskForALPHA = True
                End If

                Dim FilenameNoPath As String = System.IO.Path.GetFileNameWithoutExtension(txtDestination.Text)
                Dim TargetFolder As String = System.IO.Path.GetDirectoryName(txtDestination.Text)
                Dim Extension As String = GetFileExtension(txtDestination.Text)

                ' The prefix and suffix wrap the destination's base name. For example, a
                ' destination of C:\out\scan.xy with prefix a_, suffix _1 and Extension xy gives
                ' C:\out\a_scan_1.xy.
                TargetFile = TargetFolder & "\" & txtPrefix.Text & FilenameNoPath & txtSuffix.Text & "." & Extension

                ' Failures are reported by the library through ShowErrors.ShowErr. Only the success
                ' message depends on suppressMsg.
                If powderFiles.DoFileConversion(txtSource.Text, TargetFile, PowDLL.PowderFileTypes.ShowErrors.ShowErr) Then
                    If PowDLL.PowderFileTypes.suppressMsg = False Then MsgBox("Conversion was successful!")
                End If

            End If
        End If

    End Sub

    Private Sub btnLoadValuesSource_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoadValuesSource.Click
        Dim n As Integer
        ' sourceData is late-bound, so members such as Lstart, Alpha1 and y are looked up by name
        ' at run time on whatever object the library returns.
        Dim sourceData As Object = Nothing
        ' Uses the same cin/edx and nex checks as btnConvert_Click, so loading and converting
        ' accept the same sources.
        If PowDLL.PowderFileTypes.ExtractFileExtention(txtSource.Text) = "cin" Or PowDLL.PowderFileTypes.ExtractFileExtention(txtSource.Text) = "edx" Then
            MessageBox.Show("This conversion cannot be done here. Please use 'Convert Multiple Files'", Me.Text)
            Exit Sub
        End If

        If PowDLL.PowderFileTypes.ExtractFileExtention(txtSource.Text) = "nex" Then
            PowDLL.PowderFileTypes.XHdfPath = xHDF
            PowDLL.PowderFileTypes.YHdfPath = yHDF
        End If

        If powderFiles.LoadDataFromFile(txtSource.Text, sourceData, PowDLL.PowderFileTypes.ShowErrors.ShowErr) Then
            ' Inel data from a position-sensitive detector has no start, stop or step, so those
            ' labels show PSD. lblAlpha2 and lblRatio are not touched and keep their earlier text.
            If PowDLL.PowderFileTypes.ExtractFileExtention(txtSource.Text) = "inel" Then
                lblAlpha1.Text = Format(sourceData.Alpha1, "0.000000")
                lblStart.Text = "PSD"
                lblStop.Text = "PSD"
                lblStep.Text = "PSD"
                lstValues.Items.Clear()
                Dim s As Integer
                ' Every intensity from index 0 to the upper bound is listed, one string per point.
                For s = 0 To sourceData.y.GetUpperbound(0)
                    lstValues.Items.Add(sourceData.y(s).ToString())
                Next
            Else
                ' Angles are shown with three decimals and wavelengths and the ratio with six.
                lblStart.Text = Format(sourceData.Lstart, "0.000")
                lblStop.Text = Format(sourceData.Lstop, "0.000")
                lblStep.Text = Format(sourceData.Lstep, "0.000")
                lblAlpha1.Text = Format(sourceData.Alpha1, "0.000000")
                lblAlpha2.Text = Format(sourceData.Alpha2, "0.000000")
                lblRatio.Text = Format(sourceData.Ratio, "0.000000")
                lstValues.Items.Clear()
                For n = 0 To sourceData.y.GetUpperbound(0)
                    lstValues.Items.Add(sourceData.y(n).ToString())
                Next
            End If
            ' The chart is drawn only after a load that succeeded and while the chart form is open.
            If Form2.GlobalForm.Visible = True And txtSource.Text.Length > 0 Then SetUpChart(sourceData.y.GetUpperbound(0), sourceData.LStart, sourceData.LStep, sourceData.LStop, txtSource.Text, sourceData.y)
        End If


    End Sub

    ''' <summary>
    ''' lastIndex is the upper bound, so lastIndex + 1 points are plotted.
    ''' </summary>
    Private Sub SetUpChart(ByVal lastIndex As Double, ByVal Sta As Double, ByVal Ste As Double, ByVal Sto As Double, ByVal chart_header As String, ByVal intensities As System.Array)
        Dim P As Integer
        ' Both arrays get lastIndex + 1 elements because a VB array bound is the upper index.
        Dim X1(lastIndex) As Double
        Dim Y1(lastIndex) As Double

        ' X values are built by adding the step to the previous value. For example, Sta 10, Ste
        ' 0.02 and lastIndex 3 give 10, 10.02, 10.04 and 10.06.
        For P = 0 To lastIndex
            If P = 0 Then
                X1(P) = Sta
            Else
                ' Each X is the previous one plus the step, so any rounding error in Ste builds up
                ' along the pattern.
                X1(P) = X1(P - 1) + Ste
            End If
            ' intensities is a plain System.Array, so each element is read through late binding
            ' and converted to Double.
            Y1(P) = intensities(P)
        Next


        ' A new series is added on every call and earlier series stay, so loading several files
        ' overlays their patterns.
        Dim cds As ChartDataSeries = Form2.GlobalForm.C1Chart1.ChartGroups(0).ChartData.SeriesList.AddNewSeries
        ' A fixed black line is used only when exactly one file is selected in lstMultiSelect.
        ' Otherwise the chart's own series colours apply.
        If lstMultiSelect.SelectedItems.Count = 1 Then cds.LineStyle.Color = Drawing.Color.Black
        cds.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.None
        cds.X.CopyDataIn(X1)
        cds.Y.CopyDataIn(Y1)
        ' The source path is both the legend label and the chart header, so the header shows the
        ' file loaded last.
        cds.Label = chart_header
        Form2.GlobalForm.C1Chart1.Legend.Compass = C1.Win.C1Chart.CompassEnum.East
        Form2.GlobalForm.C1Chart1.Legend.Visible = True
        Form2.GlobalForm.C1Chart1.Header.Text = chart_header

    End Sub

    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        With _settings
            ' Settings are written to the same Pow.xml under LocalApplicationData that
            ' LoadCSettings reads.
            .AlternatePath = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\PowDLL\Pow.xml"
            ' The tab's Name is stored whole. On load only its last character is used as a
            ' one-based index.
            .SaveSetting("Pow", "Settings", "TAB", Me.Tab.SelectedTab.Name)
            .SaveSetting("Pow", "Settings", "Times", launchCount.ToString())

            ' The position is kept only when both coordinates are positive. Otherwise 100,100 is
            ' stored, which keeps a minimized window's negative location from being restored.
            If Me.Location.X > 0 And Me.Location.Y > 0 Then
                .SaveSetting("Pow", "Settings", "LocX", Me.Location.X)
                .SaveSetting("Pow", "Settings", "LocY", Me.Location.Y)
            Else
                .SaveSetting("Pow", "Settings", "LocX", 100)
                .SaveSetting("Pow", "Settings", "LocY", 100)
            End If
            If Startup.ShowChartProperties = True Then
                .SaveSetting("Pow", "Settings", "ChartProperties", True)
            Else
                .SaveSetting("Pow", "Settings", "ChartProperties", False)
            End If

            ' A folder that no longer exists is not saved. The variable falls back to C:\, and the
            ' earlier stored value stays in the file.
            If IO.Directory.Exists(OPDInitialDir) Then .SaveSetting("Pow", "Settings", "OpenDialogDir", OPDInitialDir) Else OPDInitialDir = "C:\"
            .SaveSetting("Pow", "Settings", "A_Factor", ChannelA.ToString())
            .SaveSetting("Pow", "Settings", "B_Factor", ChannelB.ToString())
            .SaveSetting("Pow", "Settings", "X_HDF", xHDF.ToString())
            .SaveSetting("Pow", "Settings", "Y_HDF", yHDF.ToString())

            ' With CheckBoxDefaultWL checked, the user's typed wavelengths become the stored
            ' defaults. Otherwise the library's current defaults are written, so typed values are
            ' dropped.
            If CheckBoxDefaultWL.Checked = True Then
                .SaveSetting("Pow", "Settings", "KAlpha1", txtalpha1.Text.Trim())
                .SaveSetting("Pow", "Settings", "KAlpha2", txtalpha2.Text.Trim())
                .SaveSetting("Pow", "Settings", "Ratio", txtRatio.Text.Trim())
            Else
                .SaveSetting("Pow", "Settings", "KAlpha1", PowDLL.PowderFileTypes.DefaultAlpha1.ToString())
                .SaveSetting("Pow", "Settings", "KAlpha2", PowDLL.PowderFileTypes.DefaultAlpha2.ToString())
                .SaveSetting("Pow", "Settings", "Ratio", PowDLL.PowderFileTypes.DefaultRatio.ToString())
            End If


            ' Prefix and suffix are saved only when PreSufCheck is checked. When it is clear, the
            ' previous stored values remain, and LoadCSettings still loads them.
            If PreSufCheck.Checked = True Then
                .SaveSetting("Pow", "Settings", "Prefix", txtPrefix.Text)
                .SaveSetting("Pow", "Settings", "Suffix", txtSuffix.Text)
            End If

            If MenuItem15.Checked = True Then
                .SaveSetting("Pow", "Settings", "Overwrite", True)
            Else
                .SaveSetting("Pow", "Settings", "Overwrite", False)
            End If

            If MenuItem10.Checked = True Then
                .SaveSetting("Pow", "Settings", "K-alpha", True)
            Else
                .SaveSetting("Pow", "Settings", "K-alpha", False)
            End If

            If MenuSuppress.Checked = True Then
                .SaveSetting("Pow", "Settings", "SuppressMsg", True)
            Else
                .SaveSetting("Pow", "Settings", "SuppressMsg", False)
            End If

            'WideWindow
            If Button1.Text = "<" Then
                .SaveSetting("Pow", "Settings", "WideWindow", True)
                Select Case TabOptions.SelectedTab.Text
                    Case "Wavelength"
                        .SaveSetting("Pow", "Settings", "TabOptionsTab", 0)
                    Case "XY(E)"
                        .SaveSetting("Pow", "Settings", "TabOptionsTab", 1)
                    Case "Prefix/Suffix"
                        .SaveSetting("Pow", "Settings", "TabOptionsTab", 2)
                    Case "Modify Pattern"
                        .SaveSetting("Pow", "Settings", "TabOptionsTab", 3)
                End Select
            Else
                .SaveSetting("Pow", "Settings", "WideWindow", False)
            End If

            ' The temp folder is deleted after all settings are written.
            DeleteTempFolder()

        End With
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Assigning Me stops the shared GlobalForm getter from creating a second Form1.
        GlobalForm = Me
        Dim myFileVersion As FileVersionInfo = FileVersionInfo.GetVersionInfo(GetType(PowDLL.PowderFileTypes).Assembly.Location)
        ' MainFormWidth records the width before any widening by Button1_Click in LoadCSettings.
        MainFormWidth = Me.Width
        ' The open dialog lists more formats than the save dialog, including read-only ones such
        ' as brml, ras, rasx, xye, nex and esg.
        OPD.Filter = "Multiple type RAW (*.raw)|*.raw|Bruker BRML (*.brml)|*.brml|Philips RD (*.rd)|*.rd|Philips SD (*.sd)|*.sd|Scintag ARD (*.ard)|*.ard|pCIF (*.cif)|*.cif|Sietronics CPI (*.cpi)|*.cpi|Riet7 DAT (*.dat)|*.dat|DBW (*.dbw)|*.dbw|GSAS STD (*.gsas)|*.gsas|GSAS ESD (*.gsa)|*.gsa|Jade MDI (*.mdi)|*.mdi|INEL Binary (*.inel)|*.inel|INEL ASCII (*.2cl)|*.2cl|Rigaku ASC (*.asc)|*.asc|Rigaku RAS (*.ras)|*.ras|Rigaku RASX (*.rasx)|*.rasx|Philips UDF(*.udf)|*.udf|UXD (*.uxd)|*.uxd|XDA (*.xda)|*.xda|XDD (*.xdd)|*.xdd|XRDML (*.xrdml)|*.xrdml|EDXRD (*.edx)|*.edx|XPowder (*.plv)|*.plv|CIN (*.cin)|*.cin|Mercury XYE (*.xye)|*.xye|XY (*.xy)|*.xy|NEXUS (*.nex)|*.nex|ProtoXRD (*.xml)|*.xml|GNR (*.esg)|*.esg"
        SVD.Filter = "Bruker/Siemens RAW (*.raw)|*.raw|Philips RD (*.rd)|*.rd|Scintag ARD (*.ard)|*.ard|Sietronics CPI (*.cpi)|*.cpi|Riet7 DAT (*.dat)|*.dat|DBW (*.dbw)|*.dbw|GSAS STD (*.gsas)|*.gsas|GSAS ESD (*.gsa)|*.gsa|Jade MDI (*.mdi)|*.mdi|Rigaku ASC (*.asc)|*.asc|Philips UDF (*.udf)|*.udf|UXD (*.uxd)|*.uxd|XDA (*.xda)|*.xda|XDD (*.xdd)|*.xdd|XRDML (*.xrdml)|*.xrdml|XY (*.xy)|*.xy|Excel (*.xls)|*.xls|EDXRD (*.edx)|*.edx|CIN (*.cin)|*.cin|XPowder PLV (*.plv)|*.plv"

        MakeAppDataDir("PowDLL")
        ' The Pow.xml beside the program is copied only when the user has no copy, so an existing
        ' user file is never replaced.
        If Not System.IO.File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\PowDLL\Pow.xml") Then
            If System.IO.File.Exists(My.Application.Info.DirectoryPath & "\Pow.xml") Then System.IO.File.Copy(My.Application.Info.DirectoryPath & "\Pow.xml", Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\PowDLL\Pow.xml")
        End If

        ' The culture is fixed before settings are read and before the first combo entry is
        ' selected.
        Localization()
        LoadCSettings()
        LoadDefaultWL()
        comboType.SelectedIndex = 0
    End Sub

    Private Sub Localization()
        Const language As String = "en-US"
        ' SetDefaultCulture runs only when the current culture name is not en-US.
        If Not System.Globalization.CultureInfo.CurrentCulture.Name.Equals(language) Then
            SetDefaultCulture(New CultureInfo(language))
        End If
    End Sub


    Sub SetDefaultCulture(ByVal culture As CultureInfo)
        ' This writes non-public static fields of CultureInfo through reflection, so the result
        ' depends on field names inside the runtime.
        Dim type As Type = GetType(CultureInfo)

        ' Each pair of field names is tried in its own Try. If one pair does not exist, the other
        ' is still attempted, and every failure is ignored without a message.
        Try
            type.InvokeMember("s_userDefaultCulture", _
                               BindingFlags.NonPublic Or _
                               BindingFlags.Static Or _
                               BindingFlags.SetField, _
                               Nothing, _
                               culture, _
                               New Object() {culture})

            type.InvokeMember("s_userDefaultUICulture", _
                               BindingFlags.NonPublic Or _
                               BindingFlags.Static Or _
                               BindingFlags.SetField, _
                               Nothing, _
                               culture, _
                               New Object() {culture})

        Catch
        End Try

        Try
            type.InvokeMember("m_userDefaultCulture", _
                               BindingFlags.NonPublic Or _
                               BindingFlags.Static Or _
                               BindingFlags.SetField, _
                               Nothing, _
                               culture, _
                               New Object() {culture})

            type.InvokeMember("m_userDefaultUICulture", _
                               BindingFlags.NonPublic Or _
                               BindingFlags.Static Or _
                               BindingFlags.SetField, _
                               Nothing, _
                               culture, _
                               New Object() {culture})

        Catch
        End Try

    End Sub

    Public Shared Property GlobalForm() As Form1
        Get
            ' A null or disposed instance is replaced by a new Form1, so callers never get a
            ' disposed form but may get one that has not been shown.
            If m_GlobalForm Is Nothing OrElse m_GlobalForm.IsDisposed Then
                m_GlobalForm = New Form1()
            End If
            Return m_GlobalForm
        End Get
        Set(ByVal value As Form1)
            m_GlobalForm = value
        End Set
    End Property

    Private Sub LoadCSettings()
        ' Any exception ends loading silently, leaving the remaining settings at their earlier
        ' values.
        Try
            If IO.File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\PowDLL\Pow.xml") = True Then
                With _settings
                    .AlternatePath = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\PowDLL\Pow.xml"

                    ' The last character of the stored tab name is read as a one-based number. For
                    ' example, TabPage2 selects index 1.
                    Me.Tab.SelectTab(CInt(Microsoft.VisualBasic.Right(.GetSetting("Pow", "Settings", "TAB", "Y"), 1)) - 1)
                    ' Keys read with the default "Y" are expected to exist. If one is missing,
                    ' converting "Y" throws, and the Catch skips the rest of loading.
                    Me.Left = CInt(.GetSetting("Pow", "Settings", "LocX", "Y"))
                    Me.Top = CInt(.GetSetting("Pow", "Settings", "LocY", "Y"))

                    If .GetSetting("Pow", "Settings", "ChartProperties", "Y") = False Then
                        Startup.ShowChartProperties = False
                    Else
                        Startup.ShowChartProperties = True
                    End If

                    ' The current OPDInitialDir is the fallback, and a stored folder that no
                    ' longer exists is replaced by C:\.
                    OPDInitialDir = .GetSetting("Pow", "Settings", "OpenDialogDir", OPDInitialDir)
                    If IO.Directory.Exists(OPDInitialDir) = False Then OPDInitialDir = "C:\"
                    ChannelA = .GetSetting("Pow", "Settings", "A_Factor", "Y")
                    ChannelB = .GetSetting("Pow", "Settings", "B_Factor", "Y")
                    ' The current HDF values are used as fallbacks, so a missing key leaves them
                    ' unchanged.
                    xHDF = .GetSetting("Pow", "Settings", "X_HDF", xHDF.ToString())
                    yHDF = .GetSetting("Pow", "Settings", "Y_HDF", yHDF.ToString())

                    txtPrefix.Text = .GetSetting("Pow", "Settings", "Prefix", "")
                    txtSuffix.Text = .GetSetting("Pow", "Settings", "Suffix", "")

                    ' Button1_Click is called directly to widen the window before the saved
                    ' options tab is selected, because that tab is restored only in the wide
                    ' layout.
                    If .GetSetting("Pow", "Settings", "WideWindow", "Y") = True Then
                        Button1_Click(Nothing, Nothing)
                        Me.TabOptions.SelectedIndex = CInt(.GetSetting("Pow", "Settings", "TabOptionsTab", "Y"))
                    End If

                    ' Overwrite, K-alpha and SuppressMsg default to False, and each sets both its
                    ' menu check and the matching library flag.
                    Dim protectOverwrite As Boolean = .GetSetting("Pow", "Settings", "Overwrite", False)
                    MenuItem15.Checked = protectOverwrite

                    If MenuItem15.Checked = True Then
                        PowderFileTypes.ProtectOverwrite = True
                    Else
                        PowderFileTypes.ProtectOverwrite = False
                    End If


                    Dim KA As Boolean = .GetSetting("Pow", "Settings", "K-alpha", False)
                    MenuItem10.Checked = KA

                    If MenuItem10.Checked = True Then
                        PowderFileTypes.AskForALPHA = True
                    Else
                        PowderFileTypes.AskForALPHA = False
                    End If


                    Dim suppress As Boolean = .GetSetting("Pow", "Settings", "SuppressMsg", False)
                    MenuSuppress.Checked = suppress

                    If MenuSuppress.Checked = True Then
                        PowderFileTypes.suppressMsg = True
                    Else
                        PowderFileTypes.suppressMsg = False
                    End If
                    ' The count read here plus one is written back as Times on close, so each run
                    ' adds exactly one.
                    launchCount = .GetSetting("Pow", "Settings", "Times", "Y") + 1

                    ' A reminder message appears only on the 300th, 800th, 1500th and 2500th
                    ' launch.
                    If launchCount = 300 Or launchCount = 800 Or launchCount = 1500 Or launchCount = 2500 Then
                        Dim tm As New Timer
                        Dim msg As [String] = "It seems that you have used PowDLL for " & launchCount & " times." & vbCrLf & "Consider donating to our lab." & vbCrLf & "Go to: Help->About->Details->Donate"
                        Dim style As MsgBoxStyle = MsgBoxStyle.Information

                        ' The timer runs while the modal MsgBox is open. After 10000 ms its Tick
                        ' sends Enter, which closes the box if the user has not.
                        tm.Interval = 10000
                        AddHandler tm.Tick, AddressOf tmTick
                        tm.Start()
                        MsgBox(msg, style, "PowDLL")
                        tm.Stop()
                        tm.Dispose()
                    End If
                End With
            End If
        Catch

        End Try

    End Sub
    Shared Sub tmTick(ByVal sender As Object, ByVal e As EventArgs)
        ' Enter goes to whichever window has focus, which is normally the open message box.
        SendKeys.Send("{ENTER}")
    End Sub

End Class

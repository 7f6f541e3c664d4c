' Event handlers for the main conversion form. They restore the default X-ray wavelength from
' saved settings, let the user pick a source and a destination file, and batch-convert a list of
' files to the format chosen by index in cmbTypes. They also toggle menus and the options panel,
' and draw previews in the shared Form2.GlobalForm window. The handlers share state through
' OPDInitialDir, which remembers the last browsed folder, and through shared PowderFileTypes
' settings such as wavelengths, channels and HDF paths, which must be set before powderFiles loads
' or converts a file.
Imports System.Runtime.InteropServices
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports PowDLL
Imports System.Drawing.Imaging
Imports C1.Win.C1Chart
Imports System.Xml
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports System.Convert
Imports System
Imports System.Diagnostics
Imports System.Math

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills the wavelength text boxes from saved settings when Pow.xml exists. It then picks the
    ''' ComboWL entry whose range contains the alpha1 text. Any exception, including a failed
    ''' text-to-number conversion in the Select Case, is swallowed by the empty Catch, so the form
    ''' still opens.
    ''' </summary>
    Private Sub LoadDefaultWL()
        Try

            'DEFAULT WL SETTINGS ON TOP MENU

            'If exist pow.xml then load the last default values
            If (File.Exists(My.Application.Info.DirectoryPath & "\Pow.xml")) Then


                ' Each GetSetting call falls back to an empty string. The text boxes are
                ' overwritten only when alpha1 was actually saved, so a partial record keeps
                ' whatever the boxes held.
                With _settings

                    PowderFileTypes.DefaultAlpha1 = .GetSetting("Pow", "Settings", "KAlpha1", "")
                    PowderFileTypes.DefaultAlpha2 = .GetSetting("Pow", "Settings", "KAlpha2", "")
                    PowderFileTypes.DefaultRatio = .GetSetting("Pow", "Settings", "Ratio", "")

                    ' The check is on alpha1 alone, so alpha2 and ratio are copied even if they
                    ' are empty.
                    If PowderFileTypes.DefaultAlpha1.ToString <> "" Then
                        txtalpha1.Text = PowderFileTypes.DefaultAlpha1.ToString
                        txtalpha2.Text = PowderFileTypes.DefaultAlpha2.ToString
                        txtRatio.Text = PowderFileTypes.DefaultRatio.ToString
                    End If

                End With

            Else
                'use CuKa when there is no Pow.xml - NO RECORD OF LAST VALUES

                ComboWL.SelectedIndex = 0
            End If

            ' The text is compared with numeric ranges, so VB converts it to a number first. For
            ' example "1.5406" falls in 1.5 To 1.6 and selects index 0, and "0.7093" selects index
            ' 4. A value outside every range, such as "1.2", selects index 6. A non-numeric text
            ' throws, which skips the label updates below.
            Select Case txtalpha1.Text

                Case 2.2 To 2.3
                    ComboWL.SelectedIndex = 3
                Case 1.5 To 1.6
                    ComboWL.SelectedIndex = 0
                Case 1.9 To 2
                    ComboWL.SelectedIndex = 2
                Case 0.7 To 0.8
                    ComboWL.SelectedIndex = 4
                Case 0.5 To 0.6
                    ComboWL.SelectedIndex = 5
                Case 1.7 To 1.8
                    ComboWL.SelectedIndex = 1
                Case Else
                    ' Index 6 is the catch-all entry for any wavelength not covered by the ranges
                    ' above.
                    ComboWL.SelectedIndex = 6
            End Select

            'Defaults if no selection from the list is made (CIF files or dimple input)
            'Defaults for text on the label
            lblShowDefaultWL.Text = "Current Ka: " & Mid(PowderFileTypes.DefaultAlpha1.ToString, 1, 5) & " Å (" & PowderFileTypes.WriteAnodeType(Mid(PowderFileTypes.DefaultAlpha1.ToString, 1, 3)) & ")"

            ' The label texts are set only after the lines above succeed.
            lblremember.Text = "These values will be confirmed by pressing the 'Apply' button and only if such info is not supplied by the source file itself."
            ' These labels are set here, not in the designer, and only when nothing above has
            ' thrown.
            lblLinestoIgnore.Text = "Indicate the number of lines and/or columns to ignore (from the header or beyond XY columns) and close this menu."
            lblflipXY.Text = "Read YX data (2-columnns where X represents intensity and Y represents degrees)"

        Catch

        End Try


    End Sub

    'Only draws the waveform (makes changes in form 2)
    Private Sub btnLoadValuesDestination_Click(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles btnLoadValuesDestination.Click

        ' The destination extension is checked for "cin" but the source extension for "edx".
        ' Either match stops the single-file preview and sends the user to the batch tab.
        If PowderFileTypes.ExtractFileExtention(txtDestination.Text) = "cin" Or PowderFileTypes.ExtractFileExtention(txtSource.Text) = "edx" Then

            MessageBox.Show("This conversion cannot be done here. Please use 'Convert Multiple Files'", Me.Text)
            Exit Sub

        End If

        Dim destinationData As Object

        ' destinationData is late-bound (Object) and filled by reference, so its fields are resolved only
        ' at run time.
        If powderFiles.LoadDataFromFile(txtDestination.Text, destinationData, PowderFileTypes.ShowErrors.DontShowErr) = True Then

            ' The values are rounded only for display: three decimals for the angle range and six
            ' for the wavelengths and ratio. For example 10.02 shows as "10.020".
            lblStart.Text = Format(destinationData.Lstart, "0.000")
            lblStop.Text = Format(destinationData.Lstop, "0.000")
            lblStep.Text = Format(destinationData.Lstep, "0.000")
            lblAlpha1.Text = Format(destinationData.Alpha1, "0.000000")
            lblAlpha2.Text = Format(destinationData.Alpha2, "0.000000")
            lblRatio.Text = Format(destinationData.Ratio, "0.000000")

            ' The intensity list is rebuilt from scratch. An empty y array has upper bound -1, so
            ' the loop adds nothing.
            lstValues.Items.Clear()
            For iTwo As Integer = 0 To destinationData.y.GetUpperbound(0)
                lstValues.Items.Add((destinationData.y(iTwo)).ToString)
            Next

            'added to load the drawing in the window used as preview
            If Form2.GlobalForm.Visible = True And txtDestination.Text.Length > 0 Then

                ' The chart is drawn only when the preview window is already visible. SetUpChart
                ' receives the upper bound, not the point count.
                SetUpChart(destinationData.y.GetUpperbound(0), destinationData.LStart, destinationData.LStep, _
                   destinationData.LStop, txtDestination.Text, destinationData.y)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Opens the file dialog in the current source's folder. If the box is empty, it opens in the
    ''' remembered folder.
    ''' </summary>
    Private Sub btnSource_Click(ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles btnSource.Click

        If Len(txtSource.Text) > 0 Then
            Dim sourceInfo As New System.IO.FileInfo(txtSource.Text)
            OPD.InitialDirectory = sourceInfo.DirectoryName
        Else
            OPD.InitialDirectory = OPDInitialDir
        End If

        If OPD.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtSource.Text = OPD.FileName
            If chkSyncFolders.Checked Then
                ' The +1 keeps the dot, so "C:\d\a.raw" becomes "C:\d\a.", ready for a new
                ' extension. A name with no dot gives cutLength 0 and an empty destination.
                Dim cutLength As Integer = txtSource.Text.LastIndexOf(".") + 1
                txtDestination.Text = txtSource.Text.Substring(0, cutLength)
            End If
            'Modifying this keeps the source browser in the last folder
            If Len(OPD.FileName) > 0 Then
                ' Remembering the folder here makes the destination and batch browse dialogs start
                ' in the same place.
                OPDInitialDir = Path.GetDirectoryName(OPD.FileName)
            End If
        End If

    End Sub


    ''' <summary>
    ''' Suggests a destination name based on the source, lets the user confirm it in the save
    ''' dialog, and keeps chkSyncFolders in step with what was chosen.
    ''' </summary>
    Private Sub btnDestination_Click(ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles btnDestination.Click

        ' The source without its extension; a source with no dot, or an empty one, is taken whole.
        Dim indexDot As Integer = txtSource.Text.LastIndexOf(".")
        ' Unlike the dotted form used elsewhere, this drops the dot. For example "C:\d\a.raw"
        ' becomes "C:\d\a".
        txtDestination.Text = If(indexDot < 0, txtSource.Text, txtSource.Text.Substring(0, indexDot))

        ' The save dialog always starts in the last folder used by any browse button.
        SVD.InitialDirectory = OPDInitialDir

        If Len(txtSource.Text) > 0 Then
            SVD.FileName = txtDestination.Text
            ' Picking a destination by hand turns folder syncing off; cancelling the dialog turns it
            ' back on and restores the dotted name.
            chkSyncFolders.Checked = False
        End If

        ' On OK the chosen path replaces the suggestion, and its folder becomes the remembered
        ' folder.
        If SVD.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtDestination.Text = SVD.FileName
            If Len(SVD.FileName) > 0 Then
                OPDInitialDir = Path.GetDirectoryName(SVD.FileName)
            End If
        Else
            chkSyncFolders.Checked = True
            ' The same cut as in btnSource_Click, so "C:\d\a.raw" goes back to "C:\d\a." with the
            ' trailing dot.
            Dim cutLength As Integer = txtSource.Text.LastIndexOf(".") + 1
            txtDestination.Text = txtSource.Text.Substring(0, cutLength)
        End If

    End Sub

    ''' <summary>
    ''' Shares the OPD dialog with btnSource_Click. Multiselect is switched on only for this call
    ''' and off again afterwards, so the single-file browse still returns one file.
    ''' </summary>
    Private Sub btnMultipleBrowse_Click(ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles btnMultipleBrowse.Click
        Try

            With OPD
                .InitialDirectory = OPDInitialDir
                .Multiselect = True  'allows to select multiple files
                If .ShowDialog = Windows.Forms.DialogResult.OK Then
                    ' A new selection replaces the list rather than adding to it. BeginUpdate and
                    ' EndUpdate stop the list repainting once per added file.
                    lstMultiSelect.Items.Clear()
                    lstMultiSelect.BeginUpdate()
                    Dim strFilename As String
                    For Each strFilename In .FileNames
                        lstMultiSelect.Items.Add(strFilename)
                    Next
                    lstMultiSelect.EndUpdate()
                End If
                .Multiselect = False
            End With
            ' With several files selected, FileName holds the first one, so its folder becomes the
            ' remembered folder.
            If Len(OPD.FileName) > 0 Then
                OPDInitialDir = Path.GetDirectoryName(OPD.FileName)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Text)

        End Try

    End Sub

    ''' <summary>
    ''' Returns the text after the last dot, without the dot. InStrRev gives a 1-based position, or
    ''' 0 when there is no dot, and a nonzero Long counts as True. For example "a.b.xy" gives
    ''' position 4, so Mid from 5 returns "xy"; "abc" returns "".
    ''' </summary>
    Function GetFileExtension(ByVal strFileName As String) As String
        'added since existing routine eliminates "." in reading file extensions

        Dim nFileTypeStart As Long
        nFileTypeStart = InStrRev(strFileName, ".")
        If nFileTypeStart Then
            GetFileExtension = Mid$(strFileName, nFileTypeStart + 1)
        Else
            GetFileExtension = ""
        End If

    End Function

    ''' <summary>
    ''' Thin wrapper over Path.GetFileNameWithoutExtension. For example "C:\d\a.raw" gives "a".
    ''' </summary>
    Public Function FileNameWithoutExtension(ByVal FullPath As String) _
        As String
        Return Path.GetFileNameWithoutExtension(FullPath)
    End Function

    ''' <summary>
    ''' With TextFormatFlags.ModifyString, MeasureText writes the shortened text, for example with
    ''' an ellipsis when the caller passes such a flag, back into the string it was given. The copy
    ''' is made so that only MyStr, and not the caller's string, is altered.
    ''' </summary>
    Public Function CompactString(ByVal MyString As String, ByVal Width As Integer, ByVal Font As Font, ByVal FormatFlags As TextFormatFlags) As String
        Dim MyStr As String = String.Copy(MyString)
        TextRenderer.MeasureText(MyStr, Font, New Size(Width, 0), _
            FormatFlags Or TextFormatFlags.ModifyString)
        Return MyStr
    End Function

    ''' <summary>
    ''' Converts every file in lstMultiSelect to the format selected in cmbTypes. Per-file rules are
    ''' checked inside the loop, so a rule hit on a later file ends the batch after earlier files
    ''' are already written.
    ''' </summary>
    Private Sub btnMultiConvert_Click(ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles btnMultiConvert.Click

        ' Transform is cleared when none of the four boxes is ticked. This handler never sets it
        ' to True.
        If Not (CheckBox1.Checked Or CheckBox2.Checked Or CheckBox3.Checked Or CheckBox4.Checked) Then
            PowderFileTypes.Transform = False
        End If

        ' DoChangeAnode is only ever set to True here. Unticking CheckBox5 does not clear it in
        ' this handler.
        If CheckBox5.Checked = True Then
            PowderFileTypes.DoChangeAnode = True
        End If

        Dim SavingName, FullPath, FileNameOnlyNoExt, newpath, temppath As String

        Try

            ' Both a file list and an export format are required. Otherwise only the prompt at the
            ' end is shown.
            If lstMultiSelect.Items.Count > 0 And cmbTypes.SelectedIndex > -1 Then

                ' The maximum is the count minus one while every file performs one step. For
                ' example, 3 files give Maximum 2, and the bar fills after the second step.
                ToolStripProgressBar1.Maximum = lstMultiSelect.Items.Count - 1

                For i2 = 0 To lstMultiSelect.Items.Count - 1 ' step 1

                    Dim SourceFileName As String = lstMultiSelect.Items.Item(i2)
                    Dim FileExt As String = GetFileExtension(SourceFileName)

                    ' Index 15 is the "xy" output in the Select Case below. These rule checks use
                    ' the same index numbering as that Select Case.
                    If FileExt = "inel" And Not (cmbTypes.SelectedIndex = 15) Then
                        MsgBox("Inel files can only be converted to XY format", MsgBoxStyle.OkOnly)
                        Exit Sub
                    End If

                    ' Index 7 writes .gsa with ESDs, so only .xye sources, which carry ESD values,
                    ' are accepted.
                    If cmbTypes.SelectedIndex = 7 And FileExt <> "xye" Then
                        MsgBox("GSAS ESD Files need ESD values that are available only to XYE format", MsgBoxStyle.OkOnly)
                        Exit Sub
                    End If

                    ' Index 17 is .edx and 16 is .xls.
                    If FileExt = "cin" And cmbTypes.SelectedIndex <> 17 And cmbTypes.SelectedIndex <> 16 Then
                        MsgBox("CIN files can only be converted to EDX or EXCEL format", MsgBoxStyle.OkOnly)
                        Exit Sub
                    End If

                    ' Index 18 is .cin and 16 is .xls.
                    If FileExt = "edx" And cmbTypes.SelectedIndex <> 18 And cmbTypes.SelectedIndex <> 16 Then
                        MsgBox("EDX files can only be converted to CIN or EXCEL format", MsgBoxStyle.OkOnly)
                        Exit Sub
                    End If

                    If FileExt = "edx" Or FileExt = "cin" Then

                        ' The channel values are copied into shared settings before conversion,
                        ' because the conversion reads them from there rather than from this form.
                        PowderFileTypes.ChannelA = ChannelA
                        PowderFileTypes.ChannelB = ChannelB

                    End If

                    If FileExt = "nex" Then
                        'Added HDF does not read is X or Y

                        PowderFileTypes.XHdfPath = xHDF
                        ' The X and Y dataset paths for .nex files are likewise passed through
                        ' shared settings.
                        PowderFileTypes.YHdfPath = yHDF

                    End If

                    'Added so that specific format can be selected
                    If RadioButtonXY.Checked = True Then
                        ' Forces the file to be read as XY by copying it into tempFolder under an
                        ' .xy name. The original extension is kept in the name without its dot, so
                        ' "s1.dat" becomes "s1dat.xy". File.Copy does not overwrite, so a leftover
                        ' copy of that name ends the batch through the Catch.
                        If Not Directory.Exists(tempFolder) Then Directory.CreateDirectory(tempFolder)
                        temppath = Path.Combine(tempFolder, System.IO.Path.GetFileNameWithoutExtension(SourceFileName) & FileExt & ".xy")
                        File.Copy(SourceFileName, temppath)
                        SourceFileName = temppath
                    End If

                    ' Same as above, but the copy is renamed with a .raw extension, so "s1.dat"
                    ' becomes "s1dat.raw".
                    If RadioButtonRaw.Checked = True Then
                        If Not Directory.Exists(tempFolder) Then Directory.CreateDirectory(tempFolder)
                        temppath = Path.Combine(tempFolder, System.IO.Path.GetFileNameWithoutExtension(SourceFileName) & FileExt & ".raw")
                        File.Copy(SourceFileName, temppath)
                        SourceFileName = temppath
                    End If

                    'Added so that what's displayed in the MultiSelect list is what is actually used for conversion
                    FileNameOnlyNoExt = Path.GetFileNameWithoutExtension(lstMultiSelect.Items.Item(i2))
                    ' The output goes next to the original listed file, not into tempFolder.
                    newpath = Path.GetDirectoryName(lstMultiSelect.Items.Item(i2))

                    If Not RadioButtonRaw.Checked Then
                        ' For example "C:\d\s1.dat" with prefix "p_" and suffix "_c" gives
                        ' "C:\d\p_s1_c.". In raw mode it gives "C:\d\p_s1_c_dat.", so outputs from
                        ' sources with different extensions do not collide.
                        SavingName = newpath & "\" & txtPrefix.Text & FileNameOnlyNoExt & txtSuffix.Text & "."
                    Else
                        SavingName = newpath & "\" & txtPrefix.Text & FileNameOnlyNoExt & txtSuffix.Text & "_" & FileExt & "."

                    End If

                    ' The case numbers must match the order of the items in cmbTypes. An index
                    ' with no case leaves FullPath unchanged from the previous file, or Nothing on
                    ' the first.
                    Select Case cmbTypes.SelectedIndex
                        'ADD Conversions here
                        Case 0
                            FullPath = SavingName & "raw" 'RADS FILES
                        Case 1
                            FullPath = SavingName & "rd" 'RADS FILES
                        Case 2
                            FullPath = SavingName & "ard" 'RADB FILES
                        Case 3
                            FullPath = SavingName & "cpi" 'lines
                        Case 4
                            FullPath = SavingName & "dat" 'Siemens (old format)
                        Case 5
                            FullPath = SavingName & "dbw" 'Siemens (old format)
                        Case 6
                            FullPath = SavingName & "gsas" 'GSAS format (no ESDs)
                        Case 7
                            FullPath = SavingName & "gsa" 'GSAS format with ESDs (GSAS XYE)
                        Case 8
                            FullPath = SavingName & "mdi" 'Materials Data Inc. jade saves file format
                        Case 9
                            FullPath = SavingName & "asc" 'Panalitycal high score saved as a file format
                        Case 10
                            FullPath = SavingName & "udf" 'Panalitycal high score saved as a file format
                        Case 11
                            FullPath = SavingName & "uxd" 'Bruker Raw Formats
                        Case 12
                            FullPath = SavingName & "xda" 'GI XRD
                        Case 13
                            FullPath = SavingName & "xdd" 'GE XRD
                        Case 14
                            FullPath = SavingName & "xrdml" 'Panalitycal
                        Case 15
                            FullPath = SavingName & "xy" 'Simple xye as text format with no human readible makeup
                        Case 16
                            FullPath = SavingName & "xls" 'Excel files
                        Case 17
                            FullPath = SavingName & "edx" 'edx files
                        Case 18
                            FullPath = SavingName & "cin" 'cin files
                        Case 19
                            FullPath = SavingName & "plv" ' Philips 
                    End Select


                    'globally set it to know which file on the list saves "(1 of X)" ,ect.
                    PowderFileTypes.HowManyExcelFiles = i2

                    ' Each file is converted with error messages shown, so a bad file reports its
                    ' own error rather than stopping the loop here.
                    powderFiles.DoFileConversion(SourceFileName, FullPath, PowderFileTypes.ShowErrors.ShowErr)

                    ToolStripProgressBar1.Step = 1
                    ToolStripProgressBar1.PerformStep()

                    ' Only the temporary copy is deleted. temppath keeps the value from the last
                    ' copy, which is why the radio-button check guards the deletion.
                    If RadioButtonRaw.Checked = True Or RadioButtonXY.Checked = True Then
                        If File.Exists(temppath) Then
                            File.Delete(temppath)
                        End If
                    End If

                Next

                ' The folder prompt appears only when suppressMsg is False.
                If PowderFileTypes.suppressMsg = False Then
                    Dim message As String
                    Dim title As String
                    Dim style As MsgBoxStyle
                    Dim response As MsgBoxResult

                    ' Display message.
                    message = "Would you like to open the folder containing the files?"
                    ' Define buttons. 
                    style = MsgBoxStyle.YesNo Or MsgBoxStyle.Information Or _
                    MsgBoxStyle.DefaultButton2

                    title = "PowDLL - Open Working Folder"

                    ' Display message.
                    response = MsgBox(message, style, title)
                    If response = MsgBoxResult.Yes Then    ' User chose Yes.
                        ' Opens the folder of the first listed file, which is where its output was
                        ' written.
                        Dim FiletoGo As String = lstMultiSelect.Items.Item(0)
                        System.Diagnostics.Process.Start("explorer.exe", _
                        (Path.GetDirectoryName(FiletoGo)))
                    End If
                End If

                ' Resets the bar so the next batch starts from empty.
                ToolStripProgressBar1.Value = 0

            Else
                MsgBox("Please select some files or select the export format", MsgBoxStyle.OkOnly)
            End If

        Catch ex As Exception

            MessageBox.Show(ex.Message, Me.Text)

        End Try

    End Sub

    ''' <summary>
    ''' Closing the main form ends the application.
    ''' </summary>
    Private Sub MenuItem2_Click(ByVal sender As Object, _
            ByVal e As System.EventArgs) Handles MenuItem2.Click
        'EXIT THE APPLICATION
        Me.Close()

    End Sub

    ''' <summary>
    ''' MenuItem4 and MenuItem5 act as a pair of radio-style items, one for each tab page.
    ''' </summary>
    Private Sub MenuItem4_Click(ByVal sender As Object, _
            ByVal e As System.EventArgs) Handles MenuItem4.Click

        MenuItem4.Checked = True
        MenuItem5.Checked = False
        Tab.SelectedTab = TabPage1

    End Sub

    ''' <summary>
    ''' Selecting the batch page here also raises Tab_SelectedIndexChanged, which sets the same
    ''' check marks again.
    ''' </summary>
    Private Sub MenuItem5_Click(ByVal sender As Object, _
            ByVal e As System.EventArgs) Handles MenuItem5.Click

        MenuItem4.Checked = False
        MenuItem5.Checked = True
        Tab.SelectedTab = TabPage2

    End Sub

    ''' <summary>
    ''' Builds a second About box whose fields are copied from the first, and shows only the second
    ''' one, modally.
    ''' </summary>
    Private Sub MenuItem8_Click(ByVal sender As Object, _
            ByVal e As System.EventArgs) Handles MenuItem8.Click

        Dim AboutForm As New AboutBox()
        With AboutForm
            Dim oAbout As New AboutBox()
            With oAbout
                .AppTitle = AboutForm.AppTitle
                .AppDescription = AboutForm.AppDescription
                .AppVersion = AboutForm.AppVersion
                .AppCopyright = AboutForm.AppCopyright
                .AppMoreInfo = AboutForm.AppMoreInfo
            End With

            oAbout.ShowDialog(Me)
        End With

    End Sub

    ''' <summary>
    ''' Keeps the menu check marks in step when the user switches tabs directly. Pages other than 0
    ''' and 1 leave the marks unchanged.
    ''' </summary>
    Private Sub Tab_SelectedIndexChanged(ByVal sender As Object, _
            ByVal e As System.EventArgs) Handles Tab.SelectedIndexChanged
        'PER PAGE ALLOWED FUNCTIONS

        Select Case Tab.SelectedIndex

            Case 0      'single file conversion
                MenuItem4.Checked = True
                MenuItem5.Checked = False

            Case 1      'multiple format conversion


                MenuItem4.Checked = False
                MenuItem5.Checked = True


        End Select

    End Sub

    ''' <summary>
    ''' Toggles only the check mark. Its meaning is read elsewhere.
    ''' </summary>
    Private Sub MenuItem10_Click(ByVal sender As Object, _
            ByVal e As System.EventArgs) Handles MenuItem10.Click

        If MenuItem10.Checked = False Then
            MenuItem10.Checked = True
        ElseIf MenuItem10.Checked = True Then
            MenuItem10.Checked = False
        End If

    End Sub

    ''' <summary>
    ''' Parses the three wavelength texts into shared defaults. The conversion follows the current
    ''' culture's decimal separator. A bad value shows its message, and any fields already assigned
    ''' keep their new values.
    ''' </summary>
    Private Sub btnApply_Click(ByVal sender As System.Object, _
                ByVal e As System.EventArgs)

        Try

            PowderFileTypes.DefaultAlpha1 = CType(txtalpha1.Text.Trim, Single)
            PowderFileTypes.DefaultAlpha2 = CType(txtalpha2.Text.Trim, Single)
            PowderFileTypes.DefaultRatio = CType(txtRatio.Text.Trim, Single)

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Opens or closes the options panel by changing the form width. The panel is shown by adding
    ''' TabOptions.Width plus a 10-pixel margin to MainFormWidth, the collapsed width.
    ''' </summary>
    Private Sub MenuItem9_Click(ByVal sender As Object, _
            ByVal e As System.EventArgs) Handles MenuItem9.Click


        If MenuItem9.Checked = False Then

            MenuItem9.Checked = True
            TabOptions.SelectTab(0)
            Button1.Text = "<"
            ' Widening from MainFormWidth, not the current width, avoids repeated growth if the
            ' form is already wide.
            Me.Width = MainFormWidth + TabOptions.Width + 10
            MenuItem18.Checked = True

        ElseIf MenuItem9.Checked = True Then

            MenuItem9.Checked = False
            Me.Width = MainFormWidth
            Button1.Text = ">"
            MenuItem18.Checked = False

        End If


    End Sub

    ''' <summary>
    ''' Collapses the options panel and clears the matching menu check.
    ''' </summary>
    Private Sub btnHide_Click(ByVal sender As System.Object, _
            ByVal e As System.EventArgs)

        Me.Width = MainFormWidth
        Button1.Text = ">"
        MenuItem9.Checked = False

    End Sub


    ''' <summary>
    ''' Button1's text doubles as its state: "&gt;" means collapsed. Unlike MenuItem9_Click,
    ''' expanding here adds to the current width, and five menu items are checked or cleared
    ''' together.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, _
                ByVal e As System.EventArgs) Handles Button1.Click


        If Button1.Text = ">" Then

            Me.Width = Me.Width + TabOptions.Width + 10
            Button1.Text = "<"
            MenuItem9.Checked = True
            MenuItem18.Checked = True
            MenuItem21.Checked = True
            MenuItem23.Checked = True
            MenuItem24.Checked = True


        Else
            ' Collapsing always returns to MainFormWidth, whatever width the form had before.
            Me.Width = MainFormWidth
            Button1.Text = ">"
            MenuItem9.Checked = False
            MenuItem18.Checked = False
            MenuItem21.Checked = False
            MenuItem23.Checked = False
            MenuItem24.Checked = False

        End If
    End Sub



    ''' <summary>
    ''' Shows or closes the shared preview window. Making it an owned form keeps it above the main
    ''' form and minimizes it with the main form.
    ''' </summary>
    Private Sub MenuItem12_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem12.Click

        If MenuItem12.Checked = False Then
            'Only one instance of form2 can exist

            MenuItem12.Checked = True
            Me.AddOwnedForm(Form2.GlobalForm)
            Form2.GlobalForm.Show()

        Else
            MenuItem12.Checked = False
            Form2.GlobalForm.Close()
            ' The shared reference is cleared after closing, so later code must not use the old
            ' window.
            Form2.GlobalForm = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Updates the tooltip to the list item under the mouse, which helps with long paths.
    ''' </summary>
    Private Sub lstMultiSelect_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstMultiSelect.MouseMove
        LBox_item_to_tooltip(sender, ToolTip1)
    End Sub


    ''' <summary>
    ''' Redraws the preview from every selected file whenever the selection changes. Exceptions,
    ''' such as loading an unreadable file, are shown in a message box.
    ''' </summary>
    Private Sub lstMultiSelect_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstMultiSelect.SelectedIndexChanged

        Dim i2 As Integer = 0

        Dim selectedData As Object

        Try

            'This is selecting multiple items adding them to the current chart
            'if the form exist and one or more items is selected in the list
            If Form2.GlobalForm.Visible = True And lstMultiSelect.Items.Count > 0 Then

                'Clear the chart before adding any data
                Form2.GlobalForm.C1Chart1.ChartGroups(0).ChartData.SeriesList.Clear()

                'Clears any value that was left on the right side of status bar Panel(4)
                'it works fine for single file loading or single file loading into a series
                'if multiselect then we need to change it here as well (done)
                Form2.GlobalForm.StatusBar1.Panels(4).Text = ""

                'added a variable to cycle through the selected file in to the series especte by C1CHART
                For i2 = 0 To lstMultiSelect.SelectedItems.Count - 1
                    Dim fname As String = lstMultiSelect.SelectedItems.Item(i2).ToString
                    ' Takes the last three characters to detect .nex files. A name shorter than
                    ' three characters throws, and the Catch reports it.
                    Dim fnameex As String = fname.Substring(fname.Length - 3) ' Check if the type is nex, to know if set xHDF, yHDF

                    If fnameex = "nex" Then
                        'Added HDF does not read is X or Y
                        PowderFileTypes.XHdfPath = xHDF
                        PowderFileTypes.YHdfPath = yHDF
                    End If

                    ' Files that fail to load are skipped silently, so the chart shows only the
                    ' readable selections.
                    If powderFiles.LoadDataFromFile((lstMultiSelect.SelectedItems.Item(i2)), selectedData, PowderFileTypes.ShowErrors.DontShowErr) Then

                        SetUpChart(selectedData.y.GetUpperbound(0), selectedData.LStart, _
                                            selectedData.LStep, selectedData.LStop, lstMultiSelect.SelectedItems.Item(i2), selectedData.y)
                    End If
                Next

            End If

        Catch ex As Exception

            MessageBox.Show(ex.Message & vbCrLf & _
                      "Please select a file to preview (not the empty area)", Me.Text)

        End Try

    End Sub

    ''' <summary>
    ''' Only file drops are accepted, which gives the user a no-drop cursor for anything else.
    ''' </summary>
    Private Sub lstMultiSelect_DragEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lstMultiSelect.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.All
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Each extension in the list sits between dots, so a lookup of "." &amp; ext &amp; "." matches
    ''' whole extensions only: ".gsa." is found, but ".gs." is not. With the radio buttons enabled
    ''' the list is "*", and DisplayFiles ignores it.
    ''' </summary>
    Private Sub lstMultiSelect_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lstMultiSelect.DragDrop
        Dim sAllowedExtensions As String
        If chkEnableRadioButtons.Checked = False Then
            sAllowedExtensions = ".raw.rd.ard.cif.cpi.dat.dbw.gsas.gsa.mdi.inel.asc." & _
                "xrdml.udf.uxd.xda.xdd.xy.edx.cin.sd.2cl.xye.plv.nex.xml.brml.ras.rasx.esg."
        Else
            sAllowedExtensions = "*"
        End If
        Dim asFiles As String() = CType(e.Data.GetData("FileDrop"), String())
        DisplayFiles(asFiles, lstMultiSelect, sAllowedExtensions)
    End Sub

    ''' <summary>
    ''' Replaces the list with the dropped files. It keeps every file when the radio buttons are
    ''' enabled, and otherwise keeps only files whose lower-cased extension is in
    ''' sAllowedExtensions.
    ''' </summary>
    Public Sub DisplayFiles(ByVal asFiles() As String, ByVal oListBox As System.Windows.Forms.ListBox, ByVal sAllowedExtensions As String)
        Dim iIndex As Integer
        Dim sFilename As String
        Dim sExt As String

        oListBox.Items.Clear()
        For Each sFilename In asFiles
            ' Adding a leading dot guarantees LastIndexOf finds a dot. That index, used on the
            ' original name, starts just after its last dot. For example "a.raw" becomes ".a.raw",
            ' the index is 2, and Substring(2) gives "raw". A name with no dot, such as "abc",
            ' returns the whole name.
            iIndex = (("." + sFilename).LastIndexOf("."))
            sExt = sFilename.Substring(iIndex).ToLower
            If chkEnableRadioButtons.Checked = True Then
                sExt = Path.GetExtension(sFilename).ToLower
                oListBox.Items.Add(sFilename)
            Else
                If sAllowedExtensions.IndexOf("." + sExt + ".") >= 0 Then
                    oListBox.Items.Add(sFilename)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Form3 is shown modally, so the main form waits until it closes.
    ''' </summary>
    Private Sub MenuItem13_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem13.Click
        Dim frm3 As New Form3
        frm3.ShowDialog()

    End Sub

End Class

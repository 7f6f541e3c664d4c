' Runs the options side of the main form. Menu toggles flip their own check mark and copy the new
' state into shared PowderFileTypes members. A slide-out panel (TabOptions) opens by widening the
' form to MainFormWidth + TabOptions.Width + 10 and closes by restoring MainFormWidth and
' unticking all five panel menu items. The range, step and type check boxes exclude anode
' conversion, and each side's handler clears the other. Wavelength and prefix/suffix values are
' persisted through _settings.SaveSetting only when their "save" check box is ticked. Helpers
' cover list-box tooltips, the local app-data folder and emptying tempFolder.
Imports System.Environment
Imports System.Threading.Thread
Imports System.IO
Imports C1.Win.C1Chart
Imports PowDLL
Partial Public Class Form1
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Width of the form with the options panel closed; every panel opener adds TabOptions.Width +
    ''' 10 to it and every closer restores it.
    ''' </summary>
    Private Shared MainFormWidth As Integer

    ''' <summary>
    ''' Toggles ProtectOverwrite. The Exit Sub after clearing is needed, because without it the
    ''' second If would see the just-cleared check and turn it straight back on.
    ''' </summary>
    Private Sub MenuItem15_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem15.Click
        If MenuItem15.Checked = True Then
            PowderFileTypes.ProtectOverwrite = False
            MenuItem15.Checked = False
            Exit Sub
        End If
        If MenuItem15.Checked = False Then
            PowderFileTypes.ProtectOverwrite = True
            MenuItem15.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Opening makes Form4.GlobalForm an owned form, so it stays in front of this form and
    ''' minimises with it. Closing also sets the shared reference to Nothing.
    ''' </summary>
    Private Sub MenuItem16_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem16.Click
        If MenuItem16.Checked = False Then
            MenuItem16.Checked = True
            Me.AddOwnedForm(Form4.GlobalForm)
            Form4.GlobalForm.Show()
        Else
            MenuItem16.Checked = False
            Form4.GlobalForm.Close()
            Form4.GlobalForm = Nothing
        End If
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

    End Sub

    ''' <summary>
    ''' Same two-step toggle as MenuItem15, for Correct0to1counts; the Exit Sub again stops the
    ''' second test from undoing the first.
    ''' </summary>
    Private Sub MenuItem17_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem17.Click
        If MenuItem17.Checked = True Then
            PowderFileTypes.Correct0to1counts = False
            MenuItem17.Checked = False
            Exit Sub
        End If
        If MenuItem17.Checked = False Then
            PowderFileTypes.Correct0to1counts = True
            MenuItem17.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Shows the hovered item's full text as a tooltip only when that text is wider than the list's
    ''' client area. The cursor comes from MousePosition rather than event arguments, so any handler
    ''' can call this. The one Static string is shared by every list box and tooltip passed in; it
    ''' only avoids repeated SetToolTip calls for the same text.
    ''' </summary>
    Public Sub LBox_item_to_tooltip(ByVal LBox As ListBox, ByVal TTip As ToolTip)
        'Method is useful for listboxes that are too small to show all of the items
        Static _currentToolTip As String = ""
        'Create Point for mouse
        Dim MouseAt As Point
        Dim itmIdx As Integer
        Dim itmStr As String
        Dim MouseLoc As Point


        Try
            'Find the mouse's position
            MouseAt = MousePosition
            'Convert to local (to applicable control) coordinates
            MouseLoc = LBox.PointToClient(MouseAt)
            'Get index number of entry on the list box at mouse location
            itmIdx = LBox.IndexFromPoint(MouseLoc)
            ' IndexFromPoint returns -1 (ListBox.NoMatches) when no item lies under the cursor,
            ' for example below the last item.
            If itmIdx > -1 Then
                ' Keeps the index inside Items in case the list changed since the index was taken.
                If itmIdx < LBox.Items.Count Then
                    'Get the string in the list box at the index number position
                    itmStr = LBox.Items(itmIdx).ToString

                    'Determine if on item on list box
                    If TextRenderer.MeasureText(itmStr, LBox.Font).Width < LBox.ClientSize.Width Then
                        'No need for tooltip, erase old string
                        _currentToolTip = ""
                        ' Example: a 100-pixel item in a 120-pixel list needs no tooltip, so the
                        ' empty string removes any earlier one. A 150-pixel item would take the
                        ' Else branch.
                        TTip.SetToolTip(LBox, _currentToolTip)
                    Else
                        'Need tooltip, change old string to new string
                        If itmStr <> _currentToolTip Then
                            'Set current string to tooltip
                            _currentToolTip = itmStr
                            ' Set only when the hovered item changes, so staying over one item
                            ' does not reset the tooltip each call.
                            TTip.SetToolTip(LBox, _currentToolTip)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            'Exception thrown when mouse is held down on listbox
            'Just do nothing as there are other events to keep running
        End Try
    End Sub


    ''' <summary>
    ''' The label shows the first 5 characters of DefaultAlpha1 (all of a shorter one). The anode
    ''' type comes from the first 3 characters, e.g. "1.54056" gives "1.540" for display and 1.5
    ''' for WriteAnodeType.
    ''' </summary>
    Private Sub btnHide_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHide.Click
        LoadDefaultWL()
        lblShowDefaultWL.Text = "Current Ka: " & Mid(PowderFileTypes.DefaultAlpha1.ToString(), 1, 5) & " Å (" & PowderFileTypes.WriteAnodeType(CSng(Mid(PowderFileTypes.DefaultAlpha1.ToString(), 1, 3))) & ")"
        ' With this box ticked, a later Apply writes the text boxes back to the saved settings.
        CheckBoxDefaultWL.Checked = True
    End Sub

    ''' <summary>
    ''' Saves the three text boxes only while CheckBoxDefaultWL is ticked. Picking a preset in
    ''' ComboWL unticks it, so a preset applied without re-ticking lasts for this session only. Any
    ''' failure, such as CSng on non-numeric or empty text in txtalpha1, shows the message and jumps
    ''' to the Catch.
    ''' </summary>
    Private Sub btnApply_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click
        Try
            If CheckBoxDefaultWL.Checked = True Then
                With _settings
                    .SaveSetting("Pow", "Settings", "KAlpha1", txtalpha1.Text.Trim())
                    .SaveSetting("Pow", "Settings", "KAlpha2", txtalpha2.Text.Trim())
                    .SaveSetting("Pow", "Settings", "Ratio", txtRatio.Text.Trim())
                End With
            End If
            ' These are applied even when not saved, and the label below is built from them.
            PowderFileTypes.DefaultAlpha1 = txtalpha1.Text.Trim
            PowderFileTypes.DefaultAlpha2 = txtalpha2.Text.Trim
            PowderFileTypes.DefaultRatio = txtRatio.Text.Trim
            lblShowDefaultWL.Text = "Current Ka: " & Mid(PowderFileTypes.DefaultAlpha1.ToString(), 1, 5) & " Å (" & PowderFileTypes.WriteAnodeType(CSng(Mid(PowderFileTypes.DefaultAlpha1.ToString(), 1, 3))) & ")"
            ' Closes the options panel: restores the narrow width, turns the arrow back to ">" and
            ' unticks every panel menu item. Each panel close repeats this block.
            Me.Width = MainFormWidth
            Button1.Text = ">"
            MenuItem9.Checked = False
            MenuItem18.Checked = False
            MenuItem21.Checked = False
            MenuItem23.Checked = False
            MenuItem24.Checked = False
        Catch ex As Exception
            MsgBox(ex.Message)
            ' Resetting to index 0 refills the first preset through ComboWL_SelectedIndexChanged,
            ' but only if the index actually changes; that handler also unticks CheckBoxDefaultWL.
            Me.ComboWL.SelectedIndex = 0
        End Try

    End Sub

    ''' <summary>
    ''' Opens tab 1 after LoadDefaultWL. Example: MainFormWidth 600 and TabOptions.Width 300 give a
    ''' 910-pixel form. MenuItem18 and MenuItem23 are the openers here that also tick MenuItem9.
    ''' </summary>
    Private Sub MenuItem18_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem18.Click
        If MenuItem18.Checked = False Then
            MenuItem18.Checked = True
            LoadDefaultWL()
            TabOptions.SelectTab(1)
            Button1.Text = "<"
            Me.Width = MainFormWidth + TabOptions.Width + 10
            MenuItem9.Checked = True
        Else
            If MenuItem18.Checked = True Then
                Me.Width = MainFormWidth
                Button1.Text = ">"
                MenuItem9.Checked = False
                MenuItem18.Checked = False
                MenuItem21.Checked = False
                MenuItem23.Checked = False
                MenuItem24.Checked = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' NumericUpDown.Value is a Decimal and is converted to the field's type on assignment.
    ''' </summary>
    Private Sub numericColumnstoIgnore_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles numericColumnstoIgnore.ValueChanged
        PowderFileTypes.ColumnsToIgnoreXY = numericColumnstoIgnore.Value
    End Sub

    Private Sub numericLinestoIgnore_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles numericLinestoIgnore.ValueChanged
        PowderFileTypes.LinesToIgnoreXY = numericLinestoIgnore.Value
    End Sub

    ''' <summary>
    ''' Keeps the check mark in step with Me.TopMost so the next click reverses it.
    ''' </summary>
    Private Sub MenuTopMost_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuTopMost.Click
        If MenuTopMost.Checked = False Then
            Me.TopMost = True
            MenuTopMost.Checked = True
        Else
            If MenuTopMost.Checked = True Then
                Me.TopMost = False
                MenuTopMost.Checked = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same open/close pattern as MenuItem16, for Form5.GlobalForm.
    ''' </summary>
    Private Sub MenuItem11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem11.Click
        If MenuItem11.Checked = False Then
            MenuItem11.Checked = True
            Me.AddOwnedForm(Form5.GlobalForm)
            Form5.GlobalForm.Show()
        Else
            MenuItem11.Checked = False
            Form5.GlobalForm.Close()
            Form5.GlobalForm = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Both text handlers build the same status text, so editing either box refreshes it. Example:
    ''' prefix "a_" and suffix "_b" show "P: a_  |  S: _b".
    ''' </summary>
    Private Sub txtPrefix_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPrefix.TextChanged
        ToolStripStatusLabel1.Text = "P: " & txtPrefix.Text & "  |  S: " & txtSuffix.Text

    End Sub

    Private Sub txtSuffix_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSuffix.TextChanged
        ToolStripStatusLabel1.Text = "P: " & txtPrefix.Text & "  |  S: " & txtSuffix.Text

    End Sub


    ''' <summary>
    ''' Clearing both boxes fires both TextChanged handlers. Ticking PreSufCheck makes the next
    ''' Apply save the empty values.
    ''' </summary>
    Private Sub btnPreSufReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPreSufReset.Click
        txtPrefix.Text = ""
        txtSuffix.Text = ""
        PreSufCheck.Checked = True

    End Sub

    ''' <summary>
    ''' Opens tab 2. The Exit Sub stops the second test from seeing the new check and closing the
    ''' panel at once.
    ''' </summary>
    Private Sub MenuItem21_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem21.Click
        If MenuItem21.Checked = False Then
            MenuItem21.Checked = True
            TabOptions.SelectTab(2)
            Button1.Text = "<"
            Me.Width = MainFormWidth + TabOptions.Width + 10
            Exit Sub
        End If
        If MenuItem21.Checked = True Then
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
    ''' Enables the lower-bound spinner with its box. Unticking zeroes spinXMin, which sets xmin
    ''' through spinXMin_ValueChanged when the value changes. Ticking switches anode conversion off:
    ''' unticking CheckBox5 runs its handler, and the lines below also disable the anode controls
    ''' directly.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        spinXMin.Enabled = CheckBox1.Checked
        If CheckBox1.Checked = False Then
            spinXMin.Value = 0
            ' Transform stays on while any of the four boxes is ticked. Example: unticking
            ' CheckBox1 with CheckBox3 still ticked leaves it True, and unticking the last box
            ' makes it False.
            PowderFileTypes.Transform = CheckBox1.Checked Or CheckBox2.Checked Or CheckBox3.Checked Or CheckBox4.Checked
        End If
        If CheckBox1.Checked = True Then
            CheckBox5.Checked = False
            comboAnodeFrom.Enabled = False
            comboAnodeTo.Enabled = False
            CheckBoxLPCorrection.Enabled = False
            CheckBoxLPCorrection.Checked = False
            PowderFileTypes.DoChangeAnode = False
            ' Set after CheckBox5 is unticked, so this True is the final value even though
            ' CheckBox5's handler ran first.
            PowderFileTypes.Transform = True
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Same pattern as CheckBox1, for the upper bound spinXMax.
    ''' </summary>
    Private Sub CheckBox2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox2.CheckedChanged
        spinXMax.Enabled = CheckBox2.Checked
        If CheckBox2.Checked = False Then
            spinXMax.Value = 0
            PowderFileTypes.Transform = CheckBox1.Checked Or CheckBox2.Checked Or CheckBox3.Checked Or CheckBox4.Checked
        End If
        If CheckBox2.Checked = True Then
            CheckBox5.Checked = False
            comboAnodeFrom.Enabled = False
            comboAnodeTo.Enabled = False
            CheckBoxLPCorrection.Enabled = False
            CheckBoxLPCorrection.Checked = False
            PowderFileTypes.DoChangeAnode = False
            PowderFileTypes.Transform = True
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Same pattern as CheckBox1, for the step spinDx.
    ''' </summary>
    Private Sub CheckBox3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox3.CheckedChanged
        spinDx.Enabled = CheckBox3.Checked
        If CheckBox3.Checked = False Then
            spinDx.Value = 0
            PowderFileTypes.Transform = CheckBox1.Checked Or CheckBox2.Checked Or CheckBox3.Checked Or CheckBox4.Checked
        End If
        If CheckBox3.Checked = True Then
            CheckBox5.Checked = False
            comboAnodeFrom.Enabled = False
            comboAnodeTo.Enabled = False
            CheckBoxLPCorrection.Enabled = False
            CheckBoxLPCorrection.Checked = False
            PowderFileTypes.DoChangeAnode = False
            PowderFileTypes.Transform = True
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Same pattern as CheckBox1, for comboType. Unticking restores index 0, which sets itype to 0
    ''' through comboType_SelectedIndexChanged.
    ''' </summary>
    Private Sub CheckBox4_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox4.CheckedChanged
        comboType.Enabled = CheckBox4.Checked
        If CheckBox4.Checked = False Then
            comboType.SelectedIndex = 0
            PowderFileTypes.Transform = CheckBox1.Checked Or CheckBox2.Checked Or CheckBox3.Checked Or CheckBox4.Checked
        End If
        If CheckBox4.Checked = True Then
            CheckBox5.Checked = False
            comboAnodeFrom.Enabled = False
            comboAnodeTo.Enabled = False
            CheckBoxLPCorrection.Enabled = False
            CheckBoxLPCorrection.Checked = False
            PowderFileTypes.DoChangeAnode = False
            PowderFileTypes.Transform = True
            Exit Sub
        End If

    End Sub
    Private Sub spinXMin_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles spinXMin.ValueChanged
        ' Decimal spinner value converted on assignment. Zeroing the spinner from a check-box
        ' handler passes 0 through here.
        PowderFileTypes.xmin = spinXMin.Value
    End Sub

    Private Sub spinXMax_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles spinXMax.ValueChanged
        PowderFileTypes.xmax = spinXMax.Value
    End Sub

    Private Sub spinDx_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles spinDx.ValueChanged
        PowderFileTypes.DeltaX = spinDx.Value
    End Sub

    Private Sub comboType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles comboType.SelectedIndexChanged
        ' The combo's index is stored as the type code, so item order in comboType must match the
        ' values itype expects.
        PowderFileTypes.itype = comboType.SelectedIndex
    End Sub

    ''' <summary>
    ''' Opens tab 3. Closing clears MenuItem23 at the start and again in the shared close block.
    ''' </summary>
    Private Sub MenuItem23_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem23.Click
        If MenuItem23.Checked = False Then
            MenuItem23.Checked = True
            TabOptions.SelectTab(3)
            Button1.Text = "<"
            Me.Width = MainFormWidth + TabOptions.Width + 10
            MenuItem9.Checked = True
            Exit Sub
        End If
        If MenuItem23.Checked = True Then
            MenuItem23.Checked = False
            Me.Width = MainFormWidth
            Button1.Text = ">"
            MenuItem9.Checked = False
            MenuItem18.Checked = False
            MenuItem21.Checked = False
            MenuItem23.Checked = False
            MenuItem24.Checked = False
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Anode conversion excludes the range, step and type transforms. Each CheckBox1 to CheckBox4
    ''' uncheck runs that box's handler too, which zeroes its value and clears Transform once no
    ''' box is left ticked.
    ''' </summary>
    Private Sub CheckBox5_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox5.CheckedChanged
        If CheckBox5.Checked = True Then
            comboAnodeFrom.Enabled = True
            comboAnodeTo.Enabled = True
            ' Both anode combos restart at index 0 each time conversion is ticked. When the index
            ' changes, their handlers store 0 into iAnodeTypeFrom and iAnodeTypeTo.
            comboAnodeFrom.SelectedIndex = 0
            comboAnodeTo.SelectedIndex = 0
            CheckBoxLPCorrection.Enabled = True
            PowderFileTypes.DoChangeAnode = True
            PowderFileTypes.Transform = False
            ' Each Checked = False below runs that box's handler, which repeats the zeroing and
            ' recomputes Transform from the boxes still ticked.
            spinXMin.Enabled = False
            CheckBox1.Checked = False
            spinXMin.Value = 0
            spinXMax.Enabled = False
            CheckBox2.Checked = False
            spinXMax.Value = 0
            spinDx.Enabled = False
            CheckBox3.Checked = False
            spinDx.Value = 0
            comboType.Enabled = False
            CheckBox4.Checked = False
            comboType.SelectedIndex = 0

            Exit Sub
        End If
        ' Unticking disables only the anode controls and LP correction. The transform boxes stay
        ' unticked and their values stay zero until the user ticks one again.
        If CheckBox5.Checked = False Then
            comboAnodeFrom.Enabled = False
            comboAnodeTo.Enabled = False
            comboAnodeFrom.SelectedIndex = 0
            comboAnodeTo.SelectedIndex = 0
            CheckBoxLPCorrection.Enabled = False
            CheckBoxLPCorrection.Checked = False
            PowderFileTypes.DoChangeAnode = False
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Index 4 prompts for a wavelength. Numeric text is added as a sixth item, or replaces item 5
    ''' if it exists, and becomes the selection; the Else branch stores its index, and this block
    ''' also stores the text as lAnodeTypeFromOther. Example: entering "1.2" with five items adds
    ''' "1.2" at index 5. Cancel returns an empty string, which IsNumeric rejects, so the selection
    ''' drops back to index 0 and the handler exits.
    ''' </summary>
    Private Sub comboAnodeFrom_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles comboAnodeFrom.SelectedIndexChanged
        Dim valueEntered As Boolean
        If comboAnodeFrom.SelectedIndex = 4 Then
            Dim tmpLambda As String

            Do While valueEntered = False
                tmpLambda = InputBox("Enter wavelength:")
                If IsNumeric(tmpLambda) Then
                    If comboAnodeFrom.Items.Count < 6 Then
                        comboAnodeFrom.Items.Add(tmpLambda)
                    Else
                        comboAnodeFrom.Items(5) = tmpLambda.ToString
                    End If
                    ' Selecting index 5 re-enters this handler, which takes the Else branch and
                    ' stores 5 before the lines below run.
                    comboAnodeFrom.SelectedIndex = 5
                    PowderFileTypes.iAnodeTypeFrom = comboAnodeFrom.SelectedIndex
                    PowderFileTypes.lAnodeTypeFromOther = comboAnodeFrom.SelectedItem
                    valueEntered = True
                Else
                    valueEntered = False
                    comboAnodeFrom.SelectedIndex = 0

                    Exit Sub

                End If
            Loop
        Else
            PowderFileTypes.iAnodeTypeFrom = comboAnodeFrom.SelectedIndex
        End If


    End Sub

    Private Sub comboAnodeTo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles comboAnodeTo.SelectedIndexChanged
        ' The target combo has no custom entry, so its index is stored as is.
        PowderFileTypes.iAnodeTypeTo = comboAnodeTo.SelectedIndex
    End Sub

    ''' <summary>
    ''' Mirrors the box into LPCorrection. CheckBox5 and the transform boxes also untick it, which
    ''' brings this flag back to False.
    ''' </summary>
    Private Sub CheckBoxLPCorrection_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxLPCorrection.CheckedChanged
        If CheckBoxLPCorrection.Checked = True Then
            PowderFileTypes.LPCorrection = True
            Exit Sub
        End If
        If CheckBoxLPCorrection.Checked = False Then
            PowderFileTypes.LPCorrection = False
            Exit Sub
        End If

    End Sub
    ''' <summary>
    ''' Indexes 0 to 5 fill fixed alpha1, alpha2 and ratio texts. Index 6 empties the boxes and
    ''' focuses txtalpha1 for typed values. Any other index, such as -1, leaves them unchanged.
    ''' Every change unticks CheckBoxDefaultWL, so a new choice is not saved until the box is ticked
    ''' again.
    ''' </summary>
    Private Sub ComboWL_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboWL.SelectedIndexChanged
        Select Case ComboWL.SelectedIndex
            Case 0
                txtalpha1.Text = "1.54056"
                txtalpha2.Text = "1.54439"
                txtRatio.Text = "0.5"
            Case 1
                txtalpha1.Text = "1.78897"
                txtalpha2.Text = "1.79285"
                txtRatio.Text = "0.5"
            Case 2
                txtalpha1.Text = "1.93604"
                txtalpha2.Text = "1.93998"
                txtRatio.Text = "0.5"
            Case 3
                txtalpha1.Text = "2.28970"
                txtalpha2.Text = "2.29361"
                txtRatio.Text = "0.5"
            Case 4
                txtalpha1.Text = "0.70930"
                txtalpha2.Text = "0.71359"
                txtRatio.Text = "0.5"
            Case 5
                txtalpha1.Text = "0.55941"
                txtalpha2.Text = "0.56740"
                txtRatio.Text = "0.5"
            Case 6
                txtalpha1.Text = ""
                txtalpha2.Text = ""
                txtRatio.Text = ""
                txtalpha1.Focus()
        End Select
        CheckBoxDefaultWL.Checked = False

    End Sub


    ''' <summary>
    ''' Saves the prefix and suffix untrimmed, unlike the trimmed wavelength texts, and only while
    ''' PreSufCheck is ticked. The panel closes either way. A save error shows a message and leaves
    ''' the panel open.
    ''' </summary>
    Private Sub btnPreSufApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPreSufApply.Click
        Try
            If PreSufCheck.Checked = True Then
                With _settings
                    .SaveSetting("Pow", "Settings", "Prefix", txtPrefix.Text)
                    .SaveSetting("Pow", "Settings", "Suffix", txtSuffix.Text)
                End With
            End If
            Me.Width = MainFormWidth
            Button1.Text = ">"
            MenuItem9.Checked = False
            MenuItem18.Checked = False
            MenuItem21.Checked = False
            MenuItem23.Checked = False
            MenuItem24.Checked = False
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the box state into FlipXY on every change.
    ''' </summary>
    Private Sub checkboxFlipXY_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles checkboxFlipXY.CheckedChanged
        If checkboxFlipXY.Checked = True Then
            PowderFileTypes.FlipXY = True
        Else
            PowderFileTypes.FlipXY = False
        End If

    End Sub

    ''' <summary>
    ''' Puts the caret at the end and scrolls to it, so the end of a long path stays visible in the
    ''' narrow box.
    ''' </summary>
    Private Sub txtSource_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtSource.MouseClick
        txtSource.Select(txtSource.Text.Length, 0)
        txtSource.ScrollToCaret()
    End Sub

    Private Sub txtSource_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSource.MouseHover
        ' Shows OPD.FileName as the tooltip, since the box may be too narrow for the full text.
        ToolTip1.SetToolTip(txtSource, OPD.FileName)
    End Sub

    Private Sub txtDestination_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtDestination.MouseClick
        ' Same end-of-text scrolling as txtSource.
        txtDestination.Select(txtDestination.Text.Length, 0)
        txtDestination.ScrollToCaret()
    End Sub

    Private Sub txtDestination_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDestination.MouseHover
        ToolTip1.SetToolTip(txtDestination, SVD.FileName)
    End Sub

    ''' <summary>
    ''' When ticked with more than five characters of source text, the destination becomes the
    ''' source up to and including its last dot. Example: "C:\data\scan.raw" gives "C:\data\scan.".
    ''' Text without a dot gives position 0 and an empty destination. Unticking clears the
    ''' destination.
    ''' </summary>
    Private Sub chkSyncFolders_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSyncFolders.CheckedChanged
        If chkSyncFolders.Checked = True Then
            If txtSource.Text.Length > 5 Then
                Dim pos As Integer = txtSource.Text.LastIndexOf(".") + 1
                txtDestination.Text = txtSource.Text.Substring(0, pos)
            End If
        Else
            txtDestination.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' Lets through digits, control keys such as Backspace, and both "." and ",", since the parse
    ''' below follows the current culture. Pasted text skips KeyPress, so TextChanged must still
    ''' handle bad input.
    ''' </summary>
    Private Sub txtCpsCounts_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles txtCpsCounts.KeyPress
        If Not Char.IsDigit(e.KeyChar) And Not Char.IsControl(e.KeyChar) And e.KeyChar <> "." And e.KeyChar <> "," Then
            e.Handled = True
        End If
    End Sub


    Private Sub txtCpsCounts_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCpsCounts.TextChanged
        ' Empty or blank text disables the intensity group, clears both conversion directions and
        ' sets TimePerStep back to 1.
        If txtCpsCounts.Text Is Nothing Or txtCpsCounts.Text.Trim.Length < 1 Then
            grpIntensity.Enabled = False
            Me.Label25.Select()
            PowderFileTypes.CPS2COUNTS = False
            PowderFileTypes.COUNTS2CPS = False
            PowderFileTypes.TimePerStep = 1
        Else
            grpIntensity.Enabled = True
            ' Convert.ToSingle parses with the current culture's decimal separator. Text it cannot
            ' parse, such as a lone separator, shows the message and keeps the last time per step.
            Try
                PowderFileTypes.TimePerStep = Convert.ToSingle(txtCpsCounts.Text)
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
            ' When counts-to-cps is not chosen, clicking rbcps2counts checks it and fires its
            ' CheckedChanged. This keeps one direction set whenever a time is entered. Example:
            ' typing "2" gives TimePerStep 2 and CPS2COUNTS True.
            If Not rbcounts2cps.Checked Then
                Me.rbcps2counts.PerformClick()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Acts only when this button becomes checked. The other button's unchecking event is ignored,
    ''' so the two flags always change as a pair and never both end True.
    ''' </summary>
    Private Sub rbcps2counts_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbcps2counts.CheckedChanged
        If rbcps2counts.Checked Then
            PowderFileTypes.CPS2COUNTS = True
            PowderFileTypes.COUNTS2CPS = False
        End If
    End Sub

    Private Sub rbcounts2cps_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbcounts2cps.CheckedChanged
        If rbcounts2cps.Checked Then
            PowderFileTypes.CPS2COUNTS = False
            PowderFileTypes.COUNTS2CPS = True
        End If
    End Sub

    ''' <summary>
    ''' Opens tab 4, with the same Exit Sub reason as MenuItem21.
    ''' </summary>
    Private Sub MenuItem24_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem24.Click
        If MenuItem24.Checked = False Then
            MenuItem24.Checked = True
            TabOptions.SelectTab(4)
            Button1.Text = "<"
            Me.Width = MainFormWidth + TabOptions.Width + 10
            Exit Sub
        End If
        If MenuItem24.Checked = True Then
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
    ''' Builds LocalApplicationData\Folder and creates it if absent; CreateDirectory also creates
    ''' any missing parents. Errors only show a message box, so the caller carries on even if the
    ''' folder could not be made.
    ''' </summary>
    Private Shared Sub MakeAppDataDir(ByVal Folder As String)
        Try
            Dim appData As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData) + "\" & Folder
            If Not System.IO.Directory.Exists(appData) Then
                System.IO.Directory.CreateDirectory(appData)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Toggles suppressMsg with the same Exit Sub guard as the other two-step toggles.
    ''' </summary>
    Private Sub MenuSuppress_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuSuppress.Click
        If MenuSuppress.Checked = False Then
            PowderFileTypes.suppressMsg = True
            MenuSuppress.Checked = True
            Exit Sub
        End If
        If MenuSuppress.Checked = True Then
            PowderFileTypes.suppressMsg = False
            MenuSuppress.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Sets alwaysXY and marks both convert buttons in bold with changed text while it is on. Each
    ''' New Font copies the current font with only the style changed.
    ''' </summary>
    Private Sub MenuItem25_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem25.Click
        If MenuItem25.Checked = False Then
            PowderFileTypes.alwaysXY = True
            MenuItem25.Checked = True
            btnConvert.Text = "Convert (now files are treated as XY)"
            btnMultiConvert.Text = "Convert all files (now files are treated as XY)"
            btnMultiConvert.Font = New Font(btnMultiConvert.Font, FontStyle.Bold)
            btnConvert.Font = New Font(btnConvert.Font, FontStyle.Bold)
            Exit Sub
        End If
        If MenuItem25.Checked = True Then
            PowderFileTypes.alwaysXY = False
            MenuItem25.Checked = False
            btnConvert.Text = "Convert"
            btnMultiConvert.Text = "Convert all files"
            btnMultiConvert.Font = New Font(btnMultiConvert.Font, FontStyle.Regular)
            btnConvert.Font = New Font(btnConvert.Font, FontStyle.Regular)

            Exit Sub
        End If
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        ' Process.Start hands the address to the system's default handler.
        System.Diagnostics.Process.Start("https://www.buymeacoffee.com/exampleauthor")
    End Sub


    ''' <summary>
    ''' Ticking enables the group and selects RadioButtonXY as the default. Unticking clears both
    ''' buttons, so no format stays chosen.
    ''' </summary>
    Private Sub chkEnableRadioButtons_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkEnableRadioButtons.CheckedChanged
        If chkEnableRadioButtons.Checked = True Then
            GroupBox4.Enabled = True
            RadioButtonXY.Checked = True  'default
        Else
            GroupBox4.Enabled = False
            RadioButtonXY.Checked = False
            RadioButtonRaw.Checked = False
        End If

    End Sub

    ''' <summary>
    ''' Empties tempFolder and then removes it. Files go first, then each subfolder recursively. The
    ''' final non-recursive Directory.Delete throws if anything is left, so this order matters. A
    ''' failure such as a locked file stops the remaining steps and is reported only on the console.
    ''' </summary>
    Private Sub DeleteTempFolder()
        Dim DirPath As String = tempFolder
        If System.IO.Directory.Exists(DirPath) Then
            Try
                ' Delete all files in the directory
                Dim files As String() = System.IO.Directory.GetFiles(DirPath)
                Dim file As String
                For Each file In files
                    System.IO.File.Delete(file)
                Next file

                ' Delete all subdirectories in the directory
                Dim subdirectories As String() = System.IO.Directory.GetDirectories(DirPath)
                Dim subdirectory As String
                For Each subdirectory In subdirectories
                    System.IO.Directory.Delete(subdirectory, True)
                Next subdirectory

                ' Delete the empty directory
                System.IO.Directory.Delete(DirPath)

                Console.WriteLine("All files in the temporary folder have been deleted.")
            Catch ex As Exception
                Console.WriteLine("An error occurred while deleting files: " & ex.Message)
            End Try
        End If
    End Sub

End Class

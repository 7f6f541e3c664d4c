' Exports one powder pattern into an Excel workbook saved next to the given file under a
' timestamped temp name; the pattern is held as YValues on an implicit axis of LStart plus i times
' LStep. FromObjectToFile first rebuilds explicit angle and intensity arrays. It can then resample
' them onto a new grid with a sqrt or log10 intensity scale, convert the angles to another anode
' and regrid, and convert between counts and counts per second. Each stage reads the arrays the
' previous stage left and rewrites LStart, LStop, LStep and YValues on the structure itself, so
' once the call returns those fields describe the exported grid. Any exception ends in ExitError,
' with a message box only when asked.
Imports System.Math
Imports System.IO
Imports Ionic.Zip
Imports C1.C1Excel


Partial Public Class PowderFileTypes


    Partial Private Structure fileXLS



#Region "Excel"
#Region "fileXLS"


        ''' <summary>
        ''' Returns ExitSuccess or ExitError; Fname as passed only supplies the target directory and
        ''' the bare file name written into the sheet as a label.
        ''' </summary>
        Public Function FromObjectToFile(ByVal Fname As String, Optional ByVal sh As ShowErrors = ShowErrors.DontShowErr, Optional ByVal iNumberofFiles As Integer = 1) As Byte
            Try
                Dim FnameOnly As String = System.IO.Path.GetFileName(Fname)

                ' Two calls within the same second in the same directory build the same name, so
                ' the second call loads the first workbook and writes into it instead of starting
                ' a new one.
                Fname = System.IO.Path.GetDirectoryName(Fname) & "\temp" & Format(Now, "yyyyMMddHHmmss").Trim & ".xls"

                Dim XLBook As New C1XLBook()

                If File.Exists(Fname) Then
                    XLBook.Load(Fname)
                End If
                ' The first sheet is renamed whether the book is new or was just loaded.
                Dim Sheet1 As XLSheet = XLBook.Sheets(0)
                Sheet1.Name = "Pow Data"
                Dim headerStyle As New XLStyle(XLBook)
                headerStyle.BorderLeft = XLLineStyleEnum.Thick
                headerStyle.AlignHorz = XLAlignHorzEnum.Center
                ' The saved axis seeds the angle list below and is the fallback for any Transform
                ' limit that is zero or negative.
                Dim savedStart As Decimal = Me.LStart
                Dim savedStop As Decimal = Me.LStop
                Dim savedStep As Decimal = Me.LStep

                ' lastIndex is the last index, not the count. All loops up to lastIndex are inclusive.
                Dim lastIndex As Integer = YValues.GetUpperBound(0)

                Dim x As Decimal = savedStart
                Dim angles(), originalAngles(), yData() As Double
                Dim gridAngles(), gridY() As Double
                Dim gridCount As Integer
                ' Angles are generated as LStart + i·LStep, e.g. 10, 10.02, 10.04 for LStep 0.02,
                ' and intensities are copied to Double so the interpolation helpers can use them.
                For i As Integer = 0 To lastIndex Step 1
                    ReDim Preserve angles(i)
                    ReDim Preserve originalAngles(i)
                    angles(i) = CType(x, Double)
                    ' originalAngles keeps the angles from before the anode change. The Lorentz-polarisation
                    ' correction needs them after angles has been moved to the new anode.
                    originalAngles(i) = CType(x, Double)
                    x += savedStep


                    ReDim Preserve yData(i)
                    yData(i) = CType(YValues(i), Double)
                Next

                '============Transform=====
                If Transform = True Then
                    If xmin > 0 Then
                        Me.LStart = CType(xmin, Decimal)
                    Else
                        Me.LStart = savedStart
                    End If
                    If xmax > 0 Then
                        Me.LStop = CType(xmax, Decimal)
                    Else
                        Me.LStop = savedStop
                    End If
                    If DeltaX > 0 Then
                        Me.LStep = CType(DeltaX, Decimal)
                    Else
                        Me.LStep = savedStep
                    End If


                    ' gridCount comes back from createX0data and is used below as the new point
                    ' count; CSplineAFunc then evaluates the old curve at each grid angle.
                    gridAngles = dataLib.createX0data(CType(Me.LStart, Double), CType(Me.LStop, Double), CType(Me.LStep, Double), gridCount)


                    gridY = dataLib.CSplineAFunc(angles, yData, lastIndex + 1, gridAngles, gridCount)
                    Dim lastGridIndex As Integer = gridCount - 1

                    For i As Integer = 0 To lastGridIndex Step 1
                        ' A negative value under Sqrt or a zero under Log10 gives NaN or
                        ' -Infinity; the Decimal conversion into YValues then throws, so the call
                        ' returns ExitError.
                        If itype = 1 Then
                            gridY(i) = Sqrt(gridY(i))
                        ElseIf itype = 2 Then
                            gridY(i) = Log10(gridY(i))
                        Else
                            gridY(i) = gridY(i)
                        End If

                    Next
                    ReDim angles(gridCount - 1)
                    For i As Integer = 0 To gridCount - 1 Step 1
                        angles(i) = gridAngles(i)
                    Next
                    ReDim YValues(gridCount - 1)
                    For i As Integer = 0 To gridCount - 1 Step 1
                        YValues(i) = CType(gridY(i), Decimal)
                    Next
                    ' The anode change below starts from the resampled pattern.
                    lastIndex = gridCount - 1
                    yData = gridY
                    ' originalAngles becomes the grid too, so the Lorentz-polarisation correction
                    ' later compares against the transformed axis, not the raw one.
                    originalAngles = gridAngles
                End If

                ' **********************************************************************
                ' **  Anode off-set if thew anode is different in DIFFERENT files     ***
                ' **********************************************************************
                If (iAnodeTypeFrom = iAnodeTypeTo) = False And DoChangeAnode Then

                    ' Each branch keeps the lattice spacing fixed by Bragg's law: the sine of half
                    ' the new angle is the old sine times target constant / source constant.
                    ' Source and target index 0 pair with CuKa1, 1 with 2.2896, 2 with 0.7107, 3
                    ' with 1.79026 and 5 with lAnodeTypeFromOther. E.g. from 1 to 2 at 40°: 0.3104
                    ' × sin 20° = 0.1062, asin gives 6.09°, so 12.19°. When the product exceeds 1,
                    ' Asin gives NaN and the Decimal conversions below throw.
                    Select Case iAnodeTypeFrom
                        Case 0
                            If iAnodeTypeTo = 1 Then

                                For i As Integer = 0 To lastIndex
                                    angles(i) = 2.0 * Asin((2.2896 / CuKa1) * Sin(angles(i) / 2.0 * DTR)) * RTD
                                Next
                                Alpha1 = 2.2897F
                                Alpha2 = 2.29361F

                            ElseIf iAnodeTypeTo = 2 Then
                                For i As Integer = 0 To lastIndex
                                    ' 360/PI folds the doubling and the radian-to-degree step into
                                    ' one factor.
                                    angles(i) = (360.0 / PI) * Asin((0.7107 / CuKa1) * Sin(angles(i) / 2.0 * DTR))
                                Next
                                Alpha1 = 0.7093F
                                Alpha2 = 0.71359F
                            End If

                        Case 1
                            If iAnodeTypeTo = 0 Then
                                For i As Integer = 0 To lastIndex
                                    angles(i) = 2.0 * Asin((CuKa1 / 2.2896) * Sin(angles(i) / 2.0 * DTR)) * RTD
                                Next
                                Alpha1 = 1.54056F
                                Alpha2 = 1.54439F
                                ' Ratio is set only when the target is index 0; other targets
                                ' leave it as it was.
                                Ratio = 0.5F
                            ElseIf iAnodeTypeTo = 2 Then
                                For i As Integer = 0 To lastIndex
                                    angles(i) = 2.0 * Asin((0.7107 / 2.2896) * Sin(angles(i) / 2.0 * DTR)) * RTD
                                Next
                                Alpha1 = 0.7093F
                                Alpha2 = 0.71359F
                            End If
                        Case 2
                            If iAnodeTypeTo = 0 Then
                                For i As Integer = 0 To lastIndex
                                    angles(i) = 2.0 * Asin((CuKa1 / 0.7107) * Sin(angles(i) / 2.0 * DTR)) * RTD
                                Next
                                Alpha1 = 1.54056F
                                Alpha2 = 1.54439F
                                Ratio = 0.5F

                            ElseIf iAnodeTypeTo = 1 Then
                                For i As Integer = 0 To lastIndex
                                    angles(i) = 2.0 * Asin((2.2896 / 0.7107) * Sin(angles(i) / 2.0 * DTR)) * RTD
                                Next
                                Alpha1 = 2.2897F
                                Alpha2 = 2.29361F
                            End If
                        Case 3
                            If iAnodeTypeTo = 0 Then
                                For i As Integer = 0 To lastIndex
                                    angles(i) = 2.0 * Asin((CuKa1 / 1.79026) * Sin(angles(i) / 2.0 * DTR)) * RTD
                                Next
                                Alpha1 = 1.54056F
                                Alpha2 = 1.54439F
                                Ratio = 0.5F

                            ElseIf iAnodeTypeTo = 1 Then
                                For i As Integer = 0 To lastIndex
                                    angles(i) = 2.0 * Asin((2.2896 / 1.79026) * Sin(angles(i) / 2.0 * DTR)) * RTD
                                Next
                                Alpha1 = 2.2897F
                                Alpha2 = 2.29361F
                            ElseIf iAnodeTypeTo = 2 Then
                                For i As Integer = 0 To lastIndex
                                    angles(i) = 2.0 * Asin((0.7107 / 1.79026) * Sin(angles(i) / 2.0 * DTR)) * RTD
                                Next
                                Alpha1 = 0.7093F
                                Alpha2 = 0.71359F
                            End If
                        Case 5
                            If iAnodeTypeTo = 0 Then
                                For i As Integer = 0 To lastIndex
                                    angles(i) = 2.0 * Asin(CuKa1 / CDbl(lAnodeTypeFromOther) * Sin(angles(i) / 2.0 * DTR)) * RTD
                                Next
                                Alpha1 = 1.54056F
                                Alpha2 = 1.54439F
                                Ratio = 0.5F

                            ElseIf iAnodeTypeTo = 1 Then
                                For i As Integer = 0 To lastIndex
                                    angles(i) = 2.0 * Asin(2.2896 / CDbl(lAnodeTypeFromOther) * Sin(angles(i) / 2.0 * DTR)) * RTD
                                Next
                                Alpha1 = 2.2897F
                                Alpha2 = 2.29361F
                            ElseIf iAnodeTypeTo = 2 Then
                                For i As Integer = 0 To lastIndex
                                    angles(i) = 2.0 * Asin(0.7107 / CDbl(lAnodeTypeFromOther) * Sin(angles(i) / 2.0 * DTR)) * RTD
                                Next
                                Alpha1 = 0.7093F
                                Alpha2 = 0.71359F
                            End If

                    End Select

                    ' The conversion is nonlinear, so the points are no longer evenly spaced; the
                    ' axis is rebuilt from the first and last converted angle and the average gap.
                    Me.LStart = CType(angles(0), Decimal)
                    Me.LStop = CType(angles((lastIndex)), Decimal)
                    Dim xNew() As Decimal
                    ReDim xNew((lastIndex))
                    ' xNew(i) is the gap to the previous point. The next loop shifts the gaps
                    ' down, and the ReDim drops the duplicated last entry, leaving lastIndex gaps.
                    For i As Integer = lastIndex To 1 Step -1
                        xNew(i) = CType((angles(i) - angles(i - 1)), Decimal)
                    Next
                    For i As Integer = 1 To xNew.Length - 1
                        xNew(i - 1) = xNew(i)

                    Next
                    ReDim Preserve xNew((xNew.Length - 2))

                    Dim sum As Decimal = 0
                    For i As Integer = 0 To (xNew.Length - 1)
                        sum = sum + xNew(i)
                    Next i
                    ' The mean gap equals (LStop − LStart) / lastIndex; e.g. angles 10, 10.5, 11.2
                    ' give gaps 0.5 and 0.7 and LStep 0.6. A single point leaves no gaps, and the
                    ' division by zero throws.
                    Me.LStep = sum / CType(xNew.Length, Decimal)

                    gridAngles = dataLib.createX0data(CType(Me.LStart, Double), CType(Me.LStop, Double), CType(Me.LStep, Double), gridCount)

                    ' Intensities, still sitting at the unevenly spaced converted angles, are
                    ' interpolated onto the even grid.
                    gridY = dataLib.CSplineAFunc(angles, yData, lastIndex + 1, gridAngles, gridCount)
                    ' From here on the pattern has the gridCount points of the new grid.
                    lastIndex = gridCount - 1

                    ' ======= Lorentz Polarisation Correction ======
                    If LPCorrection Then
                        ' The factor (1 + cos²(2θ)) / (sin θ · sin 2θ) is computed at old angle i
                        ' and at grid angle i, and the intensity is scaled by their ratio. E.g. at
                        ' 90° it is 1 / (sin 45° · 1) ≈ 1.414. Only element i of LP and LPNew is
                        ' read in each pass.
                        For i As Integer = 0 To lastIndex
                            Dim LP(), LPNew() As Double
                            ReDim Preserve LP(i)
                            ReDim Preserve LPNew(i)
                            LP(i) = (1.0 + Cos(originalAngles(i) * PI / 180.0) ^ 2) / Sin(originalAngles(i) * 0.5 * PI / 180.0) / Sin(originalAngles(i) * PI / 180.0)

                            LPNew(i) = (1.0 + Cos(gridAngles(i) * PI / 180.0) ^ 2) / Sin(gridAngles(i) * 0.5 * PI / 180.0) / Sin(gridAngles(i) * PI / 180.0)

                            gridY(i) = gridY(i) * (LPNew(i) / LP(i))

                        Next
                    End If
                    '=================================================
                    ReDim YValues((lastIndex))
                    For ii As Integer = 0 To lastIndex
                        YValues(ii) = CType(gridY(ii), Decimal)
                    Next

                End If
                ' ************************************
                ' **       Counts <<-->> CPS        **
                ' ************************************
                If TimePerStep <> 1 Then
                    ' With TimePerStep 2 and COUNTS2CPS, 100 counts become 50 cps. With both flags
                    ' set, the divide and the multiply cancel. TimePerStep 1 is skipped because
                    ' both would leave the values as they are.
                    For j As Integer = 0 To YValues.Length - 1
                        If COUNTS2CPS Then YValues(j) = YValues(j) / TimePerStep
                        If CPS2COUNTS Then YValues(j) = YValues(j) * TimePerStep
                    Next
                End If
                ' ************************************
                ' **       Counts <<-->> CPS.        **
                ' ************************************

                ' ************************************
                ' **    enter the values into the   **
                ' **    Excel Sheet                 **
                ' ************************************

                Dim fnameCell As XLCell = Sheet1(3, HowManyExcelFiles * 2)
                ' Cells are addressed as (row, column). Each file owns column HowManyExcelFiles·2
                ' for angles and the next one for intensities, so index 1 writes columns 2 and 3.
                ' Row 3 holds the file name and data starts at row 7.
                fnameCell.Value = FnameOnly
                fnameCell.Style = headerStyle
                ' Only the style is set on the intensity column's row 6 cell; no text is written
                ' there.
                Sheet1(6, (HowManyExcelFiles * 2) + 1).Style = headerStyle
                ' The angles written are LStart plus i * LStep, not the stored angles values, so the
                ' column is always evenly spaced.
                Dim x2 As Decimal = Me.LStart
                For i As Integer = 0 To YValues.Length - 1

                    Sheet1(i + 7, HowManyExcelFiles * 2).Value = x2
                    Sheet1(i + 7, (HowManyExcelFiles * 2) + 1).Value = YValues(i)
                    x2 += Me.LStep

                Next

                ' The workbook is saved under the temp name, never over the file the caller named.
                XLBook.Save(Fname)
                Return ExitSuccess
            Catch ex As Exception
                ' Any failure, including the NaN and division errors above, becomes ExitError.
                ' LStart, LStop, LStep and YValues may already have been partly rewritten by then.
                If sh = ShowErrors.ShowErr Then
                    MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.MsgBoxSetForeground)
                End If
                Return ExitError
            End Try

        End Function

#End Region

#End Region

    End Structure

End Class

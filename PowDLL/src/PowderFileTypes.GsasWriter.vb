' Writes the intensity array Y to a text file as one GSAS BANK block with a header and eight
' values per line. Angles are rebuilt from LStart and LStep. An optional Transform then splines
' the pattern onto a new grid and rescales the intensities. An optional anode change maps each
' angle to a new wavelength through Bragg's law, takes the mean spacing as the new step and
' splines again. These steps overwrite the fields Y, LStart, LStop, LStep, Alpha1, Alpha2 and
' Ratio, so the header shows the final grid and a second call starts from already changed data.
Imports PowDLL.Common
Partial Public Class PowderFileTypes

    Partial Private Structure fileGSAS
        ''' <summary>
        ''' Writes Y to Fname. Returns Successful, or ErrorS after any exception, and shows a
        ''' message box only when sh is ShowErr.
        ''' </summary>
        Public Function FromObjectToFile(ByVal Fname As String, Optional ByVal sh As ShowErrors = ShowErrors.DontShowErr) As Byte
            ' sw starts as Nothing so the Catch block closes the writer only if CreateText
            ' succeeded.
            Dim sw As IO.StreamWriter = Nothing
            Try
                sw = IO.File.CreateText(Fname)

                ' The fields are copied because the Transform branch overwrites LStart, LStop and
                ' LStep and falls back to these copies. The angle is summed in Decimal, so
                ' repeated steps such as 0.02 add exactly before each value is stored as Double.
                Dim angle, saveStart, saveStop, saveStep As Decimal
                saveStart = LStart : saveStop = LStop : saveStep = LStep


                ' N is the last index of Y. X, counts and originalAngles each grow by one element
                ' per point in the loop below.
                Dim N As Integer = Y.Length - 1
                Dim i As Integer
                angle = saveStart
                Dim X(), counts(), originalAngles() As Double
                ' X(i) equals LStart plus i times LStep, so a start of 10 and a step of 0.02 give
                ' 10, 10.02, 10.04 and so on.
                For i = 0 To N
                    ReDim Preserve X(i)
                    ' originalAngles keeps the original angles after X is converted, because the correction
                    ' step needs both.
                    ReDim Preserve originalAngles(i)
                    X(i) = angle
                    originalAngles(i) = angle
                    angle = angle + saveStep
                    ReDim Preserve counts(i)
                    counts(i) = Y(i)
                Next i
                Dim gridAngles(), gridCounts() As Double
                Dim gridCount As Integer
                If (Transform) Then
                    ' A bound of -360 or less counts as unset and keeps the saved value, and a
                    ' DeltaX of zero or less keeps the saved step.
                    If (xmin > -360) Then LStart = xmin Else LStart = saveStart
                    If (xmax > -360) Then LStop = xmax Else LStop = saveStop
                    If (DeltaX > 0) Then LStep = DeltaX Else LStep = saveStep
                    ' gridCount is read after this call as the number of grid angles, and it
                    ' bounds every later loop in this branch.
                    gridAngles = dataLib.createX0data(LStart, LStop, LStep, gridCount)
                    ' The spline is fitted through the N + 1 source points and evaluated at each
                    ' grid angle.
                    gridCounts = dataLib.CSplineAFunc(X, counts, N + 1, gridAngles, gridCount)
                    For i = 0 To gridCount - 1
                        ' itype 1 takes square roots and itype 2 takes base-10 logarithms of the
                        ' resampled values. Any other value leaves them as they are.
                        If itype = 1 Then
                            gridCounts(i) = Sqrt(gridCounts(i))
                        ElseIf itype = 2 Then
                            gridCounts(i) = Log10(gridCounts(i))
                        Else
                            gridCounts(i) = gridCounts(i)
                        End If
                    Next i
                    ' X and Y are rebuilt at the grid length, so every later step indexes the
                    ' resampled pattern.
                    ReDim X(gridCount - 1) : For i = 0 To gridCount - 1 : X(i) = gridAngles(i) : Next i
                    ReDim Y(gridCount - 1) : For i = 0 To gridCount - 1 : Y(i) = gridCounts(i) : Next i
                    ' The anode change below starts from the resampled pattern.
                    N = gridCount - 1 : counts = gridCounts : originalAngles = gridAngles
                End If
                ' The conversion runs only when the two anode indices differ and DoChangeAnode is
                ' set. An index pair with no branch below leaves X unchanged, but the step is
                ' still recomputed and the pattern resampled.
                If (iAnodeTypeFrom = iAnodeTypeTo) = False And DoChangeAnode = True Then
                    Select Case iAnodeTypeFrom
                        Case 0 'juz Cuka 
                            If iAnodeTypeTo = 1 Then

                                For i = 0 To N
                                    ' Each angle is halved and scaled by DTR. Its sine is
                                    ' multiplied by the ratio of the target to the source
                                    ' wavelength, and the arcsine is scaled by RTD and doubled. A
                                    ' peak thus keeps its lattice spacing and moves to the angle
                                    ' it would have under the target wavelength.
                                    X(i) = 2 * ASin(CoKa1 / CuKa1 * Sin(X(i) / 2 * DTR)) * RTD
                                Next i
                                ' Every branch resets Alpha1 and Alpha2. Only conversions to index
                                ' 0 also set Ratio, and the other branches keep its previous
                                ' value.
                                Alpha1 = CSng(0) : Alpha2 = CSng(0)
                            ElseIf iAnodeTypeTo = 2 Then
                                For i = 0 To N
                                    X(i) = 2 * ASin(CrKa1 / CuKa1 * Sin(X(i) / 2 * DTR)) * RTD
                                Next i
                                Alpha1 = 0 : Alpha2 = CSng(0)
                            End If
                        Case 1 'juz Co
                            If iAnodeTypeTo = 0 Then
                                For i = 0 To N
                                    X(i) = 2 * ASin(CuKa1 / CoKa1 * Sin(X(i) / 2 * DTR)) * RTD
                                Next i
                                Alpha1 = CSng(1.389) : Alpha2 = CSng(1.392) : Ratio = 2
                            ElseIf iAnodeTypeTo = 2 Then
                                For i = 0 To N
                                    X(i) = 2 * ASin(CrKa1 / CoKa1 * Sin(X(i) / 2 * DTR)) * RTD
                                Next i
                                Alpha1 = CSng(1.389) : Alpha2 = CSng(1.392)
                            End If
                        Case 2 'juz Cr
                            If iAnodeTypeTo = 0 Then
                                For i = 0 To N
                                    X(i) = 2 * ASin(CuKa1 / CrKa1 * Sin(X(i) / 2 * DTR)) * RTD
                                Next i
                                Alpha1 = CSng(2.286) : Alpha2 = CSng(2.291) : Ratio = 2
                            ElseIf iAnodeTypeTo = 1 Then
                                For i = 0 To N
                                    X(i) = 2 * ASin(CoKa1 / CrKa1 * Sin(X(i) / 2 * DTR)) * RTD
                                Next i

                                Alpha1 = CSng(2.286) : Alpha2 = CSng(2.291)
                            End If
                        Case 3 'juz Fe
                            If iAnodeTypeTo = 0 Then
                                For i = 0 To N
                                    X(i) = 2 * ASin(CuKa1 / FeKa1 * Sin(X(i) / 2 * DTR)) * RTD
                                Next i
                                Alpha1 = CSng(1.936) : Alpha2 = CSng(1.939) : Ratio = 2
                            ElseIf iAnodeTypeTo = 1 Then
                                For i = 0 To N
                                    X(i) = 2 * ASin(CoKa1 / FeKa1 * Sin(X(i) / 2 * DTR)) * RTD
                                Next i
                                Alpha1 = CSng(1.936) : Alpha2 = CSng(1.939)
                            ElseIf iAnodeTypeTo = 2 Then
                                For i = 0 To N
                                    X(i) = 2 * ASin(CrKa1 / FeKa1 * Sin(X(i) / 2 * DTR)) * RTD
                                Next i
                                Alpha1 = CSng(1.936) : Alpha2 = CSng(1.939)
                            End If
                        ' lAnodeTypeFromOther is the source wavelength. It must be nonzero and in
                        ' the same unit (Å) as the K-alpha constants.
                        Case 5 'other
                            If iAnodeTypeTo = 0 Then
                                For i = 0 To N
                                    X(i) = 2 * ASin(CuKa1 / CDbl(lAnodeTypeFromOther) * Sin(X(i) / 2 * DTR)) * RTD
                                Next i
                                Alpha1 = CSng(0) : Alpha2 = CSng(0) : Ratio = CSng(1)
                            ElseIf iAnodeTypeTo = 1 Then
                                For i = 0 To N
                                    X(i) = 2 * ASin(CoKa1 / CDbl(lAnodeTypeFromOther) * Sin(X(i) / 2 * DTR)) * RTD
                                Next i
                                Alpha1 = CSng(0) : Alpha2 = CSng(0)
                            ElseIf iAnodeTypeTo = 2 Then
                                For i = 0 To N
                                    X(i) = 2 * ASin(CrKa1 / CDbl(lAnodeTypeFromOther) * Sin(X(i) / 2 * DTR)) * RTD
                                Next i
                                Alpha1 = CSng(0) : Alpha2 = CSng(0)
                            End If
                    End Select
                    ' The converted first and last angles become the new range, and both the new
                    ' grid and the written header use it.
                    LStart = X(0)
                    LStop = X(N)
                    Dim gaps(), gapSum As Decimal
                    ReDim gaps(N + 1)
                    ' Asin is nonlinear, so the converted angles are no longer evenly spaced and
                    ' the step is recomputed as the mean spacing. gaps takes the N differences at
                    ' 1..N, is shifted down to 0..N-1 and trimmed. The sum telescopes to (X(N) -
                    ' X(0)) / N; angles 10, 20, 30, 41 give 31 / 3 = 10.333.
                    For i = N To 1 Step -1
                        gaps(i) = X(i) - X(i - 1)
                    Next i
                    For i = 1 To UBound(gaps)
                        gaps(i - 1) = gaps(i)
                    Next i
                    ReDim Preserve gaps(UBound(gaps) - 2)
                    gapSum = 0
                    For i = 0 To gaps.Length - 1
                        gapSum = gapSum + gaps(i)
                    Next i
                    ' With a single point, gaps is empty here, the Decimal division by zero
                    ' throws, and the Catch block returns ErrorS.
                    LStep = gapSum / gaps.Length
                    ' The unevenly spaced converted angles are resampled onto an even grid from
                    ' LStart to LStop at the mean step.
                    gridAngles = dataLib.createX0data(LStart, LStop, LStep, gridCount)
                    gridCounts = dataLib.CSplineAFunc(X, counts, N + 1, gridAngles, gridCount)
                    ' From here on the pattern has the gridCount points of the new grid.
                    N = gridCount - 1

                    ' The correction runs only after an anode change, because it needs both the
                    ' angles before the conversion and the angles after it.
                    If LPCorrection Then
                        Dim CorrectionOriginal(), CorrectionNew() As Double
                        For i = 0 To N
                            ReDim Preserve CorrectionOriginal(i)
                            ReDim Preserve CorrectionNew(i)
                            ' The factor is evaluated at the original angle originalAngles(i) and at the new
                            ' grid angle gridAngles(i), and each intensity is scaled by new over original.
                            ' At 0 or 180 degrees a sine in the denominator is zero.
                            CorrectionOriginal(i) = (1 + Cos(originalAngles(i) * Math.PI / 180) ^ 2) / Sin(originalAngles(i) * 2 * Math.PI / 180) / Sin(originalAngles(i) * Math.PI / 180)
                            CorrectionNew(i) = (1 + Cos(gridAngles(i) * Math.PI / 180) ^ 2) / Sin(gridAngles(i) * 2 * Math.PI / 180) / Sin(gridAngles(i) * Math.PI / 180)
                            gridCounts(i) = gridCounts(i) * (CorrectionNew(i) / CorrectionOriginal(i))
                        Next i
                    End If
                    ' Y takes the N + 1 points of the new grid.
                    ReDim Y(N)
                    For i = 0 To N
                        Y(i) = gridCounts(i)
                    Next i
                End If

                ' Scaling runs only for a nonzero TimePerStep. With TimePerStep 2, a value of 120
                ' becomes 60 under COUNTS2CPS and 240 under CPS2COUNTS. When both flags are set,
                ' the division and then the multiplication leave it unchanged.
                If TimePerStep <> 0 Then
                    Dim lastIndex As Integer = Y.Length - 1
                    Dim j As Integer
                    For j = 0 To lastIndex
                        If COUNTS2CPS Then
                            Y(j) = CDbl(Y(j)) / TimePerStep
                        End If
                        If CPS2COUNTS Then
                            Y(j) = CDbl(Y(j)) * TimePerStep
                        End If
                    Next j
                End If

                Dim pointCount As Integer = Y.Length
                ' Integer ceiling of pointCount / 8, the number of data lines written below, so 161
                ' points give 21.
                Dim lineCount As Integer = CInt(Int(pointCount / 8))
                If pointCount > lineCount * 8 Then
                    lineCount = lineCount + 1
                End If
                sw.WriteLine(Chr(12))
                ' The start and step are written times 100 with two decimals, so a start of 10.02
                ' and a step of 0.02 appear as 1002.00 and 2.00.
                sw.WriteLine("BANK" + vbTab + "1" + vbTab + CStr(pointCount) + vbTab + CStr(lineCount) + vbTab + "TYPE" + vbTab + "NCHAN= " + Format(LStart * 100, "0.00") + vbTab + Format(LStep * 100, "0.00") + vbTab + "STD")

                Dim done As Boolean = False
                Dim maxel As Integer = UBound(Y)
                Dim i1, i2, i3 As Integer
                i2 = 0
                Dim dataLine As String = String.Empty
                ' i2 walks through Y and i1 counts the values on the current line. The inner loop
                ' stops after eight values or at the end of Y.
                Do Until done = True
                    i1 = 0
                    Do
                        If i2 > maxel Then
                            done = True 'konec
                            Exit Do
                        End If
                        ' Each value is formatted through FormHeader and appended to the pending
                        ' line.
                        dataLine = dataLine + FormHeader(12, 1, Y(i2))
                        i2 = i2 + 1
                        i1 = i1 + 1
                    Loop While i1 <= 7
                    If i2 > maxel Then
                        sw.Write(dataLine)
                        ' The last line is padded with 9 - i1 tabs, so two leftover values get
                        ' seven tabs and a full final line of eight gets one.
                        For i3 = 1 To (8 - (i1 * 1 - 1))
                            sw.Write(vbTab)
                        Next i3
                        sw.Write(vbCrLf)
                        done = True
                    Else
                        ' A full line that is not the last is written and the buffer is cleared
                        ' for the next eight values.
                        sw.Write(dataLine + vbCrLf)
                        dataLine = ""
                    End If
                Loop
                ' On success the writer is closed here, which flushes the buffered lines to the
                ' file.
                sw.Close()
            Catch ex As Exception
                ' Any exception after CreateText leaves the file holding whatever was written
                ' before the failure.
                If sw IsNot Nothing Then sw.Close()
                If sh = ShowErrors.ShowErr Then
                    MsgBox(ex.Message, vbOKOnly + vbCritical + vbDefaultButton2)
                End If
                Return FromObjectToFileTYPE.ErrorS
            End Try
            Return FromObjectToFileTYPE.Successful
        End Function
    End Structure
End Class

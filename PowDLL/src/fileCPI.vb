' Writes a loaded powder pattern to a CPI text file, optionally resampling it and recomputing its
' angles for a different anode before writing. FromObjectToFile works on the structure's own
' fields. It rebuilds the 2θ axis from LStart, LStep and YValues, may replace LStart, LStop,
' LStep, YValues, Alpha1, Alpha2 and Ratio in place, and then writes the header and intensities
' from those same fields. The steps run in a fixed order: resample, change anode with a re-spline
' and optional intensity scaling, convert time units, then write. Because the fields change in
' place, a failure part way leaves them partly updated even though ExitFunc is returned.
Option Strict Off
Option Explicit On

Partial Public Class PowderFileTypes

    Partial Private Structure fileCPI

        ''' <summary>
        ''' Returns FuncSuccess once the whole file is written, or ExitFunc if any step throws. With
        ''' ShowErrors.ShowErr the exception message is shown in a message box first. An existing
        ''' file at Fname is overwritten.
        ''' </summary>
        Function FromObjectToFile(ByVal Fname As String, Optional ByVal sh As ShowErrors = ShowErrors.DontShowErr) As Byte

            'Setting defaults
            SetValues(Alpha1, Alpha2, Ratio, DefaultAlpha1, DefaultAlpha2, DefaultRatio)

            ' Declared outside the Try so the Catch can close a writer that was opened before the
            ' failure.
            Dim fCPI As IO.StreamWriter = Nothing
            Try
                fCPI = New IO.StreamWriter(Fname)

                Dim ii, lastIndex As Integer
                Dim angle As Decimal
                Dim oldStart As Decimal
                Dim oldStop As Decimal
                Dim oldStep As Decimal
                oldStart = LStart
                oldStop = LStop
                oldStep = LStep

                ' UBound gives the last index, so the pattern has lastIndex + 1 points.
                lastIndex = UBound(YValues)
                ' The angle is stepped in Decimal, so a decimal step adds without binary drift:
                ' LStart 10 with LStep 0.02 gives 10.02, 10.04 and so on exactly, before each
                ' value is converted to Double.
                angle = oldStart
                Dim angles() As Double
                Dim gridAngles() As Double
                Dim originalAngles() As Double
                Dim yData() As Double
                Dim gridY() As Double
                Dim gridCount As Integer

                ' angles holds 2θ for each point, starting at LStart and stepping by LStep, and yData
                ' holds the intensities.
                For ii = 0 To lastIndex
                    ' ReDim Preserve grows both arrays by one on each pass and keeps the earlier
                    ' values.
                    ReDim Preserve angles(ii), originalAngles(ii)
                    angles(ii) = CDbl(angle)
                    ' originalAngles keeps the angles from before the anode change, because the intensity
                    ' correction below compares them with the new grid.
                    originalAngles(ii) = CDbl(angle)
                    angle += oldStep
                    ReDim Preserve yData(ii)
                    yData(ii) = CDbl(YValues(ii))
                Next ii

                ' When Transform is set, the pattern is re-splined onto a new grid. Each of xmin,
                ' xmax and DeltaX replaces the current start, stop or step only if it is positive,
                ' so zero or a negative value keeps the original.
                If Transform Then
                    If xmin > 0.0# Then
                        LStart = CDec(xmin)
                    Else
                        LStart = oldStart
                    End If
                    If xmax > 0.0# Then
                        LStop = CDec(xmax)
                    Else
                        LStop = oldStop
                    End If
                    If DeltaX > 0.0# Then
                        LStep = CDec(DeltaX)
                    Else
                        LStep = oldStep
                    End If
                    ' After this call the code treats gridCount as the number of grid points for
                    ' every loop that follows.
                    gridAngles = dataLib.createX0data(CDbl(LStart), CDbl(LStop), CDbl(LStep), gridCount)
                    ' The spline takes the lastIndex + 1 original points and evaluates them at
                    ' each grid angle.
                    gridY = dataLib.CSplineAFunc(angles, yData, lastIndex + 1, gridAngles, gridCount)
                    For ii = 0 To (gridCount - 1)
                        ' itype picks the stored precision: 0 rounds each value to Integer, 1
                        ' rounds it to Long, and any other value keeps the fraction. CInt rounds
                        ' halves to even, so 2.5 becomes 2 and 3.5 becomes 4; a value beyond the
                        ' Integer range throws and ends in the Catch.
                        If (itype = 0) Then
                            gridY(ii) = CDbl(CInt(gridY(ii)))
                        ElseIf (itype = 1) Then
                            gridY(ii) = CDbl(CLng(gridY(ii)))
                        Else
                            gridY(ii) = gridY(ii)
                        End If
                    Next ii
                    ReDim angles(gridCount - 1)
                    For ii = 0 To (gridCount - 1)
                        angles(ii) = gridAngles(ii)
                    Next
                    ReDim YValues(gridCount - 1)
                    For ii = 0 To (gridCount - 1)
                        YValues(ii) = CDec(gridY(ii))
                    Next
                    ' The anode change below starts from the resampled pattern.
                    lastIndex = gridCount - 1
                    yData = gridY
                    originalAngles = gridAngles
                End If
                ' Runs only when the source and target anode indices differ and DoChangeAnode is
                ' set. Each branch converts every 2θ in degrees to θ in radians, scales its
                ' tangent, takes the arctangent back to 2θ in degrees and multiplies by a leading
                ' constant, then sets Alpha1 and Alpha2. Ratio is set to 2 only in branches whose
                ' target is 0; other targets keep the SetValues default. A pair with no branch,
                ' such as source index 4, leaves the angles unchanged but still rebuilds the grid
                ' below.
                If (iAnodeTypeFrom = iAnodeTypeTo) = False And DoChangeAnode Then
                    Select Case iAnodeTypeFrom
                        Case 0
                            If iAnodeTypeTo = 1 Then
                                For ii = 0 To lastIndex
                                    angles(ii) = 1.5418 * Math.Atan(1.5406 * Math.Tan(angles(ii) / 360 * Math.PI)) * (360 / Math.PI)
                                Next ii
                                ' Alpha1 and Alpha2 are overwritten here, so the header is written
                                ' with the target values, not the defaults set by SetValues.
                                Alpha1 = 1.5445
                                Alpha2 = 1.5433
                            ElseIf iAnodeTypeTo = 2 Then
                                For ii = 0 To lastIndex
                                    angles(ii) = 1.788965 * Math.Atan(1.792424 * Math.Tan(angles(ii) / 360 * Math.PI)) * (360 / Math.PI)
                                Next ii
                                Alpha1 = 1.79283
                                Alpha2 = 1.788965
                            End If
                        Case 1
                            If iAnodeTypeTo = 0 Then
                                For ii = 0 To lastIndex
                                    angles(ii) = 1.5406 * Math.Atan(1.5418 * Math.Tan(angles(ii) / 360 * Math.PI)) * (360 / Math.PI)
                                Next ii
                                Alpha1 = 1.5406
                                Alpha2 = 1.5445
                                Ratio = 2
                            ElseIf iAnodeTypeTo = 2 Then
                                For ii = 0 To lastIndex
                                    angles(ii) = 1.788965 * Math.Atan(1.792424 * Math.Tan(angles(ii) / 360 * Math.PI)) * (360 / Math.PI)
                                Next ii
                                Alpha1 = 1.792424
                                Alpha2 = 1.788965
                            End If
                        Case 2
                            If iAnodeTypeTo = 0 Then
                                For ii = 0 To lastIndex
                                    angles(ii) = 1.93604 * Math.Atan(1.939987 * Math.Tan(angles(ii) / 360 * Math.PI)) * (360 / Math.PI)
                                Next ii
                                Alpha1 = 1.9373
                                Alpha2 = 1.93998
                                Ratio = 2
                            ElseIf iAnodeTypeTo = 1 Then
                                For ii = 0 To lastIndex
                                    angles(ii) = 1.93604 * Math.Atan(1.939987 * Math.Tan(angles(ii) / 360 * Math.PI)) * (360 / Math.PI)
                                Next ii
                                Alpha1 = 1.9373
                                Alpha2 = 1.93998
                            End If
                        Case 3
                            If iAnodeTypeTo = 0 Then
                                For ii = 0 To lastIndex
                                    angles(ii) = 2.08487 * Math.Atan(2.091 * Math.Tan(angles(ii) / 360 * Math.PI)) * (360 / Math.PI)
                                Next ii
                                Alpha1 = 2.09369
                                Alpha2 = 2.091
                                Ratio = 2
                            ElseIf iAnodeTypeTo = 1 Then
                                For ii = 0 To lastIndex
                                    angles(ii) = 2.08487 * Math.Atan(2.091 * Math.Tan(angles(ii) / 360 * Math.PI)) * (360 / Math.PI)
                                Next ii
                                Alpha1 = 2.09369
                                Alpha2 = 2.091
                            ElseIf iAnodeTypeTo = 2 Then
                                For ii = 0 To lastIndex
                                    angles(ii) = 2.08487 * Math.Atan(2.091 * Math.Tan(angles(ii) / 360 * Math.PI)) * (360 / Math.PI)
                                Next ii
                                Alpha1 = 1.788965
                                Alpha2 = 1.79285
                            End If
                        Case 5
                            If iAnodeTypeTo = 0 Then
                                For ii = 0 To lastIndex
                                    ' For source index 5, the tangent is divided by
                                    ' lAnodeTypeFromOther instead of being scaled by a fixed
                                    ' constant.
                                    angles(ii) = 12.398424 * Math.Atan(1 / CDbl(lAnodeTypeFromOther) * Math.Tan(angles(ii) / 360 * Math.PI)) * (360 / Math.PI)
                                Next ii
                                Alpha1 = 1.541836
                                Alpha2 = 1.544433
                                Ratio = 2
                            ElseIf iAnodeTypeTo = 1 Then
                                For ii = 0 To lastIndex
                                    angles(ii) = 12.398424 * Math.Atan(1 / CDbl(lAnodeTypeFromOther) * Math.Tan(angles(ii) / 360 * Math.PI)) * (360 / Math.PI)
                                Next ii
                                Alpha1 = 1.540598
                                Alpha2 = 1.543608
                            ElseIf iAnodeTypeTo = 2 Then
                                For ii = 0 To lastIndex
                                    angles(ii) = 12.398424 * Math.Atan(1 / CDbl(lAnodeTypeFromOther) * Math.Tan(angles(ii) / 360 * Math.PI)) * (360 / Math.PI)
                                Next ii
                                Alpha1 = 1.78901
                                Alpha2 = 1.793604
                            End If
                    End Select

                    ' The converted angles need not be evenly spaced, so a new even grid is built
                    ' from their first and last values and their mean spacing.
                    LStart = CDec(angles(0))
                    LStop = CDec(angles(lastIndex))
                    Dim diffs() As Decimal
                    ReDim diffs(lastIndex)
                    ' The loop fills entries 1 to lastIndex with the gap to the previous point;
                    ' entry 0 stays zero until the shift below overwrites it.
                    For ii = lastIndex To 1 Step -1
                        diffs(ii) = CDec(angles(ii) - angles(ii - 1))
                    Next ii
                    Dim lastDiff As Integer
                    lastDiff = UBound(diffs)
                    ' Shifting down and trimming the last entry keeps all lastIndex spacings.
                    ' For lastIndex = 4: spacings d1..d4 stay, and LStep is their mean.
                    For ii = 1 To lastDiff
                        diffs(ii - 1) = diffs(ii)
                    Next ii
                    ' With a single point this leaves no spacings, and the division throws into
                    ' the Catch.
                    ReDim Preserve diffs(UBound(diffs) - 1)
                    Dim dsum As Decimal
                    For ii = 0 To diffs.Length - 1
                        dsum = dsum + diffs(ii)
                    Next ii
                    ' The spacings telescope, so LStep is (LStop - LStart) / lastIndex apart from
                    ' the Decimal rounding of each spacing. For example, angles 10, 10.02 and
                    ' 10.05 give spacings 0.02 and 0.03, so LStep is 0.025.
                    LStep = dsum / CDec(diffs.Length)
                    gridAngles = dataLib.createX0data(CDbl(LStart), CDbl(LStop), CDbl(LStep), gridCount)
                    gridY = dataLib.CSplineAFunc(angles, yData, lastIndex + 1, gridAngles, gridCount)
                    ' From here on the pattern has the gridCount points of the new grid.
                    lastIndex = gridCount - 1
                    ' Each point is scaled by the ratio of the same angle expression at the new
                    ' angle to its value at the original angle in originalAngles.
                    If LPCorrection Then
                        Dim Denom() As Double
                        Dim Numer() As Double
                        For ii = 0 To lastIndex
                            ReDim Preserve Denom(ii), Numer(ii)
                            Denom(ii) = (1.0# + Math.Cos(originalAngles(ii) * Math.PI / 180.0#) ^ 2.0#) / Math.Tan(originalAngles(ii) * Math.PI * 2.0# / 360.0#) / Math.Tan(originalAngles(ii) * Math.PI / 360.0#)
                            Numer(ii) = (1.0# + Math.Cos(gridAngles(ii) * Math.PI / 180.0#) ^ 2.0#) / Math.Tan(gridAngles(ii) * Math.PI * 2.0# / 360.0#) / Math.Tan(gridAngles(ii) * Math.PI / 360.0#)
                            gridY(ii) = gridY(ii) * (Numer(ii) / Denom(ii))
                        Next ii
                    End If
                    ' YValues is replaced by the spline values, scaled or not, and now has the
                    ' length of the new grid.
                    ReDim YValues(lastIndex)
                    For ii = 0 To (lastIndex)
                        YValues(ii) = CDec(gridY(ii))
                    Next
                End If

                ' A zero TimePerStep skips the conversion, so no division by zero occurs; with
                ' TimePerStep 2, a count of 100 becomes 50. If both COUNTS2CPS and CPS2COUNTS are
                ' set, each point is divided and then multiplied by TimePerStep, which leaves it
                ' unchanged apart from rounding.
                If TimePerStep <> 0.0! Then
                    For ii = 0 To UBound(YValues)
                        If COUNTS2CPS Then
                            YValues(ii) = CDbl(YValues(ii)) / TimePerStep
                        End If
                        If CPS2COUNTS Then
                            YValues(ii) = CDbl(YValues(ii)) * TimePerStep
                        End If
                    Next ii
                End If
                ' The header is written line by line: the version tag; start, stop and step with
                ' four decimals; Alpha1 once via CStr and again with four decimals; the file date
                ' and time; three fixed lines; and the scan data marker. After it comes one
                ' intensity per line with two decimals.
                fCPI.Write("CPInfo Ver. 1c" & vbCrLf)

                fCPI.Write(FrmDec((LStart), 4) & vbCrLf)
                fCPI.Write(FrmDec((LStop), 4) & vbCrLf)
                fCPI.Write(FrmDec((LStep), 4) & vbCrLf)

                fCPI.Write(CStr(Alpha1) & vbCrLf)
                fCPI.Write(Format(Alpha1, "0.0000") & vbCrLf)
                fCPI.Write(Format(FileDateTime, "dd-MMM-yyyy HH:mm") & vbCrLf)
                fCPI.Write("FPMX" & vbCrLf)
                fCPI.Write("1 1 1 0" & vbCrLf)
                fCPI.Write("1 0 1 0 1 " & vbCrLf)
                fCPI.Write(Strings.Titles.ScanDataMarker & vbCrLf)
                For ii = 0 To UBound(YValues)
                    fCPI.Write(Format(YValues(ii), "0.00") & vbCrLf)
                Next ii
                ' Closing flushes the buffered text to disk. The Catch also closes the writer, so
                ' the file handle is released on failure too.
                fCPI.Close()

            Catch ex As System.Exception
                If fCPI IsNot Nothing Then fCPI.Close()
                If sh = ShowErrors.ShowErr Then
                    Dim result As MsgBoxResult = MsgBox(ex.Message, MsgBoxStyle.OkOnly)
                End If
                ' Fname may already exist at this point as an empty or partly written file.
                Return ExitFunc
            End Try

            GC.Collect()
            Return FuncSuccess

        End Function

    End Structure
End Class

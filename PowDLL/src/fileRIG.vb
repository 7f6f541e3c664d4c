' Writes the structure's powder pattern to a text file, first optionally resampling it onto a
' chosen grid, converting its angles between anode types, rescaling intensities by an
' angle-dependent factor and converting between counts and counts per second. The angle axis is
' rebuilt from LStart and LStep, each stage hands its X and intensity arrays to the next, and the
' dataLib spline puts every changed axis back on a uniform grid. LStart, LStop, LStep, Y, Alpha1,
' Alpha2 and Ratio may be overwritten in place, so afterwards the instance holds the written
' pattern rather than the input one. The result is 0 on success and 1 when any step throws.
Imports System.Math
Imports System.IO

Partial Public Class PowderFileTypes
    Partial Private Structure fileRIG

        Public Function FromObjectToFile(ByVal Fname As String, Optional ByVal sh As ShowErrors = ShowErrors.DontShowErr) As Byte
            Dim X() As Double
            Dim rawIntensities() As Double
            Dim newIntensities() As Double
            Dim originalAngles() As Double = Nothing
            Dim newAngles() As Double = Nothing
            Dim newCount As Integer
            Dim lpOld As Double()
            Dim lpNew As Double()
            SetValues(Alpha1, Alpha2, Ratio, DefaultAlpha1, DefaultAlpha2, DefaultRatio)
            Dim sw As StreamWriter = Nothing
            Try
                sw = New StreamWriter(Fname)
                ' The input range and step are kept here because Transform overwrites the fields;
                ' they are the fallback whenever xmin, xmax or DeltaX is not positive.
                Dim tstart As Decimal = Me.LStart
                Dim tStop As Decimal = Me.LStop
                Dim tdelta As Decimal = Me.LStep
                Dim cnt As Integer = Me.Y.GetUpperBound(0)
                Dim j As Integer
                ' There is one angle per stored intensity, accumulated in Decimal from LStart by
                ' LStep; with LStart 10 and LStep 0.02, point 3 sits at 10.06. LStop plays no part
                ' in building the axis.
                Dim angle As Decimal = tstart
                For j = 0 To cnt Step 1
                    ReDim Preserve X(j)
                    ' originalAngles keeps the angles from before the anode change, because X is recalculated
                    ' later and the intensity correction needs both.
                    ReDim Preserve originalAngles(j)
                    X(j) = CDbl(angle)
                    originalAngles(j) = CDbl(angle)
                    angle = angle + tdelta
                    ReDim Preserve rawIntensities(j)
                    rawIntensities(j) = CDbl(Me.Y(j))
                Next
                If Transform Then
                    ' A zero or negative xmin, xmax or DeltaX keeps the matching input value, so
                    ' each limit can be overridden on its own.
                    If xmin > 0 Then
                        Me.LStart = xmin
                    Else
                        Me.LStart = tstart
                    End If
                    If xmax > 0 Then
                        Me.LStop = xmax
                    Else
                        Me.LStop = tStop
                    End If
                    If DeltaX > 0 Then
                        Me.LStep = DeltaX
                    Else
                        Me.LStep = tdelta

                    End If

                    ' createX0data returns the new uniform angle grid and sets newCount to its
                    ' point count; the intensities are then interpolated onto that grid.
                    newAngles = dataLib.createX0data(CDbl(Me.LStart), CDbl(Me.LStop), CDbl(Me.LStep), newCount)
                    newIntensities = dataLib.CSplineAFunc(X, rawIntensities, cnt + 1, newAngles, newCount)
                    For j = 0 To newCount - 1
                        ' itype 2 stores base-10 logarithms and 3 stores square roots; any other
                        ' value leaves the intensities as interpolated. A zero or negative value
                        ' here gives -Infinity or NaN, which CDec below rejects with an exception,
                        ' so the call returns 1.
                        If itype = 2 Then
                            newIntensities(j) = Log10(newIntensities(j))
                        ElseIf itype = 3 Then
                            newIntensities(j) = Sqrt(newIntensities(j))
                        Else
                            newIntensities(j) = newIntensities(j)
                        End If
                    Next
                    ReDim X(newCount - 1)
                    For j = 0 To newCount - 1
                        X(j) = newAngles(j)
                    Next
                    ReDim Me.Y(newCount - 1)
                    For j = 0 To newCount - 1
                        Me.Y(j) = CDec(newIntensities(j))
                    Next
                    ' The anode change below starts from the resampled pattern.
                    cnt = newCount - 1
                    rawIntensities = newIntensities
                    originalAngles = newAngles
                End If
                ' This runs only when the two anode indices differ and the flag is set. Once
                ' inside, the pattern is always resampled, even when the pair matches no branch
                ' and X is unchanged.
                If (iAnodeTypeFrom = iAnodeTypeTo) = False And DoChangeAnode Then
                    ' Each branch maps every angle as 2·asin(k·sin(angle)) in degrees, with k
                    ' fixed by the pair, then sets the Alpha1 and Alpha2 written to the header;
                    ' only some branches also set Ratio. Source index 4 and unlisted pairs change
                    ' nothing here. If k·sin exceeds 1 in magnitude, Asin returns NaN and the
                    ' Decimal arithmetic below throws, giving 1.
                    Select Case iAnodeTypeFrom
                        Case 0
                            If iAnodeTypeTo = 1 Then
                                For j = 0 To cnt Step 1
                                    X(j) = 2 * Asin(12398.4 * Sin(X(j) / 180.0 * Math.PI)) * (180 / Math.PI)
                                Next
                                Alpha1 = -0.299
                                Alpha2 = 0.751
                            ElseIf iAnodeTypeTo = 2 Then
                                For j = 0 To cnt Step 1
                                    X(j) = (360 / Math.PI) * Asin(154050 * Sin(X(j) / 180.0 * Math.PI))
                                Next
                                Alpha1 = -0.74
                                Alpha2 = -0.46
                            End If
                        Case 1
                            If iAnodeTypeTo = 0 Then
                                For j = 0 To cnt Step 1
                                    X(j) = 2 * Asin(154050 * Sin(X(j) / 180.0 * Math.PI)) * (180 / Math.PI)
                                Next
                                Alpha1 = -0.3
                                Alpha2 = 0.751
                                Ratio = -0.299
                            ElseIf iAnodeTypeTo = 2 Then
                                For j = 0 To cnt Step 1
                                    X(j) = 2 * Asin(178892 * Sin(X(j) / 180.0 * Math.PI)) * (180 / Math.PI)
                                Next
                                Alpha1 = -0.42
                                Alpha2 = 0.45
                            End If
                        Case 2
                            If iAnodeTypeTo = 0 Then
                                For j = 0 To cnt Step 1
                                    X(j) = 2 * Asin(208824 * Sin(X(j) / 180.0 * Math.PI)) * (180 / Math.PI)
                                Next
                                Alpha1 = -0.444
                                Alpha2 = 0.392
                                Ratio = 0.00024
                            ElseIf iAnodeTypeTo = 1 Then
                                For j = 0 To cnt Step 1
                                    X(j) = 2 * Asin(229775 * Sin(X(j) / 180.0 * Math.PI)) * (180 / Math.PI)
                                Next
                                Alpha1 = -0.599
                                Alpha2 = 0.58
                            End If
                        Case 3
                            If iAnodeTypeTo = 0 Then
                                For j = 0 To cnt Step 1
                                    X(j) = 2 * Asin(240924 * Sin(X(j) / 180.0 * Math.PI)) * (180 / Math.PI)
                                Next
                                Alpha1 = -0.44
                                Alpha2 = 0.4
                                Ratio = 0.00022
                            ElseIf iAnodeTypeTo = 1 Then
                                For j = 0 To cnt Step 1
                                    X(j) = 2 * Asin(278614 * Sin(X(j) / 180.0 * Math.PI)) * (180 / Math.PI)
                                Next
                                Alpha1 = -0.670
                                Alpha2 = 0.645
                            ElseIf iAnodeTypeTo = 2 Then
                                For j = 0 To cnt Step 1
                                    X(j) = 2 * Asin(208824 * Sin(X(j) / 180.0 * Math.PI)) * (180 / Math.PI)
                                Next
                                Alpha1 = -0.42
                                Alpha2 = 0.45
                            End If
                        Case 5
                            If iAnodeTypeTo = 0 Then
                                For j = 0 To cnt Step 1
                                    ' The constant is divided by lAnodeTypeFromOther, so a zero
                                    ' value makes the factor infinite and the angles NaN.
                                    X(j) = 2 * Asin(12398.4 / lAnodeTypeFromOther * Sin(X(j) / 180.0 * Math.PI)) * (180 / Math.PI)
                                Next
                                Alpha1 = -0.297
                                Alpha2 = 0.75
                                Ratio = -2.0
                            ElseIf iAnodeTypeTo = 1 Then
                                For j = 0 To cnt Step 1
                                    X(j) = 2 * Asin(154050 / lAnodeTypeFromOther * Sin(X(j) / 180.0 * Math.PI)) * (180 / Math.PI)
                                Next
                                Alpha1 = -0.297
                                Alpha2 = 0.75
                            ElseIf iAnodeTypeTo = 2 Then
                                For j = 0 To cnt Step 1
                                    X(j) = 2 * Asin(208824 / lAnodeTypeFromOther * Sin(X(j) / 180.0 * Math.PI)) * (180 / Math.PI)
                                Next
                                Alpha1 = -0.302
                                Alpha2 = 0.79
                            End If
                    End Select

                    '.................resample ..........................................
                    Me.LStart = X(0)
                    Me.LStop = X(cnt)
                    ' difX has one slot per point. The differences fill slots 1 to cnt, the loop
                    ' below shifts them down one slot and the last slot is dropped, which leaves
                    ' exactly cnt gaps.
                    Dim difX(cnt) As Decimal
                    For j = cnt To 1 Step -1
                        difX(j) = X(j) - X(j - 1)
                    Next
                    Dim cnt1 As Integer = UBound(difX)
                    For j = 1 To cnt1
                        difX(j - 1) = difX(j)
                    Next
                    ReDim Preserve difX(UBound(difX) - 1)
                    Dim sum As Decimal = 0.0
                    For j = 0 To difX.Length - 1 Step 1
                        sum = sum + difX(j)
                    Next
                    ' The mean gap telescopes to (X(cnt) − X(0)) / cnt: for X = 10, 10.5, 11.2 the
                    ' gaps 0.5 and 0.7 give LStep 0.6, the same as 1.2 / 2. A single point leaves
                    ' no gaps, and the Decimal division by zero throws, so the call returns 1.
                    Me.LStep = sum / difX.Length
                    newAngles = dataLib.createX0data(CDbl(Me.LStart), CDbl(Me.LStop), CDbl(Me.LStep), newCount)
                    ' The raw intensities are interpolated from the converted, generally uneven
                    ' angles onto this uniform grid.
                    newIntensities = dataLib.CSplineAFunc(X, rawIntensities, cnt + 1, newAngles, newCount)
                    ' From here on the pattern has the newCount points of the new grid.
                    cnt = newCount - 1
                    If LPCorrection Then
                        For j = 0 To cnt Step 1
                            ReDim Preserve lpOld(j)
                            ReDim Preserve lpNew(j)
                            ' Each factor is (1 + cos²θ) / sinθ / sin(θ/2), with θ in degrees,
                            ' taken at the pre-conversion angle and at the new grid angle of the
                            ' same index. From 60 to 90: 1.25 / 0.866 / 0.5 ≈ 2.887 and 1 / 1 /
                            ' 0.707 ≈ 1.414, so the intensity is scaled by about 0.49. Pairing is
                            ' by index, so originalAngles needs at least newCount entries.
                            lpOld(j) = (1.0 + Cos(originalAngles(j) * Math.PI / 180.0) ^ 2.0) / Sin(originalAngles(j) * 2.0 * Math.PI / 360.0) / Sin(originalAngles(j) * Math.PI / 360.0)
                            lpNew(j) = (1.0 + Cos(newAngles(j) * Math.PI / 180.0) ^ 2.0) / Sin(newAngles(j) * 2.0 * Math.PI / 360.0) / Sin(newAngles(j) * Math.PI / 360.0)
                            newIntensities(j) = newIntensities(j) * (lpNew(j) / lpOld(j))
                        Next
                    End If

                    ReDim Me.Y(cnt)
                    For j = 0 To cnt Step 1
                        Me.Y(j) = CDec(newIntensities(j))
                    Next

                End If
                ' With TimePerStep 1 neither conversion would change anything. The two flags act
                ' independently: with TimePerStep 2, a count of 100 becomes 50 under COUNTS2CPS,
                ' and setting both flags divides and then multiplies back.
                If Not TimePerStep = 1.0 Then
                    For j = 0 To Me.Y.GetUpperBound(0)

                        If COUNTS2CPS Then
                            Me.Y(j) = CDec(CDbl(Me.Y(j)) / TimePerStep)
                        End If
                        If CPS2COUNTS Then
                            Me.Y(j) = CDec(CDbl(Me.Y(j)) * TimePerStep)
                        End If

                    Next
                End If




                ' Only entries 0 to 14 are filled, and String.Concat treats the remaining Nothing
                ' entries as empty. The header is therefore a single line of labels and values
                ' with no separators.
                Dim OneLine(22) As String
                OneLine(0) = "_Riquet_data_"

                OneLine(1) = Format(FileDateTime, "yyyy-MM-dd HH:mm:ss")
                OneLine(2) = "_pd_meas_intensity_alph="
                ' These are the values set by the anode branch, if one ran; otherwise they are
                ' whatever the fields held after SetValues.
                OneLine(3) = Format(Alpha1, "0.000")
                OneLine(4) = "_pd_meas_intensity_beta="
                OneLine(5) = Format(Alpha2, "0.000")
                OneLine(6) = "_pd_meas_2theta_range_min="
                ' The range, step and point count describe the pattern after any resampling, not
                ' the input file.
                OneLine(7) = FrmDec(LStart, 4)
                OneLine(8) = "_pd_meas_2theta_range_max="
                OneLine(9) = FrmDec(LStop, 4)
                OneLine(10) = "_pd_meas_2theta_range_inc="
                OneLine(11) = FrmDec(LStep, 4)
                OneLine(12) = "_pd_meas_number_of_points= "
                OneLine(13) = Y.Length.ToString()
                OneLine(14) = "loop_"

                Dim lineText As String = String.Concat(OneLine)
                sw.WriteLine(lineText)
                lineText = ""
                Dim finish As Boolean = False
                Dim last As Integer = Me.Y.GetUpperBound(0)
                Dim i As Integer
                Dim m As Integer
                i = 0
                ' Each pass builds one line of up to six space-separated values, because the inner
                ' loop stops once m passes 5. 14 points give lines of 6, 6 and 2; with 12, the
                ' third pass collects nothing and the empty-line check ends the loop.
                While finish = False
                    m = 0
                    Do
                        If i > last Then
                            finish = True
                            Exit Do
                        Else
                            ' Decimal.ToString follows the current culture, so the decimal
                            ' separator depends on the machine's settings.
                            lineText = lineText & Y(i).ToString() & " "
                        End If
                        i = i + 1
                        m = m + 1
                    Loop Until m > 5
                    If lineText.Length = 0 Then
                        Exit While
                    Else
                        ' Left drops the trailing space, and the line ends with an explicit CR LF
                        ' rather than the writer's own newline.
                        sw.Write(Left(lineText, lineText.Length - 1) & vbCrLf)
                        lineText = ""
                    End If
                End While
                ' An _end line and a blank line close the data block.
                sw.WriteLine("_end")
                sw.WriteLine("")

                sw.Close()

            Catch ex As Exception
                ' sw is still Nothing when the StreamWriter constructor itself threw, for example
                ' on an invalid path.
                If sw IsNot Nothing Then sw.Close()
                ' The message box appears only with ShowErr. The error path returns before
                ' RestroreFileDateTime is called, so FileDateTime is reset only after a successful write.
                If sh = ShowErrors.ShowErr Then
                    MsgBox(ex.Message)
                End If
                FromObjectToFile = 1
                Exit Function
            End Try
            Call RestroreFileDateTime()

            ' The function returns 0 on success and 1 on failure.
            FromObjectToFile = 0

        End Function


    End Structure

End Class

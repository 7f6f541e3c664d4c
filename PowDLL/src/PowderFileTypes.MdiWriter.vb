' Writes the powder pattern held in this structure's fields to a text file, after optionally
' resampling it, moving its angles to another anode and rescaling the counts. An angle axis is
' first built from LStart and LStep, with one point per Y value. Each optional stage then replaces
' Y and the angle arrays with values on a new evenly spaced grid. Y, LStart, LStop, LStep, Alpha1,
' Alpha2 and Ratio are all changed in place, so after the call the structure describes what was
' written. The output is a date line, one header line, and data lines of up to 13 values each.
Imports System.IO
Partial Public Class PowderFileTypes

#Region "Structures MDI"

    Partial Private Structure fileMDI

#Region "FromObjectToFile"

        ''' <summary>
        ''' Returns 0 on success and 14 if any exception is raised along the way. A message box
        ''' appears only when sh is ShowErr, and the StreamWriter replaces any existing file at
        ''' Fname.
        ''' </summary>
        Function FromObjectToFile(ByVal Fname As String, Optional ByVal sh As ShowErrors = ShowErrors.DontShowErr) As Byte
            Dim i As Integer, lastIndex As Integer, iNew As Integer
            Dim originalAngles() As Double
            Dim angles() As Double, counts() As Double
            Dim pol1() As Double, pol2() As Double
            ' This runs before the file is opened, so it takes effect even when opening the file
            ' fails.
            Call PowderFileTypes.SetValues(Alpha1, Alpha2, Ratio, DefaultAlpha1, DefaultAlpha2, DefaultRatio)
            Dim saveStart As Decimal, saveStop As Decimal, saveStep As Decimal
            Dim fs As StreamWriter = Nothing
            Try
                fs = New StreamWriter(Fname)
                ' The original axis values are saved because the stages below overwrite LStart,
                ' LStop and LStep, and resampling falls back to these saved values.
                saveStart = LStart : saveStop = LStop : saveStep = LStep
                ' The number of points comes only from Y. LStop is not used to build the axis.
                lastIndex = Y.GetUpperBound(0)
                ' The axis is accumulated in Decimal, so decimal steps add without binary drift.
                ' For example, start 10 with step 0.02 gives 10.00, 10.02 and 10.04. originalAngles keeps
                ' these original angles for the Lorentz-polarization ratio, while angles may be
                ' overwritten.
                Dim angle As Decimal = saveStart
                For i = 0 To lastIndex
                    ' The arrays grow by one element per pass, so they always match the points
                    ' read so far.
                    ReDim Preserve angles(i), originalAngles(i)
                    angles(i) = CDbl(angle) : originalAngles(i) = CDbl(angle)
                    angle += saveStep
                    ReDim Preserve counts(i)
                    counts(i) = CDbl(Y(i))
                Next
                'ReSampling
                If Transform Then
                    ' Decimal.MinValue marks a limit that is not set. For example, if xmin is
                    ' unset, LStart keeps the saved start while xmax and DeltaX may still change
                    ' the stop and step.
                    If xmin > Decimal.MinValue Then LStart = CDec(xmin) Else LStart = saveStart
                    If xmax > Decimal.MinValue Then LStop = CDec(xmax) Else LStop = saveStop
                    If DeltaX > Decimal.MinValue Then LStep = CDec(DeltaX) Else LStep = saveStep
                    ' iNew is read afterwards as the number of points on the new grid, and that
                    ' count sizes every array below.
                    Dim gridAngles() As Double = dataLib.createX0data(CDbl(LStart), CDbl(LStop), CDbl(LStep), iNew)
                    ' gridCounts holds one value per grid angle, taken from the measured angle and
                    ' count pairs.
                    Dim gridCounts() As Double = dataLib.CSplineAFunc(angles, counts, lastIndex + 1, gridAngles, iNew)
                    For i = 0 To iNew - 1
                        ' itype 1 takes square roots and itype 2 takes base-10 logs, so 100
                        ' becomes 10 or 2. Any other itype keeps the values. A zero or negative
                        ' count under itype 2 gives a non-finite value that CDec cannot convert,
                        ' and the write then ends in the Catch.
                        If itype = 1 Then
                            gridCounts(i) = Math.Sqrt(gridCounts(i))
                        ElseIf itype = 2 Then
                            gridCounts(i) = Math.Log10(gridCounts(i))
                        Else
                            gridCounts(i) = gridCounts(i)
                        End If
                    Next
                    ReDim angles(iNew - 1)
                    For i = 0 To iNew - 1
                        angles(i) = gridAngles(i)
                    Next
                    ' After resampling, Y and angles hold iNew points on the new axis.
                    ReDim Y(iNew - 1)
                    For i = 0 To iNew - 1
                        Y(i) = CDec(gridCounts(i))
                    Next
                    ' The anode change below starts from the resampled pattern.
                    lastIndex = iNew - 1 : counts = gridCounts : originalAngles = gridAngles
                End If
                'ChangeAnode
                If (iAnodeTypeFrom = iAnodeTypeTo) = False And DoChangeAnode Then
                    ' Each branch maps every angle as c * asin(k * sin(angle / c)). A target not
                    ' handled in a branch leaves angles unchanged, but the data is still regridded
                    ' below. Cu2Ka targets set two different alpha values, and Cu1Ka targets set
                    ' both to the same value.
                    Select Case iAnodeTypeFrom
                        ' If k times the sine goes above 1, Asin returns NaN, the Decimal
                        ' conversion below fails and the method returns 14. In this Cu2Ka branch
                        ' Ratio is left as it was, unlike the other source anodes.
                        Case AnodeTypes.Cr
                            If iAnodeTypeTo = AnodeTypes.Cu2Ka Then
                                For i = 0 To lastIndex
                                    angles(i) = 8.0478 * Math.Asin(1.0080 * Math.Sin(angles(i) / 8.0478 * DTR)) * RTD
                                Next
                                Alpha1 = 1.54051 : Alpha2 = 1.54433
                            ElseIf iAnodeTypeTo = AnodeTypes.Cu1Ka Then
                                For i = 0 To lastIndex
                                    angles(i) = 5.47657 * Math.Asin(1.0168 * Math.Sin(angles(i) / 5.47657 * DTR)) * RTD
                                Next
                                Alpha1 = 1.540562 : Alpha2 = 1.540562
                            End If
                        Case AnodeTypes.Fe
                            If iAnodeTypeTo = AnodeTypes.Cu2Ka Then
                                For i = 0 To lastIndex
                                    angles(i) = 8.0478 * Math.Asin(1.2444 * Math.Sin(angles(i) / 8.0478 * DTR)) * RTD
                                Next
                                Alpha1 = 1.54051 : Alpha2 = 1.54433 : Ratio = KaRatio
                            ElseIf iAnodeTypeTo = AnodeTypes.Cu1Ka Then
                                For i = 0 To lastIndex
                                    angles(i) = 5.47657 * Math.Asin(1.2571 * Math.Sin(angles(i) / 5.47657 * DTR)) * RTD
                                Next
                                Alpha1 = 1.540562 : Alpha2 = 1.540562
                            End If
                        Case AnodeTypes.Co
                            If iAnodeTypeTo = AnodeTypes.Cu2Ka Then
                                For i = 0 To lastIndex
                                    angles(i) = 8.0478 * Math.Asin(1.0702 * Math.Sin(angles(i) / 8.0478 * DTR)) * RTD
                                Next
                                Alpha1 = 1.54051 : Alpha2 = 1.54433 : Ratio = KaRatio
                            ElseIf iAnodeTypeTo = AnodeTypes.Cu1Ka Then
                                For i = 0 To lastIndex
                                    angles(i) = 5.47657 * Math.Asin(1.0802 * Math.Sin(angles(i) / 5.47657 * DTR)) * RTD
                                Next
                                Alpha1 = 1.540562 : Alpha2 = 1.540562
                            End If
                        Case AnodeTypes.Mo
                            If iAnodeTypeTo = AnodeTypes.Cu2Ka Then
                                For i = 0 To lastIndex
                                    angles(i) = 8.0478 * Math.Asin(0.4245 * Math.Sin(angles(i) / 8.0478 * DTR)) * RTD
                                Next
                                Alpha1 = 1.54051 : Alpha2 = 1.54433 : Ratio = KaRatio
                            ElseIf iAnodeTypeTo = AnodeTypes.Cu1Ka Then
                                For i = 0 To lastIndex
                                    angles(i) = 5.47657 * Math.Asin(0.4287 * Math.Sin(angles(i) / 5.47657 * DTR)) * RTD
                                Next
                                Alpha1 = 1.540562 : Alpha2 = 1.540562
                            ElseIf iAnodeTypeTo = AnodeTypes.CuKa Then
                                For i = 0 To lastIndex
                                    angles(i) = 5.47657 * Math.Asin(0.4287 * Math.Sin(angles(i) / 5.47657 * DTR)) * RTD
                                Next
                                Alpha1 = 1.540562 : Alpha2 = 1.540562
                            End If
                        Case AnodeTypes.OtherType
                            If iAnodeTypeTo = AnodeTypes.Cu2Ka Then
                                For i = 0 To lastIndex
                                    ' The factor comes from lAnodeTypeFromOther instead of a fixed
                                    ' constant, so that value must be nonzero.
                                    angles(i) = 8.0478 * Math.Asin((1 / CDbl(lAnodeTypeFromOther)) * Math.Sin(angles(i) / 8.0478 * DTR)) * RTD
                                Next
                                Alpha1 = 1.54051 : Alpha2 = 1.54433 : Ratio = KaRatio
                            ElseIf iAnodeTypeTo = AnodeTypes.Cu1Ka Then
                                For i = 0 To lastIndex
                                    angles(i) = 5.47657 * Math.Asin((1 / CDbl(lAnodeTypeFromOther)) * Math.Sin(angles(i) / 5.47657 * DTR)) * RTD
                                Next
                                Alpha1 = 1.540562 : Alpha2 = 1.540562
                            ElseIf iAnodeTypeTo = AnodeTypes.CuKa Then
                                For i = 0 To lastIndex
                                    angles(i) = 5.47657 * Math.Asin((1 / CDbl(lAnodeTypeFromOther)) * Math.Sin(angles(i) / 5.47657 * DTR)) * RTD
                                Next
                                Alpha1 = 1.540562 : Alpha2 = 1.540562
                            End If
                    End Select
                    ' The new range runs from the first to the last remapped angle, which keeps
                    ' the remapped order of the points.
                    LStart = CDec(angles(0)) : LStop = CDec(angles(lastIndex))
                    Dim gaps(lastIndex) As Decimal
                    ' gaps(0) is left empty here. The shift and the shrink below leave exactly lastIndex
                    ' differences.
                    For i = lastIndex To 1 Step -1
                        gaps(i) = CDec(angles(i) - angles(i - 1))
                    Next
                    For i = 1 To UBound(gaps)
                        gaps(i - 1) = gaps(i)
                    Next
                    ReDim Preserve gaps(UBound(gaps) - 1)
                    ' Nothing sets the Decimal to 0.
                    Dim sum As Decimal = Nothing
                    For i = 0 To gaps.Length - 1
                        sum += gaps(i)
                    Next
                    ' With a single point no gaps remain, so this division by zero sends control
                    ' to the Catch.
                    LStep = sum / gaps.Length
                    ' The remapped data is regridded from LStart to LStop at the mean step, so the
                    ' axis written in the header can be rebuilt from the start, step and count.
                    Dim gridAngles() As Double = dataLib.createX0data(CDbl(LStart), CDbl(LStop), CDbl(LStep), iNew)
                    Dim gridCounts() As Double = dataLib.CSplineAFunc(angles, counts, lastIndex + 1, gridAngles, iNew)
                    ' From here on the pattern has the iNew points of the new grid.
                    lastIndex = iNew - 1
                    If LPCorrection Then
                        For i = 0 To lastIndex
                            ReDim Preserve pol1(i), pol2(i)
                            ' Each factor is (1 + cos²θ) / (sin θ · sin(θ/2)), with θ being the
                            ' angle times DTR. The count is scaled by the factor at the new angle
                            ' divided by the factor at the original angle with the same index.
                            pol1(i) = (1 + Math.Cos(originalAngles(i) * DTR / 1) ^ 2) / Math.Sin(originalAngles(i) * 2 * DTR / 2) / Math.Sin(originalAngles(i) * DTR / 2)
                            pol2(i) = (1 + Math.Cos(gridAngles(i) * DTR / 1) ^ 2) / Math.Sin(gridAngles(i) * 2 * DTR / 2) / Math.Sin(gridAngles(i) * DTR / 2)
                            gridCounts(i) = gridCounts(i) * (pol2(i) / pol1(i))
                        Next
                    End If
                    ' Y is resized to the regridded length, so pointCount in the header matches
                    ' the data that is written.
                    ReDim Y(lastIndex)
                    For i = 0 To lastIndex
                        Y(i) = CDec(gridCounts(i))
                    Next
                End If
                ' A zero TimePerStep skips both conversions instead of dividing by zero. For
                ' example, 600 counts with TimePerStep 2 become 300 with COUNTS2CPS, and 1200 with
                ' CPS2COUNTS. If both flags are set, each value is divided and then multiplied
                ' back.
                If PowderFileTypes.TimePerStep <> CDbl(0) Then
                    For i = 0 To Y.GetUpperBound(0)
                        If COUNTS2CPS Then Y(i) = CDec(CDbl(Y(i)) / TimePerStep)
                        If CPS2COUNTS Then Y(i) = CDec(CDbl(Y(i)) * TimePerStep)
                    Next
                End If
                fs.WriteLine(Format(FileDateTime, ""))
                Dim pointCount As Integer = Y.Length
                ' The header uses the final LStart, LStep and LStop, together with Alpha1 as set
                ' by the anode change.
                fs.WriteLine(FormHeader(120, 1, LStart) & FormHeader(121, 1, LStep) & _
                "<1037%" & ControlChars.CrLf & CStr(Alpha1) & Format(Alpha1, "") & "%" & FormHeader(120, 1, LStop) & _
                FormHeader(135, 1, CDec(pointCount)))
                ' Each pass of the loop writes one line of at most 13 values. For example, 30
                ' points give lines of 13, 13 and 4. When the count is an exact multiple of 13,
                ' such as 26, the last pass finds j past imax at once and writes an empty line.
                Dim done As Boolean = CBool(0), imax As Integer = Y.GetUpperBound(0), j As Integer = 0
                Dim dataLine As String = String.Empty, i1 As Integer
                Do Until done
                    For i1 = 0 To 12
                        If j > imax Then done = CBool(1) : Exit For
                        dataLine += FormHeader(61, 1, Y(j))
                        j += 1
                    Next
                    fs.WriteLine(dataLine)
                    dataLine = ""
                Loop
                ' The Catch also closes the writer, so the file is released on both paths.
                fs.Close()
            Catch ex As System.Exception
                If fs IsNot Nothing Then fs.Close()
                If sh = ShowErrors.ShowErr Then MsgBox(ex.Message)
                Return 14
            End Try
            Return 0
        End Function
#End Region
    End Structure

#End Region
End Class

' Writes the structure's powder pattern to an XDA text file, optionally resampling it,
' transforming its intensities, converting its angle axis to another anode and scaling between
' counts and counts per second. An angle axis is first built from LStart, LStep and the length of
' Y. A Transform then resamples onto a grid from xmin, xmax and DeltaX. An anode change maps each
' angle through Bragg's law, recomputes start, stop and mean step, re-interpolates and optionally
' applies an LP ratio. Y, LStart, LStop, LStep and the anode fields are overwritten along the way,
' so the structure ends up describing what was written.
Imports System.IO

Partial Public Class PowderFileTypes
    Partial Private Structure fileXDA
        ''' <summary>
        ''' Returns Normal after the file is closed and Error on any exception. Changes already made
        ''' to Y, LStart, LStop, LStep, Alpha1, Alpha2 and Ratio stay in place even when a later
        ''' step throws.
        ''' </summary>
        Public Function FromObjectToFile(ByVal Fname As String, Optional ByVal sh As ShowErrors = ShowErrors.DontShowErr) As ExitStates
            Dim f As StreamWriter = Nothing
            Try
                f = New StreamWriter(Fname)

                ' The axis values are saved first because Transform overwrites LStart, LStop and
                ' LStep. A zero or negative xmin, xmax or DeltaX falls back to these saved values.
                dim LS as decimal = LStart, LE as decimal = LStop, LST as decimal = LStep
                dim xtheta(), originalAngles(), yint(), intensities(), lpNew() as double, lpOld() as double
                
                dim k as integer, currentAngle as decimal, newAngles() as double, newCount as integer, j as integer
                
                ' lastIndex is the upper bound of Y. It follows each new grid, and the anode loops below
                ' use it as their last index.
                Dim lastIndex As Integer = UBound(Y)

                ' The axis is accumulated in Decimal so that repeated additions of LST do not
                ' drift. originalAngles keeps the angles from before the anode change for the LP
                ' correction, and intensities keeps the intensities that the anode change reads.
                currentAngle = LS
                ' With LS = 10, LST = 0.02 and three points in Y, xtheta becomes 10, 10.02 and
                ' 10.04. The axis length is set by Y, not by LE.
                For k = 0 To lastIndex Step 1
                    ReDim Preserve xtheta(k), originalAngles(k)
                    xtheta(k) = CDbl(currentAngle)
                    originalAngles(k) = CDbl(currentAngle)
                    currentAngle = currentAngle + LST
                    ReDim Preserve intensities(k)
                    intensities(k) = Y(k)
                Next k

                ' Transform data
                If (Transform = True) Then

                    'LStart,LStop,LSTep
                    If (xmin > 0) Then LStart = CDec(xmin) Else LStart = LS
                    If (xmax > 0) Then LStop = CDec(xmax) Else LStop = LE
                    If (DeltaX > 0) Then LStep = CDec(DeltaX) Else LStep = LST

                    'new data - number xdat and ydat
                    newAngles = dataLib.createX0data(CDbl(LStart), CDbl(LStop), CDbl(LStep), newCount)
                    ' createX0data builds the new grid and sets newCount. The spline call gets
                    ' lastIndex + 1 as the count of source points and returns one intensity per
                    ' new angle.
                    yint = dataLib.CSplineAFunc(xtheta, intensities, lastIndex + 1, newAngles, newCount)

                    ' intensity recalc:    
                    For k = 0 To (newCount - 1)
                        ' itype 2 takes the base-10 log and itype 1 the square root of each
                        ' resampled value, and any other itype leaves it unchanged. A zero or
                        ' negative value under the log, or a negative one under the root, gives an
                        ' infinity or NaN that CDec rejects, so the method returns Error.
                        If (itype = 2) Then
                            yint(k) = Math.Log10(yint(k))
                        ElseIf (itype = 1) Then
                            yint(k) = Math.Sqrt(yint(k))
                        Else
                            yint(k) = yint(k)
                        End If
                    Next k

                    'define new counts and x-scale
                    ReDim xtheta(newCount - 1)
                    ' xtheta is resized to the new grid so that the anode change reads the
                    ' resampled angles.
                    For j = 0 To (newCount - 1)
                        xtheta(j) = newAngles(j)
                    Next j


                    ' Y is replaced, so the resampled pattern is what gets written when no anode
                    ' change follows.
                    ReDim Y(newCount - 1)
                    For j = 0 To (newCount - 1)
                        Y(j) = CDec(yint(j))
                    Next j

                    ' The anode change below starts from the resampled pattern.
                    lastIndex = newCount - 1
                    intensities = yint
                    originalAngles = newAngles

                End If

                ' VB evaluates iAnodeTypeFrom = iAnodeTypeTo first, so this branch runs only when
                ' the two anode types differ and DoChangeAnode is set.
                If iAnodeTypeFrom = iAnodeTypeTo = False And DoChangeAnode = True Then
                    'DoChangeAnode
                    Dim spacings() As Decimal, d As Decimal

                    ' Each branch takes the sine of the half angle, computed as Sin(2θ/180·π/2),
                    ' scales it by the ratio of target to source wavelength constant, and Asin
                    ' gives the new half angle. From Cu to Cr, a 2θ of 30° gives sin 15° ≈ 0.2588
                    ' × 1.4846 ≈ 0.3842, a half angle of about 22.6°, which is then doubled and
                    ' scaled by RTD. A pair with no branch leaves xtheta and the Alpha values
                    ' unchanged, but the step is still recomputed and the data re-interpolated.
                    Select Case iAnodeTypeFrom
                        Case 0 'From Cr
                            If iAnodeTypeTo = 1 Then 'to Cu
                                For k = 0 To lastIndex
                                    xtheta(k) = 2 * Math.Asin((1.541862 / 2.28909657) * Math.Sin((xtheta(k) / 180.0) * (Math.PI / 2.0))) * RTD
                                Next k
                                Alpha1 = 1.541862
                                Alpha2 = 1.544426
                            ElseIf iAnodeTypeTo = 2 Then 'to Co
                                For k = 0 To lastIndex
                                    ' Scaling by 360/π turns the radian half angle straight into
                                    ' degrees of 2θ.
                                    xtheta(k) = (360.0 / Math.PI) * Math.Asin((1.78901 / 2.28909657) * Math.Sin((xtheta(k) / 180.0) * (Math.PI / 2.0)))
                                Next k
                                Alpha1 = 1.788965
                                Alpha2 = CoKa2
                            End If

                        Case 1 'From Cu
                            If iAnodeTypeTo = 0 Then 'to Cr
                                For k = 0 To lastIndex
                                    xtheta(k) = 2 * Math.Asin((2.28909657 / 1.541862) * Math.Sin((xtheta(k) / 180.0) * (Math.PI / 2.0))) * RTD
                                Next k
                                Alpha1 = CrKa1
                                Alpha2 = 2.293606
                                ' Ratio is assigned only when the target is Cr. For Cu and Co
                                ' targets it keeps its previous value.
                                Ratio = 0.497
                            ElseIf iAnodeTypeTo = 2 Then 'to Co
                                For k = 0 To lastIndex
                                    xtheta(k) = 2 * Math.Asin((1.78901 / 1.541862) * Math.Sin((xtheta(k) / 180.0) * (Math.PI / 2.0))) * RTD
                                Next k
                                Alpha1 = 1.788965
                                Alpha2 = CoKa2
                            End If

                        Case 2 'From Co
                            If iAnodeTypeTo = 0 Then 'to Cr
                                For k = 0 To lastIndex
                                    xtheta(k) = 2 * Math.Asin((2.28909657 / 1.788965) * Math.Sin((xtheta(k) / 180.0) * (Math.PI / 2.0))) * RTD
                                Next k
                                Alpha1 = CrKa1
                                Alpha2 = 2.293606
                                Ratio = 0.497
                            ElseIf iAnodeTypeTo = 1 Then 'to Cu
                                For k = 0 To lastIndex
                                    xtheta(k) = 2 * Math.Asin((1.541862 / 1.788965) * Math.Sin((xtheta(k) / 180.0) * (Math.PI / 2.0))) * RTD
                                Next k
                                Alpha1 = 1.541862
                                Alpha2 = 1.544426
                            End If
                        Case 3 'From Fe
                            If iAnodeTypeTo = 0 Then 'to Cr
                                For k = 0 To lastIndex
                                    xtheta(k) = 2 * Math.Asin((2.28909657 / 1.936041) * Math.Sin((xtheta(k) / 180.0) * (Math.PI / 2.0))) * RTD
                                Next k
                                Alpha1 = CrKa1
                                Alpha2 = 2.293606
                                Ratio = 0.497
                            ElseIf iAnodeTypeTo = 1 Then 'to Cu
                                For k = 0 To lastIndex
                                    xtheta(k) = 2 * Math.Asin((1.541862 / 1.936041) * Math.Sin((xtheta(k) / 180.0) * (Math.PI / 2.0))) * RTD
                                Next k
                                Alpha1 = 1.541862
                                Alpha2 = 1.544426
                            ElseIf iAnodeTypeTo = 2 Then 'to Co
                                For k = 0 To lastIndex
                                    xtheta(k) = 2 * Math.Asin((1.788965 / 1.936041) * Math.Sin((xtheta(k) / 180.0) * (Math.PI / 2.0))) * RTD
                                Next k
                                Alpha1 = 1.788965
                                Alpha2 = CoKa2
                            End If
                        Case 5 'From other
                            If iAnodeTypeTo = 0 Then 'to Cr
                                For k = 0 To lastIndex
                                    ' For source type 5, the source wavelength is read from
                                    ' lAnodeTypeFromOther instead of a fixed constant.
                                    xtheta(k) = 2 * Math.Asin(2.28909657 / CDbl(lAnodeTypeFromOther) * Math.Sin((xtheta(k) / 180.0) * (Math.PI / 2.0))) * RTD
                                Next k
                                Alpha1 = CrKa1
                                Alpha2 = 2.293606
                                Ratio = 0.497
                            ElseIf iAnodeTypeTo = 1 Then 'to Cu
                                For k = 0 To lastIndex
                                    xtheta(k) = 2 * Math.Asin(1.541862 / CDbl(lAnodeTypeFromOther) * Math.Sin((xtheta(k) / 180.0) * (Math.PI / 2.0))) * RTD
                                Next k
                                Alpha1 = 1.541862
                                Alpha2 = 1.544426
                            ElseIf iAnodeTypeTo = 2 Then 'to Co
                                For k = 0 To lastIndex
                                    xtheta(k) = 2 * Math.Asin(1.788965 / CDbl(lAnodeTypeFromOther) * Math.Sin((xtheta(k) / 180.0) * (Math.PI / 2.0))) * RTD
                                Next k
                                Alpha1 = 1.788965
                                Alpha2 = CoKa2
                            End If
                    End Select

                    'recalc the step:
                    LStart = CDec(xtheta(0))
                    ' Where the scaled sine exceeds 1, Math.Asin returns NaN. If that NaN lands on
                    ' the first or last point, these CDec conversions throw and the method returns
                    ' Error.
                    LStop = CDec(xtheta(lastIndex))

                    ReDim spacings(lastIndex)
                    ' spacings(k) holds the gap below point k, and spacings(0) stays unused.
                    For k = lastIndex To 1 Step -1
                        ' The gaps are taken in Decimal. The sine mapping is not linear, so an
                        ' evenly spaced input axis gives unequal gaps here.
                        spacings(k) = CDec(xtheta(k) - xtheta(k - 1))
                    Next

                    For k = 1 To UBound(spacings) Step 1
                        ' The shift moves each gap down one slot, so spacings(k) becomes the gap
                        ' between points k and k+1. The last slot keeps a duplicate, which the
                        ' ReDim below drops.
                        spacings(k - 1) = spacings(k)
                    Next

                    ' After the shift, spacings holds exactly lastIndex gaps. With a single point it becomes
                    ' empty, and the Decimal division below throws.
                    ReDim Preserve spacings(UBound(spacings) - 1)

                    d = 0
                    For k = 0 To (spacings.Length - 1)
                        d = d + spacings(k)
                    Next k

                    ' LStep is the mean gap, which up to Decimal rounding equals (LStop − LStart)
                    ' / lastIndex. For converted angles 10, 10.5 and 11.2 the gaps are 0.5 and
                    ' 0.7, so d = 1.2 and LStep = 0.6.
                    LStep = d / CDec(spacings.Length)

                    'end recalc the step:

                    'interpolate :.
                    newAngles = dataLib.createX0data(CDbl(LStart), CDbl(LStop), CDbl(LStep), newCount)
                    ' Interpolates the intensities at the converted angles onto an evenly
                    ' spaced grid.
                    yint = dataLib.CSplineAFunc(xtheta, intensities, lastIndex + 1, newAngles, newCount)
                    ' From here on the pattern has the newCount points of the new grid.
                    lastIndex = newCount - 1

                    '.
                    If LPCorrection = True Then
                        'do the LPCorrection:
                        For k = 0 To lastIndex
                            ' Each factor is 1 + cos²2θ divided twice by sin θ. It is evaluated at
                            ' the pre-change angle and at the new grid angle with the same index,
                            ' and the intensity is multiplied by the new-to-old ratio.
                            ReDim Preserve lpOld(k), lpNew(k)
                            lpOld(k) = (1 + Math.Cos(originalAngles(k) * Math.PI / 180.0) ^ 2) / Math.Sin(originalAngles(k) * 0.5 * Math.PI / 180.0) / Math.Sin(originalAngles(k) * Math.PI / 360.0)
                            lpNew(k) = (1 + Math.Cos(newAngles(k) * Math.PI / 180.0) ^ 2) / Math.Sin(newAngles(k) * 0.5 * Math.PI / 180.0) / Math.Sin(newAngles(k) * Math.PI / 360.0)
                            yint(k) = yint(k) * (lpNew(k) / lpOld(k))
                        Next k
                    End If

                    ' Y now holds the converted pattern on the new grid, matching the LStart and
                    ' LStep set above.
                    ReDim Y(lastIndex)
                    For j = 0 To lastIndex
                        Y(j) = CDec(yint(j))
                    Next j

                End If

                ' A zero TimePerStep skips both conversions. If COUNTS2CPS and CPS2COUNTS are both
                ' set, each value is divided and then multiplied by the same time.
                If Not TimePerStep = 0 Then
                    For i As Integer = 0 To UBound(Y)
                        If COUNTS2CPS Then Y(i) = Y(i) / TimePerStep
                        If CPS2COUNTS Then Y(i) = Y(i) * TimePerStep
                    Next i
                End If

                'Write data
                Call f.WriteLine("XDA")
                ' The header carries the axis as it stands after any resampling or anode change.
                Call f.WriteLine(FormHeader(10, 4, LStart, LStop, LStep, 1) & " ")

                Dim EndOfBlock As Boolean = False
                Dim Size As Integer = UBound(Y)
                Dim CountData As Integer = 0, lastString As String = String.Empty
                Dim ColCount As Integer
                ' Values are written eleven per line (ColCount 0 to 10), each followed by two
                ' spaces, and each line ends with one more space. When the point count is a
                ' multiple of 11, the last pass finds no data and writes a line holding only that
                ' space. For example, 22 points give two full lines and a third blank one.
                Do While (EndOfBlock = False)
                    For ColCount = 0 To 10
                        If CountData > Size Then
                            EndOfBlock = True
                            Exit For
                        Else
                            lastString = lastString & FormHeader(10, 2, Y(CountData)) & "  "
                            CountData = CountData + 1
                        End If
                    Next
                    Call f.WriteLine(lastString & " ")
                    lastString = ""
                Loop
                ' The writer is closed before Normal is returned. The Catch closes it too, so the
                ' file is released when any step above throws.
                f.Close()

            Catch ex As Exception
                If f IsNot Nothing Then f.Close()
                ' The exception is swallowed either way, and callers see only the Error state.
                If sh = ShowErrors.ShowErr Then MsgBox(ex.Message)
                Return ExitStates.Error
            End Try
            Return ExitStates.Normal
        End Function
    End Structure

End Class

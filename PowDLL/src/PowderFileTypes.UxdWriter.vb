Imports System.IO
Imports System.Text
Imports System.Math
Imports System.Runtime.InteropServices
Imports Ionic.Zip
Partial Public Class PowderFileTypes

#Region ".UXD "
    Partial Private Structure fileUXD
#Region "Methods"

        ''' <summary>
        ''' Writes the scan to Fname and returns 1 on success or 0 if any step throws. A message box
        ''' appears only when sh is ShowErr. On failure the 999 resets and the trace entry are skipped.
        ''' </summary>
        Public Function FromObjectToFile(ByVal Fname As String, Optional ByVal sh As ShowErrors = ShowErrors.DontShowErr) As Byte
            Dim X() As Double
            Dim y() As Double
            Dim originalAngles() As Double
            Dim gridCount As Integer
            Dim oldFactor() As Double
            Dim newFactor() As Double

            SetValues(Alpha1, Alpha2, Ratio, DefaultAlpha1, DefaultAlpha2, DefaultRatio)

            Dim objWriter As System.IO.StreamWriter = Nothing
            Try
                objWriter = New System.IO.StreamWriter(Fname)
                Dim angle As Decimal
                ' The original start, stop and step are kept so Transform can fall back to them
                ' when xmin, xmax or DeltaX is not positive.
                Dim lstartT = LStart
                Dim lstopT = LStop
                Dim lstepT = LStep

                Dim i As Integer
                Dim Nmax As Integer = UBound(Me.Y)
                ' The angle is built up as a Decimal, so repeated steps do not drift. For example,
                ' start 10 and step 0.02 give exactly 10, 10.02 and 10.04.
                angle = lstartT

                Dim gridAngles() As Double
                Dim gridCounts() As Double
                Dim outputLine As String
                Dim done As Boolean
                Dim Nmaxt As Integer
                Dim j As Integer
                Dim k As Integer

                For i = 0 To Nmax
                    ReDim Preserve X(i)
                    ' originalAngles keeps the angles from before the anode change. The polarization
                    ' correction later uses them as the source angles even after X has been
                    ' converted.
                    ReDim Preserve originalAngles(i)
                    X(i) = CDbl(angle)
                    originalAngles(i) = CDbl(angle)
                    angle = angle + LStep
                    ReDim Preserve y(i)
                    y(i) = CDbl(Me.Y(i))

                Next
                ' Resampling runs before the anode conversion, so the conversion works on the new
                ' grid.
                If Transform Then
                    If xmin > 0 Then
                        LStart = xmin
                    Else
                        LStart = lstartT
                    End If
                    If xmax > 0 Then
                        LStop = xmax
                    Else
                        LStop = lstopT
                    End If
                    If DeltaX > 0 Then
                        LStep = DeltaX
                    Else
                        LStep = lstepT
                    End If
                    ' gridCount is used afterwards as the number of grid points in gridAngles and gridCounts.
                    gridAngles = dataLib.createX0data(CDbl(LStart), CDbl(LStop), CDbl(LStep), gridCount)
                    gridCounts = dataLib.CSplineAFunc(X, y, Nmax + 1, gridAngles, gridCount)

                    For i = 0 To gridCount - 1
                        If itype = 1 Then
                            gridCounts(i) = Sqrt(gridCounts(i))
                        ElseIf itype = 2 Then
                            gridCounts(i) = Log10(gridCounts(i))
                        Else
                            gridCounts(i) = gridCounts(i)
                        End If
                    Next

                    ' X is replaced by the new grid, so the anode block and the header see the
                    ' resampled angles.
                    ReDim X(gridCount - 1)
                    For i = 0 To gridCount - 1
                        X(i) = gridAngles(i)
                    Next
                    ReDim Me.Y(gridCount - 1)
                    For i = 0 To gridCount - 1
                        Me.Y(i) = CDec(gridCounts(i))
                    Next
                    ' The anode change below starts from the resampled pattern.
                    Nmax = gridCount - 1
                    y = gridCounts
                    originalAngles = gridAngles
                End If
                ' If the pair of anodes has no branch below, X stays unchanged. The step is still
                ' recomputed and the data still rebinned.
                If iAnodeTypeFrom <> iAnodeTypeTo And DoChangeAnode = True Then
                    Dim gaps() As Decimal
                    Dim sum As Decimal
                    Select Case iAnodeTypeFrom
                        Case AnodeSubType.Cu
                            If iAnodeTypeTo = AnodeSubType.Ag Then
                                For i = 0 To Nmax 'assume a constant background and no attenuation
                                    ' Each branch maps 2θ through the arcsine of a scaled sin θ.
                                    ' Where the scaled value exceeds 1, Math.Asin returns NaN for
                                    ' that point.
                                    X(i) = 44.213 * Asin(44.513 * Sin(X(i) / 2 * DTR)) * RTD
                                Next
                                Alpha1 = 0.38
                                Alpha2 = 0.38
                            ElseIf iAnodeTypeTo = AnodeSubType.Mo Then
                                For i = 0 To Nmax 'assume a constant background and no attenuation
                                    X(i) = 22.703 * Asin(22.845 * Sin(X(i) / 2 * DTR)) * RTD
                                Next
                                Alpha1 = 0.711
                                Alpha2 = 0.711
                            End If
                        Case AnodeSubType.Mo

                            If iAnodeTypeTo = AnodeSubType.Cu Then
                                For i = 0 To Nmax 'assume a constant background and no attenuation
                                    X(i) = 23.354 * Asin(23.176 * Sin(X(i) / 2 * DTR)) * RTD
                                Next
                                Alpha1 = 1.54051
                                Alpha2 = 1.54433
                                Ratio = KaRatio
                            ElseIf iAnodeTypeTo = AnodeSubType.Co Then
                                For i = 0 To Nmax 'assume a constant background and no attenuation
                                    X(i) = 25.511 * Asin(25.561 * Sin(X(i) / 2 * DTR)) * RTD
                                Next
                                Alpha1 = 1.79285
                                Alpha2 = 1.79678
                            End If
                        Case AnodeSubType.Co

                            If iAnodeTypeTo = AnodeSubType.Cu Then
                                For i = 0 To Nmax 'assume a constant background and no attenuation
                                    X(i) = 26.854 * Asin(26.658 * Sin(X(i) / 2 * DTR)) * RTD
                                Next
                                Alpha1 = 1.54051
                                Alpha2 = 1.54433
                                Ratio = KaRatio
                            ElseIf iAnodeTypeTo = AnodeSubType.Ag Then
                                For i = 0 To Nmax 'assume a constant background and no attenuation
                                    X(i) = 51.147 * Asin(51.862 * Sin(X(i) / 2 * DTR)) * RTD
                                Next
                                Alpha1 = 0.38
                                Alpha2 = 0.38
                            End If
                        Case AnodeSubType.Ag

                            If iAnodeTypeTo = AnodeSubType.Cu Then
                                For i = 0 To Nmax 'assume a constant background and no attenuation
                                    X(i) = 60.368 * Asin(59.29 * Sin(X(i) / 2 * DTR)) * RTD
                                Next
                                Alpha1 = 1.54051
                                Alpha2 = 1.54433
                                Ratio = KaRatio
                            ElseIf iAnodeTypeTo = AnodeSubType.Co Then
                                For i = 0 To Nmax 'assume a constant background and no attenuation
                                    X(i) = 40.753 * Asin(40.814 * Sin(X(i) / 2 * DTR)) * RTD
                                Next
                                Alpha1 = 1.79285
                                Alpha2 = 1.79678
                            ElseIf iAnodeTypeTo = AnodeSubType.Mo Then
                                For i = 0 To Nmax 'assume a constant background and no attenuation
                                    X(i) = 2 * Asin(1.2705 * Sin(X(i) / 2 * DTR)) * RTD
                                Next
                                Alpha1 = 0.711
                                Alpha2 = 0.711
                            End If
                        Case AnodeSubType.Other

                            If iAnodeTypeTo = AnodeSubType.Cu Then
                                For i = 0 To Nmax 'assume a constant background and no attenuation
                                    ' lAnodeTypeFromOther divides the sine term. A zero value
                                    ' makes the argument infinite and the angle NaN.
                                    X(i) = 45.602 * Asin(22.95 / CDbl(lAnodeTypeFromOther) * Sin(X(i) / 2 * DTR)) * RTD 'for the 114.7mm rad
                                Next
                                Alpha1 = 1.54433
                                Alpha2 = 1.54433
                                Ratio = KaRatio
                            ElseIf iAnodeTypeTo = AnodeSubType.Co Then
                                For i = 0 To Nmax 'assume a constant background and no attenuation
                                    X(i) = 29.502 * Asin(14.85 / CDbl(lAnodeTypeFromOther) * Sin(X(i) / 2 * DTR)) * RTD 'for the 114.7mm rad
                                Next
                                Alpha1 = 1.79285
                                Alpha2 = 1.79285
                            ElseIf iAnodeTypeTo = AnodeSubType.Mo Then
                                For i = 0 To Nmax 'assume a constant background and no attenuation
                                    X(i) = 2 * Asin(0.7107 / CDbl(lAnodeTypeFromOther) * Sin(X(i) / 2 * DTR)) * RTD
                                Next
                                Alpha1 = 0.711
                                Alpha2 = 0.711
                            End If

                    End Select
                    ' The new range comes from the converted end points, because the mapping is
                    ' not linear in 2θ.
                    LStart = X(0)
                    LStop = X(Nmax)
                    ReDim gaps(Nmax)
                    ' gaps(i) holds the gap before point i, and gaps(0) stays 0.
                    For i = Nmax To 1 Step -1
                        gaps(i) = X(i) - X(i - 1)
                    Next
                    ' These lines shift left by one and then trim, which drops the zero and keeps
                    ' all Nmax gaps.
                    For i = 1 To UBound(gaps)
                        gaps(i - 1) = gaps(i)
                    Next
                    ' With a single point, the later division throws, and the function returns 0.
                    ReDim Preserve gaps(UBound(gaps) - 1)

                    sum = 0
                    For i = 0 To gaps.Length - 1
                        sum += gaps(i)
                    Next
                    ' The new step is the mean of the gaps. For example, gaps of 0.021
                    ' and 0.023 give a step of 0.022.
                    LStep = Decimal.Divide(sum, gaps.Length)
                    gridAngles = dataLib.createX0data(CDbl(LStart), CDbl(LStop), CDbl(LStep), gridCount)
                    gridCounts = dataLib.CSplineAFunc(X, y, Nmax + 1, gridAngles, gridCount)
                    ' From here on the pattern has the gridCount points of the new grid.
                    Nmax = gridCount - 1
                    ' Each intensity is scaled by the factor at its new angle over the factor at
                    ' its original angle originalAngles(i).
                    If LPCorrection = True Then
                        For i = 0 To Nmax
                            ReDim Preserve oldFactor(i)
                            ReDim Preserve newFactor(i)
                            oldFactor(i) = (1.0 + Cos(originalAngles(i) * PI / 180) ^ 2) / Sin(originalAngles(i) * 2 * PI / 360) / Sin(originalAngles(i) * PI / 360)
                            newFactor(i) = (1.0 + Cos(gridAngles(i) * PI / 180) ^ 2) / Sin(gridAngles(i) * 2 * PI / 360) / Sin(gridAngles(i) * PI / 360)
                            gridCounts(i) = gridCounts(i) * (newFactor(i) / oldFactor(i))
                        Next
                    End If

                    ReDim Me.Y(Nmax)
                    For i = 0 To Nmax
                        Me.Y(i) = CDec(gridCounts(i))
                    Next
                End If
                ' A zero TimePerStep skips both conversions, which avoids a division by zero. If
                ' both flags are set, the value is divided and then multiplied back.
                If TimePerStep <> 0 Then
                    For m As Integer = 0 To UBound(Me.Y)
                        If COUNTS2CPS Then
                            Me.Y(m) = CDec(CDbl(Me.Y(m)) / TimePerStep)
                        End If

                        If CPS2COUNTS Then
                            Me.Y(m) = CDec(CDbl(Me.Y(m)) * TimePerStep)
                        End If
                    Next
                End If
                outputLine = "X"
                ' 999 marks an unset radius or step time. The header then omits the radius and
                ' uses the default text for the step time.
                If DefaultGoniometerRadius <> 999 Then
                    outputLine = outputLine & mgr.getstring(24100) & CStr(DefaultGoniometerRadius)
                Else
                    outputLine = outputLine & ""
                End If
                outputLine = outputLine & mgr.getstring(24102) & Format(FileDateTime, "") & _
                    ";Scan Mode      189    (Coupled TwoTheta/Theta)" & Format(Alpha1, "") & _
                    mgr.getstring(24106) & Format(Alpha2, "") & _
                    mgr.getstring(24107) & Format(Ratio, "") & _
                    mgr.getstring(24108) & Str(Alpha1) & mgr.getstring(24109)
                If DefaultCommonStepTime <> 999 Then
                    outputLine = outputLine & mgr.getstring(24110) & CStr(DefaultCommonStepTime)
                Else
                    outputLine = outputLine & mgr.getstring(24111)
                End If
                outputLine = outputLine & ";Start Theta    7" & Format(LStart, "") & _
                    ";Stepsize       " & Format(LStep, "") & _
                    ";Start Angle    6" & Format(LStart / 2, "") & _
                    ";Start Angle 2Theta    " & Format(LStart, "")
                objWriter.WriteLine(outputLine)
                outputLine = ""
                done = False
                ' One intensity is written per line because the inner loop runs once. When j
                ' passes the last index, one empty line is still written, so the file ends with a
                ' blank line.
                Nmaxt = UBound(Me.Y)
                j = 0
                Do While Not done
                    For k = 0 To 0
                        If j > Nmaxt Then
                            done = True
                            Exit For
                        End If
                        outputLine = outputLine & FormHeader(12, 2, Me.Y(j))
                        j += 1
                    Next
                    objWriter.WriteLine(outputLine)
                    outputLine = ""
                Loop
                objWriter.Close()
                ' Both defaults return to the unset marker only after a successful write, so the
                ' next file does not inherit them.
                DefaultGoniometerRadius = 999 'always reset 
                DefaultCommonStepTime = 999 'always reset
            Catch ex As Exception
                If objWriter IsNot Nothing Then objWriter.Close()
                Select Case sh
                    Case ShowErrors.ShowErr
                        Dim OK As MsgBoxResult = MsgBox(ex.Message, MsgBoxStyle.OkOnly)
                End Select
                Return 0

            End Try
            ' Logging happens only on the success path.
            Trace.TraceInformation(Fname)
            Return 1
        End Function
#End Region
    End Structure
#End Region 'File .UXD
End Class

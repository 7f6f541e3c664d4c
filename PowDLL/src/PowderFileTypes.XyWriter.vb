' Writes a powder pattern held in this structure to a text file as comma-separated angle,intensity
' lines, optionally reshaping it first. The angle axis is rebuilt from LStart and LStep over
' YValues. With Transform set, the pattern is spline-resampled onto a grid from xmin, xmax and
' DeltaX, and itype may take the square root or log10 of the intensities. An anode change then
' maps each angle to another wavelength, re-derives the grid, resamples again and may rescale by a
' Lorentz-polarization ratio, before optional counts/cps scaling by TimePerStep. LStart, LStop,
' LStep and YValues are overwritten in place, and Alpha1, Alpha2 and Ratio are too when the anode
' changes.
Imports PowDLL.PowderFileTypes.FileHeader
Imports System.IO

Partial Public Class PowderFileTypes

    Partial Private Structure fileXY


        ''' <summary>
        ''' Returns FunctionStatus.FINISHED as a Byte, or ERROR_FINISHED if anything throws;
        ''' File.CreateText creates or overwrites Fname before any processing.
        ''' </summary>
        Function FromObjectToFile(ByVal Fname As String, Optional sh As ShowErrors = ShowErrors.DontShowErr) As Byte

            Dim sw As StreamWriter = Nothing
            Try
                sw = File.CreateText(Fname)
                Dim n As Decimal
                ' The incoming grid is kept because the Transform branch overwrites LStart, LStop
                ' and LStep and falls back to these values.
                Dim oldStart As Decimal = LStart
                Dim oldStop As Decimal = LStop
                Dim oldStep As Decimal = LStep
                Dim i As Integer
                ' k is the last index, so five intensities give k = 4.
                Dim k As Integer = UBound(YValues)
                n = oldStart
                Dim x() As Double
                Dim yd() As Double
                Dim z() As Double
                Dim np As Integer
                Dim xt() As Double
                Dim yt() As Double
                Dim j As Integer
                ' x and z get LStart + i·LStep, accumulated in Decimal; a start of 10 and step of
                ' 0.02 give 10, 10.02, 10.04. z holds these original angles for the
                ' Lorentz-polarization ratio.
                For i = 0 To k
                    ReDim Preserve x(i)
                    ReDim Preserve z(i)
                    x(i) = CDbl(n)
                    z(i) = CDbl(n)
                    n += oldStep
                    ReDim Preserve yd(i)
                    yd(i) = CDbl(YValues(i))
                Next
                If Transform Then
                    ' A zero or negative xmin, xmax or DeltaX keeps the matching old value.
                    If xmin > 0 Then
                        LStart = CDec(xmin)
                    Else
                        LStart = oldStart
                    End If
                    If xmax > 0 Then
                        LStop = CDec(xmax)
                    Else
                        LStop = oldStop
                    End If
                    If DeltaX > 0 Then
                        LStep = CDec(DeltaX)
                    Else
                        LStep = oldStep
                    End If

                    ' The code after this call relies on np holding the point count of the new
                    ' grid xt.
                    xt = dataLib.createX0data(LStart, LStop, LStep, np)
                    ' Cubic-spline interpolation of the k + 1 points (x, yd) at each xt.
                    yt = dataLib.CSplineAFunc(x, yd, k + 1, xt, np)


                    For i = 0 To np - 1

                        ' Square root for twoth_r, log10 for twoth_d, otherwise unchanged. A
                        ' negative spline value under Sqrt or zero under Log10 gives NaN or
                        ' infinity, and CDec then throws, which ends in ERROR_FINISHED.
                        If itype = XType.twoth_r Then
                            yt(i) = Math.Sqrt(yt(i))
                        ElseIf itype = XType.twoth_d Then
                            yt(i) = Math.Log10(yt(i))
                        Else
                            yt(i) = yt(i)
                        End If

                    Next
                    ' x must hold the resampled angles because the anode change maps x, not the
                    ' original grid.
                    ReDim x(np - 1)
                    For i = 0 To np - 1
                        x(i) = xt(i)
                    Next
                    ReDim YValues(np - 1)
                    For i = 0 To np - 1
                        YValues(i) = CDec(yt(i))
                    Next
                    ' The anode change below starts from the resampled pattern.
                    k = np - 1
                    ' yd and z now refer to the resampled arrays, so the anode change and the
                    ' correction start from the new grid.
                    yd = yt
                    z = xt
                End If
                ' Runs only when source and target codes differ and DoChangeAnode is set. Each
                ' branch applies Bragg's law, sin θ' = (λto/λfrom)·sin θ, on x as 2θ in degrees:
                ' half the angle to radians, Asin, back to degrees, doubled. A ratio above one
                ' widens angles, and where the product passes 1, Asin gives NaN and CDec later
                ' throws. Codes without a branch leave x as it is but still pass through the grid
                ' rebuild below.
                If iAnodeTypeFrom <> iAnodeTypeTo And DoChangeAnode = True Then
                    Select Case iAnodeTypeFrom
                        Case 0
                            If iAnodeTypeTo = 1 Then
                                For i = 0 To k
                                    x(i) = 2 * Math.Asin((CoKa1 / CuKa1) * Math.Sin(x(i) / 2 * DTR)) * RTD
                                Next
                                Alpha1 = CSng(CoKa1)
                                Alpha2 = CSng(CoKa2)
                            ElseIf iAnodeTypeTo = 2 Then
                                For i = 0 To k
                                    x(i) = 2 * Math.Asin((CrKa1 / CuKa1) * Math.Sin(x(i) / 2 * DTR)) * RTD
                                Next
                                Alpha1 = CSng(CrKa1)
                                Alpha2 = CSng(CrKa2)
                            End If
                        Case 1
                            If iAnodeTypeTo = 0 Then
                                For i = 0 To k
                                    x(i) = 2 * Math.Asin((CuKa1 / CoKa1) * Math.Sin(x(i) / 2 * DTR)) * RTD
                                Next
                                Alpha1 = CSng(CuKa1)
                                Alpha2 = CSng(CuKa2)
                                ' Ratio is reset to KaRatio only in branches whose target is code
                                ' 0.
                                Ratio = KaRatio
                            ElseIf iAnodeTypeTo = 2 Then
                                For i = 0 To k
                                    x(i) = 2 * Math.Asin((CrKa1 / CoKa1) * Math.Sin(x(i) / 2 * DTR)) * RTD
                                Next
                                Alpha1 = CSng(CrKa1)
                                Alpha2 = CSng(CrKa2)
                            End If
                        Case 2 'Cr
                            If iAnodeTypeTo = 0 Then
                                For i = 0 To k
                                    x(i) = 2 * Math.Asin((CuKa1 / CrKa1) * Math.Sin(x(i) / 2 * DTR)) * RTD
                                Next
                                Alpha1 = CSng(CuKa1)
                                Alpha2 = CSng(CuKa2)
                                Ratio = KaRatio
                            ElseIf iAnodeTypeTo = 1 Then
                                For i = 0 To k
                                    x(i) = 2 * Math.Asin((CoKa1 / CrKa1) * Math.Sin(x(i) / 2 * DTR)) * RTD
                                Next
                                Alpha1 = CSng(CoKa1)
                                Alpha2 = CSng(CoKa2)
                            End If
                        Case 3 'FE
                            If iAnodeTypeTo = 0 Then
                                For i = 0 To k
                                    x(i) = 2 * Math.Asin((CuKa1 / FeKa1) * Math.Sin(x(i) / 2 * DTR)) * RTD
                                Next
                                Alpha1 = CSng(CuKa1)
                                Alpha2 = CSng(CuKa2)
                                Ratio = KaRatio
                            ElseIf iAnodeTypeTo = 1 Then
                                For i = 0 To k
                                    x(i) = 2 * Math.Asin((CoKa1 / FeKa1) * Math.Sin(x(i) / 2 * DTR)) * RTD
                                Next
                                Alpha1 = CSng(CoKa1)
                                Alpha2 = CSng(CoKa2)
                            ElseIf iAnodeTypeTo = 2 Then
                                For i = 0 To k
                                    x(i) = 2 * Math.Asin((CrKa1 / FeKa1) * Math.Sin(x(i) / 2 * DTR)) * RTD
                                Next
                                Alpha1 = CSng(CrKa1)
                                Alpha2 = CSng(CrKa2)
                            End If
                        ' Code 5 takes its source wavelength from lAnodeTypeFromOther rather than
                        ' a fixed constant.
                        Case 5
                            If iAnodeTypeTo = 0 Then
                                For i = 0 To k
                                    x(i) = 2 * Math.Asin(CuKa1 / CDbl(lAnodeTypeFromOther) * Math.Sin(x(i) / 2 * DTR)) * RTD
                                Next
                                Alpha1 = CSng(CuKa1)
                                Alpha2 = CSng(CuKa2)
                                Ratio = KaRatio
                            ElseIf iAnodeTypeTo = 1 Then
                                For i = 0 To k
                                    x(i) = 2 * Math.Asin(CoKa1 / CDbl(lAnodeTypeFromOther) * Math.Sin(x(i) / 2 * DTR)) * RTD
                                Next
                                Alpha1 = CSng(CoKa1)
                                Alpha2 = CSng(CoKa2)
                            ElseIf iAnodeTypeTo = 2 Then
                                For i = 0 To k
                                    x(i) = 2 * Math.Asin(CrKa1 / CDbl(lAnodeTypeFromOther) * Math.Sin(x(i) / 2 * DTR)) * RTD
                                Next
                                Alpha1 = CSng(CrKa1)
                                Alpha2 = CSng(CrKa2)
                            End If
                    End Select

                    ' The mapped angles are no longer evenly spaced, so start and stop come from
                    ' the ends and the step is averaged below.
                    LStart = CDec(x(0))
                    LStop = CDec(x(k))
                    Dim xstepvec(k) As Decimal
                    Dim sum As Decimal
                    ' xstepvec(i) holds x(i) − x(i−1) for i from 1 to k; slot 0 is never set.
                    For i = k To 1 Step -1
                        xstepvec(i) = CDec(x(i) - x(i - 1))
                    Next i
                    Dim theend As Integer = UBound(xstepvec)
                    ' Shifting down by one and trimming the last slot leaves exactly the k
                    ' differences. For x = 10, 10.5, 11.2 they are 0.5 and 0.7, so LStep = 0.6.
                    For i = 1 To theend Step 1
                        xstepvec(i - 1) = xstepvec(i)
                    Next i
                    ReDim Preserve xstepvec(UBound(xstepvec) - 1)
                    sum = 0
                    For i = 0 To xstepvec.Length - 1
                        sum += xstepvec(i)
                    Next
                    ' With a single point (k = 0) the array is empty and this Decimal division
                    ' throws, ending in ERROR_FINISHED.
                    LStep = sum / xstepvec.Length
                    ' Resamples the unevenly spaced mapped pattern onto an even grid from LStart
                    ' to LStop.
                    xt = dataLib.createX0data(LStart, LStop, LStep, np)
                    yt = dataLib.CSplineAFunc(x, yd, k + 1, xt, np)
                    ' From here on the pattern has the np points of the new grid.
                    k = np - 1
                    ' v and w evaluate (ConstantCoefficient + CosSquaredCoefficient·cos²a)/(sin
                    ' 2a·sin(a/2)), with a in degrees, at the original angle z and the new angle
                    ' xt; each intensity is multiplied by w/v.
                    If LPCorrection = True Then
                        Dim v() As Double
                        Dim w() As Double
                        For i = 0 To k
                            ReDim Preserve v(i)
                            ReDim Preserve w(i)
                            v(i) = (LorentzPolarization.ConstantCoefficient + LorentzPolarization.CosSquaredCoefficient * Math.Pow(Math.Cos(z(i) * Math.PI / 180), 2)) / Math.Sin(z(i) * 2 * Math.PI / 180) / Math.Sin(z(i) * Math.PI / 360)
                            w(i) = (LorentzPolarization.ConstantCoefficient + LorentzPolarization.CosSquaredCoefficient * Math.Pow(Math.Cos(xt(i) * Math.PI / 180), 2)) / Math.Sin(xt(i) * 2 * Math.PI / 180) / Math.Sin(xt(i) * Math.PI / 360)
                            yt(i) = yt(i) * (w(i) / v(i))
                        Next i
                    End If
                    ' YValues takes the length of the new grid, which fixes how many lines are
                    ' written.
                    ReDim YValues(k)
                    For i = 0 To k
                        YValues(i) = CDec(yt(i))
                    Next
                End If
                ' A TimePerStep of zero skips scaling and so avoids dividing by zero. Values pass
                ' through Single, keeping about seven significant digits: 1200 counts with
                ' TimePerStep 2 become 600 cps. If both flags are set, the value is divided and
                ' then multiplied back.
                If TimePerStep <> 0 Then
                    For t As Integer = 0 To UBound(YValues)
                        If COUNTS2CPS = True Then
                            YValues(t) = CDec(CSng(YValues(t)) / TimePerStep)
                        End If
                        If CPS2COUNTS = True Then
                            YValues(t) = CDec(CSng(YValues(t)) * TimePerStep)
                        End If
                    Next
                End If
                ' Each angle is written as LStart + j·LStep, not read from x. The numbers take a
                ' point as decimal separator whatever the culture, as a comma separates the fields.
                n = LStart
                ' Each line has four decimals on both fields, so angle 10.02 with intensity 600 is
                ' written as 10.0200,600.0000.
                For j = 0 To UBound(YValues)
                    sw.WriteLine(n.ToString("0.0000", Globalization.CultureInfo.InvariantCulture) & "," & YValues(j).ToString("0.0000", Globalization.CultureInfo.InvariantCulture))
                    n += LStep
                Next
                ' Closing flushes the buffered lines to the file.
                sw.Close()
            Catch ex As Exception
                ' A failure part-way leaves the lines already flushed in the file; closing here
                ' releases the file handle.
                If sw IsNot Nothing Then sw.Close()
                If sh = ShowErrors.ShowErr Then
                    Dim k As MsgBoxResult = MsgBox(ex.ToString, MsgBoxStyle.Critical)
                End If
                ' Any exception ends here. The message box appears only with ShowErr.
                Return FunctionStatus.ERROR_FINISHED
            End Try
            Return FunctionStatus.FINISHED

        End Function


    End Structure


End Class

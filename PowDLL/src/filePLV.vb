' Writes the object's powder pattern to a text file in PLV form: a header block, then one angle
' and intensity pair per line. Before writing, it rebuilds the measured angle axis from LStart and
' LStep. It can then resample the counts onto a new xmin/xmax/DeltaX grid with an intensity
' transform, rescale the angles from one anode wavelength to another and resample again with a
' Lorentz-polarization ratio, and scale the counts by TimePerStep. Each stage overwrites the
' shared fields YValues, LStart, LStop, LStep and, on anode change, Alpha1, Alpha2 and Ratio, so
' the object keeps the converted pattern and a later call starts from it. An exception inside the
' Try block closes the writer and returns BMF_IOError, and fields changed before it keep their new
' values.
Partial Public Class PowderFileTypes
    Partial Private Structure filePLV

        ''' <summary>
        ''' Writes the data to a file with format PLV
        ''' </summary>
        ''' <param name="Fname">Filename</param>
        ''' <param name="sh">Whether errors are shown to the user</param>
        ''' <remarks>Possible return values: BMF_NoError, BMF_IOError</remarks>
        Public Function FromObjectToFile(ByVal Fname As String, Optional ByVal sh As ShowErrors = ShowErrors.DontShowErr) As Byte

            ' SetValues receives the current wavelengths and ratio together with the class
            ' defaults. It runs outside the Try block, so an exception here reaches the caller
            ' instead of becoming BMF_IOError.
            Call SetValues(Alpha1, Alpha2, Ratio, PowderFileTypes.DefaultAlpha1, PowderFileTypes.DefaultAlpha2, PowderFileTypes.DefaultRatio)
            ' Starts as Nothing so the Catch block can tell whether the file was opened before the
            ' failure.
            Dim sw As IO.StreamWriter = Nothing
            Try
                ' CreateText creates the file or overwrites an existing one, so from here on a
                ' failure leaves a partial file behind.
                sw = IO.File.CreateText(Fname)

                Dim headerText As String, i As Integer, j As Integer, k As Integer
                ' The incoming range and step are saved because the Transform branch overwrites
                ' LStart, LStop and LStep, yet the measured axis must still be built from the old
                ' values.
                Dim oldStart As Decimal = LStart
                Dim oldStop As Decimal = LStop
                Dim oldStep As Decimal = LStep

                Dim vtwotheta_ori(), vtwotheta(), vtwothetatmp() As Double
                Dim vcounts(), vcountstmp(), vlorenz(), vlorenztmp() As Double
                Dim numpunti As Integer
                ' j is the last index of the data. It follows each new grid, and the anode and
                ' correction loops below use it as their upper bound.
                j = UBound(YValues)

                Dim steps() As Decimal
                Dim sum As Decimal

                'Genero i 2theta originali
                Dim angle As Decimal = oldStart
                ' Rebuilds the measured axis from oldStart and oldStep, one angle per count,
                ' without consulting LStop: start 10, step 0.02 and three counts give 10, 10.02
                ' and 10.04. vtwothetatmp is later converted in place, while vtwotheta_ori keeps
                ' these angles as the Lorentz-polarization reference.
                For i = 0 To j
                    ReDim Preserve vtwothetatmp(i)
                    ReDim Preserve vtwotheta_ori(i)
                    vtwothetatmp(i) = CDbl(angle)
                    vtwotheta_ori(i) = CDbl(angle)
                    angle += oldStep
                    ReDim Preserve vcountstmp(i)
                    vcountstmp(i) = CDbl(YValues(i))
                Next

                Select Case True
                    ' Each of xmin, xmax and DeltaX replaces the range value only when it is
                    ' positive; zero or a negative value keeps the incoming start, stop or step.
                    Case Transform
                        'assegno nuovi xmin-xmax-dx se maggiori di 0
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

                        ' createX0data builds the new evenly spaced grid, and numpunti is
                        ' afterwards used as its point count.
                        vtwotheta = dataLib.createX0data(CDbl(LStart), CDbl(LStop), CDbl(LStep), numpunti)
                        ' Maps the j + 1 measured counts onto the new grid, so the result is
                        ' indexed like vtwotheta.
                        vcounts = dataLib.CSplineAFunc(vtwothetatmp, vcountstmp, j + 1, vtwotheta, numpunti)

                        ' XRD counts become square roots and Gamma counts base-10 logarithms. A
                        ' zero count under Gamma gives negative infinity, and a negative count
                        ' gives NaN under either type; CDec cannot convert these, so the copy into
                        ' YValues throws and the method returns BMF_IOError.
                        For i = 0 To numpunti - 1
                            If itype = XRD Then
                                vcounts(i) = Math.Sqrt(vcounts(i))
                            ElseIf itype = Gamma Then
                                vcounts(i) = Math.Log10(vcounts(i))
                            Else
                                vcounts(i) = vcounts(i)
                            End If
                        Next

                        'correggo i 2theta2 
                        ReDim vtwothetatmp(numpunti - 1)
                        ' The resampled grid replaces the measured one so that an anode change
                        ' below starts from it.
                        For i = 0 To numpunti - 1
                            vtwothetatmp(i) = vtwotheta(i)
                        Next

                        'correggo i counts
                        ReDim YValues(numpunti - 1)
                        For i = 0 To numpunti - 1
                            YValues(i) = CDec(vcounts(i))
                        Next
                        ' The anode change below starts from the resampled pattern.
                        j = numpunti - 1
                        ' These assign array references, not copies: vcountstmp and vcounts then
                        ' name the same array, and vtwotheta_ori becomes the resampled grid used
                        ' as the Lorentz-polarization reference.
                        vcountstmp = vcounts
                        vtwotheta_ori = vtwotheta
                End Select


                'Conversion between equipment
                If (iAnodeTypeFrom = iAnodeTypeTo) = False And DoChangeAnode Then
                    ' Each branch applies Bragg's law at fixed spacing: the sine of half the new
                    ' angle is the target-to-source wavelength ratio times the sine of half the
                    ' old one. With a ratio of 1.2, 30 degrees gives sin 15 = 0.2588, times 1.2 =
                    ' 0.3106, asin 18.09, about 36.19 degrees. A product above 1 makes Asin return
                    ' NaN, and the later CDec throws. Pairs with no branch leave the angles
                    ' unconverted but are still re-gridded below.
                    Select Case iAnodeTypeFrom
                        Case PowderFileTypes.cAnodeId.Cu
                            If iAnodeTypeTo = PowderFileTypes.cAnodeId.Co Then
                                For i = 0 To j
                                    vtwothetatmp(i) = 2.0 * Math.Asin(CoKa1 / CuKa1 * Math.Sin(vtwothetatmp(i) / 2.0 * DTR)) * RTD
                                Next
                                Alpha1 = CoKa1
                                Alpha2 = CoKa2

                            ElseIf iAnodeTypeTo = PowderFileTypes.cAnodeId.Fe Then
                                For i = 0 To j
                                    vtwothetatmp(i) = 2.0 * Math.Asin(FeKa1 / CuKa1 * Math.Sin(vtwothetatmp(i) / 2.0 * DTR)) * RTD
                                Next
                                Alpha1 = FeKa1
                                Alpha2 = FeKa2
                            End If
                        Case PowderFileTypes.cAnodeId.Co
                            ' Ratio is replaced by KaRatio only when the target is Cu; Co and Fe
                            ' targets keep the current Ratio.
                            If iAnodeTypeTo = PowderFileTypes.cAnodeId.Cu Then
                                For i = 0 To j
                                    vtwothetatmp(i) = 2.0 * Math.Asin(CuKa1 / CoKa1 * Math.Sin(vtwothetatmp(i) / 2.0 * DTR)) * RTD
                                Next
                                Alpha1 = CuKa1
                                Alpha2 = CuKa2
                                Ratio = KaRatio
                            ElseIf iAnodeTypeTo = PowderFileTypes.cAnodeId.Fe Then
                                For i = 0 To j
                                    vtwothetatmp(i) = 2.0 * Math.Asin(FeKa1 / CoKa1 * Math.Sin(vtwothetatmp(i) / 2.0 * DTR)) * RTD
                                Next
                                Alpha1 = FeKa1
                                Alpha2 = FeKa2
                            End If
                        Case PowderFileTypes.cAnodeId.Fe
                            If iAnodeTypeTo = PowderFileTypes.cAnodeId.Cu Then
                                For i = 0 To j
                                    vtwothetatmp(i) = 2.0 * Math.Asin(CuKa1 / FeKa1 * Math.Sin(vtwothetatmp(i) / 2.0 * DTR)) * RTD
                                Next
                                Alpha1 = CuKa1
                                Alpha2 = CuKa2
                                Ratio = KaRatio
                            ElseIf iAnodeTypeTo = PowderFileTypes.cAnodeId.Co Then
                                For i = 0 To j
                                    vtwothetatmp(i) = 2.0 * Math.Asin(CoKa1 / FeKa1 * Math.Sin(vtwothetatmp(i) / 2.0 * DTR)) * RTD
                                Next
                                Alpha1 = CoKa1
                                Alpha2 = CoKa2
                            End If
                        Case PowderFileTypes.cAnodeId.Mo
                            If iAnodeTypeTo = PowderFileTypes.cAnodeId.Cu Then
                                For i = 0 To j
                                    vtwothetatmp(i) = 2.0 * Math.Asin(CuKa1 / MoKa1 * Math.Sin(vtwothetatmp(i) / 2.0 * DTR)) * RTD
                                Next
                                Alpha1 = CuKa1
                                Alpha2 = CuKa2
                                Ratio = KaRatio
                            ElseIf iAnodeTypeTo = PowderFileTypes.cAnodeId.Co Then
                                For i = 0 To j
                                    vtwothetatmp(i) = 2.0 * Math.Asin(CoKa1 / MoKa1 * Math.Sin(vtwothetatmp(i) / 2.0 * DTR)) * RTD
                                Next
                                Alpha1 = CoKa1
                                Alpha2 = CoKa2
                            ElseIf iAnodeTypeTo = PowderFileTypes.cAnodeId.Fe Then
                                For i = 0 To j
                                    vtwothetatmp(i) = 2.0 * Math.Asin(FeKa1 / MoKa1 * Math.Sin(vtwothetatmp(i) / 2.0 * DTR)) * RTD
                                Next
                                Alpha1 = FeKa1
                                Alpha2 = FeKa2
                            End If
                        ' For OtherScat the source wavelength comes from lAnodeTypeFromOther,
                        ' converted to Double, instead of a constant.
                        Case PowderFileTypes.cAnodeId.OtherScat
                            If iAnodeTypeTo = PowderFileTypes.cAnodeId.Cu Then
                                For i = 0 To j
                                    vtwothetatmp(i) = 2.0 * Math.Asin(CuKa1 / CDbl(lAnodeTypeFromOther) * Math.Sin(vtwothetatmp(i) / 2.0 * DTR)) * RTD
                                Next
                                Alpha1 = CuKa1
                                Alpha2 = CuKa2
                                Ratio = KaRatio
                            ElseIf iAnodeTypeTo = PowderFileTypes.cAnodeId.Co Then
                                For i = 0 To j
                                    vtwothetatmp(i) = 2.0 * Math.Asin(CoKa1 / CDbl(lAnodeTypeFromOther) * Math.Sin(vtwothetatmp(i) / 2.0 * DTR)) * RTD
                                Next
                                Alpha1 = CoKa1
                                Alpha2 = CoKa2
                            ElseIf iAnodeTypeTo = PowderFileTypes.cAnodeId.Fe Then
                                For i = 0 To j
                                    vtwothetatmp(i) = 2.0 * Math.Asin(FeKa1 / CDbl(lAnodeTypeFromOther) * Math.Sin(vtwothetatmp(i) / 2.0 * DTR)) * RTD
                                Next
                                Alpha1 = FeKa1
                                Alpha2 = FeKa2
                            End If
                    End Select
                    ' The new range runs from the first to the last converted angle, which no
                    ' longer lie on an even grid.
                    LStart = CDec(vtwothetatmp(0))
                    LStop = CDec(vtwothetatmp(j))

                    'new LStep. I should store a LStep for each point and calculate the average
                    ReDim steps(j)
                    For k = j To 1 Step -1
                        steps(k) = vtwothetatmp(k) - vtwothetatmp(k - 1)
                    Next
                    For k = 1 To UBound(steps)
                        steps(k - 1) = steps(k)
                    Next
                    ' With a single point, j is 0, so the trim leaves an empty array and the mean
                    ' divides a Decimal by zero, which throws and ends in BMF_IOError.
                    ReDim Preserve steps(UBound(steps) - 1)

                    sum = 0
                    For k = 0 To steps.Length - 1
                        sum += steps(k)
                    Next

                    LStep = sum / steps.Length

                    'Preparo le x con step costante
                    vtwotheta = dataLib.createX0data(CDbl(LStart), CDbl(LStop), CDbl(LStep), numpunti)
                    'Faccio la conversione dei vecchi conteggi ai nuovi 2theta con step costante
                    vcounts = dataLib.CSplineAFunc(vtwothetatmp, vcountstmp, j + 1, vtwotheta, numpunti)
                    ' From here on the pattern has the numpunti points of the new grid.
                    j = numpunti - 1

                    'Lorentz-polarization correction
                    If LPCorrection Then
                        ' Each resampled count is scaled by the factor at its new angle over the
                        ' factor at the same index of the reference grid. The factor is 1 +
                        ' 0.4371·cos²(2θ) divided by sin θ twice, since both sine terms reduce to
                        ' half the angle. Index i pairs the grids point by point, so a new grid
                        ' longer than vtwotheta_ori throws out of range.
                        For i = 0 To j
                            ReDim Preserve vlorenztmp(i)
                            ReDim Preserve vlorenz(i)
                            vlorenztmp(i) = (1 + 0.4371 * Math.Cos(vtwotheta_ori(i) * Math.PI / 180) ^ 2) / Math.Sin(vtwotheta_ori(i) * 0.5 * Math.PI / 180) / Math.Sin(vtwotheta_ori(i) * Math.PI / 360)
                            vlorenz(i) = (1 + 0.4371 * Math.Cos(vtwotheta(i) * Math.PI / 180) ^ 2) / Math.Sin(vtwotheta(i) * 0.5 * Math.PI / 180) / Math.Sin(vtwotheta(i) * Math.PI / 360)
                            ' At an angle of zero the sine terms vanish and the ratio is not
                            ' finite, which the following CDec rejects.
                            vcounts(i) = vcounts(i) * (vlorenz(i) / vlorenztmp(i))
                        Next
                    End If

                    ' YValues is resized to the new point count and receives the resampled counts,
                    ' replacing the object's data.
                    ReDim YValues(j)
                    For i = 0 To j
                        YValues(i) = CDec(vcounts(i))
                    Next
                End If

                'counts to counts/sec. conversion
                'I should probably divide by the number of measurements
                If Not TimePerStep = 1 Then
                    ' With COUNTS2CPS alone, 120 counts and a TimePerStep of 2 give 60. With both
                    ' flags set the counts are divided and then multiplied, leaving them about
                    ' unchanged. A TimePerStep of 0 under COUNTS2CPS gives a non-finite Double
                    ' that CDec rejects.
                    For n As Integer = 0 To UBound(YValues)
                        If COUNTS2CPS Then
                            YValues(n) = CDec(CDbl(YValues(n)) / TimePerStep)
                        End If
                        If CPS2COUNTS Then
                            YValues(n) = CDec(CDbl(YValues(n)) * TimePerStep)
                        End If
                    Next
                End If


                ' Numbers use the invariant culture, so the decimal separator is always a point.
                ' Start, stop and step get five decimals, alpha1 and alpha2 get six, lambda prints
                ' Alpha1 at full precision, and the same timestamp format fills two fields.
                headerText = PlvMarker & " " & PowderFileTypes.VersionID & vbCrLf & Fname & vbCrLf & "project = " & Chr(34) & "Prefereed Orientation Correction" & Chr(34) & vbCrLf & _
                         "PreferredOrientationCorrection = " & Chr(34) & Now.ToString("yyyy-MM-dd HH:mm:ss") & Chr(34) & vbCrLf & "FrV = " & Chr(34) & _
                         Now.ToString("yyyy-MM-dd HH:mm:ss") & Chr(34) & vbCrLf & _
                         "start = " & LStart.ToString("0.00000", Globalization.CultureInfo.InvariantCulture) & " eV" & vbCrLf & "stop = " & LStop.ToString("0.00000", Globalization.CultureInfo.InvariantCulture) & " eV" & vbCrLf & "step = " & LStep.ToString("0.00000", Globalization.CultureInfo.InvariantCulture) & " eV" & vbCrLf & _
                         "lambda = " & Alpha1.ToString(Globalization.CultureInfo.InvariantCulture) & vbCrLf & "alpha1 = " & Alpha1.ToString("0.000000", Globalization.CultureInfo.InvariantCulture) & " rad" & vbCrLf & "alpha2 = " & Alpha2.ToString("0.000000", Globalization.CultureInfo.InvariantCulture) & " rad" & vbCrLf & _
                         "ratio = " & Ratio.ToString("0.00000", Globalization.CultureInfo.InvariantCulture) & vbCrLf & "fixed format for xystep"

                sw.WriteLine(headerText)
                headerText = ""

                ' The written angles are rebuilt from LStart and LStep, not taken from the
                ' converted arrays. Like the header, they take a point as decimal separator
                ' whatever the culture.
                angle = LStart
                ' Writes one line per YValues entry; the last angle is LStart plus that count
                ' minus one steps and is not checked against LStop.
                For k = 0 To UBound(YValues)
                    ' Unlike the header, angles and counts are printed at full Decimal precision
                    ' rather than to fixed decimals.
                    sw.WriteLine(angle.ToString(Globalization.CultureInfo.InvariantCulture) & " " & YValues(k).ToString(Globalization.CultureInfo.InvariantCulture))
                    angle = angle + LStep
                Next

                ' Close flushes the buffered lines, so the file is complete only after this call.
                sw.Close()
                Return BMF_NoError

            Catch ex As Exception
                ' The writer is closed on failure, which keeps whatever was already written in the
                ' file.
                If sw IsNot Nothing Then sw.Close()
                ' The message box appears only for ShowErr; with the default DontShowErr the
                ' failure shows up only in the return code.
                If sh = PowderFileTypes.ShowErrors.ShowErr Then MsgBox(ex.Message, MsgBoxStyle.Critical)
                Return BMF_IOError
            End Try

        End Function
    End Structure
End Class

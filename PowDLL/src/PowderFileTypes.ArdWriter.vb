' Writes the structure's powder pattern to a text file, after optional resampling, optional
' re-expression for another anode and optional conversion between counts and counts per second.
' The angle grid is first rebuilt from LStart and LStep. The transform step and then the anode
' step can each replace x, Points, n and the start, stop and step fields with an evenly spaced
' grid from dataLib.createX0data, with intensities from dataLib.CSplineAFunc. The anode step reads
' what the transform step produced. LStart, LStop, LStep, Points, Alpha1, Alpha2 and Ratio can be
' changed in place, so afterwards they hold the written values. Returns 0 on success and 1 when
' any exception is caught.
Imports System.IO

Partial Public Class PowderFileTypes

#Region " ARD 1 file "
    Partial Private Structure fileARD

#Region " From File "

#Region " To Object "

        Public Function FromObjectToFile(ByVal Fname As String, _
                                            Optional ByVal sh As ShowErrors = ShowErrors.DontShowErr) As Byte

            SetValues(Alpha1, Alpha2, Ratio, DefaultAlpha1, DefaultAlpha2, DefaultRatio)
            ' Starts as Nothing so the Catch block can tell whether the file was opened before it
            ' tries to close it.
            Dim sw As StreamWriter = Nothing
            Try

                sw = New StreamWriter(Fname)
                Dim l As Decimal

                Dim startOrig As Decimal = LStart
                Dim stopOrig As Decimal = LStop
                Dim stepOrig As Decimal = LStep
                ' n is the highest index, so the pattern has n+1 points. If Points is Nothing,
                ' UBound throws, and the Catch turns that into return value 1.
                Dim n As Integer = UBound(Points)

                l = startOrig
                Dim intensities(), newIntensities() As Double, x(), originalAngles() As Double, lpOld(), newAngles() As Double
                Dim newCount As Integer

                Dim i As Integer
                ' The original grid is LStart + i*LStep for i = 0..n. originalAngles keeps these original
                ' angles because x is replaced later, and the LP correction needs the angles from
                ' before the change.
                For i = 0 To n
                    ' ReDim Preserve grows both arrays by one element on each pass and keeps the
                    ' values already stored.
                    ReDim Preserve x(i), originalAngles(i)
                    x(i) = CDbl(l)
                    originalAngles(i) = CDbl(l)
                    ' The angle is summed in Decimal, so the grid gets no binary rounding drift
                    ' from repeated addition of the step.
                    l += stepOrig
                    ReDim Preserve intensities(i)
                    intensities(i) = CDbl(Points(i))
                Next i

                'transform needed
                Dim j As Integer
                ' Each of xmin, xmax and DeltaX replaces the stored value only when it is above
                ' 0. Otherwise the original start, stop or step stays in use.
                If Transform Then
                    ' Select Case True runs the first Case whose expression is True, so it works
                    ' here as an If/Else on the sign of xmin.
                    Select Case True
                        Case xmin > 0
                            LStart = CDec(xmin)
                        Case Else
                            LStart = startOrig
                    End Select
                    Select Case True
                        Case xmax > 0
                            LStop = CDec(xmax)
                        Case Else
                            LStop = stopOrig
                    End Select
                    Select Case True
                        Case DeltaX > 0
                            LStep = CDec(DeltaX)
                        Case Else
                            LStep = stepOrig
                    End Select
                    ' From here on, newCount is used as the number of points in the new grid newAngles.
                    newAngles = dataLib.createX0data(CDbl(LStart), CDbl(LStop), CDbl(LStep), newCount)
                    ' Resamples the n+1 original intensities at the newCount angles of the new
                    ' grid.
                    newIntensities = dataLib.CSplineAFunc(x, intensities, n + 1, newAngles, newCount)

                    For i = 0 To newCount - 1
                        ' itype 2 takes log10 and itype 1 takes the square root. A zero or
                        ' negative intensity gives -Infinity or NaN, which makes the CDec below
                        ' throw, so the call returns 1.
                        If itype = 2 Then
                            newIntensities(i) = Math.Log10(newIntensities(i))
                        ElseIf itype = 1 Then
                            newIntensities(i) = Math.Sqrt(newIntensities(i))
                        Else
                            newIntensities(i) = newIntensities(i)
                        End If
                    Next i
                    ' ReDim without Preserve clears x, so every element is copied back from
                    ' newAngles.
                    ReDim x(newCount - 1)
                    For i = 0 To newCount - 1
                        x(i) = newAngles(i)
                    Next i
                    'now write to ARD and UXD file
                    ReDim Points(newCount - 1)
                    For i = 0 To newCount - 1
                        Points(i) = CDec(newIntensities(i))
                    Next i
                    ' The anode change below starts from the resampled pattern.
                    n = newCount - 1
                    intensities = newIntensities
                    ' From here on the LP correction compares against the resampled angles, not
                    ' the grid read from the fields.
                    originalAngles = newAngles
                End If

                ' The only Case runs when the two anode types differ and DoChangeAnode is set.
                ' Otherwise the pattern goes on unchanged.
                Select Case True
                    'Transfer again from CuKa1 to something different for intensity - follow exactly the reverse procedure in the from file section
                    'new cases are added by copy and reverse in the from file function. Take the highest case as reference to skip
                    Case (iAnodeTypeFrom = iAnodeTypeTo) = False And DoChangeAnode
                        ' A source type or target type not listed here leaves x unchanged, but the
                        ' grid below is still rebuilt from it.
                        Select Case iAnodeTypeFrom
                            Case 0 'from Cu to something
                                If iAnodeTypeTo = 3 Then
                                    For i = 0 To n
                                        ' Each angle is taken in degrees, its sine is scaled by
                                        ' the factor, and the arcsine is taken, multiplied by RTD
                                        ' and then by the same factor. Example: at 30, sin = 0.5,
                                        ' times 0.73 gives 0.365, and asin gives about 0.3736
                                        ' before RTD and the final 0.73.
                                        x(i) = 0.73 * Math.Asin(0.73 * Math.Sin(x(i) / 180 * Math.PI)) * RTD
                                    Next i
                                    Alpha1 = 1.93638
                                    Alpha2 = 1.93998
                                ElseIf iAnodeTypeTo = 4 Then
                                    For i = 0 To n
                                        x(i) = 0.92 * Math.Asin(0.92 * Math.Sin(x(i) / 180 * Math.PI)) * RTD
                                    Next i
                                    Alpha1 = 1.78892
                                    Alpha2 = 1.79283
                                End If
                            Case 1 'from Co to something
                                If iAnodeTypeTo = 0 Then
                                    For i = 0 To n
                                        ' With a factor above 1, Math.Asin returns NaN once the
                                        ' scaled sine exceeds 1; at 1.09 that happens above a sine
                                        ' of about 0.917. A NaN angle later makes CDec throw, so
                                        ' the call returns 1.
                                        x(i) = 1.09 * Math.Asin(1.09 * Math.Sin(x(i) / 180 * Math.PI)) * RTD
                                    Next i
                                    ' Only a change to type 0 also resets Ratio. The other targets
                                    ' keep the current Ratio.
                                    Alpha1 = CuKa1
                                    Alpha2 = CuKa2
                                    Ratio = KaRatio
                                ElseIf iAnodeTypeTo = 3 Then
                                    For i = 0 To n
                                        x(i) = 0.79 * Math.Asin(0.79 * Math.Sin(x(i) / 180 * Math.PI)) * RTD
                                    Next i
                                    Alpha1 = 1.93638
                                    Alpha2 = 1.93998
                                End If
                            Case 2 'from Fe to something
                                If iAnodeTypeTo = 0 Then
                                    For i = 0 To n
                                        x(i) = 1.33 * Math.Asin(1.33 * Math.Sin(x(i) / 180 * Math.PI)) * RTD
                                    Next i
                                    Alpha1 = CuKa1
                                    Alpha2 = CuKa2
                                    Ratio = KaRatio
                                ElseIf iAnodeTypeTo = 3 Then
                                    For i = 0 To n
                                        x(i) = 0.96 * Math.Asin(0.96 * Math.Sin(x(i) / 180 * Math.PI)) * RTD
                                    Next i
                                    Alpha1 = 1.78892
                                    Alpha2 = 1.79283
                                End If
                            Case 3 'from Ni to something
                                If iAnodeTypeTo = 0 Then
                                    For i = 0 To n
                                        x(i) = 1.65 * Math.Asin(1.65 * Math.Sin(x(i) / 180 * Math.PI)) * RTD
                                    Next i
                                    Alpha1 = CuKa1
                                    Alpha2 = CuKa2
                                    Ratio = KaRatio
                                ElseIf iAnodeTypeTo = 4 Then
                                    For i = 0 To n
                                        x(i) = 1.14 * Math.Asin(1.14 * Math.Sin(x(i) / 180 * Math.PI)) * RTD
                                    Next i
                                    Alpha1 = 1.78892
                                    Alpha2 = 1.79283
                                ElseIf iAnodeTypeTo = 3 Then
                                    For i = 0 To n
                                        x(i) = 1 * Math.Asin(1 * Math.Sin(x(i) / 180 * Math.PI)) * RTD
                                    Next i
                                    Alpha1 = 1.93638
                                    Alpha2 = 1.93998
                                End If
                            Case 5 'for other
                                If iAnodeTypeTo = 0 Then
                                    For i = 0 To n
                                        ' Case 5 divides the factor by lAnodeTypeFromOther inside
                                        ' the arcsine, so a zero there gives an infinite argument
                                        ' and a NaN angle.
                                        x(i) = 0.73 * Math.Asin(0.73 / CDbl(lAnodeTypeFromOther) * Math.Sin(x(i) / 180 * Math.PI)) * RTD
                                    Next i
                                    Alpha1 = CuKa1
                                    Alpha2 = CuKa2
                                    Ratio = KaRatio
                                ElseIf iAnodeTypeTo = 3 Then
                                    For i = 0 To n
                                        x(i) = 1.4 * Math.Asin(1.4 / CDbl(lAnodeTypeFromOther) * Math.Sin(x(i) / 180 * Math.PI)) * RTD
                                    Next i
                                    Alpha1 = 1.93638
                                    Alpha2 = 1.93998
                                ElseIf iAnodeTypeTo = 4 Then
                                    For i = 0 To n
                                        x(i) = 0.95 * Math.Asin(0.95 / CDbl(lAnodeTypeFromOther) * Math.Sin(x(i) / 180 * Math.PI)) * RTD
                                    Next i
                                    Alpha1 = 1.78892
                                    Alpha2 = 1.79283
                                End If
                        End Select
                        ' After the conversion the angles are no longer evenly spaced, so start
                        ' and stop come from the two ends.
                        LStart = CDec(x(0))
                        LStop = CDec(x(n))
                        Dim step_ar() As Decimal
                        ReDim step_ar(n)
                        ' step_ar(i) holds x(i)-x(i-1) for i from 1 to n, and step_ar(0) is left
                        ' at 0.
                        For i = n To 1 Step -1
                            step_ar(i) = CDec(x(i) - x(i - 1))
                        Next i
                        Dim num As Integer = UBound(step_ar)
                        ' The shift moves the n differences down to indexes 0..n-1 and leaves a
                        ' copy of the last one at index n, which the ReDim below drops.
                        For i = 1 To num
                            step_ar(i - 1) = step_ar(i)
                        Next i
                        ReDim Preserve step_ar(UBound(step_ar) - 1)
                        Dim sum As Decimal = CDec(0)
                        For i = 0 To step_ar.Length - 1
                            sum += step_ar(i)
                        Next i
                        ' The mean step equals (x(n)-x(0))/n; for x = 10, 10.5, 11.1 the
                        ' differences 0.5 and 0.6 average to 0.55. With a single point step_ar is
                        ' empty, so the Decimal division by zero throws and the call returns 1.
                        LStep = sum / step_ar.Length
                        newAngles = dataLib.createX0data(CDbl(LStart), CDbl(LStop), CDbl(LStep), newCount)
                        ' Interpolates the unevenly spaced converted angles onto the new even
                        ' grid.
                        newIntensities = dataLib.CSplineAFunc(x, intensities, n + 1, newAngles, newCount)
                        ' From here on the pattern has the newCount points of the new grid.
                        n = newCount - 1
                        If LPCorrection Then
                            Dim lpNew() As Double
                            For i = 0 To n
                                ReDim Preserve lpOld(i), lpNew(i)
                                ' Each intensity is scaled by the correction factor at the new
                                ' angle divided by the factor at the original angle from originalAngles.
                                lpOld(i) = (1 + Math.Pow(Math.Cos(originalAngles(i) * Math.PI / 360), 2)) / Math.Sin(originalAngles(i) * 2 * Math.PI / 360) / Math.Sin(originalAngles(i) * Math.PI / 360)
                                lpNew(i) = (1 + Math.Pow(Math.Cos(newAngles(i) * Math.PI / 360), 2)) / Math.Sin(newAngles(i) * 2 * Math.PI / 360) / Math.Sin(newAngles(i) * Math.PI / 360)
                                newIntensities(i) = newIntensities(i) * (lpNew(i) / lpOld(i))
                            Next i
                        End If
                        ' Points is resized to the new grid before the resampled intensities are
                        ' copied back as Decimal.
                        ReDim Points(n)
                        For i = 0 To n
                            Points(i) = CDec(newIntensities(i))
                        Next i
                End Select

                'Transform counts to cps
                If TimePerStep <> 0 Then
                    ' If both flags are set, each point is divided and then multiplied by
                    ' TimePerStep, so the value comes back to what it was. Example: 120 counts
                    ' with TimePerStep 2 gives 60 when only COUNTS2CPS is set.
                    For j = 0 To UBound(Points)
                        If COUNTS2CPS Then Points(j) = Points(j) / TimePerStep
                        If CPS2COUNTS Then Points(j) = Points(j) * TimePerStep
                    Next j
                End If

                With sw
                    .WriteLine(TitleLine)
                    ' The header holds start, stop, step, start again and Alpha1, all formatted
                    ' with the same field width and number of decimal places.
                    .WriteLine(FormHeader(HeaderFieldWidth, DecimalPlaces, New Decimal() {LStart, LStop, LStep, LStart, CDec(Alpha1)}))
                    ' The point count comes from Points.Length after every resize, so it matches
                    ' the number of data rows written below.
                    .WriteLine(ScanPrefix & CStr(Points.Length) & PointsSuffix)
                    .WriteLine(DatePrefix & Format(PowderFileTypes.FileDateTime, ""))
                    .WriteLine(DatePrefix & Format(PowderFileTypes.FileDateTime, ""))
                    .WriteLine(ColumnsLine)
                    .WriteLine(DataLine)
                End With

                ' The angle column is rebuilt as LStart + k*LStep, not read from newAngles.
                l = LStart

                For k As Integer = 0 To UBound(Points)
                    ' Each row has the angle, the intensity and a zero in the third column, with
                    ' the separator after the second and third fields.
                    sw.WriteLine(FormHeader(AngleFieldWidth, DecimalPlaces, New Decimal() {l}) & FormHeader(IntensityFieldWidth, DecimalPlaces, New Decimal() {Points(k)}) & ColumnSeparator & FormHeader(IntensityFieldWidth, DecimalPlaces, New Decimal() {0}) & ColumnSeparator)
                    l = l + LStep
                Next k

                ' Closing flushes the buffered rows. On the success path this is the only close.
                sw.Close()

            Catch ex As Exception
                ' The file is closed even when the write fails partway, so it may be left holding
                ' part of the data.
                If sw IsNot Nothing Then sw.Close()
                If sh = ShowErrors.ShowErr Then
                    MsgBox(ex.Message, vbAbort)
                End If
                ' 1 marks failure whether or not the message was shown; 0 at the end marks
                ' success.
                Return 1
            End Try

            Return 0

        End Function

#End Region

#End Region

    End Structure

#End Region


End Class

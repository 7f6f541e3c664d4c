' Writes the structure's powder pattern to a text file as one header line of start, step and stop,
' followed by rows of intensities. It first builds one angle per sample from LStart and LStep.
' When Transform is set, the pattern is spline-resampled onto a new grid and may be square-rooted
' or log10-ed. When an anode change is requested, the angles are converted, the grid is rebuilt
' and resampled again, and an LP correction can follow. Counts may then be scaled by TimePerStep,
' and LStart, LStop, LStep, Samples, Alpha1, Alpha2 and Ratio are updated in place along the way.
Option Explicit On
Imports System.Math

Partial Public Class PowderFileTypes
    Partial Private Structure fileDBW
        ''' <summary>
        ''' Returns 1 when the file was written and 0 on any exception. The message box appears only
        ''' when sh is ShowErrors.ShowErr.
        ''' </summary>
        Function FromObjectToFile(ByVal Fname As String, Optional ByVal sh As ShowErrors = ShowErrors.DontShowErr) As Byte
            ' Declared outside the Try so the Catch block can close a writer that was already
            ' opened before the failure.
            Dim sw As IO.StreamWriter = Nothing
            Try

                ' File.CreateText creates the file or overwrites an existing one, so a failed call
                ' can leave a truncated or partly written file behind.
                sw = IO.File.CreateText(Fname)
                Dim start, currentAngle As Decimal
                start = LStart
                ' The incoming start, stop and step are kept in locals because the Transform
                ' branch overwrites LStart, LStop and LStep, and it falls back to these values
                ' when xmin, xmax or DeltaX is not positive.
                Dim originalStop As Decimal = LStop
                Dim stepx As Decimal = LStep
                ' icount is the upper bound of Samples, so the pattern has icount + 1 points, and
                ' the later loops over the pattern run from 0 to icount.
                Dim icount = UBound(Samples)
                ' currentAngle is Decimal, so repeated adding of the step keeps decimal steps exact. For
                ' example, start 5 and step 0.02 give originalAngles(3) = 5.06 with no binary drift.
                currentAngle = start
                Dim angles(), intensities(), originalAngles() As Double
                Dim newAngles(), newIntensities() As Double
                Dim numelements As Integer
                Dim j As Integer
                ' One angle per sample is generated from the start and step alone, so LStop plays
                ' no part here; for example, start 10, step 0.5 and three samples give 10, 10.5
                ' and 11.
                For j = 0 To icount
                    ReDim Preserve angles(j)
                    ReDim Preserve originalAngles(j)
                    angles(j) = CDbl(currentAngle)
                    ' originalAngles keeps the original angle grid for the LP correction below, while angles
                    ' may be replaced.
                    originalAngles(j) = CDbl(currentAngle)
                    currentAngle += stepx
                    ReDim Preserve intensities(j)
                    intensities(j) = CDbl(Samples(j))
                Next
                If [Transform] Then
                    'First do the resampling
                    If xmin > 0 Then
                        LStart = CDec(xmin)
                    Else
                        LStart = start
                    End If
                    If xmax > 0 Then
                        LStop = CDec(xmax)
                    Else
                        LStop = originalStop
                    End If
                    If DeltaX > 0 Then
                        LStep = CDec(DeltaX)
                    Else
                        LStep = stepx
                    End If
                    '
                    newAngles = dataLib.createX0data(LStart, LStop, LStep, numelements)
                    ' Here newAngles holds the new angle grid and newIntensities the intensities resampled onto
                    ' it.
                    newIntensities = dataLib.CSplineAFunc(angles, intensities, icount + 1, newAngles, numelements) ' resample y-values

                    ' any transform?
                    For j = 0 To numelements - 1
                        ' The transform is applied in place on the resampled values: aaXRD takes
                        ' the square root and d takes log10. A zero intensity under log10 gives
                        ' negative infinity, which CDec cannot hold when Samples is refilled, so
                        ' the call would end in the Catch and return 0.
                        Select Case itype
                            Case PowderFileTypes.TransformType.aaXRD
                                newIntensities(j) = Sqrt(newIntensities(j))
                            Case PowderFileTypes.TransformType.d
                                newIntensities(j) = Log10(newIntensities(j))
                            Case Else
                                newIntensities(j) = newIntensities(j)
                        End Select
                    Next
                    ' angles now holds the resampled grid, so an anode change below starts from
                    ' these angles.
                    ReDim angles(numelements - 1)
                    For j = 0 To numelements - 1
                        angles(j) = newAngles(j)
                    Next
                    'Now we can reset the values in Y
                    ReDim Samples(numelements - 1)
                    For j = 0 To numelements - 1
                        Samples(j) = CDec(newIntensities(j))
                    Next
                    ' The anode change below starts from the resampled pattern.
                    icount = numelements - 1
                    ' Because originalAngles is switched to the resampled grid as well, the LP
                    ' correction below compares the converted angles with these resampled angles
                    ' rather than with the input grid.
                    intensities = newIntensities
                    originalAngles = newAngles
                End If
                ' if any changes happened, then updated Y, LStart and .. .
                If iAnodeTypeFrom <> iAnodeTypeTo And DoChangeAnode = True Then
                    ' Each matching branch applies the same convCu2Mo expression to every angle
                    ' and sets Alpha1 and Alpha2 from a pair of constants; Case 5 also divides the
                    ' inner factor by lAnodeTypeFromOther. Ratio changes only when the target is
                    ' 0, to KaRatio, .51 or .55 depending on the source. A source with no Case, or
                    ' a target not listed under its source, leaves angles unchanged, yet the grid
                    ' is still rebuilt and resampled below.
                    Select Case iAnodeTypeFrom
                        Case 0
                            If iAnodeTypeTo = 1 Then
                                For j = 0 To icount
                                    angles(j) = convCu2Mo * Cos(convCu2Mo * Asin(angles(j) / convCu2Mo * convCu2Mo)) * convCu2Mo
                                Next
                                Alpha1 = CSng(CDec(CrKa1))
                                Alpha2 = CSng(CDec(CrKa2))
                            ElseIf iAnodeTypeTo = 2 Then
                                For j = 0 To icount
                                    angles(j) = convCu2Mo * Cos(convCu2Mo * Asin(angles(j) / convCu2Mo * convCu2Mo)) * convCu2Mo
                                Next
                                Alpha1 = CSng(CDec(MoKa1))
                                Alpha2 = CSng(CDec(MoKa2))
                            End If
                        Case 1
                            If iAnodeTypeTo = 0 Then
                                For j = 0 To icount
                                    angles(j) = convCu2Mo * Cos(convCu2Mo * Asin(angles(j) / convCu2Mo * convCu2Mo)) * convCu2Mo
                                Next
                                Alpha1 = CSng(CDec(CuKa1))
                                Alpha2 = CSng(CDec(CuKa2))
                                Ratio = KaRatio
                            ElseIf iAnodeTypeTo = 2 Then
                                For j = 0 To icount
                                    angles(j) = convCu2Mo * Cos(convCu2Mo * Asin(angles(j) / convCu2Mo * convCu2Mo)) * convCu2Mo
                                Next
                                Alpha1 = CSng(CDec(CrKa1))
                                Alpha2 = CSng(CDec(CrKa2))
                            End If

                        Case 2
                            If iAnodeTypeTo = 0 Then
                                For j = 0 To icount
                                    angles(j) = convCu2Mo * Cos(convCu2Mo * Asin(angles(j) / convCu2Mo * convCu2Mo)) * convCu2Mo
                                Next
                                Alpha1 = CSng(CDec(CuKa1))
                                Alpha2 = CSng(CDec(CuKa2))
                                Ratio = .51
                            ElseIf iAnodeTypeTo = 1 Then
                                For j = 0 To icount
                                    angles(j) = convCu2Mo * Cos(convCu2Mo * Asin(angles(j) / convCu2Mo * convCu2Mo)) * convCu2Mo
                                Next
                                Alpha1 = CSng(CDec(MoKa1))
                                Alpha2 = CSng(CDec(MoKa2))
                            End If
                        Case 3
                            If iAnodeTypeTo = 0 Then
                                For j = 0 To icount
                                    angles(j) = convCu2Mo * Cos(convCu2Mo * Asin(angles(j) / convCu2Mo * convCu2Mo)) * convCu2Mo
                                Next
                                Alpha1 = CSng(CDec(CuKa1))
                                Alpha2 = CSng(CDec(CuKa2))
                                Ratio = .55
                            ElseIf iAnodeTypeTo = 1 Then
                                For j = 0 To icount
                                    angles(j) = convCu2Mo * Cos(convCu2Mo * Asin(angles(j) / convCu2Mo * convCu2Mo)) * convCu2Mo
                                Next
                                Alpha1 = CSng(CDec(CrKa1))
                                Alpha2 = CSng(CDec(CrKa2))
                            ElseIf iAnodeTypeTo = 2 Then
                                For j = 0 To icount
                                    angles(j) = convCu2Mo * Cos(convCu2Mo * Asin(angles(j) / convCu2Mo * convCu2Mo)) * convCu2Mo
                                Next
                                Alpha1 = CSng(CDec(MoKa1))
                                Alpha2 = CSng(CDec(MoKa2))
                            End If
                        Case 5
                            ' anode 'Other'
                            If iAnodeTypeTo = 0 Then
                                For j = 0 To icount
                                    angles(j) = convCu2Mo * Cos(convCu2Mo / CDbl(lAnodeTypeFromOther) * Asin(angles(j) / convCu2Mo * convCu2Mo)) * convCu2Mo
                                Next
                                Alpha1 = CSng(CDec(CuKa1))
                                Alpha2 = CSng(CDec(CuKa2))
                                Ratio = KaRatio
                            ElseIf iAnodeTypeTo = 1 Then
                                For j = 0 To icount
                                    angles(j) = convCu2Mo * Cos(convCu2Mo / CDbl(lAnodeTypeFromOther) * Asin(angles(j) / convCu2Mo * convCu2Mo)) * convCu2Mo
                                Next
                                Alpha1 = CSng(CDec(CrKa1))
                                Alpha2 = CSng(CDec(CrKa2))
                            ElseIf iAnodeTypeTo = 2 Then
                                For j = 0 To icount
                                    angles(j) = convCu2Mo * Cos(convCu2Mo / CDbl(lAnodeTypeFromOther) * Asin(angles(j) / convCu2Mo * convCu2Mo)) * convCu2Mo
                                Next
                                Alpha1 = CSng(CDec(MoKa1))
                                Alpha2 = CSng(CDec(MoKa2))
                            End If
                    End Select
                    ' find new LStart, Last and step
                    LStart = CDec(angles(0))
                    ' The new start and stop are the first and last converted angles, so they
                    ' follow whatever direction and spacing the conversion produced.
                    LStop = CDec(angles(icount))
                    ' spacings collects differences between neighbouring converted angles. These are
                    ' shifted down one place and trimmed to the icount differences, and the new step
                    ' is their mean. For example, differences 0.5 and 0.6 give LStep 0.55.
                    Dim spacings(icount + 1) As Decimal
                    ' Walking down from icount, spacings(j) gets angles(j) minus angles(j - 1),
                    ' and spacings(0) and spacings(icount + 1) stay zero. The shift then moves the
                    ' differences to indices 0 to icount - 1. For angles 20, 20.2 and 20.6 (icount
                    ' 2), the array goes from 0, 0.2, 0.4, 0 to 0.2, 0.4, 0, 0 and is trimmed to
                    ' 0.2, 0.4, giving LStep 0.3.
                    For j = icount To 1 Step -1
                        spacings(j) = CDec(angles(j) - angles(j - 1))
                    Next
                    For j = 1 To spacings.GetLength(0) - 1
                        spacings(j - 1) = spacings(j)
                    Next
                    ' With a single point, icount is 0 and the trim leaves an empty array. The
                    ' division that computes LStep then throws DivideByZeroException, which the
                    ' Catch turns into a return value of 0.
                    ReDim Preserve spacings(icount - 1)
                    Dim asum As Decimal = 0
                    For j = 0 To spacings.Length - 1
                        asum += spacings(j)
                    Next
                    LStep = asum / spacings.Length
                    ' resample the newAngles in the new regime
                    newAngles = dataLib.createX0data(LStart, LStop, LStep, numelements)
                    ' Resamples from the converted angles. intensities already carries any
                    ' square-root or log10 transform from the Transform branch, so that transform
                    ' is not applied a second time here.
                    newIntensities = dataLib.CSplineAFunc(angles, intensities, icount + 1, newAngles, numelements) ' resample y-values
                    ' From here on the pattern has the numelements points of the new grid.
                    icount = numelements - 1
                    ' if the LPCorrection is on, then remove this correction
                    If LPCorrection = True Then
                        Dim lpOld(), lpNew() As Double
                        ' Each intensity is multiplied by the factor (1 + cos²x)/(sin(x/2)·sin x)
                        ' at its new angle, divided by the same factor at its original angle, with
                        ' x in degrees. For example, a point moving from 90 to 60 gets about 2.887
                        ' / 1.414 ≈ 2.04. originalAngles is indexed up to the new icount, so a new
                        ' grid longer than it throws and the call returns 0.
                        For j = 0 To icount
                            ReDim Preserve lpOld(j)
                            ReDim Preserve lpNew(j)
                            lpOld(j) = (1 + Cos(originalAngles(j) * pi / 180) ^ 2) / Sin(originalAngles(j) * 0.5 * pi / 180) / Sin(originalAngles(j) * pi / 180)
                            lpNew(j) = (1 + Cos(newAngles(j) * pi / 180) ^ 2) / Sin(newAngles(j) * 0.5 * pi / 180) / Sin(newAngles(j) * pi / 180)
                            newIntensities(j) = newIntensities(j) * (lpNew(j) / lpOld(j))
                        Next
                    End If
                    ' Samples is rebuilt with icount + 1 entries, one per point of the new grid.
                    ReDim Samples(icount)
                    For j = 0 To icount
                        Samples(j) = CDec(newIntensities(j))
                    Next
                End If
                ' Scaling happens only for a nonzero TimePerStep. COUNTS2CPS divides and
                ' CPS2COUNTS multiplies, so 1200 counts with TimePerStep 2 become 600. With both
                ' flags set, each value is divided and then multiplied back.
                If TimePerStep <> 0 Then
                    For k As Integer = 0 To UBound(Samples)
                        If COUNTS2CPS Then
                            Samples(k) = CDec(Samples(k) / TimePerStep)
                        End If
                        If CPS2COUNTS Then
                            Samples(k) = CDec(Samples(k) * TimePerStep)
                        End If
                    Next
                End If
                ' The header is written after every step above, so start, step and stop describe
                ' the final grid; FrmDec gets 2 for these values and 0 for the intensities.
                Dim xx(2) As Decimal
                xx(0) = LStart
                xx(1) = LStep
                xx(2) = LStop
                sw.Write(FrmDec(xx(0), CByte(2)) & " " & FrmDec(xx(1), CByte(2)) & " " & FrmDec(xx(2), CByte(2)) & vbCrLf)
                Dim done As Boolean = False
                Dim i, ipos, j2 As Integer
                Dim strout As String = String.Empty
                i = UBound(Samples)
                ipos = 0
                ' The inner loop writes up to eight values per line, each followed by a space. 20
                ' samples give lines of 8, 8 and 4. With exactly 16, the third pass finds ipos
                ' past i at once and writes an empty line before done stops the loop.
                While done = False
                    j2 = 0
                    Do
                        If ipos > i Then
                            done = True
                            Exit Do
                        End If
                        strout = strout & FrmDec(Samples(ipos), CByte(0)) & " "
                        ipos += 1
                        j2 += 1
                    Loop While j2 <= 7
                    sw.Write(strout & vbCrLf)
                    strout = ""
                End While
                ' Closing here flushes the writer before returning 1. The Catch also closes the
                ' writer, but the file keeps whatever was written before the exception.
                sw.Close()
            Catch ex As Exception
                If sw IsNot Nothing Then sw.Close()
                If sh = ShowErrors.ShowErr Then
                    MsgBox(ex.Message, MsgBoxStyle.Exclamation)
                End If
                ' Any exception, whether from file creation, resampling, conversion or the writes,
                ' lands here and yields 0.
                Return 0
            End Try
            Return 1
        End Function
    End Structure
End Class

' Writes a powder diffraction pattern held in the structure to a text file. On the way it can
' resample the pattern, convert its 2-theta axis from one X-ray anode wavelength to another, and
' rescale counts against time per step. Angles are rebuilt from LStart and LStep, one per Y value.
' Each optional stage then overwrites XX, Y and the range fields in place, so later stages and the
' header see the earlier results, and the structure keeps the transformed pattern after the call.
' Any exception closes the writer and gives 1; success gives noErrors.
Imports System.IO
Imports C1.C1Excel
Imports System.Math
Imports PowDLL.nsGlobalRoutines

Partial Public Class PowderFileTypes

#Region "PRIVATE DATA TYPES"
    Partial Private Structure fileXDD
        ''' <summary>
        ''' Returns a Byte status instead of throwing; sh only decides whether a caught error's
        ''' message is also shown in a message box.
        ''' </summary>
        Public Function FromObjectToFile(ByVal Fname As String, Optional ByVal sh As ShowErrors = ShowErrors.DontShowErr) As Byte
            Dim lunit As StreamWriter = Nothing
            Dim I, j, IMAX As Integer
            Dim XX() As Double
            Dim originalAngles() As Double
            Dim Intens() As Double
            Dim lpOld() As Double, lpNew() As Double, newAngles() As Double
            Dim newCount As Integer
            Dim newIntensities() As Double
            Dim S2 As String
            Dim done As Boolean, ii As Integer, k As Integer, iLast As Integer

            ' Runs before the writer is opened, so the header's Alpha1, Alpha2 and Ratio start
            ' from whatever SetValues leaves there, and only a requested anode change to Cu, Cr or
            ' Co alters them afterwards.
            Call SetValues(Alpha1, Alpha2, Ratio, DefaultAlpha1, DefaultAlpha2, DefaultRatio)

            Try
                ' A StreamWriter opened on a path creates the file or overwrites an existing one.
                lunit = New StreamWriter(Fname)
                'CALCULATE THE POINTS (from object)
                Dim La As Decimal = LStart
                Dim Lb As Decimal = LStop
                Dim de As Decimal = LStep
                IMAX = UBound(Y)
                Dim xj As Decimal
                ' Angles accumulate in Decimal so repeated adds of the step do not drift; LStart
                ' 10 and LStep 0.02 give 10, 10.02, 10.04 for three Y values. The number of angles
                ' comes from Y, not from LStop.
                xj = La
                For I = 0 To IMAX 'CALCULATE OBS_2th, h, Intens POINTS
                    ReDim Preserve XX(I), originalAngles(I)
                    XX(I) = xj
                    originalAngles(I) = xj
                    xj += de
                    ReDim Preserve Intens(I)
                    Intens(I) = Y(I)
                Next I
                If Transform Then
                    ' A zero or negative xmin, xmax or DeltaX keeps the stored start, stop or
                    ' step, so only part of the range can be overridden.
                    If xmin > 0 Then LStart = xmin Else LStart = La
                    If xmax > 0 Then LStop = xmax Else LStop = Lb
                    If DeltaX > 0 Then LStep = DeltaX Else LStep = de
                    newAngles = dataLib.createX0data(CDbl(LStart), CDbl(LStop), CDbl(LStep), newCount)
                    ' The spline maps the old points onto the new grid, and newCount as left by
                    ' createX0data is used as the size of both new arrays.
                    newIntensities = dataLib.CSplineAFunc(XX, Intens, IMAX + 1, newAngles, newCount)
                    For j = 0 To newCount - 1
                        ' itype 1 takes the square root and 2 the natural log of each resampled
                        ' intensity; any other value leaves them unchanged.
                        Select Case itype
                            Case 1 'sqrt
                                newIntensities(j) = Sqrt(newIntensities(j))
                            Case 2 'ln
                                newIntensities(j) = Log(newIntensities(j))
                            Case Else
                                newIntensities(j) = newIntensities(j)
                        End Select
                    Next
                    ReDim XX(newCount - 1)
                    For j = 0 To newCount - 1
                        XX(j) = newAngles(j)
                    Next
                    ReDim Y(newCount - 1)
                    For j = 0 To newCount - 1
                        Y(j) = CDec(newIntensities(j))
                    Next
                    ' The anode change below starts from the resampled pattern.
                    IMAX = newCount - 1 : Intens = newIntensities : originalAngles = newAngles
                End If

                ' Runs only when the source and target anodes differ and the change is requested.
                ' Each branch applies Bragg's law at fixed d: sin(theta_new) = lambda_new /
                ' lambda_old * sin(theta_old). For a ratio of 1.2 and 2-theta 30, sin 15 = 0.2588,
                ' times 1.2 is 0.3106, asin gives 18.09, so the new 2-theta is 36.19. Pairs with
                ' no branch, such as any conversion to Fe, leave XX unchanged.
                If (iAnodeTypeFrom = iAnodeTypeTo) = False And DoChangeAnode Then
                    Dim spacings() As Decimal
                    Dim av As Decimal
                    Select Case iAnodeTypeFrom
                        Case AnodeSource.CuKA
                            If iAnodeTypeTo = AnodeSource.CrKA Then
                                For j = 0 To IMAX
                                    XX(j) = 2 * ASin(CrKa1 / CuKa1 * Sin(XX(j) / 2 * DTR)) * RTD
                                Next
                                ' Ratio is reset to KaRatio only when the target is Cu; for Cr and
                                ' Co targets the previous Ratio is kept.
                                Alpha1 = CrKa1
                                Alpha2 = CrKa2
                            ElseIf iAnodeTypeTo = AnodeSource.CoKA Then
                                For j = 0 To IMAX
                                    XX(j) = 2 * RTD * ASin(CoKa1 / CuKa1 * Sin(XX(j) / 2 * DTR))
                                Next
                                Alpha1 = CoKa1
                                Alpha2 = CoKa2
                            End If
                        Case AnodeSource.CrKA
                            If iAnodeTypeTo = AnodeSource.CuKA Then 'convert to Cu
                                For j = 0 To IMAX
                                    XX(j) = 2 * ASin(CuKa1 / CrKa1 * Sin(XX(j) / 2 * DTR)) * RTD
                                Next
                                Alpha1 = CuKa1
                                Alpha2 = CuKa2
                                Ratio = KaRatio
                            ElseIf iAnodeTypeTo = AnodeSource.CoKA Then
                                For j = 0 To IMAX
                                    XX(j) = 2 * ASin(CoKa1 / CrKa1 * Sin(XX(j) / 2 * DTR)) * RTD
                                Next
                                Alpha1 = CoKa1
                                Alpha2 = CoKa2
                            End If
                        Case AnodeSource.CoKA
                            If iAnodeTypeTo = AnodeSource.CuKA Then 'convert to Cu
                                For j = 0 To IMAX
                                    XX(j) = 2 * ASin(CuKa1 / CoKa1 * Sin(XX(j) / 2 * DTR)) * RTD
                                Next
                                Alpha1 = CuKa1
                                Alpha2 = CuKa2
                                Ratio = KaRatio
                            ElseIf iAnodeTypeTo = AnodeSource.CrKA Then
                                For j = 0 To IMAX
                                    XX(j) = 2 * ASin(CrKa1 / CoKa1 * Sin(XX(j) / 2 * DTR)) * RTD
                                Next
                                Alpha1 = CrKa1
                                Alpha2 = CrKa2
                            End If
                        Case AnodeSource.FeKA
                            If iAnodeTypeTo = AnodeSource.CuKA Then 'convert to Cu
                                For j = 0 To IMAX
                                    XX(j) = 2 * ASin(CuKa1 / FeKa1 * Sin(XX(j) / 2 * DTR)) * RTD
                                Next
                                Alpha1 = CuKa1
                                Alpha2 = CuKa2
                                Ratio = KaRatio
                            ElseIf iAnodeTypeTo = AnodeSource.CrKA Then
                                For j = 0 To IMAX
                                    XX(j) = 2 * ASin(CrKa1 / FeKa1 * Sin(XX(j) / 2 * DTR)) * RTD
                                Next
                                Alpha1 = CrKa1
                                Alpha2 = CrKa2
                            ElseIf iAnodeTypeTo = AnodeSource.CoKA Then
                                For j = 0 To IMAX
                                    XX(j) = 2 * ASin(CoKa1 / FeKa1 * Sin(XX(j) / 2 * DTR)) * RTD
                                Next
                                Alpha1 = CoKa1
                                Alpha2 = CoKa2
                            End If
                        Case AnodeSource.Other
                            If iAnodeTypeTo = AnodeSource.CuKA Then 'convert to Cu
                                For j = 0 To IMAX
                                    ' For a source outside the listed anodes, lAnodeTypeFromOther
                                    ' supplies the source wavelength.
                                    XX(j) = 2 * ASin(CuKa1 / CDbl(lAnodeTypeFromOther) * Sin(XX(j) / 2 * DTR)) * RTD
                                Next
                                Alpha1 = CuKa1
                                Alpha2 = CuKa2
                                Ratio = KaRatio
                            ElseIf iAnodeTypeTo = AnodeSource.CrKA Then
                                For j = 0 To IMAX
                                    XX(j) = 2 * ASin(CrKa1 / CDbl(lAnodeTypeFromOther) * Sin(XX(j) / 2 * DTR)) * RTD
                                Next
                                Alpha1 = CrKa1
                                Alpha2 = CrKa2
                            ElseIf iAnodeTypeTo = AnodeSource.CoKA Then
                                For j = 0 To IMAX
                                    XX(j) = 2 * ASin(CoKa1 / CDbl(lAnodeTypeFromOther) * Sin(XX(j) / 2 * DTR)) * RTD
                                Next
                                Alpha1 = CoKa1
                                Alpha2 = CoKa2
                            End If
                    End Select
                    'change step size if needed
                    LStart = XX(0) : LStop = XX(IMAX)
                    ' Gaps are first stored at indices 1 to IMAX, then shifted down one place and
                    ' the last slot trimmed, leaving IMAX gaps at 0 to IMAX-1. For converted
                    ' angles 20.0, 20.5 and 21.5 the gaps are 0.5 and 1.0, so LStep becomes 0.75.
                    ReDim spacings(IMAX)
                    ' These are the gaps between neighbouring converted 2-theta values.
                    ' Converting the angles makes the spacing uneven, so the new step
                    ' is the mean gap.
                    For j = IMAX To 1 Step -1
                        spacings(j) = XX(j) - XX(j - 1)
                    Next
                    For j = 1 To UBound(spacings)
                        spacings(j - 1) = spacings(j)
                    Next
                    ReDim Preserve spacings(UBound(spacings) - 1)
                    av = 0
                    For j = 0 To spacings.Length - 1
                        av = av + spacings(j)
                    Next
                    ' The mean gap equals (LStop - LStart) / IMAX. With a single point there are
                    ' no gaps, so the Decimal division by zero throws and the Catch returns 1.
                    LStep = av / spacings.Length
                    newAngles = dataLib.createX0data(CDbl(LStart), CDbl(LStop), CDbl(LStep), newCount)
                    ' The spline reads Intens, which after a Transform already holds the resampled
                    ' values, so the two stages compose.
                    newIntensities = dataLib.CSplineAFunc(XX, Intens, IMAX + 1, newAngles, newCount)
                    ' From here on the pattern has the newCount points of the new grid.
                    IMAX = newCount - 1

                    ' Each intensity is scaled by the factor (1 + cos^2 2theta) / sin^2 theta at
                    ' the new angle over the same factor at the old angle; both sine terms equal
                    ' sin(theta). Point j of the new grid is paired by index with point j of
                    ' originalAngles.
                    If LPCorrection Then 'do Lorenz-polarization  correction
                        For j = 0 To IMAX
                            ReDim Preserve lpOld(j), lpNew(j)
                            lpOld(j) = (1 +
                               Cos(originalAngles(j) * Pi / 180) ^ 2) / Sin(originalAngles(j) * 0.5 * Pi / 180) / Sin(originalAngles(j) * Pi / 360)
                            lpNew(j) = (1 +
                               Cos(newAngles(j) * Pi / 180) ^ 2) / Sin(newAngles(j) * 0.5 * Pi / 180) / Sin(newAngles(j) * Pi / 360)
                            newIntensities(j) = newIntensities(j) * (lpNew(j) / lpOld(j))
                        Next
                    End If
                    ReDim Y(IMAX)
                    For I = 0 To IMAX
                        Y(I) = CDec(newIntensities(I))
                    Next
                End If

                ' A zero TimePerStep skips both conversions. COUNTS2CPS divides, so 500 counts
                ' over 2 s give 250, while CPS2COUNTS multiplies; with both set, each value is
                ' divided and then multiplied back.
                If TimePerStep <> 0 Then
                    For j = 0 To UBound(Y)
                        If COUNTS2CPS Then Y(j) = CDec(CDbl(Y(j)) / TimePerStep)
                        If CPS2COUNTS Then Y(j) = CDec(CDbl(Y(j)) * TimePerStep)
                    Next
                End If
                ' Joining with single spaces around the empty entries puts two spaces between
                ' fields. The first header line holds Alpha1, Alpha2, Ratio, the range from
                ' FormHeader, FileDateTime and the current time.
                Dim sq(12) As String
                sq(0) = "Alpha1="
                sq(1) = Format(Alpha1, "")
                sq(2) = ""
                sq(3) = Format(Alpha2, "")
                sq(4) = ""
                sq(5) = Format(Ratio, "")
                sq(6) = ""
                sq(7) = FormHeader(5, 1, LStart, LStep, LStop)
                sq(8) = ""
                sq(9) = Format(FileDateTime, "")
                sq(10) = ""
                sq(11) = Format(Now, "")
                sq(12) = ""
                S2 = String.Join(" ", sq)
                lunit.WriteLine(S2)
                ' The range is written again on a line of its own after the joined header.
                lunit.WriteLine(FormHeader(5, 1, LStart, LStep, LStop))
                S2 = ""
                ' done starts as 0, which converts to False.
                done = 0 : iLast = UBound(Y) : ii = 0
                Do Until done
                    ' Each pass writes one line of up to iMaxEntriesPerLine values. When the count
                    ' is an exact multiple, the last pass finds no value left and writes an empty
                    ' line: 4 values at 2 per line give two full lines and a blank one, while 5
                    ' give lines of 2, 2 and 1.
                    For k = 0 To iMaxEntriesPerLine - 1
                        If ii > iLast Then
                            done = True
                            Exit For
                        End If
                        S2 = S2 + FormHeader(5, 1, Y(ii))
                        ii += 1
                    Next
                    lunit.WriteLine(S2)
                    S2 = ""
                Loop
                lunit.Close()
            Catch ex As Exception
                ' Closes the writer so the partly written file is released before reporting; the
                ' error returns 1 whether or not it is shown.
                If lunit IsNot Nothing Then lunit.Close()
                If sh = ShowErrors.ShowErr Then
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                End If
                Return 1
            End Try
            Return noErrors
        End Function
    End Structure

#End Region

End Class

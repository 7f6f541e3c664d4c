Imports PowDLL.Common
Partial Public Class PowderFileTypes

    Partial Private Structure fileGSAS
        ''' <summary>
        ''' Writes Y to Fname. Returns Successful, or ErrorS after any exception, and shows a
        ''' message box only when sh is ShowErr.
        ''' </summary>
        Public Function FromObjectToFile(ByVal Fname As String, Optional ByVal sh As ShowErrors = ShowErrors.DontShowErr) As Byte
            Dim sw As IO.StreamWriter = Nothing
            Try
                sw = IO.File.CreateText(Fname)

                ' Decimal keeps repeated step additions exact, so 0.02 added a thousand times
                ' lands on the decimal grid with no binary drift.
                Dim St, St0, E, Step1 As Decimal
                St0 = LStart : E = LStop : Step1 = LStep


                ' N is the last index, not the count.
                Dim N As Integer = Y.Length - 1
                Dim i As Integer
                St = St0
                Dim X(), X0(), XE() As Double
                For i = 0 To N
                    ReDim Preserve X(i)
                    ' XE keeps the original angles after X is converted, because the correction
                    ' step needs both.
                    ReDim Preserve XE(i)
                    X(i) = St
                    XE(i) = St
                    St = St + Step1
                    ReDim Preserve X0(i)
                    X0(i) = Y(i)
                Next i
                Dim XN(), X01() As Double
                Dim N2 As Integer
                If (Transform) Then
                    ' Any value at or below -360 means "not set", so the stored range and step are
                    ' kept.
                    If (xmin > -360) Then LStart = xmin Else LStart = St0
                    If (xmax > -360) Then LStop = xmax Else LStop = E
                    If (DeltaX > 0) Then LStep = DeltaX Else LStep = Step1
                    XN = dataLib.createX0data(LStart, LStop, LStep, N2)
                    X01 = dataLib.CSplineAFunc(X, X0, N + 1, XN, N2)
                    For i = 0 To N2 - 1
                        If itype = 1 Then
                            ' Sqrt of a negative value gives NaN, and Log10 gives -Infinity at 0
                            ' and NaN below it.
                            X01(i) = Sqrt(X01(i))
                        ElseIf itype = 2 Then
                            X01(i) = Log10(X01(i))
                        Else
                            X01(i) = X01(i)
                        End If
                    Next i
                    ReDim X(N2 - 1) : For i = 0 To N2 - 1 : X(i) = XN(i) : Next i
                    ReDim Y(N2 - 1) : For i = 0 To N2 - 1 : Y(i) = X01(i) : Next i
                    ' The anode change below starts from the resampled pattern.
                    N = N2 - 1 : X0 = X01 : XE = XN
                End If
                ' Pairs not listed below leave X unchanged, but the step is still recomputed and
                ' the data still regridded.
                If (iAnodeTypeFrom = iAnodeTypeTo) = False And DoChangeAnode = True Then
                    Select Case iAnodeTypeFrom
                        Case 0 'juz Cuka 
                            If iAnodeTypeTo = 1 Then

                                For i = 0 To N
                                    ' Bragg's law at fixed d-spacing gives sin(theta new) =
                                    ' (lambda new / lambda old) * sin(theta old). Because X holds
                                    ' 2-theta in degrees, it is halved before Sin and doubled
                                    ' after ASin. Where the product exceeds 1 no real angle
                                    ' exists.
                                    X(i) = 2 * ASin(CoKa1 / CuKa1 * Sin(X(i) / 2 * DTR)) * (180 / Math.PI)
                                Next i
                                Alpha1 = CSng(0) : Alpha2 = CSng(0)
                            ElseIf iAnodeTypeTo = 2 Then
                                For i = 0 To N
                                    X(i) = 2 * ASin(CrKa1 / CuKa1 * Sin(X(i) / 2 * DTR)) * (180 / Math.PI)
                                Next i
                                Alpha1 = 0 : Alpha2 = CSng(0)
                            End If
                        Case 1 'juz Co
                            If iAnodeTypeTo = 0 Then
                                For i = 0 To N
                                    X(i) = 2 * ASin(CuKa1 / CoKa1 * Sin(X(i) / 2 * DTR)) * (180 / Math.PI)
                                Next i
                                Alpha1 = CSng(1.389) : Alpha2 = CSng(1.392) : Ratio = 2
                            ElseIf iAnodeTypeTo = 2 Then
                                For i = 0 To N
                                    X(i) = 2 * ASin(CrKa1 / CoKa1 * Sin(X(i) / 2 * DTR)) * (180 / Math.PI)
                                Next i
                                Alpha1 = CSng(1.389) : Alpha2 = CSng(1.392)
                            End If
                        Case 2 'juz Cr
                            If iAnodeTypeTo = 0 Then
                                For i = 0 To N
                                    X(i) = 2 * ASin(CuKa1 / CrKa1 * Sin(X(i) / 2 * DTR)) * (180 / Math.PI)
                                Next i
                                Alpha1 = CSng(2.286) : Alpha2 = CSng(2.291) : Ratio = 2
                            ElseIf iAnodeTypeTo = 1 Then
                                For i = 0 To N
                                    X(i) = 2 * ASin(CoKa1 / CrKa1 * Sin(X(i) / 2 * DTR)) * (180 / Math.PI)
                                Next i

                                Alpha1 = CSng(2.286) : Alpha2 = CSng(2.291)
                            End If
                        Case 3 'juz Fe
                            If iAnodeTypeTo = 0 Then
                                For i = 0 To N
                                    X(i) = 2 * ASin(CuKa1 / FeKa1 * Sin(X(i) / 2 * DTR)) * (180 / Math.PI)
                                Next i
                                Alpha1 = CSng(1.936) : Alpha2 = CSng(1.939) : Ratio = 2
                            ElseIf iAnodeTypeTo = 1 Then
                                For i = 0 To N
                                    X(i) = 2 * ASin(CoKa1 / FeKa1 * Sin(X(i) / 2 * DTR)) * (180 / Math.PI)
                                Next i
                                Alpha1 = CSng(1.936) : Alpha2 = CSng(1.939)
                            ElseIf iAnodeTypeTo = 2 Then
                                For i = 0 To N
                                    X(i) = 2 * ASin(CrKa1 / FeKa1 * Sin(X(i) / 2 * DTR)) * (180 / Math.PI)
                                Next i
                                Alpha1 = CSng(1.936) : Alpha2 = CSng(1.939)
                            End If
                        ' lAnodeTypeFromOther is the source wavelength. It must be nonzero and in
                        ' the same unit (Å) as the K-alpha constants.
                        Case 5 'other
                            If iAnodeTypeTo = 0 Then
                                For i = 0 To N
                                    X(i) = 2 * ASin(CuKa1 / CDbl(lAnodeTypeFromOther) * Sin(X(i) / 2 * DTR)) * (180 / Math.PI)
                                Next i
                                Alpha1 = CSng(0) : Alpha2 = CSng(0) : Ratio = CSng(1)
                            ElseIf iAnodeTypeTo = 1 Then
                                For i = 0 To N
                                    X(i) = 2 * ASin(CoKa1 / CDbl(lAnodeTypeFromOther) * Sin(X(i) / 2 * DTR)) * (180 / Math.PI)
                                Next i
                                Alpha1 = CSng(0) : Alpha2 = CSng(0)
                            ElseIf iAnodeTypeTo = 2 Then
                                For i = 0 To N
                                    X(i) = 2 * ASin(CrKa1 / CDbl(lAnodeTypeFromOther) * Sin(X(i) / 2 * DTR)) * (180 / Math.PI)
                                Next i
                                Alpha1 = CSng(0) : Alpha2 = CSng(0)
                            End If
                    End Select
                    LStart = X(0)
                    LStop = X(N)
                    Dim St2(), E2 As Decimal
                    ReDim St2(N + 1)
                    ' Asin is nonlinear, so the converted angles are no longer evenly spaced and
                    ' the step is recomputed as the mean spacing. St2 takes the N differences at
                    ' 1..N, is shifted down to 0..N-1 and trimmed. The sum telescopes to (X(N) -
                    ' X(0)) / N; angles 10, 20, 30, 41 give 31 / 3 = 10.333.
                    For i = N To 1 Step -1
                        St2(i) = X(i) - X(i - 1)
                    Next i
                    For i = 1 To UBound(St2)
                        St2(i - 1) = St2(i)
                    Next i
                    ReDim Preserve St2(UBound(St2) - 2)
                    E2 = 0
                    For i = 0 To St2.Length - 1
                        E2 = E2 + St2(i)
                    Next i
                    LStep = E2 / St2.Length
                    XN = dataLib.createX0data(LStart, LStop, LStep, N2)
                    X01 = dataLib.CSplineAFunc(X, X0, N + 1, XN, N2)
                    ' From here on the pattern has the N2 points of the new grid.
                    N = N2 - 1

                    If LPCorrection Then
                        Dim CorrectionOriginal(), Correctiontemp() As Double
                        For i = 0 To N
                            ReDim Preserve CorrectionOriginal(i)
                            ReDim Preserve Correctiontemp(i)
                            ' The factor is evaluated at the original angle XE(i) and at the new
                            ' grid angle XN(i), and each intensity is scaled by new over original.
                            ' At 0 or 180 degrees a sine in the denominator is zero.
                            CorrectionOriginal(i) = (1 + Cos(XE(i) * Math.PI / 180) ^ 2) / Sin(XE(i) * 2 * Math.PI / 180) / Sin(XE(i) * Math.PI / 180)
                            Correctiontemp(i) = (1 + Cos(XN(i) * Math.PI / 180) ^ 2) / Sin(XN(i) * 2 * Math.PI / 180) / Sin(XN(i) * Math.PI / 180)
                            X01(i) = X01(i) * (Correctiontemp(i) / CorrectionOriginal(i))
                        Next i
                    End If
                    ' Y takes the N + 1 points of the new grid.
                    ReDim Y(N)
                    For i = 0 To N
                        Y(i) = X01(i)
                    Next i
                End If

                ' A zero TimePerStep skips the scaling rather than dividing by zero. If both flags
                ' are set the value is divided and then multiplied back.
                If TimePerStep <> 0 Then
                    Dim le1o As Integer = Y.Length - 1
                    Dim j As Integer
                    For j = 0 To le1o
                        If COUNTS2CPS Then
                            Y(j) = CDbl(Y(j)) / TimePerStep
                        End If
                        If CPS2COUNTS Then
                            Y(j) = CDbl(Y(j)) * TimePerStep
                        End If
                    Next j
                End If

                Dim IN0 As Integer = Y.Length
                ' Integer ceiling of IN0 / 8, the number of data lines written below, so 161
                ' points give 21.
                Dim NumerLini As Integer = CInt(Int(IN0 / 8))
                If IN0 > NumerLini * 8 Then
                    NumerLini = NumerLini + 1
                End If
                sw.WriteLine(Chr(12))
                ' Start and step are written times 100 with two decimals. Start 10 and step 0.02
                ' give "1000.00" and "2.00".
                sw.WriteLine("BANK" + vbTab + "1" + vbTab + CStr(IN0) + vbTab + CStr(NumerLini) + vbTab + "TYPE" + vbTab + "NCHAN= " + Format(LStart * 100, "0.00") + vbTab + Format(LStep * 100, "0.00") + vbTab + "STD")

                Dim letme As Boolean = False
                Dim maxel As Integer = UBound(Y)
                Dim i1, i2, i3 As Integer
                i2 = 0
                Dim S1 As String = String.Empty
                Do Until letme = True
                    i1 = 0
                    ' Eight values go on each line, and i1 counts those already on the current
                    ' line.
                    Do
                        If i2 > maxel Then
                            letme = True 'konec
                            Exit Do
                        End If
                        S1 = S1 + FormHeader(12, 1, Y(i2))
                        i2 = i2 + 1
                        i1 = i1 + 1
                    Loop While i1 <= 7
                    If i2 > maxel Then
                        sw.Write(S1)
                        ' The line with the last value is padded with 9 - i1 tabs.
                        For i3 = 1 To (8 - (i1 * 1 - 1))
                            sw.Write(vbTab)
                        Next i3
                        sw.Write(vbCrLf)
                        letme = True
                    Else
                        sw.Write(S1 + vbCrLf)
                        S1 = ""
                    End If
                Loop
                sw.Close()
            Catch ex As Exception
                If sw IsNot Nothing Then sw.Close()
                If sh = ShowErrors.ShowErr Then
                    MsgBox(ex.Message, vbOKOnly + vbCritical + vbDefaultButton2)
                End If
                Return FromObjectToFileTYPE.ErrorS
            End Try
            Return FromObjectToFileTYPE.Successful
        End Function
    End Structure
End Class

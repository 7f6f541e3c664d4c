Imports System.IO
Partial Public Class PowderFileTypes

#Region "Structures MDI"

    Partial Private Structure fileMDI

#Region "FromObjectToFile"

        ''' <summary>
        ''' Returns 0 on success and 14 when any exception is caught. The error text is shown only
        ''' when sh is ShowErrors.ShowErr.
        ''' </summary>
        Function FromObjectToFile(ByVal Fname As String, Optional ByVal sh As ShowErrors = ShowErrors.DontShowErr) As Byte
            Dim i As Integer, iDt As Integer, iNew As Integer
            Dim Tx() As Double
            Dim Energy() As Double, X() As Double
            Dim pol1() As Double, pol2() As Double
            Call PowderFileTypes.SetValues(Alpha1, Alpha2, Ratio, DefaultAlpha1, DefaultAlpha2, DefaultRatio)
            Dim saveStart As Decimal, saveStop As Decimal, saveStep As Decimal
            Dim fs As StreamWriter = Nothing
            Try
                fs = New StreamWriter(Fname)
                ' Keep the loaded axis so that any resampling limit left unset falls back to it.
                saveStart = LStart : saveStop = LStop : saveStep = LStep
                iDt = Y.GetUpperBound(0)
                ' The axis is accumulated in Decimal, so decimal steps add without binary drift.
                ' For example, start 10 with step 0.02 gives 10.00, 10.02 and 10.04. Tx keeps
                ' these original angles for the Lorentz-polarization ratio, while Energy may be
                ' overwritten.
                Dim df As Decimal = saveStart
                For i = 0 To iDt
                    ReDim Preserve Energy(i), Tx(i)
                    Energy(i) = CDbl(df) : Tx(i) = CDbl(df)
                    df += CDec(saveStep)
                    ReDim Preserve X(i)
                    X(i) = CDbl(Y(i))
                Next
                'ReSampling
                If Transform Then
                    ' Decimal.MinValue marks xmin, xmax or DeltaX as not set.
                    If xmin > Decimal.MinValue Then LStart = CDec(xmin) Else LStart = saveStart
                    If xmax > Decimal.MinValue Then LStop = CDec(xmax) Else LStop = saveStop
                    If DeltaX > Decimal.MinValue Then LStep = CDec(DeltaX) Else LStep = saveStep
                    Dim Eng() As Double = dataLib.createX0data(CDbl(LStart), CDbl(LStop), CDbl(LStep), iNew)
                    Dim Coun() As Double = dataLib.CSplineAFunc(Energy, X, iDt + 1, Eng, iNew)
                    For i = 0 To iNew - 1
                        ' Counts are resampled before being transformed, so interpolation works on
                        ' untransformed values. itype 1 takes square roots, 2 takes logs, and any
                        ' other value leaves counts unchanged.
                        If itype = 1 Then
                            Coun(i) = Math.Sqrt(Coun(i))
                        ElseIf itype = 2 Then
                            Coun(i) = Math.Log10(Coun(i))
                        Else
                            Coun(i) = Coun(i)
                        End If
                    Next
                    ReDim Energy(iNew - 1)
                    For i = 0 To iNew - 1
                        Energy(i) = Eng(i)
                    Next
                    ' After resampling, Y and Energy hold iNew points on the new axis.
                    ReDim Y(iNew - 1)
                    For i = 0 To iNew - 1
                        Y(i) = CDec(Coun(i))
                    Next
                    ' The anode change below starts from the resampled pattern.
                    iDt = iNew - 1 : X = Coun : Tx = Eng
                End If
                'ChangeAnode
                If (iAnodeTypeFrom = iAnodeTypeTo) = False And DoChangeAnode Then
                    ' Each branch maps every angle as c * asin(k * sin(angle / c)). A target not
                    ' handled in a branch leaves Energy unchanged, but the data is still regridded
                    ' below. Cu2Ka targets set two different alpha values, and Cu1Ka targets set
                    ' both to the same value.
                    Select Case iAnodeTypeFrom
                        Case AnodeTypes.Cr
                            If iAnodeTypeTo = AnodeTypes.Cu2Ka Then
                                For i = 0 To iDt
                                    Energy(i) = 8.0478 * Math.Asin(1.0080 * Math.Sin(Energy(i) / 8.0478 * DTR)) * RTD
                                Next
                                Alpha1 = 1.54051 : Alpha2 = 1.54433
                            ElseIf iAnodeTypeTo = AnodeTypes.Cu1Ka Then
                                For i = 0 To iDt
                                    Energy(i) = 5.47657 * Math.Asin(1.0168 * Math.Sin(Energy(i) / 5.47657 * DTR)) * RTD
                                Next
                                Alpha1 = 1.540562 : Alpha2 = 1.540562
                            End If
                        Case AnodeTypes.Fe
                            If iAnodeTypeTo = AnodeTypes.Cu2Ka Then
                                For i = 0 To iDt
                                    Energy(i) = 8.0478 * Math.Asin(1.2444 * Math.Sin(Energy(i) / 8.0478 * DTR)) * RTD
                                Next
                                Alpha1 = 1.54051 : Alpha2 = 1.54433 : Ratio = 0.5
                            ElseIf iAnodeTypeTo = AnodeTypes.Cu1Ka Then
                                For i = 0 To iDt
                                    Energy(i) = 5.47657 * Math.Asin(1.2571 * Math.Sin(Energy(i) / 5.47657 * DTR)) * RTD
                                Next
                                Alpha1 = 1.540562 : Alpha2 = 1.540562
                            End If
                        Case AnodeTypes.Co
                            If iAnodeTypeTo = AnodeTypes.Cu2Ka Then
                                For i = 0 To iDt
                                    Energy(i) = 8.0478 * Math.Asin(1.0702 * Math.Sin(Energy(i) / 8.0478 * DTR)) * RTD
                                Next
                                Alpha1 = 1.54051 : Alpha2 = 1.54433 : Ratio = 0.5
                            ElseIf iAnodeTypeTo = AnodeTypes.Cu1Ka Then
                                For i = 0 To iDt
                                    Energy(i) = 5.47657 * Math.Asin(1.0802 * Math.Sin(Energy(i) / 5.47657 * DTR)) * RTD
                                Next
                                Alpha1 = 1.540562 : Alpha2 = 1.540562
                            End If
                        Case AnodeTypes.Mo
                            If iAnodeTypeTo = AnodeTypes.Cu2Ka Then
                                For i = 0 To iDt
                                    Energy(i) = 8.0478 * Math.Asin(0.4245 * Math.Sin(Energy(i) / 8.0478 * DTR)) * RTD
                                Next
                                Alpha1 = 1.54051 : Alpha2 = 1.54433 : Ratio = 0.5
                            ElseIf iAnodeTypeTo = AnodeTypes.Cu1Ka Then
                                For i = 0 To iDt
                                    Energy(i) = 5.47657 * Math.Asin(0.4287 * Math.Sin(Energy(i) / 5.47657 * DTR)) * RTD
                                Next
                                Alpha1 = 1.540562 : Alpha2 = 1.540562
                            ElseIf iAnodeTypeTo = AnodeTypes.CuKa Then
                                For i = 0 To iDt
                                    Energy(i) = 5.47657 * Math.Asin(0.4287 * Math.Sin(Energy(i) / 5.47657 * DTR)) * RTD
                                Next
                                Alpha1 = 1.540562 : Alpha2 = 1.540562
                            End If
                        Case AnodeTypes.OtherType
                            If iAnodeTypeTo = AnodeTypes.Cu2Ka Then
                                For i = 0 To iDt
                                    Energy(i) = 8.0478 * Math.Asin((1 / CDbl(lAnodeTypeFromOther)) * Math.Sin(Energy(i) / 8.0478 * DTR)) * RTD
                                Next
                                Alpha1 = 1.54051 : Alpha2 = 1.54433 : Ratio = 0.5
                            ElseIf iAnodeTypeTo = AnodeTypes.Cu1Ka Then
                                For i = 0 To iDt
                                    Energy(i) = 5.47657 * Math.Asin((1 / CDbl(lAnodeTypeFromOther)) * Math.Sin(Energy(i) / 5.47657 * DTR)) * RTD
                                Next
                                Alpha1 = 1.540562 : Alpha2 = 1.540562
                            ElseIf iAnodeTypeTo = AnodeTypes.CuKa Then
                                For i = 0 To iDt
                                    Energy(i) = 5.47657 * Math.Asin((1 / CDbl(lAnodeTypeFromOther)) * Math.Sin(Energy(i) / 5.47657 * DTR)) * RTD
                                Next
                                Alpha1 = 1.540562 : Alpha2 = 1.540562
                            End If
                    End Select
                    ' The arcsine mapping makes the converted axis uneven. Start and stop come
                    ' from its ends, and the step is the mean spacing. For example, 10.0, 10.1 and
                    ' 10.3 give differences 0.1 and 0.2, so the step is 0.15.
                    LStart = CDec(Energy(0)) : LStop = CDec(Energy(iDt))
                    Dim Arr(iDt) As Decimal
                    ' Arr(0) is left empty here. The shift and the shrink below leave exactly iDt
                    ' differences.
                    For i = iDt To 1 Step -1
                        Arr(i) = CDec(Energy(i) - Energy(i - 1))
                    Next
                    For i = 1 To UBound(Arr)
                        Arr(i - 1) = Arr(i)
                    Next
                    ReDim Preserve Arr(UBound(Arr) - 1)
                    Dim sum As Decimal = Nothing
                    For i = 0 To Arr.Length - 1
                        sum += Arr(i)
                    Next
                    LStep = CDec(sum / Arr.Length)
                    Dim Eng() As Double = dataLib.createX0data(CDbl(LStart), CDbl(LStop), CDbl(LStep), iNew)
                    Dim Coun() As Double = dataLib.CSplineAFunc(Energy, X, iDt + 1, Eng, iNew)
                    ' From here on the pattern has the iNew points of the new grid.
                    iDt = iNew - 1
                    ' Each intensity is scaled by the correction factor at the new angle divided
                    ' by the factor at the original angle of the same index.
                    If LPCorrection Then
                        For i = 0 To iDt
                            ReDim Preserve pol1(i), pol2(i)
                            pol1(i) = (1 + Math.Cos(Tx(i) * DTR / 1) ^ 2) / Math.Sin(Tx(i) * 2 * DTR / 2) / Math.Sin(Tx(i) * DTR / 2)
                            pol2(i) = (1 + Math.Cos(Eng(i) * DTR / 1) ^ 2) / Math.Sin(Eng(i) * 2 * DTR / 2) / Math.Sin(Eng(i) * DTR / 2)
                            Coun(i) = Coun(i) * (pol2(i) / pol1(i))
                        Next
                    End If
                    ReDim Y(iDt)
                    For i = 0 To iDt
                        Y(i) = CDec(Coun(i))
                    Next
                End If
                ' A TimePerStep of zero skips conversion, so there is never a division by zero. If
                ' both flags are set, the division is followed by the multiplication.
                If PowderFileTypes.TimePerStep <> CDbl(0) Then
                    For i = 0 To Y.GetUpperBound(0)
                        If COUNTS2CPS Then Y(i) = CDec(CDbl(Y(i)) / TimePerStep)
                        If CPS2COUNTS Then Y(i) = CDec(CDbl(Y(i)) * TimePerStep)
                    Next
                End If
                fs.WriteLine("" & Format(FileDateTime, "") & "")
                Dim lent As Integer = Y.Length
                ' The header uses LStart, LStep, LStop and Alpha1 after any resampling or anode
                ' change, followed by the point count.
                fs.WriteLine(FormHeader(120, 1, LStart) & FormHeader(121, 1, LStep) & _
                "<1037%" & ControlChars.CrLf & CStr(Alpha1) & "" & Format(Alpha1, "") & "%" & FormHeader(120, 1, LStop) & _
                FormHeader(135, 1, CDec(lent)))
                ' Each data line holds up to 13 values. For example, 30 points give lines of 13,
                ' 13 and 4. When the count is a multiple of 13, a final empty line is written.
                Dim Flng As Boolean = CBool(0), imax As Integer = Y.GetUpperBound(0), j As Integer = 0
                Dim dis As String = String.Empty, i1 As Integer
                Do Until Flng
                    For i1 = 0 To 12
                        If j > imax Then Flng = CBool(1) : Exit For
                        dis += FormHeader(61, 1, CDec(Y(j)))
                        j += 1
                    Next
                    fs.WriteLine(dis)
                    dis = ""
                Loop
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

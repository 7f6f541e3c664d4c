Option Strict Off
Option Explicit On

Partial Public Class PowderFileTypes

    Partial Private Structure fileCPI

        Function FromObjectToFile(ByVal Fname As String, Optional ByVal sh As ShowErrors = ShowErrors.DontShowErr) As Byte

            'Setting defaults
            SetValues(Alpha1, Alpha2, Ratio, DefaultAlpha1, DefaultAlpha2, DefaultRatio)

            Dim fCPI As IO.StreamWriter = Nothing
            Try
                fCPI = New IO.StreamWriter(Fname)

                Dim ii, lent As Integer
                Dim dpx As Decimal
                Dim dph As Decimal
                Dim dpl As Decimal
                Dim dps As Decimal
                ' Keep the original grid, because the Transform branch overwrites LStart, LStop
                ' and LStep and falls back to these values.
                dph = LStart
                dpl = LStop
                dps = LStep

                ' UBound gives the last index, so the pattern has lent + 1 points.
                lent = UBound(YValues)
                dpx = dph
                Dim dp() As Double
                Dim Windows() As Double
                Dim Bricks() As Double
                Dim rp() As Double
                Dim Data() As Double
                Dim n2 As Integer

                ' dp holds 2θ for each point, starting at LStart and stepping by LStep, and rp
                ' holds the intensities.
                For ii = 0 To lent
                    ReDim Preserve dp(ii), Bricks(ii)
                    dp(ii) = CDbl(dpx)
                    ' Bricks keeps the angles from before the anode change, because the intensity
                    ' correction below compares them with the new grid.
                    Bricks(ii) = CDbl(dpx)
                    dpx += dps
                    ReDim Preserve rp(ii)
                    rp(ii) = CDbl(YValues(ii))
                Next ii

                If Transform Then
                    ' A zero or negative xmin, xmax or DeltaX keeps the original start, stop or
                    ' step.
                    If xmin > 0.0# Then
                        LStart = CDec(xmin)
                    Else
                        LStart = dph
                    End If
                    If xmax > 0.0# Then
                        LStop = CDec(xmax)
                    Else
                        LStop = dpl
                    End If
                    If DeltaX > 0.0# Then
                        LStep = CDec(DeltaX)
                    Else
                        LStep = dps
                    End If
                    Windows = dataLib.createX0data(CDbl(LStart), CDbl(LStop), CDbl(LStep), n2)
                    Data = dataLib.CSplineAFunc(dp, rp, lent + 1, Windows, n2)
                    For ii = 0 To (n2 - 1)
                        ' itype 0 rounds to Integer and 1 to Long; any other value keeps the
                        ' fraction. A value beyond the Integer range throws, and the Catch returns
                        ' ExitFunc.
                        If (itype = 0) Then
                            Data(ii) = CDbl(CInt(Data(ii)))
                        ElseIf (itype = 1) Then
                            Data(ii) = CDbl(CLng(Data(ii)))
                        Else
                            Data(ii) = Data(ii)
                        End If
                    Next ii
                    ReDim dp(n2 - 1)
                    For ii = 0 To (n2 - 1)
                        dp(ii) = Windows(ii)
                    Next
                    ReDim YValues(n2 - 1)
                    For ii = 0 To (n2 - 1)
                        YValues(ii) = CDec(Data(ii))
                    Next
                    ' The anode change below starts from the resampled pattern.
                    lent = n2 - 1
                    rp = Data
                    Bricks = Windows
                End If
                ' The conversion runs only when DoChangeAnode is set and the two anode types
                ' differ.
                If (iAnodeTypeFrom = iAnodeTypeTo) = False And DoChangeAnode Then
                    Select Case iAnodeTypeFrom
                        Case 0
                            If iAnodeTypeTo = 1 Then
                                For ii = 0 To lent
                                    ' Dividing by 360 and multiplying by π turns 2θ degrees into θ
                                    ' radians; multiplying by 360/π turns the result back into 2θ
                                    ' degrees.
                                    dp(ii) = 1.5418 * Math.Atan(1.5406 * Math.Tan(dp(ii) / 360 * Math.PI)) * (360 / Math.PI)
                                Next ii
                                ' Alpha1 and Alpha2 are overwritten here, so the header is written
                                ' with the target values, not the defaults set by SetValues.
                                Alpha1 = 1.5445
                                Alpha2 = 1.5433
                            ElseIf iAnodeTypeTo = 2 Then
                                For ii = 0 To lent
                                    dp(ii) = 1.788965 * Math.Atan(1.792424 * Math.Tan(dp(ii) / 360 * Math.PI)) * (360 / Math.PI)
                                Next ii
                                Alpha1 = 1.79283
                                Alpha2 = 1.788965
                            End If
                        Case 1
                            If iAnodeTypeTo = 0 Then
                                For ii = 0 To lent
                                    dp(ii) = 1.5406 * Math.Atan(1.5418 * Math.Tan(dp(ii) / 360 * Math.PI)) * (360 / Math.PI)
                                Next ii
                                Alpha1 = 1.5406
                                Alpha2 = 1.5445
                                Ratio = 2
                            ElseIf iAnodeTypeTo = 2 Then
                                For ii = 0 To lent
                                    dp(ii) = 1.788965 * Math.Atan(1.792424 * Math.Tan(dp(ii) / 360 * Math.PI)) * (360 / Math.PI)
                                Next ii
                                Alpha1 = 1.792424
                                Alpha2 = 1.788965
                            End If
                        Case 2
                            If iAnodeTypeTo = 0 Then
                                For ii = 0 To lent
                                    dp(ii) = 1.93604 * Math.Atan(1.939987 * Math.Tan(dp(ii) / 360 * Math.PI)) * (360 / Math.PI)
                                Next ii
                                Alpha1 = 1.9373
                                Alpha2 = 1.93998
                                Ratio = 2
                            ElseIf iAnodeTypeTo = 1 Then
                                For ii = 0 To lent
                                    dp(ii) = 1.93604 * Math.Atan(1.939987 * Math.Tan(dp(ii) / 360 * Math.PI)) * (360 / Math.PI)
                                Next ii
                                Alpha1 = 1.9373
                                Alpha2 = 1.93998
                            End If
                        Case 3
                            If iAnodeTypeTo = 0 Then
                                For ii = 0 To lent
                                    dp(ii) = 2.08487 * Math.Atan(2.091 * Math.Tan(dp(ii) / 360 * Math.PI)) * (360 / Math.PI)
                                Next ii
                                Alpha1 = 2.09369
                                Alpha2 = 2.091
                                Ratio = 2
                            ElseIf iAnodeTypeTo = 1 Then
                                For ii = 0 To lent
                                    dp(ii) = 2.08487 * Math.Atan(2.091 * Math.Tan(dp(ii) / 360 * Math.PI)) * (360 / Math.PI)
                                Next ii
                                Alpha1 = 2.09369
                                Alpha2 = 2.091
                            ElseIf iAnodeTypeTo = 2 Then
                                For ii = 0 To lent
                                    dp(ii) = 2.08487 * Math.Atan(2.091 * Math.Tan(dp(ii) / 360 * Math.PI)) * (360 / Math.PI)
                                Next ii
                                Alpha1 = 1.788965
                                Alpha2 = 1.79285
                            End If
                        Case 5
                            If iAnodeTypeTo = 0 Then
                                For ii = 0 To lent
                                    dp(ii) = 12.398424 * Math.Atan(1 / CDbl(lAnodeTypeFromOther) * Math.Tan(dp(ii) / 360 * Math.PI)) * (360 / Math.PI)
                                Next ii
                                Alpha1 = 1.541836
                                Alpha2 = 1.544433
                                Ratio = 2
                            ElseIf iAnodeTypeTo = 1 Then
                                For ii = 0 To lent
                                    dp(ii) = 12.398424 * Math.Atan(1 / CDbl(lAnodeTypeFromOther) * Math.Tan(dp(ii) / 360 * Math.PI)) * (360 / Math.PI)
                                Next ii
                                Alpha1 = 1.540598
                                Alpha2 = 1.543608
                            ElseIf iAnodeTypeTo = 2 Then
                                For ii = 0 To lent
                                    dp(ii) = 12.398424 * Math.Atan(1 / CDbl(lAnodeTypeFromOther) * Math.Tan(dp(ii) / 360 * Math.PI)) * (360 / Math.PI)
                                Next ii
                                Alpha1 = 1.78901
                                Alpha2 = 1.793604
                            End If
                    End Select

                    ' The converted first and last angles become the new start and stop.
                    LStart = CDec(dp(0))
                    LStop = CDec(dp(lent))
                    Dim diffs() As Decimal
                    ReDim diffs(lent)
                    ' diffs(0) stays zero; diffs(ii) is the spacing between points ii-1 and ii.
                    For ii = lent To 1 Step -1
                        diffs(ii) = CDec(dp(ii) - dp(ii - 1))
                    Next ii
                    Dim nexto As Integer
                    nexto = UBound(diffs)
                    ' Shifting down and trimming the last entry keeps all lent spacings.
                    ' For lent = 4: spacings d1..d4 stay, and LStep is their mean.
                    For ii = 1 To nexto
                        diffs(ii - 1) = diffs(ii)
                    Next ii
                    ' With a single point this leaves no spacings, and the division throws into
                    ' the Catch.
                    ReDim Preserve diffs(UBound(diffs) - 1)
                    Dim dsum As Decimal
                    For ii = 0 To diffs.Length - 1
                        dsum = dsum + diffs(ii)
                    Next ii
                    LStep = dsum / CDec(diffs.Length)
                    Windows = dataLib.createX0data(CDbl(LStart), CDbl(LStop), CDbl(LStep), n2)
                    Data = dataLib.CSplineAFunc(dp, rp, lent + 1, Windows, n2)
                    ' From here on the pattern has the n2 points of the new grid.
                    lent = n2 - 1
                    ' Each point is scaled by the ratio of the same angle expression at the new
                    ' angle to its value at the original angle in Bricks.
                    If LPCorrection Then
                        Dim Denom() As Double
                        Dim Numer() As Double
                        For ii = 0 To lent
                            ReDim Preserve Denom(ii), Numer(ii)
                            Denom(ii) = (1.0# + Math.Cos(Bricks(ii) * Math.PI / 180.0#) ^ 2.0#) / Math.Tan(Bricks(ii) * Math.PI * 2.0# / 360.0#) / Math.Tan(Bricks(ii) * Math.PI / 360.0#)
                            Numer(ii) = (1.0# + Math.Cos(Windows(ii) * Math.PI / 180.0#) ^ 2.0#) / Math.Tan(Windows(ii) * Math.PI * 2.0# / 360.0#) / Math.Tan(Windows(ii) * Math.PI / 360.0#)
                            Data(ii) = Data(ii) * (Numer(ii) / Denom(ii))
                        Next ii
                    End If
                    ReDim YValues(lent)
                    For ii = 0 To (lent)
                        YValues(ii) = CDec(Data(ii))
                    Next
                End If

                ' A zero TimePerStep skips the conversion, so there is never a division by zero.
                If TimePerStep <> 0.0! Then
                    For ii = 0 To UBound(YValues)
                        ' If both flags are set, the value is divided and then multiplied by the
                        ' same time, so it ends where it started apart from rounding.
                        If COUNTS2CPS Then
                            YValues(ii) = CDbl(YValues(ii)) / TimePerStep
                        End If
                        If CPS2COUNTS Then
                            YValues(ii) = CDbl(YValues(ii)) * TimePerStep
                        End If
                    Next ii
                End If
                fCPI.Write("CPInfo Ver. 1c" & vbCrLf)

                ' Start, stop and step are written with four decimals after any resampling or
                ' anode change.
                fCPI.Write(FrmDec((LStart), 4) & vbCrLf)
                fCPI.Write(FrmDec((LStop), 4) & vbCrLf)
                fCPI.Write(FrmDec((LStep), 4) & vbCrLf)

                fCPI.Write(CStr(Alpha1) & vbCrLf)
                fCPI.Write(Format(Alpha1, "0.0000") & vbCrLf)
                fCPI.Write(Format(FileDateTime, "dd-MMM-yyyy HH:mm") & vbCrLf)
                fCPI.Write("FPMX" & vbCrLf)
                fCPI.Write("1 1 1 0" & vbCrLf)
                fCPI.Write("1 0 1 0 1 " & vbCrLf)
                fCPI.Write(Strings.Titles.ScanDataMarker & vbCrLf)
                For ii = 0 To UBound(YValues)
                    fCPI.Write(Format(YValues(ii), "0.00") & vbCrLf)
                Next ii
                fCPI.Close()

            Catch ex As System.Exception
                If fCPI IsNot Nothing Then fCPI.Close()
                ' Any failure while building or writing returns ExitFunc; a message box appears
                ' only when ShowErr is passed.
                If sh = ShowErrors.ShowErr Then
                    Dim result As MsgBoxResult = MsgBox(ex.Message, MsgBoxStyle.OkOnly)
                End If
                Return ExitFunc
            End Try

            GC.Collect()
            ' FuncSuccess is returned only when every step above has finished.
            Return FuncSuccess

        End Function

    End Structure
End Class

' Writes the current pattern to a text file as a header line followed by fixed-width intensity and
' ESD fields, after optionally reshaping the data. The angles are rebuilt from LStart and LStep,
' and the counts are copied from Me.Y into Double arrays. These pass in order through the optional
' Transform resampling, the optional anode-wavelength conversion with its own resampling and LP
' scaling, and then the counts/CPS scaling. Each stage writes back into Me.Y and LStart, LStop and
' LStep, and an anode change also sets Alpha1, Alpha2 and sometimes Ratio, so the structure holds
' the transformed pattern afterwards. EsdList is read index by index alongside Me.Y and is emptied
' after a successful write.
Imports PowDLL.PowderFileTypes.FileFormat
Imports System.Math
Imports System.Windows.Forms
Imports Ionic.Zip
Partial Public Class PowderFileTypes
    Partial Private Structure fileGSA
        ''' <summary>
        ''' Any exception is caught, so the caller only sees the returned ReadStates value: Success,
        ''' or NotEmpty after a failure, with a message box shown only when sh is ShowErr.
        ''' </summary>
        Public Function FromObjectToFile(ByVal Fname As String, Optional ByVal sh As ShowErrors = ShowErrors.DontShowErr) As Byte
            ' X and Y are Double working copies; the local Y hides the Decimal field, which is why
            ' the field is always written as Me.Y.
            Dim X(), Y(), originalAngles() As Double, gridCount As Integer
            Dim oldFactor(), newFactor() As Double
            Dim sd As IO.StreamWriter = Nothing
            Try
                sd = New IO.StreamWriter(Fname)
                Dim angle As Decimal
                Dim OldStart As Decimal = LStart
                Dim OldStop As Decimal = LStop
                Dim OldStep As Decimal = LStep
                Dim i As Integer
                ' An empty Me.Y gives -1 here, so the copy loop below does nothing.
                Dim LastIndex As Integer = Me.Y.GetUpperBound(0)
                angle = OldStart
                Dim gridAngles(), gridCounts() As Double
                Dim Ylen, recordCount As Integer
                Dim done As Boolean
                Dim maxi, a, c, r As Integer
                Dim st As String

                ' The angle grid is rebuilt from LStart and LStep with Decimal accumulation, so it
                ' does not drift. originalAngles keeps these original angles for the LP correction below.
                For i = 0 To LastIndex
                    ReDim Preserve X(i)
                    ReDim Preserve originalAngles(i)
                    X(i) = CDbl(angle)
                    originalAngles(i) = CDbl(angle)
                    angle = angle + OldStep
                    ReDim Preserve Y(i)
                    Y(i) = CDbl(Me.Y(i))
                Next
                If Transform = True Then
                    ' A non-positive xmin, xmax or DeltaX means "keep the current value", so only
                    ' the positive settings change the range.
                    If xmin > 0 Then LStart = CDec(xmin) Else LStart = OldStart
                    If xmax > 0 Then LStop = CDec(xmax) Else LStop = OldStop
                    If DeltaX > 0 Then LStep = CDec(DeltaX) Else LStep = OldStep
                    ' createX0data hands back the grid and sets gridCount, which every later loop
                    ' over the resampled data uses as its length.
                    gridAngles = dataLib.createX0data(CDbl(LStart), CDbl(LStop), CDbl(LStep), gridCount)
                    gridCounts = dataLib.CSplineAFunc(X, Y, LastIndex + 1, gridAngles, gridCount)
                    For i = 0 To gridCount - 1
                        If itype = InterpolationType.PolyLinear Then
                            gridCounts(i) = Math.Abs(gridCounts(i))
                        ElseIf itype = InterpolationType.Polynomial Then
                            ' Int rounds toward negative infinity, so 5.7 becomes 5 and -2.3
                            ' becomes -3.
                            gridCounts(i) = Int(gridCounts(i))
                        Else : gridCounts(i) = gridCounts(i)
                        End If
                    Next

                    X = New Double(gridCount - 1) {}
                    For i = 0 To gridCount - 1
                        X(i) = gridAngles(i)
                    Next

                    Me.Y = New Decimal(gridCount - 1) {}
                    For i = 0 To gridCount - 1
                        Me.Y(i) = CDec(gridCounts(i))
                    Next
                    ' The anode change below starts from the resampled pattern.
                    LastIndex = gridCount - 1
                    Y = gridCounts
                    originalAngles = gridAngles

                End If
                ' Each conversion applies Bragg's law at fixed d-spacing: sin(θ') =
                ' (λto/λfrom)·sin(θ). X(i)/360·π is θ in radians, because X holds 2θ in degrees.
                ' For example, 2θ = 60° with a ratio of 0.5 gives 2·asin(0.25)·RTD, which is about
                ' 28.96°. Pairs not listed, such as a target equal to OtherAno, leave X and the
                ' wavelengths unchanged.
                If (iAnodeTypeFrom = iAnodeTypeTo) = False And DoChangeAnode = True Then

                    Dim diffs() As Decimal, sumdiff As Decimal
                    Select Case iAnodeTypeFrom
                        Case AnodeType.CuAno
                            If (iAnodeTypeTo = AnodeType.FeAno) Then
                                For i = 0 To LastIndex
                                    X(i) = 2.0# * Math.Asin(FeKa1 / CuKa1 * Math.Sin(X(i) / 360.0# * Math.PI)) * RTD
                                Next
                                Alpha1 = FeKa1
                                Alpha2 = FeKa2

                            ElseIf (iAnodeTypeTo = AnodeType.MoAno) Then
                                For i = 0 To LastIndex
                                    X(i) = 2.0# * Math.Asin(MoKa1 / CuKa1 * Math.Sin(X(i) / 360.0# * Math.PI)) * RTD
                                Next
                                Alpha1 = MoKa1
                                Alpha2 = MoKa2

                            End If

                        Case AnodeType.FeAno
                            If (iAnodeTypeTo = AnodeType.CuAno) Then
                                For i = 0 To LastIndex
                                    X(i) = 2.0# * Math.Asin(CuKa1 / FeKa1 * Math.Sin(X(i) / 360.0# * Math.PI)) * RTD
                                Next
                                Alpha1 = CuKa1
                                Alpha2 = CuKa2
                                ' Ratio is reset to KaRatio only when the target is Cu.
                                Ratio = KaRatio
                            ElseIf (iAnodeTypeTo = AnodeType.MoAno) Then
                                For i = 0 To LastIndex
                                    X(i) = 2.0# * Math.Asin(MoKa1 / FeKa1 * Math.Sin(X(i) / 360.0# * Math.PI)) * RTD
                                Next
                                Alpha1 = MoKa1
                                Alpha2 = MoKa2
                            End If
                        Case AnodeType.MoAno
                            If (iAnodeTypeTo = AnodeType.CuAno) Then
                                For i = 0 To LastIndex
                                    X(i) = 2.0# * Math.Asin(CuKa1 / MoKa1 * Math.Sin(X(i) / 360.0# * Math.PI)) * RTD
                                Next
                                Alpha1 = CuKa1
                                Alpha2 = CuKa2
                                Ratio = KaRatio
                            ElseIf (iAnodeTypeTo = AnodeType.FeAno) Then
                                For i = 0 To LastIndex
                                    X(i) = 2.0# * Math.Asin(FeKa1 / MoKa1 * Math.Sin(X(i) / 360.0# * Math.PI)) * RTD
                                Next
                                Alpha1 = FeKa1
                                Alpha2 = FeKa2
                            End If
                        Case AnodeType.CoAno
                            If (iAnodeTypeTo = AnodeType.CuAno) Then
                                For i = 0 To LastIndex
                                    X(i) = 2.0# * Math.Asin(CuKa1 / CoKa1 * Math.Sin(X(i) / 360.0# * Math.PI)) * RTD
                                Next
                                Alpha1 = CuKa1
                                Alpha2 = CuKa2
                                Ratio = KaRatio
                            ElseIf (iAnodeTypeTo = AnodeType.FeAno) Then
                                For i = 0 To LastIndex
                                    X(i) = 2.0# * Math.Asin(FeKa1 / CoKa1 * Math.Sin(X(i) / 360.0# * Math.PI)) * RTD
                                Next
                                Alpha1 = FeKa1
                                Alpha2 = FeKa2
                            ElseIf (iAnodeTypeTo = AnodeType.MoAno) Then
                                For i = 0 To LastIndex
                                    X(i) = 2.0# * Math.Asin(MoKa1 / CoKa1 * Math.Sin(X(i) / 360.0# * Math.PI)) * RTD
                                Next
                                Alpha1 = MoKa1
                                Alpha2 = MoKa2
                            End If

                        ' Here k is the target wavelength divided by lAnodeTypeFromOther, so that value must not
                        ' be zero.
                        Case AnodeType.OtherAno
                            If (iAnodeTypeTo = AnodeType.CuAno) Then
                                For i = 0 To LastIndex
                                    X(i) = 2.0# * Math.Asin(CuKa1 / CDbl(lAnodeTypeFromOther) * Math.Sin(X(i) / 360.0# * Math.PI)) * RTD
                                Next
                                Alpha1 = CuKa1
                                Alpha2 = CuKa2
                                Ratio = KaRatio
                            ElseIf (iAnodeTypeTo = AnodeType.FeAno) Then
                                For i = 0 To LastIndex
                                    X(i) = 2.0# * Math.Asin(FeKa1 / CDbl(lAnodeTypeFromOther) * Math.Sin(X(i) / 360.0# * Math.PI)) * RTD
                                Next
                                Alpha1 = FeKa1
                                Alpha2 = FeKa2
                            ElseIf (iAnodeTypeTo = AnodeType.MoAno) Then
                                For i = 0 To LastIndex
                                    X(i) = 2.0# * Math.Asin(MoKa1 / CDbl(lAnodeTypeFromOther) * Math.Sin(X(i) / 360.0# * Math.PI)) * RTD
                                Next
                                Alpha1 = MoKa1
                                Alpha2 = MoKa2
                            End If
                    End Select
                    ' The converted angles are no longer evenly spaced, so the new range comes
                    ' from the first and last converted points.
                    LStart = CDec(X(0))
                    LStop = CDec(X(LastIndex))
                    ReDim diffs(LastIndex)
                    ' This loop, the shift and the trim leave the LastIndex gaps between
                    ' neighbouring points. Their mean is (X(last) - X(0)) / LastIndex; for
                    ' example, 10, 10.5 and 11.2 give gaps 0.5 and 0.7 and LStep 0.6. At least two
                    ' points are needed so that diffs is not empty.
                    For i = LastIndex To 1 Step -1
                        diffs(i) = CDec(X(i) - X(i - 1))
                    Next
                    For i = 1 To UBound(diffs)
                        diffs(i - 1) = diffs(i)
                    Next
                    ReDim Preserve diffs(UBound(diffs) - 1)
                    sumdiff = 0D
                    For i = 0 To diffs.Length - 1
                        sumdiff = sumdiff + diffs(i)
                    Next
                    LStep = sumdiff / CDec(diffs.Length)
                    gridAngles = dataLib.createX0data(CDbl(LStart), CDbl(LStop), CDbl(LStep), gridCount)
                    ' The converted, uneven points are splined back onto an even grid so that a
                    ' single start and step can describe them in the header.
                    gridCounts = dataLib.CSplineAFunc(X, Y, LastIndex + 1, gridAngles, gridCount)
                    ' From here on the pattern has the gridCount points of the new grid.
                    LastIndex = gridCount - 1
                    If LPCorrection = True Then
                        For i = 0 To LastIndex
                            ReDim Preserve oldFactor(i)
                            ReDim Preserve newFactor(i)
                            ' Each point is scaled by f(new angle)/f(old angle), where f is the
                            ' factor written here. originalAngles holds the old angles and gridAngles the new ones.
                            oldFactor(i) = (1.0# + Math.Cos(originalAngles(i) * Math.PI / 180.0#) ^ 2.0#) / Math.Sin(originalAngles(i) * 0.5# * Math.PI / 180.0#) / Math.Sin(originalAngles(i) * Math.PI / 360.0#)
                            newFactor(i) = (1.0# + Math.Cos(gridAngles(i) * Math.PI / 180.0#) ^ 2.0#) / Math.Sin(gridAngles(i) * 0.5# * Math.PI / 180.0#) / Math.Sin(gridAngles(i) * Math.PI / 360.0#)
                            gridCounts(i) = gridCounts(i) * (newFactor(i) / oldFactor(i))
                        Next
                    End If
                    ReDim Me.Y(LastIndex)
                    For i = 0 To LastIndex
                        Me.Y(i) = CDec(gridCounts(i))
                    Next

                End If
                ' If TimePerStep is 2, a count of 100 becomes 50 with COUNTS2CPS or 200 with
                ' CPS2COUNTS. If both flags are set, both scalings run on the same value.
                If TimePerStep <> 1.0F Then
                    For j As Integer = 0 To Me.Y.GetUpperBound(0)
                        If COUNTS2CPS Then
                            Me.Y(j) = CDec(CDbl(Me.Y(j)) / TimePerStep)
                        End If
                        If CPS2COUNTS Then
                            Me.Y(j) = CDec(CDbl(Me.Y(j)) * TimePerStep)
                        End If
                    Next
                End If
                Ylen = Me.Y.Length
                ' The / operator gives a Double and CInt rounds it; for example, 100 points give
                ' 1000/8 = 125 and 3 points give 3.75, which rounds to 4.
                recordCount = CInt((Ylen * 10) / 8)
                If Ylen > (recordCount * 8) Then recordCount = recordCount + 1

                sd.WriteLine("CPS")
                ' LStart and LStep are written multiplied by 100, so a start of 10.02 appears as
                ' 1002.0000.
                sd.WriteLine(Ylen & " " & recordCount & "  4 4 5 0.0 " & Format(LStart * 100, "0.0000") & " " & Format(LStep * 100, "0.0000") & "  100.0  CPS")
                done = False

                maxi = Me.Y.GetUpperBound(0)
                a = 0
                st = String.Empty
                ' Each pass appends up to nine intensity/ESD pairs. EsdList must have at
                ' least as many entries as Me.Y.
                While (done = False)
                    ' When the data runs out inside this loop, c keeps the slot where it stopped.
                    ' If all nine slots were filled, the loop exits with c equal to 9.
                    For c = 0 To 8
                        If a > maxi Then
                            done = True
                            Exit For
                        End If

                        st = st & FormHeader(5, 4, Me.Y(a)) & FormHeader(5, 4, CDec(EsdList(a)))
                        a = a + 1
                    Next
                    If (a > maxi) Then
                        ' The pending string is written without a line break, as in the Else
                        ' branch, so the fields form one continuous stream.
                        sd.Write(st)
                        ' Padding is 85 - 10·c spaces: stopping at c = 3 writes 55 spaces, while c
                        ' = 9 gives -5 and writes none.
                        For r = 1 To 5 - ((c * 10) - (8 * 10))
                            sd.Write(" ")
                        Next
                        sd.Write("")
                        done = True
                    Else
                        sd.Write(st)
                        st = ""
                    End If
                End While
                sd.Close()
                ' Clearing EsdList means it must be refilled before the next write, because the
                ' loop above reads one entry for each point of Me.Y.
                EsdList.Clear()

            Catch ex As Exception
                ' The writer is closed here as well, so a failed write does not leave the file
                ' open.
                If sd IsNot Nothing Then sd.Close()
                If sh = ShowErrors.ShowErr Then MsgBox(ex.Message)
                Return ReadStates.NotEmpty
            End Try
            Return ReadStates.Success
        End Function
    End Structure
End Class

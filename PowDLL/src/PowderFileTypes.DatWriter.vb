Imports System.IO
Imports C1.C1Excel
Imports Ionic.Zip


Partial Public Class PowderFileTypes
    Partial Private Structure fileDAT

        ''' <summary>
        ''' Returns 0 on success and 2 on any exception. A message box appears only when sh is
        ''' ShowErr.
        ''' </summary>
        Public Function FromObjectToFile(ByVal Fname As String, Optional ByVal sh As ShowErrors = ShowErrors.DontShowErr) As Byte
            SetValues(Alpha1, Alpha2, Ratio, PowderFileTypes.DefaultAlpha1, PowderFileTypes.DefaultAlpha2, PowderFileTypes.DefaultRatio)
            Dim ang(), chan(), cnts() As Double
            Dim cn As Integer
            Dim n As StreamWriter = Nothing
            Try
                ' The target file is overwritten if it already exists.
                n = New StreamWriter(Fname)
                Dim sb As Decimal
                Dim sc As Decimal
                Dim sd As Decimal
                Dim i As Integer
                sb = LStart
                sc = LStop
                sd = LStep
                Dim Nstp As Integer = UBound(Y)
                Dim ll As Decimal
                ll = sb
                Dim shiny() As Double
                Dim neew() As Double
                ' Rebuilds one angle per intensity as LStart + i·LStep, giving Nstp + 1 points.
                ' Accumulating in Decimal keeps a step such as 0.02 exact, so point 3 from 10 is
                ' exactly 10.06.
                For i = 0 To Nstp
                    ReDim Preserve ang(i)
                    ReDim Preserve chan(i)
                    ang(i) = ll
                    chan(i) = ll
                    ll = ll + sd
                    ReDim Preserve cnts(i)
                    cnts(i) = Y(i)
                Next
                ' A value of zero or less for xmin, xmax or DeltaX keeps the current start, stop
                ' or step.
                If PowderFileTypes.Transform Then
                    If PowderFileTypes.xmin > 0 Then
                        LStart = CDec(PowderFileTypes.xmin)
                    Else
                        LStart = sb
                    End If
                    If PowderFileTypes.xmax > 0 Then
                        LStop = CDec(PowderFileTypes.xmax)
                    Else
                        LStop = sc
                    End If
                    If PowderFileTypes.DeltaX > 0 Then
                        LStep = CDec(PowderFileTypes.DeltaX)
                    Else
                        LStep = sd
                    End If
                    ' The interpolated intensities replace Y, so every later step and the written
                    ' rows use the new grid.
                    shiny = dataLib.createX0data(CDbl(LStart), CDbl(LStop), CDbl(LStep), cn)
                    neew = dataLib.CSplineAFunc(ang, cnts, Nstp + 1, shiny, cn)
                    For i = 0 To cn - 1
                        ' itype 1 and 2 choose between the two intensity conversions. Any other
                        ' value leaves the interpolated intensities as they are.
                        If PowderFileTypes.itype = 1 Then
                            neew(i) = Math.Sqrt(neew(i))
                        ElseIf PowderFileTypes.itype = 2 Then
                            neew(i) = Math.Log10(neew(i))
                        Else
                            neew(i) = neew(i)
                        End If
                    Next
                    ReDim ang(cn - 1)
                    For i = 0 To cn - 1
                        ang(i) = shiny(i)
                    Next
                    ReDim Y(cn - 1)
                    For i = 0 To cn - 1
                        Y(i) = CDec(neew(i))
                    Next
                    ' The anode change below starts from the resampled pattern.
                    Nstp = cn - 1
                    cnts = neew
                    chan = shiny
                End If
                ' Runs only when the source and target anodes differ and DoChangeAnode is set. A
                ' pair with no case here leaves the angles unchanged but still goes through
                ' re-stepping and interpolation below.
                If ((PowderFileTypes.iAnodeTypeFrom = PowderFileTypes.iAnodeTypeTo) = False) And PowderFileTypes.DoChangeAnode Then
                    Select Case PowderFileTypes.iAnodeTypeFrom
                        Case PowderFileTypes.AnodeType.Cr
                            Select Case PowderFileTypes.iAnodeTypeTo
                                Case PowderFileTypes.AnodeType.Cu
                                    For i = 0 To Nstp
                                        ' Bragg's law keeps d fixed, so sin θ scales by the ratio
                                        ' of the new wavelength to the old one: 2θ' =
                                        ' 2·asin(λnew/λold · sin(2θ/2)). For example, Cr to Cu
                                        ' with 2θ = 30°: 0.673 × sin 15° = 0.174, which gives 2θ'
                                        ' ≈ 20.05°.
                                        ang(i) = 180.0# / PI * ASin(CuKa1 / CrKa1 * Math.Sin(ang(i) / 360.0# * PI)) * 2.0#
                                    Next
                                    ' Ratio is reassigned only when the target is Cr. For every
                                    ' other target it keeps the value it already had.
                                    Alpha1 = CSng(1.5405927)
                                    Alpha2 = CSng(1.5443133)
                                Case PowderFileTypes.AnodeType.Fe
                                    For i = 0 To Nstp
                                        ' This is the same Bragg mapping as the other branches,
                                        ' written with 360/π in place of 180/π·2.
                                        ang(i) = 360.0# / PI * ASin(FeKa1 / CrKa1 * Math.Sin(ang(i) / 360.0# * PI))
                                    Next
                                    Alpha1 = CSng(1.9360038)
                                    Alpha2 = CSng(1.9399641)
                            End Select
                        Case PowderFileTypes.AnodeType.Cu
                            Select Case PowderFileTypes.iAnodeTypeTo
                                Case PowderFileTypes.AnodeType.Cr
                                    For i = 0 To Nstp
                                        ang(i) = 180.0# / PI * ASin(CrKa1 / CuKa1 * Math.Sin(ang(i) / 360.0# * PI)) * 2.0#
                                    Next
                                    Alpha1 = CSng(2.28965)
                                    Alpha2 = CSng(2.2934656)
                                    Ratio = CSng(0.087600705)
                                Case PowderFileTypes.AnodeType.Fe
                                    For i = 0 To Nstp
                                        ang(i) = 180.0# / PI * ASin(FeKa1 / CuKa1 * Math.Sin(ang(i) / 360.0# * PI)) * 2.0#
                                    Next
                                    Alpha1 = CSng(1.9360038)
                                    Alpha2 = CSng(1.9399641)
                            End Select
                        Case PowderFileTypes.AnodeType.Fe
                            Select Case PowderFileTypes.iAnodeTypeTo
                                Case PowderFileTypes.AnodeType.Cr
                                    For i = 0 To Nstp
                                        ang(i) = 180.0# / PI * ASin(CrKa1 / FeKa1 * Math.Sin(ang(i) / 360.0# * PI)) * 2.0#
                                    Next
                                    Alpha1 = CSng(2.28965)
                                    Alpha2 = CSng(2.2934656)
                                    Ratio = CSng(0.087600705)
                                Case PowderFileTypes.AnodeType.Cu
                                    For i = 0 To Nstp
                                        ang(i) = 180.0# / PI * ASin(CuKa1 / FeKa1 * Math.Sin(ang(i) / 360.0# * PI)) * 2.0#
                                    Next
                                    Alpha1 = CSng(1.5405927)
                                    Alpha2 = CSng(1.5443133)
                            End Select
                        Case PowderFileTypes.AnodeType.Co
                            Select Case PowderFileTypes.iAnodeTypeTo
                                Case PowderFileTypes.AnodeType.Cr
                                    For i = 0 To Nstp
                                        ang(i) = 180.0# / PI * ASin(CrKa1 / CoKa1 * Math.Sin(ang(i) / 360.0# * PI)) * 2.0#
                                    Next
                                    Alpha1 = CSng(2.28965)
                                    Alpha2 = CSng(2.2934656)
                                    Ratio = CSng(0.087600705)
                                Case PowderFileTypes.AnodeType.Fe
                                    For i = 0 To Nstp
                                        ang(i) = 180.0# / PI * ASin(FeKa1 / CoKa1 * Math.Sin(ang(i) / 360.0# * PI)) * 2.0#
                                    Next
                                    Alpha1 = CSng(1.9360038)
                                    Alpha2 = CSng(1.9399641)
                                Case PowderFileTypes.AnodeType.Cu
                                    For i = 0 To Nstp
                                        ang(i) = 180.0# / PI * ASin(CuKa1 / CoKa1 * Math.Sin(ang(i) / 360.0# * PI)) * 2.0#
                                    Next
                                    Alpha1 = CSng(1.5405927)
                                    Alpha2 = CSng(1.5443133)
                            End Select
                        Case PowderFileTypes.AnodeType.Other
                            Select Case PowderFileTypes.iAnodeTypeTo
                                Case PowderFileTypes.AnodeType.Cr
                                    For i = 0 To Nstp
                                        ang(i) = 180.0# / PI * ASin(CrKa1 / CDbl(PowderFileTypes.lAnodeTypeFromOther) * Math.Sin(ang(i) / 360.0# * PI)) * 2.0#
                                    Next
                                    Alpha1 = CSng(2.28965)
                                    Alpha2 = CSng(2.2934656)
                                    Ratio = CSng(0.087600705)
                                Case PowderFileTypes.AnodeType.Cu
                                    For i = 0 To Nstp
                                        ang(i) = 180.0# / PI * ASin(CuKa1 / CDbl(PowderFileTypes.lAnodeTypeFromOther) * Math.Sin(ang(i) / 360.0# * PI)) * 2.0#
                                    Next
                                    Alpha1 = CSng(1.5405927)
                                    Alpha2 = CSng(1.5443133)
                                Case PowderFileTypes.AnodeType.Fe
                                    For i = 0 To Nstp
                                        ang(i) = 180.0# / PI * ASin(FeKa1 / CDbl(PowderFileTypes.lAnodeTypeFromOther) * Math.Sin(ang(i) / 360.0# * PI)) * 2.0#
                                    Next
                                    Alpha1 = CSng(1.9360038)
                                    Alpha2 = CSng(1.9399641)
                            End Select
                    End Select
                    ' A converted grid is no longer evenly spaced, so the step is the mean of
                    ' neighbouring differences. The sum telescopes, so this equals (last − first)
                    ' / Nstp. For example, angles 10, 10.5 and 11.2 give differences 0.5 and 0.7,
                    ' so the step is 0.6. With fewer than two points the array is left empty, the
                    ' division throws, and the function returns 2.
                    LStart = CDec(ang(0))
                    LStop = CDec(ang(Nstp))
                    Dim yyz() As Decimal
                    ReDim yyz(Nstp)
                    For i = Nstp To 1 Step -1
                        yyz(i) = CDec(ang(i) - ang(i - 1))
                    Next i
                    For i = 1 To UBound(yyz)
                        yyz(i - 1) = yyz(i)
                    Next i
                    ReDim Preserve yyz(UBound(yyz) - 1)
                    Dim avg As Decimal
                    avg = 0
                    For i = 0 To yyz.Length - 1
                        avg = avg + yyz(i)
                    Next i
                    LStep = avg / yyz.Length
                    shiny = dataLib.createX0data(CDbl(LStart), CDbl(LStop), CDbl(LStep), cn)
                    neew = dataLib.CSplineAFunc(ang, cnts, Nstp + 1, shiny, cn)
                    ' From here on the pattern has the cn points of the new grid.
                    Nstp = cn - 1
                    ' Rescales each point by the factor at its new angle divided by the factor at
                    ' its original angle. chan still holds the angles from before conversion,
                    ' which is why it was kept separate from ang.
                    If PowderFileTypes.LPCorrection Then
                        Dim l1(), l2() As Double
                        For i = 0 To Nstp
                            ReDim Preserve l1(i)
                            ReDim Preserve l2(i)
                            l1(i) = (0.5 + 0.5 * Math.Cos(chan(i) * PI / 180.0#) ^ 2) / Math.Sin(chan(i) * 2.0# * PI / 180.0#) / Math.Sin(chan(i) * PI / 180.0#)
                            l2(i) = (0.5 + 0.5 * Math.Cos(shiny(i) * PI / 180.0#) ^ 2) / Math.Sin(shiny(i) * 2.0# * PI / 180.0#) / Math.Sin(shiny(i) * PI / 180.0#)
                            neew(i) = neew(i) * (l2(i) / l1(i))
                        Next
                    End If
                    ReDim Y(Nstp)
                    For i = 0 To Nstp
                        Y(i) = CDec(neew(i))
                    Next
                End If
                ' A zero TimePerStep skips scaling entirely and so avoids dividing by zero. For
                ' example, 1200 counts at 2 s per step become 600 cps. If both flags are set, the
                ' division is followed by the multiplication.
                If PowderFileTypes.TimePerStep <> 0 Then
                    For i = 0 To UBound(Y)
                        If PowderFileTypes.COUNTS2CPS Then Y(i) = CDec(CDbl(Y(i)) / PowderFileTypes.TimePerStep)
                        If PowderFileTypes.CPS2COUNTS Then Y(i) = CDec(CDbl(Y(i)) * PowderFileTypes.TimePerStep)
                    Next
                End If
                ' The first line holds the three wavelength-header values, each formatted with
                ' seven decimals.
                Dim j(6) As String
                j(0) = ": ALPHA1 VALUE    "
                j(1) = Format(Alpha1, "0.0000000")
                j(2) = ": ALPHA2 VALUE    "
                j(3) = Format(Alpha2, "0.0000000")
                j(4) = ": RATIO VALUE    "
                j(5) = Format(Ratio, "0.0000000")
                j(6) = " : RATIO_F IF FLAG FOR RATIO CHANGE"
                Dim head As String = String.Concat(j)
                n.WriteLine(head)
                Dim k(5) As String
                ' The range line is built from LStart, LStep and LStop as they stand after any
                ' regridding or anode change.
                k(0) = PowderFileTypes.FormHeader(10, 4, LStart, LStep, LStop)
                k(1) = " DAT2 FILE Created at "
                ' The header records both the scan's FileDateTime and the moment of writing.
                k(2) = Format(PowderFileTypes.FileDateTime, "General Date")
                k(3) = Space(3)
                k(4) = Format(Now, "dd/MM/yyyy HH:mm")
                k(5) = ": 1"
                n.WriteLine(String.Concat(k))
                Dim st As String
                st = ""
                Dim px As Boolean
                px = False
                Dim nv As Integer = UBound(Y)
                Dim v As Integer = 0
                Dim rd As Integer
                ' Writes up to five values per row, each row ending in ": 1". The end is detected
                ' only at the start of a pass, so when the count is a multiple of five, one extra
                ' row holding only ": 1" is written. For example, 10 values give two full rows and
                ' one empty row.
                Do While Not px
                    For rd = 0 To 4
                        If v > nv Then
                            px = True
                            Exit For
                        End If
                        st = st & PowderFileTypes.FormHeader(10, 0, Y(v))
                        v = v + 1
                    Next rd
                    n.WriteLine(st & ": 1")
                    st = ""
                Loop
                n.Close()
            Catch ex As Exception
                If n IsNot Nothing Then n.Close()
                If sh = ShowErrors.ShowErr Then MsgBox(ex.Message, MsgBoxStyle.Critical)
                Return 2
            End Try
            ' Settings are saved only after the file has been written without an exception.
            SaveSettings()
            Return 0
        End Function
    End Structure
End Class

' Writes a powder pattern held in the structure's fields to a text file in DAT layout, optionally
' reshaping the data first. It builds angle and count arrays from LStart, LStep and Y, then
' applies up to three stages in a fixed order: resampling onto a user grid with an intensity
' transform, conversion of the angles to another anode's wavelength followed by regridding, and
' counts/counts-per-second scaling. Each stage writes its result back into LStart, LStop, LStep, Y
' and the Alpha1, Alpha2 and Ratio fields, so the header written afterwards describes the changed
' data and the structure is left altered. Class-level PowderFileTypes settings choose which stages
' run.
Imports System.IO
Imports C1.C1Excel
Imports Ionic.Zip


Partial Public Class PowderFileTypes
    Partial Private Structure fileDAT

        ''' <summary>
        ''' Returns 0 after the file is written and SaveSettings has run, or 2 if anything inside
        ''' the Try throws; sh only decides whether the error text is also shown in a message box.
        ''' An existing Fname is overwritten, because the StreamWriter is opened without append.
        ''' </summary>
        Public Function FromObjectToFile(ByVal Fname As String, Optional ByVal sh As ShowErrors = ShowErrors.DontShowErr) As Byte
            ' Runs before any stage, so the later assignments to Alpha1, Alpha2 and Ratio by the
            ' anode conversion take precedence over whatever this sets.
            SetValues(Alpha1, Alpha2, Ratio, PowderFileTypes.DefaultAlpha1, PowderFileTypes.DefaultAlpha2, PowderFileTypes.DefaultRatio)
            ' All three names are Double arrays. ang is rewritten by the anode conversion, while
            ' origAngles keeps the angles from before it so the LP correction can compare the two.
            Dim ang(), origAngles(), cnts() As Double
            Dim newCount As Integer
            Dim sw As StreamWriter = Nothing
            Try
                sw = New StreamWriter(Fname)
                Dim savedStart As Decimal
                Dim savedStop As Decimal
                Dim savedStep As Decimal
                Dim i As Integer
                savedStart = LStart
                savedStop = LStop
                savedStep = LStep
                ' Nstp is the last index of Y, not the point count; loops run 0 To Nstp and Nstp +
                ' 1 is passed where a count is needed.
                Dim Nstp As Integer = UBound(Y)
                Dim angle As Decimal
                ' The angle is accumulated in Decimal so repeated addition of a step such as 0.02
                ' stays exact: 500 steps from 10 land exactly on 20 before each value is converted
                ' to Double.
                angle = savedStart
                Dim newAngles() As Double
                Dim newIntensities() As Double
                For i = 0 To Nstp
                    ReDim Preserve ang(i)
                    ReDim Preserve origAngles(i)
                    ang(i) = angle
                    origAngles(i) = angle
                    angle = angle + savedStep
                    ReDim Preserve cnts(i)
                    cnts(i) = Y(i)
                Next
                ' Resampling stage. Each of xmin, xmax and DeltaX replaces the stored start, stop
                ' or step only when positive; zero or less keeps the file's value. For example
                ' xmin 0, xmax 60 and DeltaX 0.05 on a file from 5 to 80 in 0.02 steps give a grid
                ' from 5 to 60 in 0.05 steps.
                If PowderFileTypes.Transform Then
                    If PowderFileTypes.xmin > 0 Then
                        LStart = CDec(PowderFileTypes.xmin)
                    Else
                        LStart = savedStart
                    End If
                    If PowderFileTypes.xmax > 0 Then
                        LStop = CDec(PowderFileTypes.xmax)
                    Else
                        LStop = savedStop
                    End If
                    If PowderFileTypes.DeltaX > 0 Then
                        LStep = CDec(PowderFileTypes.DeltaX)
                    Else
                        LStep = savedStep
                    End If
                    ' createX0data builds the target grid and reports its length through newCount;
                    ' CSplineAFunc receives the Nstp + 1 original points and that grid and returns
                    ' one intensity per grid angle, so arrays are indexed 0 To newCount - 1 from
                    ' here on.
                    newAngles = dataLib.createX0data(CDbl(LStart), CDbl(LStop), CDbl(LStep), newCount)
                    newIntensities = dataLib.CSplineAFunc(ang, cnts, Nstp + 1, newAngles, newCount)
                    ' itype 1 takes square roots, itype 2 base-10 logarithms, any other value
                    ' leaves the data as is. A zero under itype 2 gives negative infinity and a
                    ' negative value gives NaN, which CDec below cannot convert, so the method
                    ' ends in the Catch and returns 2.
                    For i = 0 To newCount - 1
                        If PowderFileTypes.itype = 1 Then
                            newIntensities(i) = Math.Sqrt(newIntensities(i))
                        ElseIf PowderFileTypes.itype = 2 Then
                            newIntensities(i) = Math.Log10(newIntensities(i))
                        Else
                            newIntensities(i) = newIntensities(i)
                        End If
                    Next
                    ReDim ang(newCount - 1)
                    For i = 0 To newCount - 1
                        ang(i) = newAngles(i)
                    Next
                    ReDim Y(newCount - 1)
                    For i = 0 To newCount - 1
                        Y(i) = CDec(newIntensities(i))
                    Next
                    ' The anode change below starts from the resampled pattern.
                    Nstp = newCount - 1
                    ' Array assignment shares the arrays, so the anode stage starts from the
                    ' transformed, resampled intensities and treats the resampled grid as the
                    ' original angles.
                    cnts = newIntensities
                    origAngles = newAngles
                End If
                ' Anode stage, run only when conversion is enabled and the two anode types differ.
                ' Pairs with no branch below, such as any conversion to Co, leave the angles
                ' unchanged but still go through the regridding that follows.
                If ((PowderFileTypes.iAnodeTypeFrom = PowderFileTypes.iAnodeTypeTo) = False) And PowderFileTypes.DoChangeAnode Then
                    Select Case PowderFileTypes.iAnodeTypeFrom
                        Case PowderFileTypes.AnodeType.Cr
                            Select Case PowderFileTypes.iAnodeTypeTo
                                Case PowderFileTypes.AnodeType.Cu
                                    For i = 0 To Nstp
                                        ' Each angle is halved and turned into radians before its
                                        ' sine is scaled by target wavelength over source
                                        ' wavelength; the ASin result is multiplied by RTD and
                                        ' doubled. The same pattern repeats in every branch below.
                                        ang(i) = RTD * ASin(CuKa1 / CrKa1 * Math.Sin(ang(i) / 360.0# * PI)) * 2.0#
                                    Next
                                    ' Alpha1 and Alpha2 take the target's values; Ratio is
                                    ' reassigned only for a Cr target, so for other targets it
                                    ' keeps its earlier value.
                                    Alpha1 = CSng(1.5405927)
                                    Alpha2 = CSng(1.5443133)
                                Case PowderFileTypes.AnodeType.Fe
                                    For i = 0 To Nstp
                                        ' Here the factor 360 / PI replaces RTD times 2. With a
                                        ' wavelength ratio of 1.5 and an angle of 40, the argument
                                        ' to ASin is sin 20° = 0.342 times 1.5, giving 0.513.
                                        ang(i) = 360.0# / PI * ASin(FeKa1 / CrKa1 * Math.Sin(ang(i) / 360.0# * PI))
                                    Next
                                    Alpha1 = CSng(1.9360038)
                                    Alpha2 = CSng(1.9399641)
                            End Select
                        Case PowderFileTypes.AnodeType.Cu
                            Select Case PowderFileTypes.iAnodeTypeTo
                                Case PowderFileTypes.AnodeType.Cr
                                    For i = 0 To Nstp
                                        ang(i) = RTD * ASin(CrKa1 / CuKa1 * Math.Sin(ang(i) / 360.0# * PI)) * 2.0#
                                    Next
                                    Alpha1 = CSng(2.28965)
                                    Alpha2 = CSng(2.2934656)
                                    Ratio = CSng(0.087600705)
                                Case PowderFileTypes.AnodeType.Fe
                                    For i = 0 To Nstp
                                        ang(i) = RTD * ASin(FeKa1 / CuKa1 * Math.Sin(ang(i) / 360.0# * PI)) * 2.0#
                                    Next
                                    Alpha1 = CSng(1.9360038)
                                    Alpha2 = CSng(1.9399641)
                            End Select
                        Case PowderFileTypes.AnodeType.Fe
                            Select Case PowderFileTypes.iAnodeTypeTo
                                Case PowderFileTypes.AnodeType.Cr
                                    For i = 0 To Nstp
                                        ang(i) = RTD * ASin(CrKa1 / FeKa1 * Math.Sin(ang(i) / 360.0# * PI)) * 2.0#
                                    Next
                                    Alpha1 = CSng(2.28965)
                                    Alpha2 = CSng(2.2934656)
                                    Ratio = CSng(0.087600705)
                                Case PowderFileTypes.AnodeType.Cu
                                    For i = 0 To Nstp
                                        ang(i) = RTD * ASin(CuKa1 / FeKa1 * Math.Sin(ang(i) / 360.0# * PI)) * 2.0#
                                    Next
                                    Alpha1 = CSng(1.5405927)
                                    Alpha2 = CSng(1.5443133)
                            End Select
                        Case PowderFileTypes.AnodeType.Co
                            Select Case PowderFileTypes.iAnodeTypeTo
                                Case PowderFileTypes.AnodeType.Cr
                                    For i = 0 To Nstp
                                        ang(i) = RTD * ASin(CrKa1 / CoKa1 * Math.Sin(ang(i) / 360.0# * PI)) * 2.0#
                                    Next
                                    Alpha1 = CSng(2.28965)
                                    Alpha2 = CSng(2.2934656)
                                    Ratio = CSng(0.087600705)
                                Case PowderFileTypes.AnodeType.Fe
                                    For i = 0 To Nstp
                                        ang(i) = RTD * ASin(FeKa1 / CoKa1 * Math.Sin(ang(i) / 360.0# * PI)) * 2.0#
                                    Next
                                    Alpha1 = CSng(1.9360038)
                                    Alpha2 = CSng(1.9399641)
                                Case PowderFileTypes.AnodeType.Cu
                                    For i = 0 To Nstp
                                        ang(i) = RTD * ASin(CuKa1 / CoKa1 * Math.Sin(ang(i) / 360.0# * PI)) * 2.0#
                                    Next
                                    Alpha1 = CSng(1.5405927)
                                    Alpha2 = CSng(1.5443133)
                            End Select
                        Case PowderFileTypes.AnodeType.Other
                            Select Case PowderFileTypes.iAnodeTypeTo
                                Case PowderFileTypes.AnodeType.Cr
                                    For i = 0 To Nstp
                                        ' For an Other source the wavelength is
                                        ' lAnodeTypeFromOther converted to Double, in place of a
                                        ' constant.
                                        ang(i) = RTD * ASin(CrKa1 / CDbl(PowderFileTypes.lAnodeTypeFromOther) * Math.Sin(ang(i) / 360.0# * PI)) * 2.0#
                                    Next
                                    Alpha1 = CSng(2.28965)
                                    Alpha2 = CSng(2.2934656)
                                    Ratio = CSng(0.087600705)
                                Case PowderFileTypes.AnodeType.Cu
                                    For i = 0 To Nstp
                                        ang(i) = RTD * ASin(CuKa1 / CDbl(PowderFileTypes.lAnodeTypeFromOther) * Math.Sin(ang(i) / 360.0# * PI)) * 2.0#
                                    Next
                                    Alpha1 = CSng(1.5405927)
                                    Alpha2 = CSng(1.5443133)
                                Case PowderFileTypes.AnodeType.Fe
                                    For i = 0 To Nstp
                                        ang(i) = RTD * ASin(FeKa1 / CDbl(PowderFileTypes.lAnodeTypeFromOther) * Math.Sin(ang(i) / 360.0# * PI)) * 2.0#
                                    Next
                                    Alpha1 = CSng(1.9360038)
                                    Alpha2 = CSng(1.9399641)
                            End Select
                    End Select
                    ' The converted angles are no longer evenly spaced, so start and stop come
                    ' from the first and last converted angle and the step is their mean spacing.
                    LStart = CDec(ang(0))
                    LStop = CDec(ang(Nstp))
                    Dim gaps() As Decimal
                    ReDim gaps(Nstp)
                    ' gaps(i) gets the distance from point i - 1 to point i, and gaps(0) stays 0.
                    ' The next loop shifts every entry down one and the ReDim drops the last slot,
                    ' leaving exactly the Nstp differences; angles 10, 10.5 and 11.2 leave 0.5 and
                    ' 0.7.
                    For i = Nstp To 1 Step -1
                        gaps(i) = CDec(ang(i) - ang(i - 1))
                    Next i
                    For i = 1 To UBound(gaps)
                        gaps(i - 1) = gaps(i)
                    Next i
                    ReDim Preserve gaps(UBound(gaps) - 1)
                    Dim gapSum As Decimal
                    gapSum = 0
                    For i = 0 To gaps.Length - 1
                        gapSum = gapSum + gaps(i)
                    Next i
                    ' The mean equals (LStop - LStart) / Nstp; for 0.5 and 0.7 it is 0.6. With a
                    ' single point the array is empty and the Decimal division by zero ends in the
                    ' Catch.
                    LStep = gapSum / gaps.Length
                    ' The converted points are resampled onto an even grid because the header
                    ' written below records only start, step and stop, and the data lines hold
                    ' intensities alone.
                    newAngles = dataLib.createX0data(CDbl(LStart), CDbl(LStop), CDbl(LStep), newCount)
                    newIntensities = dataLib.CSplineAFunc(ang, cnts, Nstp + 1, newAngles, newCount)
                    ' From here on the pattern has the newCount points of the new grid.
                    Nstp = newCount - 1
                    ' Rescales each point by the factor at its new angle divided by the factor at
                    ' its original angle. origAngles still holds the angles from before conversion,
                    ' which is why it was kept separate from ang.
                    If PowderFileTypes.LPCorrection Then
                        Dim lpOld(), lpNew() As Double
                        For i = 0 To Nstp
                            ReDim Preserve lpOld(i)
                            ReDim Preserve lpNew(i)
                            ' The factor is (0.5 + 0.5 cos² x) / sin 2x / sin x, with x the stored
                            ' angle turned into radians.
                            lpOld(i) = (0.5 + 0.5 * Math.Cos(origAngles(i) * PI / 180.0#) ^ 2) / Math.Sin(origAngles(i) * 2.0# * PI / 180.0#) / Math.Sin(origAngles(i) * PI / 180.0#)
                            lpNew(i) = (0.5 + 0.5 * Math.Cos(newAngles(i) * PI / 180.0#) ^ 2) / Math.Sin(newAngles(i) * 2.0# * PI / 180.0#) / Math.Sin(newAngles(i) * PI / 180.0#)
                            newIntensities(i) = newIntensities(i) * (lpNew(i) / lpOld(i))
                        Next
                    End If
                    ReDim Y(Nstp)
                    For i = 0 To Nstp
                        Y(i) = CDec(newIntensities(i))
                    Next
                End If
                ' Scaling stage, skipped when TimePerStep is 0. COUNTS2CPS divides by the time and
                ' CPS2COUNTS multiplies; with both flags set they run in turn and cancel, so 120
                ' with a time of 2 becomes 60 and then 120 again.
                If PowderFileTypes.TimePerStep <> 0 Then
                    For i = 0 To UBound(Y)
                        If PowderFileTypes.COUNTS2CPS Then Y(i) = CDec(CDbl(Y(i)) / PowderFileTypes.TimePerStep)
                        If PowderFileTypes.CPS2COUNTS Then Y(i) = CDec(CDbl(Y(i)) * PowderFileTypes.TimePerStep)
                    Next
                End If
                ' First header line: Alpha1, Alpha2 and Ratio, each after its label and formatted
                ' to seven decimals, followed by the fixed RATIO_F text.
                Dim headParts(6) As String
                headParts(0) = ": ALPHA1 VALUE    "
                headParts(1) = Format(Alpha1, "0.0000000")
                headParts(2) = ": ALPHA2 VALUE    "
                headParts(3) = Format(Alpha2, "0.0000000")
                headParts(4) = ": RATIO VALUE    "
                headParts(5) = Format(Ratio, "0.0000000")
                headParts(6) = " : RATIO_F IF FLAG FOR RATIO CHANGE"
                sw.WriteLine(String.Concat(headParts))
                Dim rangeParts(5) As String
                ' Second header line: start, step and stop, which by now reflect any resampling or
                ' conversion, then the file timestamp and the current time.
                rangeParts(0) = PowderFileTypes.FormHeader(10, 4, LStart, LStep, LStop)
                rangeParts(1) = " DAT2 FILE Created at "
                rangeParts(2) = Format(PowderFileTypes.FileDateTime, "General Date")
                rangeParts(3) = Space(3)
                rangeParts(4) = Format(Now, "dd/MM/yyyy HH:mm")
                rangeParts(5) = ": 1"
                sw.WriteLine(String.Concat(rangeParts))
                Dim st As String
                st = ""
                Dim done As Boolean
                done = False
                Dim lastIndex As Integer = UBound(Y)
                Dim v As Integer = 0
                Dim col As Integer
                ' Writes Y five values per line through FormHeader and ends every line with ": 1";
                ' seven values give lines of five and two. The end test runs only before a value
                ' is added, so a count that is a multiple of five, or an empty Y, ends with a line
                ' holding only ": 1".
                Do While Not done
                    For col = 0 To 4
                        If v > lastIndex Then
                            done = True
                            Exit For
                        End If
                        st = st & PowderFileTypes.FormHeader(10, 0, Y(v))
                        v = v + 1
                    Next col
                    sw.WriteLine(st & ": 1")
                    st = ""
                Loop
                sw.Close()
            Catch ex As Exception
                ' The writer is closed here as well because the Close in the Try is skipped once
                ' an exception is thrown; the partly written file stays on disk.
                If sw IsNot Nothing Then sw.Close()
                If sh = ShowErrors.ShowErr Then MsgBox(ex.Message, MsgBoxStyle.Critical)
                Return 2
            End Try
            ' SaveSettings is reached only after a successful write, since the error path returns
            ' first.
            SaveSettings()
            Return 0
        End Function
    End Structure
End Class

' Writes the object's powder pattern to a text file after optionally re-gridding it, converting
' its angles from one anode to another, correcting intensities and rescaling them by the time per
' step. FromObjectToFile builds an angle axis from LStart and LStep, passes angles and intensities
' to dataLib's createX0data and CSplineAFunc for each re-grid, and then writes a header and the
' YValues through FormHeader. The structure's fields are shared state: YValues, LStart, LStop,
' LStep, Alpha1, Alpha2 and Ratio are overwritten in place. The header therefore shows the
' converted values, and a later call starts from them. Numeric limits, steps and the text pieces
' of the output all come from NumericBlobReader and StringBlobReader.
Imports System.IO
Imports System.Math
Imports Ionic.Zip
Imports Singletons

Partial Public Class PowderFileTypes

    Partial Private Structure fileUDF

        ''' <summary>
        ''' Returns one stored byte code when the whole file is written and another when any
        ''' exception is raised. StreamWriter(Fname) creates or overwrites the file, so a failure
        ''' partway leaves what was written so far.
        ''' </summary>
        Public Function FromObjectToFile(ByVal Fname As String, Optional ByVal sh As ShowErrors = ShowErrors.DontShowErr) As Byte
            ' xold holds the working angles and yold the intensities that each spline re-grid
            ' reads. origAngles holds the angles from before any anode conversion. All three grow
            ' one slot per point.
            Dim xold() As Double, yold() As Double, origAngles() As Double
            Dim numel As Integer
            ' SetValues gets the current Alpha1, Alpha2 and Ratio with their defaults before any
            ' conversion. The anode branches below may overwrite these three fields, and the
            ' header prints whatever they hold at the end.
            Call SetValues(Alpha1, Alpha2, Ratio, DefaultAlpha1, DefaultAlpha2, DefaultRatio)
            Dim sw As StreamWriter = Nothing
            Try
                ' The writer is opened before any computation. An error in the conversion steps
                ' therefore also reaches the Catch block with the file already created.
                sw = New StreamWriter(Fname)
                '************************************************************************************
                Dim xtmp As Decimal
                Dim i As Integer, LastIndex As Integer
                Dim LstartTmp As Decimal, LStopTmp As Decimal, LStepTmp As Decimal 'para temp para guardar o valor original deste campos
                '************************* Guarda o valor original para Lstart, Lstop e lstep, então se iremos alterar esses valores temporariamente, usar a var. temp. LstartTmp, LStopTmp e LStepTmp **********************************************
                LstartTmp = LStart : LStopTmp = LStop : LStepTmp = LStep
                ' LastIndex is the last index, not a count. An empty YValues gives -1, and the
                ' loops bounded by it do not run.
                LastIndex = UBound(YValues)
                Dim xnew2() As Double, ynew() As Double
                ' The axis is built by repeated addition in Decimal, so LStart 10 and LStep 0.02
                ' give 10, 10.02 and 10.04 exactly before each value is turned into Double.
                xtmp = LstartTmp
                ' One angle and one intensity are taken per index of YValues, so xold and yold
                ' line up index by index with the input pattern.
                For i = NumericBlobReader.ReadInt32(21016) To LastIndex Step NumericBlobReader.ReadInt32(21032)            'Cria a variável do eixo x (xold), partindo da pos. inicial de ponteiro (variável xtmp) e incrementando com o passo do intervalo (variável LStepTmp)
                    ReDim Preserve xold(i)
                    ReDim Preserve origAngles(i)
                    xold(i) = CDbl(xtmp)
                    ' origAngles keeps the angles from before the anode conversion, which overwrites xold.
                    ' The intensity correction needs the old angles.
                    origAngles(i) = CDbl(xtmp)
                    xtmp = xtmp + LStepTmp
                    ReDim Preserve yold(i)
                    ' yold keeps the intensities that the anode re-grid reads, since YValues is
                    ' rebuilt below.
                    yold(i) = CDbl(YValues(i))
                Next
                '******************************************************
                If Transform Then
                    ' Each of LStart, LStop and LStep is taken from xmin, xmax or DeltaX only when
                    ' that value exceeds its stored threshold. Otherwise the saved original is put
                    ' back, so each limit can be overridden on its own.
                    If xmin > NumericBlobReader.ReadDouble(21036) Then LStart = xmin Else LStart = LstartTmp

                    If xmax > NumericBlobReader.ReadDouble(21044) Then LStop = xmax Else LStop = LStopTmp
                    If DeltaX > NumericBlobReader.ReadDouble(21052) Then LStep = DeltaX Else LStep = LStepTmp
                    ' numel, as left by createX0data, is the point count of the new grid, and it
                    ' bounds every loop in this block.
                    xnew2 = dataLib.createX0data(LStart, LStop, LStep, numel) '**** Cria vetor para atender ao intervalo perante as caixas Lstart, lstop e lstep
                    ' The spline gets the old angles, the old intensities and their count
                    ' LastIndex + 1, and evaluates them at each angle of xnew2.
                    ynew = dataLib.CSplineAFunc(xold, yold, LastIndex + 1, xnew2, numel)
                    ' The itype transform (square root or log) happens only on the re-grid
                    ' path. Any other itype leaves the values unchanged.
                    For i = NumericBlobReader.ReadInt32(21064) To numel - NumericBlobReader.ReadInt32(21060) Step NumericBlobReader.ReadInt32(21076)
                        ' A zero or negative spline value gives -Infinity or NaN here. CDec then
                        ' throws when YValues is filled, and the method ends in the Catch block.
                        If itype = NumericBlobReader.ReadInt32(21068) Then
                            ynew(i) = Sqrt(ynew(i))
                        ElseIf itype = NumericBlobReader.ReadInt32(21072) Then
                            ynew(i) = Log10(ynew(i))
                        Else
                            ynew(i) = ynew(i)
                        End If
                    Next
                    ' xold is resized without Preserve and refilled, so from here on it holds the
                    ' grid angles rather than the measured ones.
                    ReDim xold(numel - NumericBlobReader.ReadInt32(21080)) '**** Dimensiona o vetor VAR. NOVOS VALORES (XOLD E Y) para o número de valores novos
                    For i = NumericBlobReader.ReadInt32(21092) To numel - NumericBlobReader.ReadInt32(21088) Step NumericBlobReader.ReadInt32(21096)
                        xold(i) = xnew2(i) '******* popula o vetor VAR. Xold com os novos valores após interpolação
                    Next
                    ' YValues is rebuilt at the new length, replacing the input pattern both for
                    ' the rest of the method and after it returns.
                    ReDim YValues(numel - NumericBlobReader.ReadInt32(21100))
                    For i = NumericBlobReader.ReadInt32(21112) To numel - NumericBlobReader.ReadInt32(21108) Step NumericBlobReader.ReadInt32(21116)
                        YValues(i) = CDec(ynew(i))
                    Next
                    ' The anode change below starts from the resampled pattern.
                    LastIndex = UBound(YValues)
                    ' yold and origAngles now refer to the spline output and the new grid arrays.
                    ' The anode branch and the intensity correction therefore work on the
                    ' resampled pattern.
                    yold = ynew
                    origAngles = xnew2
                End If
                '******************************************************
                If If(iAnodeTypeFrom = iAnodeTypeTo, 1, 0) = NumericBlobReader.ReadInt32(21120) And DoChangeAnode Then
                    Dim DifVet() As Decimal, DifSum As Decimal
                    ' Each branch converts every angle with the same shape of formula, a scaled
                    ' arcsine of a scaled sine of the old angle, using stored constants for each
                    ' anode pair. Asin returns NaN when its argument falls outside -1 to 1. An
                    ' iAnodeTypeFrom without a Case, or an iAnodeTypeTo without a branch, leaves
                    ' xold unchanged, but the pattern is still re-gridded below.
                    Select Case iAnodeTypeFrom
                        Case 0 'from Mo
                            If iAnodeTypeTo = NumericBlobReader.ReadInt32(21124) Then
                                ' Both branches of Case 0 set only Alpha1 and Alpha2, so Ratio
                                ' keeps its value.
                                For i = NumericBlobReader.ReadInt32(21128) To LastIndex Step NumericBlobReader.ReadInt32(21172)
                                    xold(i) = NumericBlobReader.ReadDouble(21132) * Asin(NumericBlobReader.ReadDouble(21140) * Sin(xold(i) / NumericBlobReader.ReadDouble(21148) * NumericBlobReader.ReadDouble(21156))) * NumericBlobReader.ReadDouble(21164)
                                Next
                                Alpha1 = NumericBlobReader.ReadSingle(21176)
                                Alpha2 = NumericBlobReader.ReadSingle(21180)
                            ElseIf iAnodeTypeTo = NumericBlobReader.ReadInt32(21184) Then
                                For i = NumericBlobReader.ReadInt32(21188) To LastIndex Step NumericBlobReader.ReadInt32(21224)
                                    ' Unlike the other branches, this formula has no factor after
                                    ' the Asin.
                                    xold(i) = NumericBlobReader.ReadDouble(21192) * Asin(NumericBlobReader.ReadDouble(21200) * Sin(xold(i) / NumericBlobReader.ReadDouble(21208) * NumericBlobReader.ReadDouble(21216)))
                                Next
                                Alpha1 = NumericBlobReader.ReadSingle(21228)
                                Alpha2 = NumericBlobReader.ReadSingle(21232)
                            End If
                        Case 1 'from Ag
                            ' For iAnodeTypeTo 0, Cases 1, 2, 3 and 5 also replace Ratio. Their
                            ' other branches leave Ratio as it was.
                            If iAnodeTypeTo = 0 Then
                                For i = NumericBlobReader.ReadInt32(21236) To LastIndex Step NumericBlobReader.ReadInt32(21280)
                                    xold(i) = NumericBlobReader.ReadDouble(21240) * Asin(NumericBlobReader.ReadDouble(21248) * Sin(xold(i) / NumericBlobReader.ReadDouble(21256) * NumericBlobReader.ReadDouble(21264))) * NumericBlobReader.ReadDouble(21272)
                                Next
                                Alpha1 = NumericBlobReader.ReadSingle(21284)
                                Alpha2 = NumericBlobReader.ReadSingle(21288)
                                Ratio = NumericBlobReader.ReadSingle(21292)
                            ElseIf iAnodeTypeTo = NumericBlobReader.ReadInt32(21296) Then
                                For i = NumericBlobReader.ReadInt32(21300) To LastIndex Step NumericBlobReader.ReadInt32(21344)
                                    xold(i) = NumericBlobReader.ReadDouble(21304) * Asin(NumericBlobReader.ReadDouble(21312) * Sin(xold(i) / NumericBlobReader.ReadDouble(21320) * NumericBlobReader.ReadDouble(21328))) * NumericBlobReader.ReadDouble(21336)
                                Next
                                Alpha1 = NumericBlobReader.ReadSingle(21348)
                                Alpha2 = NumericBlobReader.ReadSingle(21352)
                            End If
                        Case 2   'From Cu
                            If iAnodeTypeTo = 0 Then
                                For i = NumericBlobReader.ReadInt32(21356) To LastIndex Step NumericBlobReader.ReadInt32(21400)
                                    xold(i) = NumericBlobReader.ReadDouble(21360) * Asin(NumericBlobReader.ReadDouble(21368) * Sin(xold(i) / NumericBlobReader.ReadDouble(21376) * NumericBlobReader.ReadDouble(21384))) * NumericBlobReader.ReadDouble(21392)
                                Next
                                Alpha1 = NumericBlobReader.ReadSingle(21404)
                                Alpha2 = NumericBlobReader.ReadSingle(21408)
                                Ratio = NumericBlobReader.ReadSingle(21412)
                            ElseIf iAnodeTypeTo = NumericBlobReader.ReadInt32(21416) Then
                                For i = NumericBlobReader.ReadInt32(21420) To LastIndex Step NumericBlobReader.ReadInt32(21464)
                                    xold(i) = NumericBlobReader.ReadDouble(21424) * Asin(NumericBlobReader.ReadDouble(21432) * Sin(xold(i) / NumericBlobReader.ReadDouble(21440) * NumericBlobReader.ReadDouble(21448))) * NumericBlobReader.ReadDouble(21456)
                                Next
                                Alpha1 = NumericBlobReader.ReadSingle(21468)
                                Alpha2 = NumericBlobReader.ReadSingle(21472)
                            End If
                        Case 3   'From Co
                            If iAnodeTypeTo = 0 Then
                                For i = NumericBlobReader.ReadInt32(21476) To LastIndex Step NumericBlobReader.ReadInt32(21520)
                                    xold(i) = NumericBlobReader.ReadDouble(21480) * Asin(NumericBlobReader.ReadDouble(21488) * Sin(xold(i) / NumericBlobReader.ReadDouble(21496) * NumericBlobReader.ReadDouble(21504))) * NumericBlobReader.ReadDouble(21512)
                                Next
                                Alpha1 = NumericBlobReader.ReadSingle(21524)
                                Alpha2 = NumericBlobReader.ReadSingle(21528)
                                Ratio = NumericBlobReader.ReadSingle(21532)
                            ElseIf iAnodeTypeTo = NumericBlobReader.ReadInt32(21536) Then
                                For i = NumericBlobReader.ReadInt32(21540) To LastIndex Step NumericBlobReader.ReadInt32(21584)
                                    xold(i) = NumericBlobReader.ReadDouble(21544) * Asin(NumericBlobReader.ReadDouble(21552) * Sin(xold(i) / NumericBlobReader.ReadDouble(21560) * NumericBlobReader.ReadDouble(21568))) * NumericBlobReader.ReadDouble(21576)
                                Next
                                Alpha1 = NumericBlobReader.ReadSingle(21588)
                                Alpha2 = NumericBlobReader.ReadSingle(21592)
                            ElseIf iAnodeTypeTo = NumericBlobReader.ReadInt32(21596) Then
                                For i = NumericBlobReader.ReadInt32(21600) To LastIndex Step NumericBlobReader.ReadInt32(21644)
                                    xold(i) = NumericBlobReader.ReadDouble(21604) * Asin(NumericBlobReader.ReadDouble(21612) * Sin(xold(i) / NumericBlobReader.ReadDouble(21620) * NumericBlobReader.ReadDouble(21628))) * NumericBlobReader.ReadDouble(21636)
                                Next
                                Alpha1 = NumericBlobReader.ReadSingle(21648)
                                Alpha2 = NumericBlobReader.ReadSingle(21652)
                            End If
                        Case 5   'from Cr
                            If iAnodeTypeTo = 0 Then
                                For i = NumericBlobReader.ReadInt32(21656) To LastIndex Step NumericBlobReader.ReadInt32(21700)
                                    ' Case 5 divides the inner scale by lAnodeTypeFromOther, so
                                    ' its angles depend on that field as well as on the stored
                                    ' constants.
                                    xold(i) = NumericBlobReader.ReadDouble(21660) * Asin(NumericBlobReader.ReadDouble(21668) / CDbl(lAnodeTypeFromOther) * Sin(xold(i) / NumericBlobReader.ReadDouble(21676) * NumericBlobReader.ReadDouble(21684))) * NumericBlobReader.ReadDouble(21692)
                                Next
                                Alpha1 = NumericBlobReader.ReadSingle(21704)
                                Alpha2 = NumericBlobReader.ReadSingle(21708)
                                Ratio = NumericBlobReader.ReadSingle(21712)
                            ElseIf iAnodeTypeTo = NumericBlobReader.ReadInt32(21716) Then
                                For i = NumericBlobReader.ReadInt32(21720) To LastIndex Step NumericBlobReader.ReadInt32(21764)
                                    xold(i) = NumericBlobReader.ReadDouble(21724) * Asin(NumericBlobReader.ReadDouble(21732) / CDbl(lAnodeTypeFromOther) * Sin(xold(i) / NumericBlobReader.ReadDouble(21740) * NumericBlobReader.ReadDouble(21748))) * NumericBlobReader.ReadDouble(21756)
                                Next
                                Alpha1 = NumericBlobReader.ReadSingle(21768)
                                Alpha2 = NumericBlobReader.ReadSingle(21772)
                            ElseIf iAnodeTypeTo = NumericBlobReader.ReadInt32(21776) Then
                                For i = NumericBlobReader.ReadInt32(21780) To LastIndex Step NumericBlobReader.ReadInt32(21824)
                                    xold(i) = NumericBlobReader.ReadDouble(21784) * Asin(NumericBlobReader.ReadDouble(21792) / CDbl(lAnodeTypeFromOther) * Sin(xold(i) / NumericBlobReader.ReadDouble(21800) * NumericBlobReader.ReadDouble(21808))) * NumericBlobReader.ReadDouble(21816)
                                Next
                                Alpha1 = NumericBlobReader.ReadSingle(21828)
                                Alpha2 = NumericBlobReader.ReadSingle(21832)
                            End If
                    End Select
                    '====================================================================================================
                    LStart = xold(NumericBlobReader.ReadInt32(21836))
                    ' LStart and LStop come from the converted angles, at a stored index and at
                    ' LastIndex, so they follow the converted axis rather than the original
                    ' limits.
                    LStop = xold(LastIndex)
                    ReDim DifVet(LastIndex)
                    ' Each kept difference is a converted angle minus an earlier one at a stored
                    ' offset. The array is then shifted down and trimmed, and LStep becomes the
                    ' mean difference, because the spacing after conversion need not be constant.
                    For i = LastIndex To NumericBlobReader.ReadInt32(21852) Step NumericBlobReader.ReadInt32(21848)
                        DifVet(i) = CDec(xold(i) - xold(i - NumericBlobReader.ReadInt32(21844)))
                    Next
                    For i = NumericBlobReader.ReadInt32(21860) To UBound(DifVet) Step NumericBlobReader.ReadInt32(21868)
                        DifVet(i - NumericBlobReader.ReadInt32(21864)) = DifVet(i)
                    Next
                    ReDim Preserve DifVet(UBound(DifVet) - NumericBlobReader.ReadInt32(21876))
                    DifSum = 0
                    For i = NumericBlobReader.ReadInt32(21888) To DifVet.Length - NumericBlobReader.ReadInt32(21884) Step NumericBlobReader.ReadInt32(21892)
                        DifSum = DifSum + DifVet(i)
                    Next
                    ' LStep is the sum of the kept differences divided by their count, so kept
                    ' differences 0.5 and 0.7 give 0.6. An empty DifVet makes this Decimal
                    ' division throw, which ends in the Catch block.
                    LStep = DifSum / DifVet.Length

                    xnew2 = dataLib.createX0data(LStart, LStop, LStep, numel)
                    ' xold now holds converted angles and yold still holds the intensities in the
                    ' same order. Each intensity therefore moves with its angle onto the new
                    ' regular grid.
                    ynew = dataLib.CSplineAFunc(xold, yold, LastIndex + 1, xnew2, numel)
                    ' From here on the pattern has the points of the new grid.
                    LastIndex = UBound(xnew2)
                    '==========================================================================
                    If LPCorrection Then
                        ' Each intensity is multiplied by the ratio of one correction formula
                        ' evaluated at the new grid angle and at the original angle. For example,
                        ' a correction of 4 at the new angle and 2 at the original doubles the
                        ' value.
                        Dim LPCorr() As Double, LPCorrnew() As Double
                        For i = NumericBlobReader.ReadInt32(21896) To LastIndex Step NumericBlobReader.ReadInt32(22068)
                            ReDim Preserve LPCorr(i)
                            ReDim Preserve LPCorrnew(i)
                            ' This indexes origAngles, xnew2 and ynew with the same i, so all three must
                            ' reach LastIndex or the loop throws.
                            LPCorr(i) = (NumericBlobReader.ReadDouble(21908) + NumericBlobReader.ReadDouble(21916) * Cos(origAngles(i) * NumericBlobReader.ReadDouble(21948) / NumericBlobReader.ReadDouble(21956)) ^ NumericBlobReader.ReadDouble(21964)) / Sin(origAngles(i) * NumericBlobReader.ReadDouble(21924) * NumericBlobReader.ReadDouble(21932) / NumericBlobReader.ReadDouble(21940)) / Sin(origAngles(i) * NumericBlobReader.ReadDouble(21972) / NumericBlobReader.ReadDouble(21980))
                            LPCorrnew(i) = (NumericBlobReader.ReadDouble(21988) + NumericBlobReader.ReadDouble(21996) * Cos(xnew2(i) * NumericBlobReader.ReadDouble(22028) / NumericBlobReader.ReadDouble(22036)) ^ NumericBlobReader.ReadDouble(22044)) / Sin(xnew2(i) * NumericBlobReader.ReadDouble(22004) * NumericBlobReader.ReadDouble(22012) / NumericBlobReader.ReadDouble(22020)) / Sin(xnew2(i) * NumericBlobReader.ReadDouble(22052) / NumericBlobReader.ReadDouble(22060))
                            ynew(i) = ynew(i) * (LPCorrnew(i) / LPCorr(i))
                        Next
                    End If
                    '==========================================================================
                    ReDim YValues(LastIndex)
                    ' YValues takes the length of the converted grid and replaces the input
                    ' pattern for the rest of the method and after it.
                    For i = NumericBlobReader.ReadInt32(22076) To LastIndex Step NumericBlobReader.ReadInt32(22080)
                        YValues(i) = CDec(ynew(i))
                    Next
                End If
                '==========================================================================
                If TimePerStep <> NumericBlobReader.ReadSingle(22084) Then
                    ' COUNTS2CPS divides and CPS2COUNTS multiplies, so YValues 120 with
                    ' TimePerStep 2 becomes 60 or 240. With both flags set, both steps run in that
                    ' order.
                    For i = NumericBlobReader.ReadInt32(22092) To UBound(YValues) Step NumericBlobReader.ReadInt32(22096)
                        If COUNTS2CPS Then
                            YValues(i) = YValues(i) / TimePerStep
                        End If
                        If CPS2COUNTS Then
                            YValues(i) = YValues(i) * TimePerStep
                        End If
                    Next
                End If
                '==========================================================================================================

                Dim header As String
                ' The header is built from the final Alpha1, Alpha2, Ratio, FileDateTime, LStart,
                ' LStop and LStep, so it describes the converted range and anode values. Alpha1
                ' appears twice, once through CStr and once through Format.
                header = StringBlobReader.ReadString(13941) & CStr(Alpha1) & StringBlobReader.ReadString(14157) & Format(Alpha1, StringBlobReader.ReadString(4334)) & StringBlobReader.ReadString(14192) & Format(Alpha2, StringBlobReader.ReadString(4334)) & StringBlobReader.ReadString(14227) & Format(Ratio, StringBlobReader.ReadString(4334)) & StringBlobReader.ReadString(14264) & Format(FileDateTime, StringBlobReader.ReadString(5689)) & StringBlobReader.ReadString(14536) & Format(LStart, StringBlobReader.ReadString(1813)) & StringBlobReader.ReadString(14579) & Format(LStop, StringBlobReader.ReadString(1813)) & StringBlobReader.ReadString(14584) & Format(LStep, StringBlobReader.ReadString(1813)) & StringBlobReader.ReadString(14627)
                Call sw.Write(header)

                '------------------------------- Faz a Concatenação das séries de Data para salvar --------------------------------------
                Dim N As Integer, whiledone As Boolean, NN As Integer, NNmax As Integer
                ' whiledone is a Boolean set through CByte from a stored integer. Any nonzero
                ' value reads as True, which would skip the writing loop.
                whiledone = CByte(NumericBlobReader.ReadInt32(22172))
                NNmax = UBound(YValues)
                NN = NumericBlobReader.ReadInt32(22180)
                Dim M As String = ""

                ' NN walks through YValues up to NNmax. Each pass of the outer loop fills M with
                ' one line of values, counted by N up to a stored limit. A full line is written
                ' with its line ending, and M is then cleared.
                While Not whiledone
                    N = NumericBlobReader.ReadInt32(22184)
                    Do
                        ' Running past the last value ends both loops, and M keeps only the
                        ' unfinished last line.
                        If NN > NNmax Then
                            whiledone = CByte(NumericBlobReader.ReadInt32(22188))
                            Exit Do
                        End If
                        ' Values before the stored position in a line get a separator after them.
                        ' Later values are appended bare.
                        If N < NumericBlobReader.ReadInt32(22192) Then
                            M = M & FormHeader(CByte(NumericBlobReader.ReadInt32(22196)), CByte(NumericBlobReader.ReadInt32(22200)), YValues(NN)) & StringBlobReader.ReadString(1743)
                            NN = NN + NumericBlobReader.ReadInt32(22212)
                        Else
                            M = M & FormHeader(CByte(NumericBlobReader.ReadInt32(22216)), CByte(NumericBlobReader.ReadInt32(22220)), YValues(NN))
                            NN = NN + NumericBlobReader.ReadInt32(22232)
                        End If
                        N = N + NumericBlobReader.ReadInt32(22236)
                    Loop While N <= NumericBlobReader.ReadInt32(22240)
                    ' On the last pass, M is written with a closing string in place of the normal
                    ' line ending. If the values filled the previous line exactly, M is empty here
                    ' and only the closing string is added.
                    If whiledone Then
                        Call sw.Write(M)
                        Call sw.Write(StringBlobReader.ReadString(2027))
                    Else
                        Call sw.Write(M & StringBlobReader.ReadString(5624))
                        M = ""
                    End If
                End While
                sw.Close()
                '************************************************************************************
            Catch ex As Exception
                ' The writer is also closed here, so the file handle is released when the write
                ' fails partway.
                If sw IsNot Nothing Then sw.Close()
                Dim ans As MsgBoxResult
                ' Only ShowErr shows the message box. Otherwise the error is reported only
                ' through the return value.
                If sh = ShowErrors.ShowErr Then
                    ' The message box style comes from a stored value, and its answer is not used
                    ' further.
                    ans = MsgBox(ex.Message, CType(NumericBlobReader.ReadInt32(22244), MsgBoxStyle))
                End If
                ' The error code comes from its own stored value, so callers must compare against
                ' it rather than against the success code.
                FromObjectToFile = CByte(NumericBlobReader.ReadInt32(22248))
                GC.Collect()
                Exit Function
            End Try
            '************************************************************************************
            GC.Collect()
            ' Success is reported only after the writer has been closed, so the file is complete
            ' when this code returns.
            FromObjectToFile = CByte(NumericBlobReader.ReadInt32(22252))
        End Function

    End Structure
End Class

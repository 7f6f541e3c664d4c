' Reads three binary powder-pattern layouts into private structures that hold a scan range
' (LStart, LStop, LStep), three coefficient fields and the intensity array Points. Each
' FromFileToObject opens the file with a BinaryReader and compares the leading characters against
' a class signature constant. It then reads the header fields at fixed offsets and joins the
' intensities into one ValueSeparator-delimited string. CutStringIntoDecimals parses that string
' into Points. The result is a ReadErrors code returned as a Byte, and any exception becomes
' ErrorInFileErr, with a message box only when sh is ShowErr.
Imports System.IO
Imports System.IO.IsolatedStorage

Imports System.Text
Imports System.Windows.Forms


Partial Public Class PowderFileTypes


    ''' <summary>
    ''' Layout with a fixed 1800-value body; its range is an index range starting at 1 with step 1,
    ''' not an angle range.
    ''' </summary>
    Private Structure fileInel
        Public Points() As Decimal
        Public Alpha1 As Single
        Public LStart As Decimal
        Public LStop As Decimal
        Public LStep As Decimal
        Public Alpha2 As Single
        Public Ratio As Single
        ''' <summary>
        ''' Returns NoError only after the signature matched, every read succeeded and
        ''' CutStringIntoDecimals accepted the values.
        ''' </summary>
        Public Function FromFileToObject(ByVal Fname As String, Optional ByVal sh As ShowErrors = ShowErrors.DontShowErr) As Byte
            Try
                Dim fs As New FileStream(Fname, FileMode.Open, FileAccess.Read)
                Dim binR As New BinaryReader(fs)
                'считывание заголовка
                Dim signatureChars = binR.ReadChars(Len(SignINL))
                Dim HeaderStr As String = signatureChars
                ' Only the first Len(SignINL) - 1 characters are compared, so the signature's last
                ' character may differ. If the file is shorter than the signature, fewer
                ' characters come back, Substring throws, and the Catch returns ErrorInFileErr.
                If HeaderStr.Substring(0, Len(SignINL) - 1) = SignINL.Substring(0, Len(SignINL) - 1) Then
                    'считывание коэффициентов
                    binR.ReadBytes(Len(SignINL) + 1)
                    Dim alpha1Value = binR.ReadDouble
                    ' The Double is narrowed to Single on assignment, because Alpha1 is declared
                    ' Single.
                    Me.Alpha1 = alpha1Value
                    'считывание шага
                    Dim buf3 = binR.ReadBytes(4)
                    Me.LStep = 1
                    Me.LStart = 1
                    ' The stored count becomes the stop of the index range. For example, a stored
                    ' 1800 gives the range 1..1800 with step 1.
                    Me.LStop = CDec(binR.ReadUInt32)
                    Me.Alpha2 = binR.ReadSingle
                    Dim ratioValue = binR.ReadSingle
                    Me.Ratio = ratioValue
                    Dim i, j As Integer
                    Dim buf As New StringBuilder("")
                    For j = 0 To 0
                        ' Reads 1800 consecutive 4-byte floats, which is 7200 bytes, whatever
                        ' value LStop holds.
                        For i = 1 To 1801 - 1
                            ' ValueSeparator separates the values so that CutStringIntoDecimals can
                            ' split them into Points.
                            buf.Append(CStr(binR.ReadSingle) & ValueSeparator)
                        Next i
                        ' After the inner loop finishes, i equals 1801, so this branch leaves the
                        ' outer loop on its single pass.
                        If i = 1801 And j = 0 Then
                            Exit For
                        End If
                        binR.ReadInt32()
                    Next
                    ' A body that fails to parse is reported as NoDatasetEnteredErr rather than as
                    ' a file error.
                    If CutStringIntoDecimals(buf.ToString, Me.Points) = False Then
                        binR.Close()
                        Return ReadErrors.NoDatasetEnteredErr
                    End If
                Else
                    binR.Close()
                    Return ReadErrors.ErrorInFileErr
                End If
                binR.Close()
            Catch ex As Exception
                Dim F As Exception = ex
                If sh = ShowErrors.ShowErr Then
                    MsgBox(F.Message, MsgBoxStyle.Critical)
                End If
                Return ReadErrors.ErrorInFileErr
            End Try
            Return ReadErrors.NoError

        End Function
    End Structure
    ''' <summary>
    ''' Handles two layouts: a signed one with Double coefficients and range, and an unsigned
    ''' fallback with scaled UInt32 values and a derived step.
    ''' </summary>
    Private Structure fileRD
        Public LStart As Decimal
        Public LStop As Decimal
        Public LStep As Decimal
        Public Points() As Decimal
        Public Alpha1 As Single
        Public Alpha2 As Single
        Public Ratio As Single
        Public Function FromFileToObject(ByVal Fname As String, Optional ByVal sh As ShowErrors = ShowErrors.DontShowErr) As Byte
            'Начинка. Само чтение, проверка
            Try
                Dim fs As New FileStream(Fname, FileMode.Open, FileAccess.Read)
                Dim binR As New BinaryReader(fs)
                'считывание заголовка
                Dim signatureChars = binR.ReadChars(Len(SignRD))
                Dim HeaderStr As String = signatureChars
                If HeaderStr.Substring(0, Len(SignRD) - 1) = SignRD.Substring(0, Len(SignRD) - 1) Then
                    'считывание коэффициентов
                    binR.ReadBytes(Len(SignRD) + 1)

                    ' The three coefficients are stored as Doubles in the file and narrowed to
                    ' Single.
                    Dim alpha1Value = binR.ReadDouble
                    Me.Alpha1 = CSng(alpha1Value)
                    Dim alpha2Value = binR.ReadDouble
                    Me.Alpha2 = CSng(alpha2Value)
                    Dim ratioValue = binR.ReadDouble
                    Me.Ratio = CSng(ratioValue)
                    'считывание шага
                    Dim buf5 = binR.ReadBytes(4)
                    'считывание статистики
                    Dim stepValue = binR.ReadDouble
                    Me.LStep = CDec(stepValue)
                    Me.LStart = CDec(binR.ReadDouble)
                    Dim stopValue = binR.ReadDouble
                    Me.LStop = CDec(stopValue)
                    Dim N As Integer
                    ' The result does not add 1, and CInt rounds to the nearest even integer on
                    ' ties. Example: start 10, stop 20, step 0.02 gives N = 500. A zero step makes
                    ' the Decimal division throw, which ends in ErrorInFileErr.
                    N = CInt((Me.LStop - Me.LStart) / Me.LStep)
                    'считывание информации
                    Dim buf8 = binR.ReadBytes(4)
                    Dim i, j As Integer
                    Dim buf As New StringBuilder("")
                    ' j runs from 0 to N, so this reads N + 1 values. Each value is a UInt32
                    ' divided by 1000, so a stored 12345 becomes 12.345.
                    For j = 0 To N
                        Dim intensity = CSng(binR.ReadUInt32) / 1000
                        buf.Append(CStr(intensity) & ValueSeparator)
                    Next j
                    ' One more value is read if the file holds it. At end of stream the exception
                    ' is swallowed, so Points gets either N + 1 or N + 2 entries.
                    Try
                        Dim intensity = (CSng(binR.ReadUInt32) / 1000)
                        buf.Append(CStr(intensity) & ValueSeparator)
                    Catch
                    End Try
                    If CutStringIntoDecimals(buf.ToString, Me.Points) = False Then
                        binR.Close()
                        Return ReadErrors.ThereIsNotCooefficientInFileErr
                    End If
                Else
                    ' Any file without the signature is read with this layout. The signature
                    ' characters already consumed count toward the offset, and these 4 bytes are
                    ' skipped before the start value.
                    Dim buf11 = binR.ReadBytes(4)
                    ' Start and stop are stored as UInt32 thousandths. For example, a stored 5000
                    ' gives 5.
                    Me.LStart = CDec(CSng(binR.ReadUInt32) / 1000)
                    buf11 = binR.ReadBytes(4)
                    Me.LStop = CDec(CSng(binR.ReadUInt32) / 1000)
                    'считывание информации
                    Dim buf13 = binR.ReadBytes(4)
                    Dim buf13_2 = binR.ReadBytes(4)
                    Dim j As Integer
                    ' Splits 1600 records by the span in thousandths plus one. For example, start
                    ' 1.000 and stop 1.001 gives 1600 / 2 = 800 pairs. A span above 3.2 rounds to
                    ' 0 pairs, and the later 1 / 0 in Decimal throws and yields ErrorInFileErr.
                    Dim pairCount As Integer = CInt((1601 - 1) / ((CSng(Me.LStop) - CSng(Me.LStart)) * 1000 + 1))
                    Me.LStep = CDec(1 / CDec(pairCount))
                    Dim buf12 As New StringBuilder("")
                    For j = 1 To pairCount
                        Dim intensity = (CSng(binR.ReadUInt32) / 1000)
                        buf12.Append(CStr(intensity) & ValueSeparator)
                        ' Each record is an intensity followed by a time. Every pass overwrites
                        ' the class-level DefaultCommonStepTime, so the last pair's time is the
                        ' one kept.
                        DefaultCommonStepTime = CSng(binR.ReadUInt32) / 1000
                    Next j
                    ' In both layouts, a parse failure returns ThereIsNotCooefficientInFileErr.
                    If CutStringIntoDecimals(buf12.ToString, Me.Points) = False Then
                        binR.Close()
                        Return ReadErrors.ThereIsNotCooefficientInFileErr
                    End If
                End If
                binR.Close()
            Catch ex As Exception
                Dim F As Exception = ex
                If sh = ShowErrors.ShowErr Then
                    MsgBox(F.Message)
                End If
                Return ReadErrors.ErrorInFileErr

            End Try
            Return ReadErrors.NoError
        End Function
    End Structure

    ''' <summary>
    ''' Signed layout laid out like the signed RD one, except that it reads exactly one value per
    ''' scan point and applies no thousandths scaling.
    ''' </summary>
    Private Structure fileSD
        Public LStart As Decimal
        Public LStop As Decimal
        Public LStep As Decimal
        Public Points() As Decimal
        Public Alpha1 As Single
        Public Alpha2 As Single
        Public Ratio As Single
        Public Function FromFileToObject(ByVal Fname As String, Optional ByVal sh As ShowErrors = ShowErrors.DontShowErr) As Byte
            Try
                Dim fs As New FileStream(Fname, FileMode.Open, FileAccess.Read)
                Dim binR As New BinaryReader(fs)
                'считывание заголовка
                Dim signatureChars = binR.ReadChars(Len(SignSD))
                Dim HeaderStr As String = signatureChars
                ' As in the other readers, the last signature character is ignored. A file with no
                ' matching signature returns ErrorInFileErr here, with no fallback layout.
                If HeaderStr.Substring(0, Len(SignSD) - 1) = SignSD.Substring(0, Len(SignSD) - 1) Then
                    'считывание коэффициентов
                    binR.ReadBytes(Len(SignSD) + 1)
                    Dim alpha1Value = binR.ReadDouble
                    Me.Alpha1 = CSng(alpha1Value)
                    Dim alpha2Value = binR.ReadDouble
                    Me.Alpha2 = CSng(alpha2Value)
                    Dim ratioValue = binR.ReadDouble
                    Me.Ratio = CSng(ratioValue)
                    'считывание шага
                    Dim buf5 = binR.ReadBytes(4)
                    'считывание статистики
                    Dim stepValue = binR.ReadDouble
                    Me.LStep = CDec(stepValue)
                    Dim startValue = binR.ReadDouble
                    Me.LStart = CDec(startValue)
                    Dim stopValue = binR.ReadDouble
                    Me.LStop = CDec(stopValue)
                    Dim N As Integer
                    ' N already includes the +1, so Loop 1 To N reads the scan's N values. Example:
                    ' start 10, stop 20, step 0.02 gives N = 501 values.
                    N = CInt((Me.LStop - Me.LStart) / Me.LStep + 1)
                    'считывание информации
                    Dim buf9 = binR.ReadBytes(4)
                    Dim i As Integer
                    Dim buf As New StringBuilder("")
                    For i = 1 To N
                        ' Multiplying by 1000 and dividing by 1000 leaves the raw UInt32 as a
                        ' Single, so no scaling is applied.
                        Dim intensity = (CSng(binR.ReadUInt32) * (1000)) / 1000
                        buf.Append(CStr(intensity) & ValueSeparator)
                    Next i
                    If CutStringIntoDecimals(buf.ToString, Me.Points) = False Then
                        binR.Close()
                        Return ReadErrors.ThereIsNotCooefficientInFileErr
                    End If
                Else
                    binR.Close()
                    Return ReadErrors.ErrorInFileErr
                End If
                binR.Close()
            Catch ex As Exception
                ' The exception message is shown only when the caller passed ShowErr. Either way
                ' the caller gets ErrorInFileErr.
                Dim F As Exception = ex
                If sh = ShowErrors.ShowErr Then
                    MsgBox(F.Message, MsgBoxStyle.Critical)
                End If
                Return ReadErrors.ErrorInFileErr
            End Try
            Return ReadErrors.NoError

        End Function
    End Structure

    Partial Private Structure fileARD
    End Structure
End Class

' Loads a powder pattern from a PLV text file into the structure's start, step, stop, wavelength
' and intensity fields, and returns ReadOk, ReadErr or WorkErr. A marked file has a header that is
' scanned in a fixed order: Alpha1, then Alpha2, then Ratio. Each search resumes where the
' previous one stopped. A data block of angle/intensity pairs follows LastHeaderLine. An unmarked
' file is read as bare numbers. Alpha1 also picks the DefaultAlpha2 used when no Alpha2 line is
' found, so Alpha1 must be settled before the Alpha2 search.
Option Strict Off
Option Explicit On

Imports System.IO

Partial Public Class PowderFileTypes

    Partial Private Structure filePLV

        ''' <summary>
        ''' Any exception lands in the Catch and yields WorkErr, including a missing file, a
        ''' non-numeric line or too few data values. ReadErr is returned only when
        ''' CutStringIntoDecimals reports failure.
        ''' </summary>
        Public Function FromFileToObject(ByVal Fname As String, Optional ByVal sh As ShowErrors = ShowErrors.DontShowErr) As Byte
            Dim Strm As StreamReader
            Dim LenF As Integer
            Dim BufferLn As String
            Dim buf As String
            Dim useFileValue As Boolean
            Dim tmpStr As String
            Dim y As Integer
            Try
                Strm = System.IO.File.OpenText(Fname)
                LenF = System.IO.File.ReadAllText(Fname).Length
                BufferLn = String.Empty
                buf = String.Empty
                useFileValue = True
                ' This consumes the first line, so every later read in either layout starts at the
                ' second line.
                BufferLn = Strm.ReadLine()

                ' A first line holding PlvMarker selects the header layout. Any other file is read
                ' as start, step and Alpha1 on one line each, followed by the intensities.
                If InStr(BufferLn, PlvMarker) > 0 Then
FindAlpha1:
                    ' Once LastHeaderLine is reached, BufferLn still holds it, so every later
                    ' search stops at once and its field takes the default.
                    If InStr(BufferLn, LastHeaderLine) > 0 OrElse Strm.EndOfStream Then
                        'не нашли альфа1.
                        Alpha1 = DefaultAlpha1
                        useFileValue = False
                        GoTo PickDefaultAlpha2
                    End If
                    BufferLn = String.Empty
                    ' Appending an empty string turns the Nothing returned past the end of the
                    ' stream into an empty string, so InStr always gets text.
                    BufferLn = Strm.ReadLine() & ""
                    tmpStr = BufferLn
                    ' Lines are taken strictly in turn. A key that appears before the Alpha1 line
                    ' is passed over, and its own search later falls back to its default.
                    If InStr(BufferLn, Alpha1Key) <= 0 Then
                        GoTo FindAlpha1
                    End If
                    If useFileValue = True Then

                        Alpha1 = CSng(ReturnFirstValueFromString(tmpStr, ValueMarker, " "c))
                    End If
PickDefaultAlpha2:
                    'Ищем по Alpha1
                    Select Case Alpha1
                        ' For example, an Alpha1 of 15.8 sets DefaultAlpha2 to 32000. An Alpha1
                        ' outside every range leaves DefaultAlpha2 at the value it already held.
                        Case 15.7F To 15.9F
                            DefaultAlpha2 = 32000
                            GoTo StartAlpha2
                        Case 13.5F To 13.9F
                            DefaultAlpha2 = 16000
                            GoTo StartAlpha2
                        Case 11.5F To 11.9F
                            DefaultAlpha2 = 9000
                            GoTo StartAlpha2
                        Case 9.5F To 9.9F
                            DefaultAlpha2 = 5500
                            GoTo StartAlpha2
                        Case 8.7F To 9.3F
                            DefaultAlpha2 = 4600
                            GoTo StartAlpha2
                        Case 7.8F To 8.2F
                            DefaultAlpha2 = 3600
                    End Select
StartAlpha2:
                    useFileValue = True
FindAlpha2:
                    If InStr(BufferLn, LastHeaderLine) > 0 OrElse Strm.EndOfStream Then
                        'не нашли альфа2.
                        Alpha2 = DefaultAlpha2
                        useFileValue = False
                        GoTo StartRatio
                    End If
                    BufferLn = String.Empty
                    BufferLn = Strm.ReadLine() & ""
                    tmpStr = BufferLn
                    buf = BufferLn
                    If InStr(buf, Alpha2Key) <= 0 Then
                        GoTo FindAlpha2
                    End If
                    If useFileValue = True Then
                        ' The parsed value passes through Decimal before it is narrowed to Single.
                        Dim tmpalpha2 As Decimal = ReturnFirstValueFromString(tmpStr, ValueMarker, " "c)
                        Alpha2 = CSng(tmpalpha2)
                    End If
StartRatio:
                    useFileValue = True
FindRatio:
                    ' After a successful Alpha2 search, BufferLn holds the Alpha2 line, so the
                    ' Ratio search begins on the line that follows it.
                    If InStr(BufferLn, LastHeaderLine) > 0 OrElse Strm.EndOfStream Then
                        'не нашли соотношение.
                        Ratio = DefaultRatio
                        useFileValue = False
                        GoTo FindData
                    End If
                    BufferLn = String.Empty
                    BufferLn = Strm.ReadLine() & ""
                    tmpStr = BufferLn
                    If InStr(BufferLn, RatioKey) <= 0 Then
                        GoTo FindRatio
                    End If
                    If useFileValue = True Then
                        Dim tmpRatio As Single = ReturnFirstValueFromString(tmpStr, ValueMarker, " "c)
                        Ratio = tmpRatio
                    End If
FindData:
                    ' This skips to LastHeaderLine unless the header search already stopped
                    ' there. Everything after it is the data block.
                    If InStr(BufferLn, LastHeaderLine) = 0 Then
                        Do
                            BufferLn = String.Empty
                            BufferLn = Strm.ReadLine() & ""
                            tmpStr = BufferLn
                        Loop While InStr(BufferLn, LastHeaderLine) <= 0 AndAlso Not Strm.EndOfStream
                    Else
                        BufferLn = String.Empty
                        buf = String.Empty
                    End If
                    BufferLn = Strm.ReadToEnd()
                    If CutStringIntoDecimals(BufferLn, PairValues) = False Then
                        Strm.Close()
                        FromFileToObject = ReadErr
                        Exit Function
                    End If
                    ' PairValues holds angle/intensity pairs, with angles at even indices and
                    ' intensities at odd ones.
                    LStep = Decimal.Subtract(PairValues(2), PairValues(0))
                    LStart = PairValues(0)
                    ' For six values (UBound 5), LStop is PairValues(4) and YValues gets three
                    ' entries.
                    LStop = PairValues(UBound(PairValues) - 1)
                    ReDim YValues(UBound(PairValues) \ 2)
                    y = 0
                    For t As Integer = 1 To UBound(PairValues) Step 2
                        YValues(y) = PairValues(t)
                        y += 1
                    Next
                Else
                    ' CDec and CSng parse with the current culture. A line that does not parse
                    ' throws and ends in WorkErr.
                    LStart = CDec(Strm.ReadLine())
                    LStep = CDec(Strm.ReadLine())
                    Alpha1 = CSng(Strm.ReadLine())
                    ' This layout carries no Alpha2 or Ratio, so both are zeroed rather than left
                    ' over from an earlier read.
                    Alpha2 = 0
                    Ratio = 0
                    BufferLn = Strm.ReadToEnd()
                    If CutStringIntoDecimals(BufferLn, YValues) = False Then
                        Strm.Close()
                        FromFileToObject = ReadErr
                        Exit Function
                    End If
                    ' Stop is rebuilt from the point count. Five intensities (UBound 4) starting
                    ' at 10 with step 0.02 give 4 * 0.02 + 10 = 10.08.
                    LStop = UBound(YValues) * LStep + LStart
                End If
                Strm.Close()
            Catch ex As Exception
                ' The message box appears only when the caller passes ShowErrors.ShowErr.
                ' Otherwise the failure is reported only through the return code.
                If sh = ShowErrors.ShowErr Then
                    MsgBox(ex.Message, MsgBoxStyle.OkOnly)
                End If
                FromFileToObject = WorkErr
                Exit Function
            End Try
            FromFileToObject = ReadOk
        End Function

    End Structure

End Class

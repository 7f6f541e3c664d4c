' Shared helpers for reading and writing powder-file headers. SetValues fills in alpha and ratio
' values that still hold marker values, either from the shared defaults or by prompting the user.
' Several functions split header text on a delimiter set and convert a chosen token to Decimal.
' FormHeader and FrmDec right-align formatted numbers into fixed-width fields, and the remaining
' functions handle extensions, anode names, decimal lists and the decimal symbol. Constants and
' text come from NumericBlobReader and StringBlobReader by offset.
Imports Singletons

Partial Public Class PowderFileTypes

#Region " Read in Attributes "


    ''' <summary>
    ''' The three values are checked in order, each against its own marker. When AskForALPHA is
    ''' False, the first marker match copies the shared defaults into that value and every later
    ''' one, then exits, so later values are overwritten even if they were already set.
    ''' </summary>
    Private Shared Sub SetValues(ByRef Alph1 As Single, ByRef Alph2 As Single, ByRef Rat As Single, ByVal DefaultAlpha11 As Single, ByVal DefaultAlpha22 As Single, ByVal DefaultRatio1 As Single)
        Dim answer As String
        Dim okButtonClicked As Boolean = False
        If Alph1 = NumericBlobReader.ReadSingle(2264) Then
            If AskForALPHA = False Then
                Alph1 = DefaultAlpha1
                Alph2 = DefaultAlpha2
                Rat = DefaultRatio
                Exit Sub
            End If

            ' The prompt repeats until the answer is blank or numeric. InputBox returns an empty
            ' string on Cancel, so Cancel takes the parameter default. A typed number is also
            ' stored in the shared DefaultAlpha1, which later non-prompting calls copy.
            Do Until okButtonClicked = True
                answer = InputBox(StringBlobReader.ReadString(1099) & DefaultAlpha11.ToString & StringBlobReader.ReadString(1168), StringBlobReader.ReadString(1283), DefaultAlpha11.ToString)
                If Trim(answer) = "" Then
                    Alph1 = DefaultAlpha11
                    okButtonClicked = True
                ElseIf IsNumeric(answer) Then
                    Alph1 = CSng(answer)
                    DefaultAlpha1 = Alph1
                    okButtonClicked = True
                End If
            Loop
        End If
        ' This is reached either when Alph1 did not match its marker or after Alph1 was prompted
        ' for.
        If Alph2 = NumericBlobReader.ReadSingle(2288) Then
            If AskForALPHA = False Then
                Alph2 = DefaultAlpha2
                Rat = DefaultRatio
                Exit Sub
            End If

            ' The first loop left the flag True, so without this reset the prompt for Alph2 would
            ' be skipped.
            okButtonClicked = False
            Do Until okButtonClicked = True
                answer = InputBox(StringBlobReader.ReadString(1368) & DefaultAlpha22.ToString & StringBlobReader.ReadString(1168), StringBlobReader.ReadString(1437), DefaultAlpha22.ToString)
                If Trim(answer) = "" Then
                    Alph2 = DefaultAlpha22
                    okButtonClicked = True
                ElseIf IsNumeric(answer) Then
                    Alph2 = CSng(answer)
                    DefaultAlpha2 = Alph2
                    okButtonClicked = True
                End If
            Loop
        End If
        If Rat = NumericBlobReader.ReadSingle(2316) Then
            If AskForALPHA = False Then
                Rat = DefaultRatio
                Exit Sub
            End If
            okButtonClicked = False
            Do Until okButtonClicked = True
                answer = InputBox(StringBlobReader.ReadString(1522) & DefaultRatio1.ToString & StringBlobReader.ReadString(1168), StringBlobReader.ReadString(1607), DefaultRatio1.ToString)
                If Trim(answer) = "" Then
                    Rat = DefaultRatio1
                    okButtonClicked = True
                ElseIf IsNumeric(answer) Then
                    Rat = CSng(answer)
                    DefaultRatio = Rat
                    okButtonClicked = True
                End If
            Loop
        End If

    End Sub

    ''' <summary>
    ''' The key must be an exact token, and its value is the very next token. Because repeated
    ''' delimiters produce empty tokens, "A==3" with "=" as ExtracharDel yields "A", "", "3", and
    ''' CDec fails on "". A key that is the last token indexes past the array. If the key is not
    ''' found, a numeric constant is returned.
    ''' </summary>
    Private Shared Function ReturnFirstValueFromString(ByVal StToSearch As String, ByVal Value As String, ByVal ExtracharDel As Char) As Decimal
        Dim ret As Decimal
        Dim splitVals As String()
        Dim delimiters() As Char = (StringBlobReader.ReadString(1686) & ExtracharDel).ToCharArray
        splitVals = StToSearch.Split(delimiters)
        Dim i As Integer
        For i = 0 To UBound(splitVals)
            If splitVals(i) = Value Then
                ret = CDec(splitVals(i + 1))
                Return ret
            End If
        Next
        ret = NumericBlobReader.ReadInt32(2364)
        Return ret
    End Function

    ''' <summary>
    ''' This is the same search as ReturnFirstValueFromString, but the value token is trimmed first,
    ''' so spaces that are not delimiters do not break CDec.
    ''' </summary>
    Private Shared Function ReturnFirstValueFromString_UXD(ByVal StToSearch As String, ByVal Value As String, ByVal ExtracharDel As Char) As Decimal
        Dim ret As Decimal
        Dim splitVals As String()
        Dim delimiters() As Char = (StringBlobReader.ReadString(1686) & ExtracharDel).ToCharArray
        splitVals = StToSearch.Split(delimiters)
        Dim i As Integer
        For i = 0 To UBound(splitVals)
            If splitVals(i) = Value Then
                ret = CDec(Trim(splitVals(i + 1)))
                Return ret
            End If
        Next
        ret = NumericBlobReader.ReadInt32(2388)
        Return ret
    End Function

    ''' <summary>
    ''' No search is done here. The token at a fixed index read from NumericBlobReader is converted,
    ''' so the text must split into at least that many tokens.
    ''' </summary>
    Private Shared Function ReturnFirstValueFromDoubleString(ByVal StToSearch As String, ByVal Value As String, ByVal ExtracharDel As Char) As Decimal

        Dim delimiters() As Char = (StringBlobReader.ReadString(1686) & ExtracharDel).ToCharArray
        Dim splitVals As String() : splitVals = StToSearch.Split(delimiters)
        Return CDec(splitVals(NumericBlobReader.ReadInt32(2392)))

    End Function

    Private Shared Function ReturnFirstValueFromTripleString(ByVal StToSearch As String, ByVal Value As String, ByVal ExtracharDel As Char) As Decimal
        Dim delimiters() As Char = (StringBlobReader.ReadString(1686) & ExtracharDel).ToCharArray
        Dim splitVals As String() : splitVals = StToSearch.Split(delimiters)
        Return CDec(splitVals(NumericBlobReader.ReadInt32(2396)))

    End Function

    ''' <summary>
    ''' This matches ReturnFirstValueFromString except for the fallback constant.
    ''' </summary>
    Private Shared Function ReturnSecondValueFromString(ByVal StToSearch As String, ByVal Value As String, ByVal ExtracharDel As Char) As Decimal
        Dim ret As Decimal
        Dim delimiters() As Char = (StringBlobReader.ReadString(1686) & ExtracharDel).ToCharArray
        Dim splitVals As String() : splitVals = StToSearch.Split(delimiters)
        Dim i As Integer
        For i = 0 To UBound(splitVals)
            If splitVals(i) = Value Then
                ret = CDec(splitVals(i + 1))
                Return ret
            End If
        Next
        ret = NumericBlobReader.ReadInt32(2420)
        Return ret

    End Function

    ''' <summary>
    ''' Each number is left-padded with spaces to blockSize characters and appended. For example,
    ''' blockSize 8 and "1.5" gives five spaces plus "1.5". If a formatted number is longer than
    ''' blockSize, Space receives a negative count and throws.
    ''' </summary>
    Private Shared Function FormHeader(ByVal blockSize As Byte, ByVal precision As Byte, ByVal ParamArray Numbers() As Decimal) As String

        Dim ret As String = ""
        Dim i As Integer
        For i = 0 To UBound(Numbers) : ret = ret & Space(blockSize - Len(FrmDec(Numbers(i), precision))) & FrmDec(Numbers(i), precision) : Next
        Return ret

    End Function

    ''' <summary>
    ''' The format string is built as a prefix followed by one copy of a digit piece per unit of
    ''' precision, so precision 3 appends three pieces. Precision 0 uses the digit piece alone.
    ''' </summary>
    Private Shared Function FrmDec(ByVal dec As Decimal, Optional ByVal precision As Byte = 10) As String

        If precision = 0 Then
            Return Format(dec, StringBlobReader.ReadString(1691))
        Else
            Dim formatString As String : formatString = StringBlobReader.ReadString(1694) : Dim i As Integer
            For i = 1 To precision : formatString += StringBlobReader.ReadString(1691) : Next
            Return Format(dec, formatString)
        End If

    End Function

    ''' <summary>
    ''' The result is truncated toward zero. For example, sta 10, sto 20 and ste 0.5 gives 20. A
    ''' zero step gives infinity or NaN, and CLng then throws.
    ''' </summary>
    Private Shared Function CalcHowManyY(ByVal sta As Double, ByVal sto As Double, ByVal ste As Double) As Long
        Return CLng(Math.Truncate((sto - sta) / ste))
    End Function

    ''' <summary>
    ''' The loop scans backwards for the last separator character and returns everything after it.
    ''' An empty path or a path with no separator falls through and returns Nothing.
    ''' </summary>
    Public Shared Function ExtractFileExtention(ByVal path As String) As String
        Dim i As Integer
        For i = Len(path) - 1 To 0 Step -1 : If (path.Substring(i, 1) = StringBlobReader.ReadString(1699)) = True Then : Return path.Substring(i + 1, Len(path) - i - 1) : End If : Next
    End Function

    ''' <summary>
    ''' The ranges are inclusive and tested in order, so the first range containing kalpha1 decides
    ''' the name. A value outside every range gets the fallback string.
    ''' </summary>
    Public Shared Function WriteAnodeType(ByVal kalpha1 As Single) As String
        Select Case kalpha1
            Case NumericBlobReader.ReadSingle(2468) To NumericBlobReader.ReadSingle(2472)
                Return StringBlobReader.ReadString(1702)
            Case NumericBlobReader.ReadSingle(2476) To NumericBlobReader.ReadSingle(2480)
                Return StringBlobReader.ReadString(1707)
            Case NumericBlobReader.ReadSingle(2484) To NumericBlobReader.ReadSingle(2488)
                Return StringBlobReader.ReadString(1712)
            Case NumericBlobReader.ReadSingle(2492) To NumericBlobReader.ReadSingle(2496)
                Return StringBlobReader.ReadString(1717)
            Case NumericBlobReader.ReadSingle(2500) To NumericBlobReader.ReadSingle(2504)
                Return StringBlobReader.ReadString(1722)
            Case NumericBlobReader.ReadSingle(2508) To NumericBlobReader.ReadSingle(2512)
                Return StringBlobReader.ReadString(1727)
            Case Else
                Return StringBlobReader.ReadString(1732)
        End Select
    End Function

    Private Shared Function CutStringIntoDecimals(ByVal StringToCut As String, ByRef retArr() As Decimal) As Boolean

        Try
            Dim splitVals() As String
            Dim s As String
            ' The delimiter set depends on whether the current culture name matches a stored name.
            If Windows.Forms.Application.CurrentCulture.Name = StringBlobReader.ReadString(1743) Then
                s = StringBlobReader.ReadString(1746)
            Else
                s = StringBlobReader.ReadString(1755)
            End If
            Dim delimiters() As Char = s.ToCharArray
            splitVals = StringToCut.Split(delimiters)
            ' When retArr is supplied, the token list is cut or padded to its length. Padded
            ' entries are Nothing and fail IsNumeric.
            If retArr Is Nothing Then ReDim retArr(UBound(splitVals)) Else ReDim Preserve splitVals(UBound(retArr))
            Dim counter As Integer = 0
            Dim i As Integer
            For i = 0 To UBound(splitVals)
                ' Each non-numeric token shrinks retArr by one, and counter shifts later numbers
                ' left. For example, tokens "1", "x", "2" give retArr(0)=1, then the array shrinks
                ' to two entries, then retArr(1)=2, so the result is {1, 2}.
                If IsNumeric(splitVals(i)) Then
                    retArr(i - counter) = CDec(splitVals(i))
                Else
                    ReDim Preserve retArr(UBound(retArr) - 1)
                    counter += 1
                End If
            Next
        Catch am As Exception
            ' False signals failure; True means the split succeeded.
            Return False
        End Try
        Return True

    End Function

    ''' <summary>
    ''' CStr(0.5) uses the current culture, so the second character is its decimal separator. For
    ''' example, "0,5" gives ",".
    ''' </summary>
    Public Shared Function ReadDecimalSymbol() As String

        Dim Snum As Double = 0.5
        Dim s As String = CStr(Snum)
        Return Mid(s, 2, 1)

    End Function

    ''' <summary>
    ''' This sets the shared FileDateTime to the current local time.
    ''' </summary>
    Public Shared Function RestroreFileDateTime() As Date
        FileDateTime = Now
    End Function

#End Region


End Class

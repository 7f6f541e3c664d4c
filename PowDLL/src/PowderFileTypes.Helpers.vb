' Shared helpers for the partial PowderFileTypes class cover delimiter-based tokenizing,
' character-index and trimming utilities, a culture-dependent decimal separator lookup, XML
' attribute reads, folder clearing and running external processes. The helpers are independent of
' one another and keep no shared state, so they can be called in any order.
Imports System.Xml
Imports System.Xml.XPath
Imports System.IO
Imports System.Math
Imports C1.C1Excel

Partial Public Class PowderFileTypes
    Private Partial Structure fileRASX
        Dim LStart As Decimal
        Dim LStop As Decimal
        Dim LStep As Decimal
        Dim Intensities() As Decimal
        Dim Alpha1 As Single '// 'Cu - Ka1 alpha
        Dim Alpha2 As Single '//'Cu - Ka2 alpha
        Dim Ratio As Single
    End Structure
    Public Shared Function SplitString(ByVal st As String, ByVal delim() As Char) As String()
        Dim i As Integer
        Dim tokens() As String
        Dim p As Integer = 2
        Dim inToken As Boolean = False
        Dim q As Integer
        Dim v As Double
        For i = 0 To st.Length - 1
            ' A character ends the current token if it is in delim or is a space, CR, LF, tab or
            ' vertical tab; BinarySearch needs delim sorted in ascending order, or delimiters may
            ' be missed.
            If (Array.BinarySearch(delim, st(i)) < 0) = False Or AscW(st(i)) = 32 Or AscW(st(i)) = 13 Or AscW(st(i)) = 10 Or AscW(st(i)) = 9 Or AscW(st(i)) = 11 Then
                inToken = False
            Else
                If (inToken = False) Then
                    ' p starts at 2 and rises once per new token, so tokens(p - 2) is the new slot
                    ' and tokens(p - 3) the one being extended; for "1 2" the tokens are "1" and
                    ' "2", and p ends at 4.
                    ReDim Preserve tokens(p - 2)
                    tokens(p - 2) += st(i)
                    inToken = True
                    p += 1
                Else
                    tokens(p - 3) += st(i)
                End If
            End If
        Next
        ' If no token was found, tokens stays Nothing and Nothing is returned.
        For q = 0 To p - 3
            ' Tokens in exponent form are parsed and rewritten in plain form using the current
            ' culture, so "1.5E+02" becomes "150".
            If (tokens(q).Trim.Contains("e+") Or tokens(q).Trim.Contains("E+") Or tokens(q).Trim.Contains("e-") Or tokens(q).Trim.Contains("E-")) Then
                v = CDbl(tokens(q))
                tokens(q) = v.ToString
            End If
        Next
        Return tokens
    End Function
    Private Shared Sub tmTick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Process.Start("PcwplusAdmin.exe")
    End Sub
    Public Shared Function ExecuteCommand(ByVal filePath As String, ByVal arguments As String) As String
        Dim commandProcess As New Process
        commandProcess.StartInfo.FileName = filePath
        commandProcess.StartInfo.Arguments = arguments
        commandProcess.StartInfo.LoadUserProfile = True
        commandProcess.StartInfo.RedirectStandardInput = True
        commandProcess.StartInfo.RedirectStandardError = True
        commandProcess.StartInfo.RedirectStandardOutput = True
        commandProcess.StartInfo.UseShellExecute = False
        Dim started As Boolean = commandProcess.Start()
        ' The call blocks until the process closes its standard output, and returns everything
        ' written to it.
        Return (commandProcess.StandardOutput.ReadToEnd())
    End Function
    Public Shared Function CheckForDateNumbers(ByVal StringToCheck As String) As Boolean
        Dim i As Integer
        For i = 2 To 9
            ' StringToCheck needs at least ten characters; the characters at indexes 2 through 9
            ' must all be digits, so "ab12345678" returns True.
            If Not Char.IsDigit(StringToCheck(i)) Then Return False
        Next
        Return True
    End Function
    Private Shared Function GetAttibuteValue(ByVal node As System.Xml.XmlNode, ByVal attibutename As String) As String
        'retrieves attribute value of node
        Dim result As String = String.Empty
        If node Is Nothing = False Then
            If node.Attributes Is Nothing = False Then
                Dim attribute As XmlNode = node.Attributes(attibutename)
                If attribute Is Nothing = False Then
                    result = attribute.Value
                End If
            End If
        End If
        ' Returns an empty string when the node, its attribute collection or the named attribute
        ' is missing.
        Return result
    End Function
    Private Shared Sub DeleteFilesFromFolder(ByVal Folder As String)
        If Directory.Exists(Folder) = True Then
            Dim fs() As String = Directory.GetDirectories(Folder)
            Dim d As Integer
            For d = 0 To fs.Length - 1
                ' Directory.Delete without the recursive flag only removes empty subfolders and
                ' throws on a non-empty one.
                Directory.Delete(fs(d))
            Next
            Dim f() As String = Directory.GetFiles(Folder)
            Dim e As Integer
            For e = 0 To f.Length - 1
                File.Delete(f(e))
            Next
        End If

    End Sub
    ''' <summary>
    ''' n counts from 1; for s "a,b,c", t "," and n 2 the result is 3. It returns -1 when there are
    ''' fewer than n matches or n is below 1.
    ''' </summary>
    Private Shared Function GetNthIndex(ByVal s As String, ByVal t As Char, ByVal n As Integer) As Integer
        Dim count As Integer = 0
        For i As Integer = 0 To s.Length - 1
            If s.Chars(i) = t Then
                count += 1
                If count = n Then
                    Return i
                End If
            End If
        Next
        Return -1
    End Function

    Private Shared Function TrimAllWhitespace(ByVal str As String)
        str = Trim(str)
        ' Spaces and tabs are stripped in turns until neither remains at either end, so " <tab> x
        ' <tab>" becomes "x".
        Do While Left(str, 1) = vbTab
            str = Trim(Mid(str, 2, Len(str) - 1))
        Loop
        Do While Right(str, 1) = vbTab
            str = Trim(Left(str, Len(str) - 1))
        Loop
        Return str
    End Function
    Private Shared Function GetLiteralSubstring() As String
        ' 1.1 is formatted with the current culture, and its second character is that culture's
        ' decimal separator, such as "." or ",".
        Return Mid(String.Format(CStr(1.1)), 2, 1)
    End Function
    Private Shared Function RemoveFromEnd(ByVal stringValue As String, ByVal removedCharacters As Integer) As String
        ' "abcdef" with 2 removed gives "abcd"; removing more characters than the string holds
        ' makes the length negative, and Mid$ throws.
        Return Mid$(stringValue, 1, Len(stringValue) - removedCharacters)
    End Function
End Class

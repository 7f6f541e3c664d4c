' Reads a UDF pattern file into this structure and returns OK or ERR_READ. Consecutive non-empty
' lines form a header, which is searched for tagged start, stop and step values and the Alpha1,
' Alpha2 and Ratio fields. The single line after the blank line holds the Y values.
Imports System.IO
Imports System.Windows.Forms
Imports System.Data.Common
Imports C1.C1Excel
Imports Ionic.Zip

Partial Public Class PowderFileTypes
#Region "ELR files"
    Private Structure fileUDF
        Dim LStart, LStop, LStep As Decimal
        Dim YValues() As Decimal
        Dim Alpha1, Alpha2, Ratio As Single
        Function FromFileToObject(ByVal Fname As String, _
                                  Optional ByVal sh As ShowErrors = ShowErrors.DontShowErr) As Byte
            Try
                Dim sr As StreamReader = File.OpenText(Fname)
                Dim l As String
                Dim header As String = String.Empty
                l = sr.ReadLine
                ' If the stream ends before an empty line, ReadLine returns Nothing, l.Length
                ' throws, and the Catch returns ERR_READ.
                While l.Length <> 0
                    ' Lines are joined with no separator, so each tag is searched for in one
                    ' continuous string.
                    header += l
                    l = sr.ReadLine
                End While
                Me.LStart = ReturnFirstValueFromString(header, "#Lstart#", ControlChars.NullChar)
                Me.LStop = ReturnFirstValueFromString(header, "#Lstop#", ControlChars.NullChar)
                Me.LStep = ReturnFirstValueFromString(header, "#Lstep#", ControlChars.NullChar)
                ' Alpha1 matches only with the "<UDF>" prefix, and these three values are
                ' delimited by "#" rather than a null character.
                Me.Alpha1 = CSng(ReturnFirstValueFromString(header, "<UDF>#Alpha1:", "#"c))
                Me.Alpha2 = CSng(ReturnFirstValueFromString(header, "#Alpha2:", "#"c))
                Me.Ratio = CSng(ReturnFirstValueFromString(header, "#Ratio:", "#"c))
                l = sr.ReadLine
                If CutStringIntoDecimals(l, Me.YValues) = False Then
                    ' The stream is closed before this early return because the Catch block never
                    ' closes it.
                    sr.Close()
                    Return ERR_READ
                End If
                sr.Close()
            Catch ex1 As Exception
                If sh = ShowErrors.ShowErr Then _
                    MsgBox(ex1.Message, MsgBoxStyle.Exclamation)
                Return ERR_READ
            End Try
            Return OK
        End Function
    End Structure
#End Region
End Class

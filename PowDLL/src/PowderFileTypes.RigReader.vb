Imports System.IO
Imports System.Math

Partial Public Class PowderFileTypes

    ''' <summary>
    ''' One scan read from a text file: axis start, end and step, intensities in Y, and the Alpha
    ''' values with their ratio.
    ''' </summary>
    Private Structure fileRIG
        Dim LStart As Decimal
        Dim LStop As Decimal
        Dim LStep As Decimal
        Dim Y() As Decimal
        Dim Alpha1 As Single
        Dim Alpha2 As Single
        Dim Ratio As Single

        ''' <summary>
        ''' Returns 0 on success, 1 if the data line cannot be split into decimals, and 4 on any
        ''' exception, showing its message only when sh is ShowErr.
        ''' </summary>
        Function FromFileToObject(ByVal Fname As String, Optional ByVal sh As ShowErrors = ShowErrors.DontShowErr) As Byte
            Try
                Dim objReader As StreamReader
                objReader = New StreamReader(Fname)
                Dim Line As String
                Dim Buffer As String = String.Empty
                Line = objReader.ReadLine     'SkipFirstLine
                Buffer = Buffer & Line
                For i = 1 To 2 'Skip 2 lines
                    Line = objReader.ReadLine
                    Buffer = Buffer & Line
                Next
                ' Header lines are gathered until one contains "Data" or the file ends, and the
                ' marker line itself stays out of Buffer.
                While Line IsNot Nothing AndAlso InStr(Line, "Data") = 0
                    Buffer = Buffer & vbCrLf & Line
                    Line = objReader.ReadLine
                End While
                'Analish...
                LStart = ReturnFirstValueFromString(Buffer, "Start: ", Chr(10))
                ' Each value is the text after its label, up to the next line feed.
                LStop = ReturnFirstValueFromString(Buffer, "End: ", Chr(10))
                LStep = ReturnFirstValueFromString(Buffer, "Step: ", Chr(10))
                Alpha1 = ReturnFirstValueFromString(Buffer, "Alpha1: ", Chr(10))
                Alpha2 = ReturnFirstValueFromString(Buffer, "Alpha2: ", Chr(10))
                ' Ratio is fixed, not read from the header.
                Ratio = 0.5
                ' All intensities must sit on the one line after the marker.
                Line = objReader.ReadLine
                If CutStringIntoDecimals(Line, Y) = False Then
                    objReader.Close()
                    Return 1
                End If
                objReader.Close()
            Catch ex As Exception
                If sh = ShowErrors.ShowErr Then MsgBox(ex.Message)
                Return 4
            End Try
            Return 0
        End Function


    End Structure

End Class

' Reads one line of intensity data from a UXD text file into the structure's scan fields.
' FromFileToObject gathers header lines up to a DATASTART marker, takes the step, start angle,
' alpha values and ratio from that header, then finds the line whose start matches the start
' angle. The line after it is split into decimals, and every tenth value is kept in Y.
Imports PowDLL.MathsLib

Partial Public Class PowderFileTypes
    Partial Private Structure fileUXD
        Implements iPowderFileTypes
        Dim LStart As Decimal           'start of scan angle in degrees
        Dim LStop As Decimal            'end of scan angle in degrees
        Dim LStep As Decimal            'step width in degrees
        Dim Y() As Decimal              'intensity values
        Dim Alpha1 As Single
        Dim Alpha2 As Single
        Dim Ratio As Single

        ''' <summary>
        ''' Returns 0 on success, 26 if the data line cannot be split into decimals, and 60 on any
        ''' exception, showing a message box only when sh is ShowErr.
        ''' </summary>
        Public Function FromFileToObject(ByVal Fname As String, Optional ByVal sh As ShowErrors = ShowErrors.DontShowErr) As Byte Implements iPowderFileTypes.FromFileToObject


            ' Starts True and is only ever set to True, so the Block 2 search and the separator
            ' clean-up always run.
            Dim Datablocks As Boolean = True
            Dim sr As System.IO.StreamReader
            Try
                sr = System.IO.File.OpenText(Fname)
                Dim line As String = String.Empty
                Dim header As String = String.Empty
                Dim marker As String = String.Empty

                line = sr.ReadLine
                'Searches for Block 1 data: 
                Do Until line = "DATASTART" OrElse line Is Nothing
                    ' Header lines are joined with no separator, so each key's value is found by
                    ' reading up to an end marker such as "_" or a space.
                    header &= line
                    line = sr.ReadLine
                    ' The corrected-angle line ends this loop before it is added to the header;
                    ' the next loop adds it.
                    If line = "_2_ANGLE_CORRECTED=YES_" Then
                        Datablocks = True
                        Exit Do
                    End If
                Loop

                If Datablocks Then
                    'Searches for Block 2 data:
                    marker = "DATASTART"
                    Do Until line = marker OrElse line Is Nothing
                        header &= line
                        line = sr.ReadLine
                    Loop
                End If

                LStep = ReturnFirstValueFromString_UXD(header, "_DELTA=", "_")
                LStart = ReturnFirstValueFromString_UXD(header, "_START=", " ")
                Alpha1 = CSng(ReturnFirstValueFromString_UXD(header, "_ALPHA1=", " "))
                Alpha2 = CSng(ReturnFirstValueFromString_UXD(header, "_ALPHA2=", " "))
                Ratio = CSng(ReturnFirstValueFromString_UXD(header, "_RATIO=", " "))

                Do While sr.Peek <> -1
                    If sr.ReadLine Like LStart.ToString("0.00") & "*" Then
                        line = sr.ReadLine
                        Exit Do
                    End If
                Loop
                If Datablocks Then
                    ' Commas become points and double spaces become single spaces so the split
                    ' below yields decimals.
                    line = Replace(line, ",", ".")
                    line = Replace(line, "  ", " ")
                End If

                ' This fill of Y only checks that the line parses; Y is resized and refilled
                ' below.
                If Not CutStringIntoDecimals(line, Y) Then
                    sr.Close()
                    Return 26
                End If
                Dim l() As Decimal
                CutStringIntoDecimals(line, l)
                Dim i, k As Integer
                ' Keeps every tenth value from index 10. With UBound(l) = 35 it copies l(10),
                ' l(20) and l(30) into Y(0) to Y(2).
                ReDim Y((UBound(l) \ 10) - 1)
                k = 0
                For i = 10 To UBound(l) Step 10
                    Y(k) = l(i)
                    k = k + 1
                Next

                sr.Close()


            Catch ex As Exception
                If sh = ShowErrors.ShowErr Then MsgBox(ex.Message, MsgBoxStyle.Critical)
                Return 60
            End Try

            Return 0
        End Function

    End Structure
End Class

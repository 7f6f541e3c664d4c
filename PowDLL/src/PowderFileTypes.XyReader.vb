Imports System.IO

Partial Public Class PowderFileTypes


#Region "XY File Type"
    ''' <summary>
    ''' One scan read from rows of X Y pairs (Y X with FlipXY). The wavelength fields always take
    ''' the defaults, not values from the file.
    ''' </summary>
    Private Structure fileXY
        Dim LStart As Decimal
        Dim LStop As Decimal
        Dim LStep As Decimal
        Dim YValues() As Decimal
        Dim Alpha1 As Single
        Dim Alpha2 As Single
        Dim Ratio As Single

        ''' <summary>
        ''' Returns 0 on success and 1 on any exception. Returns 2 or 4 when the data rows fail to
        ''' parse, depending on FlipXY.
        ''' </summary>
        Function FromFileToObject(ByVal Fname As String, _
        Optional ByVal sh As ShowErrors = ShowErrors.DontShowErr) As Byte
            Dim t() As Decimal
            Dim flippedValues() As Decimal
            Try

                ' process an xy file.

                Dim sr As StreamReader = File.OpenText(Fname)


                Dim header As String = ""
                ' Reads and discards the header lines so the rest of the file is the data rows.
                If LinesToIgnoreXY Then
                    For i As Integer = 1 To LinesToIgnoreXY
                        header += sr.ReadLine
                    Next
                End If

                If FlipXY = False Then
                    If CutStringIntoDecimals(sr.ReadToEnd, t) = False Then
                        sr.Close()
                        Return 2
                    End If
                    LStart = t(0)
                    LStop = t(t.Length - 2)
                    Alpha1 = DefaultAlpha1 'Default Value
                    Alpha2 = DefaultAlpha2
                    Ratio = DefaultRatio
                    ' Values alternate X, Y, so YValues has one slot per pair. With 5 pairs there
                    ' are 5 slots and LStep = (LStop - LStart) / 4.
                    ReDim YValues((t.Length - 1) \ 2)
                    LStep = ((LStop - LStart) / CDec(YValues.Length - 1))
                    Dim j As Integer = 0
                    For i As Integer = 1 To t.Length - 1 Step 2
                        YValues(j) = t(i)
                        j += 1
                    Next
                Else

                    'Reads X coordinates in columns

                    If CutStringIntoDecimals(sr.ReadToEnd, flippedValues) = False Then
                        sr.Close()
                        Return 4
                    End If
                    LStart = flippedValues(1)
                    LStop = flippedValues(flippedValues.Length - 1)
                    Alpha1 = DefaultAlpha1
                    Alpha2 = DefaultAlpha2
                    Ratio = DefaultRatio
                    ReDim YValues((flippedValues.Length - 1) \ 2)
                    LStep = ((LStop - LStart) / CDec(YValues.Length - 1))
                    Dim j As Integer = 0
                    For i As Integer = 0 To flippedValues.Length - 1 Step 2
                        YValues(j) = flippedValues(i)
                        j += 1
                    Next

                End If
                sr.Close()

            Catch ex As Exception
                ' Returns 1 whether or not the message is shown.
                If sh = ShowErrors.ShowErr Then
                    MsgBox(ex.Message)
                End If
                Return 1
            End Try
            Return 0
        End Function

    End Structure
#End Region

End Class

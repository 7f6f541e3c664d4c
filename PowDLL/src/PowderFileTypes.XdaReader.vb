' Reads a text powder-pattern file into the fileXDA fields and returns a Byte status code. It
' skips header lines, splits the next line into decimals that give the start, stop and step, fills
' the three Single fields from stored constants rather than from the file, and parses the rest of
' the file into Y.
Imports System.IO
Imports Singletons

Partial Public Class PowderFileTypes
    Private Structure fileXDA
        Public LStart As Decimal
        Public LStop As Decimal
        Public LStep As Decimal
        Public Y() As Decimal
        Public Alpha1 As Single
        Public Alpha2 As Single
        Public Ratio As Single

        Public Function FromFileToObject(ByVal Fname As String, Optional ByVal sh As ShowErrors = ShowErrors.DontShowErr) As Byte
            Try
                Dim inf As System.IO.StreamReader = New IO.StreamReader(Fname)
                Dim n As Integer = NumericBlobReader.ReadInt32(12664)
                ' Do...Loop While runs its body before testing, so at least one line is always
                ' skipped, even if the counter already exceeds the limit.
                Do
                    inf.ReadLine()
                    n += NumericBlobReader.ReadInt32(12668)
                Loop While n <= NumericBlobReader.ReadInt32(12672)
                ' The stored count sets d's length, and the three indexes read below must fall
                ' inside it.
                Dim d(NumericBlobReader.ReadInt32(12676) - 1) As Decimal
                If Not CutStringIntoDecimals(inf.ReadLine, d) Then
                    ' The Try has no Finally block, so each early return closes the reader itself.
                    inf.Close()
                    Return CByte(NumericBlobReader.ReadInt32(12680))
                End If
                LStart = d(NumericBlobReader.ReadInt32(12684))
                LStop = d(NumericBlobReader.ReadInt32(12688))
                LStep = d(NumericBlobReader.ReadInt32(12692))

                Alpha1 = NumericBlobReader.ReadSingle(12696)
                Alpha2 = NumericBlobReader.ReadSingle(12700)
                Ratio = NumericBlobReader.ReadSingle(12704)
                If Not CutStringIntoDecimals(inf.ReadToEnd, Y) Then
                    inf.Close()
                    Return CByte(NumericBlobReader.ReadInt32(12708))
                End If

                inf.Close()
            Catch ex As Exception
                ' The message appears only with ShowErr. Either way, every exception
                ' returns the same status code.
                If sh = ShowErrors.ShowErr Then
                    MsgBox(ex.Message, CType(NumericBlobReader.ReadInt32(12712), MsgBoxStyle))
                End If
                Return CByte(NumericBlobReader.ReadInt32(12716))
            End Try
            Return CByte(NumericBlobReader.ReadInt32(12720))
        End Function
    End Structure
End Class

Imports System.IO
Imports System.Math
Imports C1.C1Excel

Partial Public Class PowderFileTypes
#Region " GSAS"

    ''' <summary>
    ''' stores data from a GSAS file
    ''' </summary>
    ''' <remarks></remarks>
    Private Structure fileGSAS
        Dim LStart As Decimal
        Dim LStop As Decimal
        Dim LStep As Decimal
        Dim Y() As Decimal
        Dim Alpha1 As Single
        Dim Alpha2 As Single
        Dim Ratio As Single

        ''' <summary>
        ''' reads the data from the specified GSAS file into this object
        ''' </summary>
        ''' <param name="Fname">the name of the file to be read</param>
        ''' <returns>a status code</returns>
        ''' <remarks>status codes:
        ''' <list type="bullet">
        ''' <item>0: successful</item>
        ''' <item>1: error while reading the file</item>
        ''' <item>3: cannot read values from file</item>
        ''' </list></remarks>
        Public Function FromFileToObject(ByVal Fname As String, Optional ByVal sh As ShowErrors = ShowErrors.DontShowErr) As Byte
            Try
                Dim reader As System.IO.StreamReader = New StreamReader(Fname)
                Dim Buff As String = reader.ReadLine()
                ' The header spans two lines, and both fields are taken from their joined text.
                Buff += reader.ReadLine()
                ' Header values are in hundredths, so 1000 becomes 10.00.
                LStart = ReturnFirstValueFromDoubleString(Buff, " ", ChrW(5)) / 100D
                LStep = ReturnFirstValueFromTripleString(Buff, " ", ChrW(6)) / 100D
                ' The wavelengths are fixed here, not read from the file.
                Alpha1 = CuKa1
                Alpha2 = CuKa2
                Ratio = KaRatio

                Buff = reader.ReadToEnd()
                If Not CutStringIntoDecimals(Buff, Y) Then
                    ' This early return must close the reader itself.
                    reader.Close()
                    Return 3
                End If
                ' UBound is the count minus one, so LStop is the position of the last point. For
                ' example, 101 values with start 10 and step 0.02 give 12.
                LStop = UBound(Y) * LStep + LStart
                reader.Close()
            Catch ex As Exception
                If sh = ShowErrors.ShowErr Then
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                End If
                Return 1
            End Try
            Return 0
        End Function

    End Structure

#End Region
End Class

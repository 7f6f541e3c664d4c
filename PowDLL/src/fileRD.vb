Imports System.IO

Partial Public Class PowderFileTypes
    Partial Private Structure fileRD
        ''' <summary>
        ''' Writes the pattern in the layout FromFileToObject reads: the RD signature and its padding,
        ''' Alpha1, Alpha2 and Ratio, four spare bytes, LStep, LStart and LStop as Doubles, four spare
        ''' bytes, then each intensity (after counts <-> cps) as an unsigned integer in thousandths.
        ''' </summary>
        Public Function FromObjectToFile(ByVal Fname As String, Optional ByVal sh As ShowErrors = ShowErrors.DontShowErr) As Byte
            Dim fs As FileStream = Nothing
            Try
                fs = New FileStream(Fname, FileMode.Create)
                Dim binW As New BinaryWriter(fs)
                binW.Write(SignRD.ToCharArray)
                binW.Write(New Byte(Len(SignRD)) {})
                binW.Write(CDbl(Me.Alpha1))
                binW.Write(CDbl(Me.Alpha2))
                binW.Write(CDbl(Me.Ratio))
                binW.Write(New Byte(3) {})
                binW.Write(CDbl(Me.LStep))
                binW.Write(CDbl(Me.LStart))
                binW.Write(CDbl(Me.LStop))
                binW.Write(New Byte(3) {})
                ' The counts <-> cps stage of every writer. A TimePerStep of zero skips it.
                If TimePerStep <> 0 Then
                    For t As Integer = 0 To UBound(Me.Points)
                        If COUNTS2CPS Then Me.Points(t) = CDec(CSng(Me.Points(t)) / TimePerStep)
                        If CPS2COUNTS Then Me.Points(t) = CDec(CSng(Me.Points(t)) * TimePerStep)
                    Next
                End If
                For Each v As Decimal In Me.Points
                    binW.Write(CUInt(v * 1000))
                Next
                binW.Close()
            Catch ex As Exception
                If fs IsNot Nothing Then fs.Close()
                If sh = ShowErrors.ShowErr Then
                    MsgBox(ex.Message)
                End If
                Return ReadErrors.ErrorInFileErr
            End Try
            Return ReadErrors.NoError
        End Function
    End Structure
End Class

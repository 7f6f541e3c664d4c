' Parses a text diffraction file into the fileXDD structure. Header lines are gathered until a
' marker line, and three instrument values are pulled from that header. The following line gives
' start, step and stop values, and the one after gives the intensities. FromFileToObject reports
' its outcome as a byte code returned from separate exit points.
Imports System.IO
Partial Public Class PowderFileTypes
    ''' <summary>
    ''' Holds one scan: a start, step and stop range, the intensities in Y, and the Alpha1, Alpha2
    ''' and Ratio values from the header.
    ''' </summary>
    Private Structure fileXDD
        Public LStart As Decimal
        Public LStop As Decimal
        Public LStep As Decimal
        Public Y() As Decimal
        Public Alpha1 As Single
        Public Alpha2 As Single
        Public Ratio As Single
        Public Function FromFileToObject(ByVal Fname As String, Optional ByVal sh As ShowErrors = ShowErrors.DontShowErr) As Byte
            Try
                Dim sr As StreamReader = File.OpenText(Fname)
                Dim s As String
                Dim Vals(Singletons.NumericBlobReader.ReadInt32(11356) - 1) As Decimal
                Dim Total As String = String.Empty
                ' Each line gets a separator appended and is added to Total, so the lookups below
                ' search the whole header. The loop ends when InStr finds the marker past the
                ' threshold position, or at end of stream.
                Do
                    s = String.Concat(sr.ReadLine(), Singletons.StringBlobReader.ReadString(5624))
                    Total = String.Concat(Total, s)
                Loop While InStr(s, Singletons.StringBlobReader.ReadString(7889), CType(Singletons.NumericBlobReader.ReadInt32(11360), CompareMethod)) <= Singletons.NumericBlobReader.ReadInt32(11364) AndAlso Not sr.EndOfStream
                ' Each value is looked up in the gathered header by a key string and a character,
                ' then converted to Single. A failed conversion goes to the Catch.
                Dim i As Single = CSng(Singletons.InstanceHolder37.c8b08282afbda98f8e88c2e8f139fa0f1(Total, Singletons.StringBlobReader.ReadString(933), ChrW(Singletons.NumericBlobReader.ReadInt32(11368))))
                Alpha1 = i
                i = CSng(Singletons.InstanceHolder37.c8b08282afbda98f8e88c2e8f139fa0f1(Total, Singletons.StringBlobReader.ReadString(946), ChrW(Singletons.NumericBlobReader.ReadInt32(11372))))
                Alpha2 = i
                i = CSng(Singletons.InstanceHolder37.c8b08282afbda98f8e88c2e8f139fa0f1(Total, Singletons.StringBlobReader.ReadString(959), ChrW(Singletons.NumericBlobReader.ReadInt32(11376))))
                Ratio = i


                s = vbNullString
                ' The line right after the marker holds the range. If it does not parse, the
                ' reader is closed and a failure code is returned.
                s = sr.ReadLine
                If CutStringIntoDecimals(s, Vals) = False Then
                    sr.Close()
                    Return CByte(Singletons.NumericBlobReader.ReadInt32(11380))
                End If
                ' The three range values come from fixed positions in Vals.
                LStart = Vals(Singletons.NumericBlobReader.ReadInt32(11384))
                LStep = Vals(Singletons.NumericBlobReader.ReadInt32(11388))
                LStop = Vals(Singletons.NumericBlobReader.ReadInt32(11392))

                ' The next line holds the intensity values, parsed straight into Y.
                s = sr.ReadLine
                If CutStringIntoDecimals(s, Y) = False Then
                    sr.Close()
                    Return CByte(Singletons.NumericBlobReader.ReadInt32(11396))
                End If

                sr.Close()
            Catch ex As Exception
                ' The error is shown to the user only with ShowErr.
                If sh = ShowErrors.ShowErr Then
                    MsgBox(ex.Message, CType(Singletons.NumericBlobReader.ReadInt32(11400), MsgBoxStyle))
                End If
                Return CByte(Singletons.NumericBlobReader.ReadInt32(11404))
            End Try
            ' Reached only when both data lines parsed.
            Return CByte(Singletons.NumericBlobReader.ReadInt32(11408))
        End Function
    End Structure

End Class

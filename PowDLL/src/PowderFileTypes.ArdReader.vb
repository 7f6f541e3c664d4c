Imports Singletons

Partial Public Class PowderFileTypes

#Region "private structures"

#Region "ARD"
    ''' <summary>
    ''' Holds one .ard pattern: the start, stop and step angles and the alpha wavelengths from the
    ''' header, and the intensity values in Points.
    ''' </summary>
    Private Structure fileARD '.ard file type structure
        ''' <summary>
        ''' Начальный угол (в двойном диапазоне в градусах)
        ''' </summary>
        Dim LStart As Decimal
        ''' <summary>
        ''' Конечный угол (в двойном диапазоне в градусах)
        ''' </summary>
        Dim LStop As Decimal
        ''' <summary>
        ''' Угловой шаг (в двойном диапазоне в градусах)
        ''' </summary>
        Dim LStep As Decimal
        ''' <summary>
        ''' Rel.Int.
        ''' </summary>
        Dim Points() As Decimal
#Region "Собственная реализация"
        ''' <summary>
        ''' Alpha1 light source
        ''' </summary>
        Dim Alpha1 As Single
        ''' <summary>
        ''' Alpha2 light source
        ''' </summary>
        Dim Alpha2 As Single
        ''' <summary>
        ''' Ratio Alpha2/Alpha1
        ''' </summary>
        Dim Ratio As Single
#End Region

        ''' <summary>
        ''' Returns a status byte instead of throwing. Any exception ends here with a status code,
        ''' after an optional message box.
        ''' </summary>
        Public Function FromFileToObject(Fname As String, Optional ByVal sh As PowderFileTypes.ShowErrors = ShowErrors.DontShowErr) As Byte
            Try
                Dim rd As System.IO.StreamReader = IO.File.OpenText(Fname)
                ' The first header line is skipped. Only the second one is parsed for numbers.
                Dim s1 As String = rd.ReadLine() '1-е чтение заголовка
                Dim arr1() As Decimal
                If Not CutStringIntoDecimals(rd.ReadLine(), arr1) Then '2-е чтение заголовка
                    rd.Close()
                    Return CByte(NumericBlobReader.ReadInt32(29164))
                End If
                LStart = arr1(NumericBlobReader.ReadInt32(29168))
                LStop = arr1(NumericBlobReader.ReadInt32(29172))
                LStep = arr1(NumericBlobReader.ReadInt32(29176))
                ' Alpha1 is the last value on the second header line.
                Dim ind As Short = CShort(UBound(arr1, NumericBlobReader.ReadInt32(29180)))
                Alpha1 = CSng(arr1(ind))
                ' Alpha2 and Ratio are not read from the file. They are set from stored constants.
                Alpha2 = NumericBlobReader.ReadSingle(29184)
                Ratio = NumericBlobReader.ReadSingle(29188)
                ' These five lines are read and skipped before the intensity block.
                Dim s As String = rd.ReadLine()
                Dim dateLine As String = rd.ReadLine()
                rd.ReadLine()
                rd.ReadLine()
                s = rd.ReadLine()
                Dim arr2() As Decimal
                ' The rest of the file is parsed as one block of numbers.
                If Not CutStringIntoDecimals(rd.ReadToEnd(), arr2) Then
                    rd.Close()
                    Return CByte(NumericBlobReader.ReadInt32(29192))
                End If
                'рассчет количества точек в интервале
                Dim y_length As Double = UBound(arr2, NumericBlobReader.ReadInt32(29196)) / NumericBlobReader.ReadDouble(29200) - NumericBlobReader.ReadDouble(29208)
                ' CInt rounds y_length to the nearest integer before Points is sized.
                ReDim Points(CInt(y_length) + NumericBlobReader.ReadInt32(29216) - 1)
                Dim j As Integer = NumericBlobReader.ReadInt32(29220)
                For i As Integer = NumericBlobReader.ReadInt32(29228) To UBound(arr2, NumericBlobReader.ReadInt32(29224)) Step NumericBlobReader.ReadInt32(29236)
                    Points(j) = arr2(i)
                    j += NumericBlobReader.ReadInt32(29232)
                Next
                rd.Close()
            Catch ex As Exception
                ' The message box appears only with ShowErr.
                If sh = ShowErrors.ShowErr Then
                    MsgBox(ex.Message, CType(NumericBlobReader.ReadInt32(29240), MsgBoxStyle))
                End If
                Return CByte(NumericBlobReader.ReadInt32(29244))
            End Try
            Return CByte(NumericBlobReader.ReadInt32(29248))
        End Function

    End Structure
#End Region

#End Region

End Class

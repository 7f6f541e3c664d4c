Imports System.IO
Imports System.Text

Partial Public Class PowderFileTypes
	Partial Private Structure fileDAT
		Dim LStart As Decimal
		Dim LStop As Decimal
        Dim LStep As Decimal
        Dim Y() As Decimal
		Dim Alpha1 As Single
		Dim Alpha2 As Single
		Dim Ratio As Single
		Dim LstartTest As Decimal 'for testing with firmware.

        ''' <summary>
        ''' Returns 0 on success, 1 on any exception, 3 or 4 when the default layout's header or
        ''' data fails to parse, 5 for GTIPAT5000 intensities and 6 for GTIPAT6000 data.
        ''' </summary>
        Function FromFileToObject(ByVal Fname As String, Optional ByVal sh As ShowErrors = ShowErrors.DontShowErr) As Byte
			Try

				'determine type of data file.
				Dim fs As New FileStream(Fname, FileMode.Open, FileAccess.Read)
				'GTI Patterns.  These are two theta patterns with a varius format
				Dim BR As BinaryReader = New BinaryReader(fs)
				Dim magicword() As Char = BR.ReadChars(16)
                ' The first 16 characters select the layout; anything other than GTIPAT5000 or
                ' GTIPAT6000 is read as the default text layout.
                Select Case New String(magicword) 'this probably won't crash if the file is a binary file.
                    Case PowderFileTypes.DatLayoutMarkers.GTIPAT5000
                        'structure is 8 byte name (1000 filename, 21 datafile)
                        'following 4 bytes is the number of steps or (angles)
                        'then each angle in a 4 byte, 1 precision float.
                        'then the intensities in the same order as 4 byte floats.
                        Dim skipped() As Byte = BR.ReadBytes(4)

                        'Two theta low, two theta high,step in degrees.
                        LStart = CDec(BR.ReadSingle) : LstartTest = LStart
                        LStop = CDec(BR.ReadSingle)
                        LStep = CDec(BR.ReadSingle)

                        'now determine how many steps there are.
                        Dim DataCount As Integer = (LStop - LStart) / LStep

                        ' Data starts at a fixed offset of 52 bytes: 16 header, 4 skipped, start,
                        ' stop, step, 12 skipped, Alpha1 and 4 more skipped.
                        skipped = BR.ReadBytes(12)
                        Alpha1 = BR.ReadSingle
                        skipped = BR.ReadBytes(4)

                        Dim intensityText As New StringBuilder("")
                        Dim i As Integer

                        For i = 0 To DataCount

                            ' The running angle is checked before each read and advanced after it,
                            ' so every angle from LStart to LStop is read. With start 10, stop 10.2
                            ' and step 0.1, three values are read.
                            'following should never happen.
                            Dim x As Integer
                            If LstartTest > LStop Then Exit For
                            ' Intensities are stored as 4 byte integers and joined with spaces so
                            ' CutStringIntoDecimals can parse them.
                            x = BR.ReadInt32()
                            intensityText.Append(x.ToString & " ")
                            LstartTest = LstartTest + LStep
                        Next
                        If Not CutStringIntoDecimals(intensityText.ToString, Y) Then
                            BR.Close()
                            Return 5
                        End If
                        'here the assumption is made that there are 4 whitespaces
                        'between data points and a negative number will have a whitespace char in the first place (inside the 4 left characters).
                        fs.Close()
                    Case PowderFileTypes.DatLayoutMarkers.GTIPAT6000 'IF THE FILE IS A TEXT FILE, THEN IT SHOULD HAVE 5 LINES.
                        ' The FileStream has write access, so it must be closed before the file is
                        ' reopened as text.
                        BR.Close()
                        fs.Close()
                        'ignore 2 lines
                        'get LStart, LStop, LStep, Alpha1, Alpha2, Intensity Ratio
                        'get the linear array.  (ignoring empty strings.)

                        Dim tReader As IO.StreamReader = IO.File.OpenText(Fname)
                        Dim temp As String = String.Empty
                        temp = tReader.ReadLine
                        ' Skips lines up to and including the first one containing " #", or to the
                        ' end of the file.
                        Do
                            temp = String.Empty
                            temp = tReader.ReadLine & " "
                        Loop While InStr(temp, " #") <= 0 AndAlso Not tReader.EndOfStream
                        temp = String.Empty
                        temp = tReader.ReadToEnd
                        Dim tempArray() As Decimal
                        If Not CutStringIntoDecimals(temp, tempArray) Then tReader.Close() : Return 6
                        LStep = (tempArray(2) - tempArray(0))
                        LStart = tempArray(0)
                        LStop = tempArray(tempArray.GetUpperBound(0) - 1)
                        ' Values alternate angle, intensity. Six values give upper bound 5, so
                        ' Y(2) holds the three intensities at indices 1, 3 and 5.
                        ReDim Y(tempArray.GetUpperBound(0) \ 2)
                        Dim i As Integer
                        Dim yCount As Integer = 0
                        For i = 1 To tempArray.GetUpperBound(0) Step 2
                            'fill y array
                            Y(yCount) = tempArray(i)
                            yCount += 1
                        Next
                        tReader.Close()
                    Case Else 'default is GTIPAT3000.
                        BR.Close()
                        fs.Close()
                        'read each line to extract the I values
                        Dim tReader As IO.StreamReader = IO.File.OpenText(Fname)
                        Dim temp As String
                        Dim header As String = String.Empty
                        temp = tReader.ReadLine
                        header = header & temp
                        For i = 0 To 8
                            temp = tReader.ReadLine
                            header = header & temp
                        Next
                        Dim tempArray(11) As Decimal
                        temp = tReader.ReadLine
                        ' Reads the 11th line, which holds start, step, stop and the wavelength
                        ' settings at fixed positions.
                        If Not CutStringIntoDecimals(temp, tempArray) Then tReader.Close() : Return 3
                        LStart = tempArray(1) : LStep = tempArray(3)
                        LStop = tempArray(7) : Alpha1 = tempArray(10)
                        Alpha2 = tempArray(9) : Ratio = tempArray(11)
                        temp = tReader.ReadToEnd
                        If Not CutStringIntoDecimals(temp, Y) Then tReader.Close() : Return 4

                        tReader.Close()
                End Select
            Catch ex As Exception
                ' The message is shown only when ShowErr is passed; 1 is returned either way.
                If sh = ShowErrors.ShowErr Then MsgBox(ex.Message, MsgBoxStyle.OkOnly)
                Return 1
            End Try
            Return 0
        End Function
    End Structure
End Class

Imports System.IO
Imports Singletons


Partial Public Class PowderFileTypes


    Partial Private Structure fileMDI
        'Global structure that stores a structure read from files from McMillan Diffractometers.

        Dim LStart As Decimal 'Should be 2theta start position
        Dim LStop As Decimal  'Should be 2theta stop position
        Dim LStep As Decimal  'Step size for 2theta
        Dim Y() As Decimal  'Data points
        Dim Alpha1 As Single 'Incident X-ray wavelength
        Dim Alpha2 As Single 'Incident X-ray wavelength
        Dim Ratio As Single 'Ratio of wavelengths 2/1, 0 makes Alapha2 0.

        ''' <summary>
        ''' Reads the meta data of this MDI object from a file on disk.
        ''' </summary>
        ''' <param name="Fname">The complete path and file name to the MDI file which is to be read from disk.</param>
        ''' <returns>A byte containing an error code.</returns>
        ''' <remarks>How to: Only the metadata within this MDI object is filled. You must compile a complete Y(i) array yourself, using the StartAngle, StopAngle and 
        ''' StepSize for example to generate the whole x-ray diffraction data series from the Y data series. Only comma delimited data only is read. </remarks>
        ''' <history>
        ''' Added 10/23/2007
        ''' </history>
        Public Function FromFileToObject(ByVal Fname As String, Optional ByVal sh As ShowErrors = ShowErrors.DontShowErr) As Byte
            Dim s As StreamReader
            Dim line As String
            Dim numpoints As Integer
            Dim res() As Decimal = Nothing
            Try
                s = File.OpenText(Fname)
                ' The first line is read and discarded, so the angle values must be on the second
                ' line.
                line = s.ReadLine() 'Angles
                ' Each early return closes the reader first.
                If Not PowderFileTypes.CutStringIntoDecimals(s.ReadLine(), res) Then
                    s.Close()
                    Return CByte(NumericBlobReader.ReadInt32(13900))
                End If
                LStart = res(NumericBlobReader.ReadInt32(13904))
                LStep = res(NumericBlobReader.ReadInt32(13908))
                ' The point count comes from the parsed angle values, and CInt rounds any
                ' fractional part rather than rejecting it.
                numpoints = CInt(res(UBound(res, NumericBlobReader.ReadInt32(13912))))
                LStop = ((LStep * (numpoints - NumericBlobReader.ReadInt32(13916))) + LStart)  'One less point as want end not beginning
                Alpha1 = CSng(res(NumericBlobReader.ReadInt32(13920)))
                ' Alpha2 and Ratio are set from fixed values and are never read from the file.
                Alpha2 = NumericBlobReader.ReadSingle(13924)
                Ratio = NumericBlobReader.ReadSingle(13928)
                ' All intensities are expected on this single line. Any later lines are ignored.
                line = s.ReadLine() 'Data points start here
                'Now, read in the data.
                ReDim Me.Y(numpoints - NumericBlobReader.ReadInt32(13932) + NumericBlobReader.ReadInt32(13936) - 1)
                If Not PowderFileTypes.CutStringIntoDecimals(line, Me.Y) Then
                    s.Close()
                    Return CByte(NumericBlobReader.ReadInt32(13940))
                End If
                s.Close()
            Catch ex As Exception
                ' The message box appears only when ShowErr is passed. Otherwise the caller sees
                ' only the status code.
                If sh = ShowErrors.ShowErr Then MsgBox(ex.ToString, CType(NumericBlobReader.ReadInt32(13944), MsgBoxStyle))
                Return CByte(NumericBlobReader.ReadInt32(13948))
            End Try
            Return CByte(NumericBlobReader.ReadInt32(13952))
        End Function

      
    End Structure

End Class

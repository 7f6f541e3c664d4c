''' <summary>
''' Texts and format markers of the readers. Friend, so that it does not hide
''' Microsoft.VisualBasic.Strings from the program.
''' </summary>
Friend NotInheritable Class Strings
    Public NotInheritable Class Titles
        ''' <summary>XYE reader: asks whether the first line holds the wavelength (Abort/Ignore yes, Retry no).</summary>
        Public Const XyeWavelengthQuestion As String = "Does the first line of this XYE file hold the wavelength (Mercury XYE)?" & vbCrLf & vbCrLf &
            "Abort or Ignore: yes, read the first line as the wavelength." & vbCrLf &
            "Retry: no, the file holds only X Y E columns."
        ''' <summary>XYE reader: title of that question.</summary>
        Public Const XyeQuestionTitle As String = "Type of XYE data"
        ''' <summary>CPI (Sietronics): the line that ends the header; the intensities follow it.</summary>
        Public Const ScanDataMarker As String = "SCANDATA"
    End Class
End Class

Namespace PowderDFile
    ''' <summary>
    ''' One pattern as a record: what DoFileConversion reads from its source, and what
    ''' WriteDataToFile hands to the writer of the destination's format. A caller of the library
    ''' can fill one and write it.
    ''' </summary>
    Public Class AsciiFileType
        ''' <summary>Angles (2θ, degrees), evenly spaced.</summary>
        Public XValues() As Decimal
        ''' <summary>Intensities, one per angle.</summary>
        Public YValues() As Decimal
        ''' <summary>Estimated standard deviations of the intensities, where known (GSA output).</summary>
        Public Sigma() As Decimal
        ''' <summary>K-alpha1 and K-alpha2 wavelengths (Å) and their intensity ratio.</summary>
        Public Wavelength() As Single
    End Class
End Namespace

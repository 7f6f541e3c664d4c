Partial Public Class PowderFileTypes
    ''' <summary>
    ''' The words at the start of a DAT file that select its layout. The DAT reader compares the
    ''' first 16 characters as they stand, so each word is padded with blanks to 16 characters. Any
    ''' other start is read as the default text layout.
    ''' </summary>
    Private NotInheritable Class DatLayoutMarkers
        ''' <summary>Binary layout: singles for start, stop, step and Alpha1, Int32 intensities.</summary>
        Public Const GTIPAT5000 As String = "GTIPAT5000      "
        ''' <summary>Text layout: angle and intensity pairs after the line holding " #".</summary>
        Public Const GTIPAT6000 As String = "GTIPAT6000      "
    End Class
End Class

Partial Public Class PowderFileTypes
    ' Leading characters of the binary INEL, RD and SD files. Their readers compare all but the
    ' last character, then skip one byte more than the signature's length.

    ''' <summary>Philips RD raw scan, version 3 header.</summary>
    Private Const SignRD As String = "V3RD"
    ''' <summary>Philips SD scan, which the format's public description gives the version 5 header.</summary>
    Private Const SignSD As String = "V5RD"
    ''' <summary>INEL binary scan.</summary>
    Private Const SignINL As String = "INEL"

    ''' <summary>
    ''' Separator the INEL, RD and SD readers put after each value before the list is parsed into
    ''' Points: a blank, as the DAT reader joins its intensities.
    ''' </summary>
    Private Const ValueSeparator As String = " "
End Class

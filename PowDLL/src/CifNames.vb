Partial Public Class PowderFileTypes
    Partial Private Structure fileCIF
        ''' <summary>Line break the CIF reader puts after each header line and each value it collects.</summary>
        Private Const NL As String = vbCrLf
        ''' <summary>
        ''' Extra delimiter of the CIF header look-ups: the line feed that ends each collected header
        ''' line (the RIG reader passes the same Chr(10) for its header).
        ''' </summary>
        Private Const HeaderLineEnd As Char = ControlChars.Lf
    End Structure
End Class

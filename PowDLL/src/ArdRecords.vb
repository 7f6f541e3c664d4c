Partial Public Class PowderFileTypes
    Partial Private Structure fileARD
        ' Fixed texts and field widths of the ARD writer. Its reader skips line 1, takes the numbers
        ' of line 2 (Alpha1 last), skips lines 3 to 7 and reads the rest as rows of numbers.

        ''' <summary>Line 1.</summary>
        Private Const C0100000 As String = "ASCII RAW DATA"
        ''' <summary>Line 3: the text before and after the number of points.</summary>
        Private Const C1037 As String = "Scan: "
        Private Const C40 As String = " points"
        ''' <summary>Lines 4 and 5: the text before the date.</summary>
        Private Const C8 As String = "Date: "
        ''' <summary>Lines 6 and 7, the last two header lines.</summary>
        Private Const C0000000 As String = "Columns: 2Theta, Intensity, 0"
        Private Const C00000FF As String = "Data:"
        ''' <summary>Separator written after the intensity and after the zero column of each row.</summary>
        Private Const C0X00M1699 As String = " "

        ''' <summary>Field width of the numbers on line 2.</summary>
        Private Const C1036 As Byte = 12
        ''' <summary>Field width of the angle column.</summary>
        Private Const C1038 As Byte = 12
        ''' <summary>Field width of the intensity and zero columns.</summary>
        Private Const C1039 As Byte = 16
        ''' <summary>Decimal places of every number written (five keep a wavelength such as 1.54056).</summary>
        Private Const C4040 As Byte = 5
    End Structure
End Class

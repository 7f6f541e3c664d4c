Partial Public Class PowderFileTypes
    Partial Private Structure fileARD
        ' Fixed texts and field widths of the ARD writer. Its reader skips line 1, takes the numbers
        ' of line 2 (Alpha1 last), skips lines 3 to 7 and reads the rest as rows of numbers.

        ''' <summary>Line 1.</summary>
        Private Const TitleLine As String = "ASCII RAW DATA"
        ''' <summary>Line 3: the text before and after the number of points.</summary>
        Private Const ScanPrefix As String = "Scan: "
        Private Const PointsSuffix As String = " points"
        ''' <summary>Lines 4 and 5: the text before the date.</summary>
        Private Const DatePrefix As String = "Date: "
        ''' <summary>Lines 6 and 7, the last two header lines.</summary>
        Private Const ColumnsLine As String = "Columns: 2Theta, Intensity, 0"
        Private Const DataLine As String = "Data:"
        ''' <summary>Separator written after the intensity and after the zero column of each row.</summary>
        Private Const ColumnSeparator As String = " "

        ''' <summary>Field width of the numbers on line 2.</summary>
        Private Const HeaderFieldWidth As Byte = 12
        ''' <summary>Field width of the angle column.</summary>
        Private Const AngleFieldWidth As Byte = 12
        ''' <summary>Field width of the intensity and zero columns.</summary>
        Private Const IntensityFieldWidth As Byte = 16
        ''' <summary>Decimal places of every number written (five keep a wavelength such as 1.54056).</summary>
        Private Const DecimalPlaces As Byte = 5
    End Structure
End Class

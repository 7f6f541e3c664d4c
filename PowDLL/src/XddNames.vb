Partial Public Class PowderFileTypes
    Partial Private Structure fileXDD
        ''' <summary>
        ''' Intensities per XDD data line. XDD counts are free format, and the XDD reader takes all
        ''' intensities from the one line after the range line, so every value goes on that line.
        ''' </summary>
        Private Const iMaxEntriesPerLine As Integer = Integer.MaxValue
    End Structure
End Class

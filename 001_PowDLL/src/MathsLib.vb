''' <summary>
''' Imported by the UXD reader (PowderFileTypes.26.vb). Its parsing is done by the parse and key
''' helpers of PowderFileTypes, so the class has no members.
''' </summary>
Public NotInheritable Class MathsLib
    Private Sub New()
    End Sub
End Class

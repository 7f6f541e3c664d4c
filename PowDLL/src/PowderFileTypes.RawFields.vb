' Declares part of a private nested structure with Decimal fields, including an array, and Single
' fields.
Option Explicit On
Option Strict On
Partial Public Class PowderFileTypes

    Partial Private Structure fileRAW
        Dim LStart, LStop, LStep As Decimal
        ''' <summary>
        ''' Declared without bounds, so the array stays Nothing until it is sized.
        ''' </summary>
        Dim YValues() As Decimal
        Dim Alpha1, Alpha2, Ratio As Single
        Dim LstartTest As Single
    End Structure
End Class

' Adds to PowderFileTypes a structure of fields for Xls data: start, stop and step values, a
' Y-value array, and three Single fields.
Imports System.IO
Imports System.Math
Imports System.Windows.Forms
Imports C1.C1Excel
Imports Ionic.Zip


Partial Public Class PowderFileTypes
    ''' <summary>Xls File
    ''' </summary>
    Partial Private Structure fileXLS
        Public LStart As Decimal
        Public LStop As Decimal
        Public LStep As Decimal
        ''' <summary>
        ''' No length is set here, so the array is Nothing until assigned.
        ''' </summary>
        Public YValues() As Decimal
        Public Alpha1, Alpha2, Ratio As Single
    End Structure


End Class

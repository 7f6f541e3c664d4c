' Replacement for the commercial C1.C1Excel component. It is a small working stand-in, written only
' from the library's own calls (fileXLS.FromObjectToFile in PowderFileTypes.XlsWriter.vb), and it holds only
' the members the library uses. The work is done through NPOI, which reads and writes .xls (BIFF8)
' workbooks. The wrappers resolve the NPOI objects each time, so they stay valid after Load. The library
' only sets names, values and styles, so those are write-only.
Imports System.IO
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel

' Only the member the library uses. Its value is NPOI's own, so the unset value 0 means no border.
Public Enum XLLineStyleEnum
    Thick = BorderStyle.Thick
End Enum

' Only the member the library uses. Its value is NPOI's own, so the unset value 0 means general.
Public Enum XLAlignHorzEnum
    Center = HorizontalAlignment.Center
End Enum

Public Class C1XLBook

    Friend Workbook As HSSFWorkbook

    ' A new book has one sheet.
    Public Sub New()
        Workbook = New HSSFWorkbook()
        Workbook.CreateSheet("Sheet1")
    End Sub

    ' Replaces the book's content with the workbook in the file.
    Public Sub Load(ByVal fileName As String)
        Using fs As New FileStream(fileName, FileMode.Open, FileAccess.Read)
            Workbook = New HSSFWorkbook(fs)
        End Using
    End Sub

    Public Sub Save(ByVal fileName As String)
        Using fs As New FileStream(fileName, FileMode.Create, FileAccess.Write)
            Workbook.Write(fs)
        End Using
    End Sub

    Public ReadOnly Property Sheets(ByVal index As Integer) As XLSheet
        Get
            Return New XLSheet(Me, index)
        End Get
    End Property

End Class

Public Class XLSheet

    Private ReadOnly book As C1XLBook
    Private ReadOnly index As Integer

    Friend Sub New(ByVal book As C1XLBook, ByVal index As Integer)
        Me.book = book
        Me.index = index
    End Sub

    Friend ReadOnly Property Sheet As ISheet
        Get
            Return book.Workbook.GetSheetAt(index)
        End Get
    End Property

    Public WriteOnly Property Name As String
        Set(ByVal value As String)
            book.Workbook.SetSheetName(index, value)
        End Set
    End Property

    Default Public ReadOnly Property Item(ByVal row As Integer, ByVal col As Integer) As XLCell
        Get
            Return New XLCell(Me, row, col)
        End Get
    End Property

End Class

Public Class XLCell

    Private ReadOnly sheet As XLSheet
    Private ReadOnly row As Integer
    Private ReadOnly col As Integer

    Friend Sub New(ByVal sheet As XLSheet, ByVal row As Integer, ByVal col As Integer)
        Me.sheet = sheet
        Me.row = row
        Me.col = col
    End Sub

    ' The NPOI cell, made when it does not exist yet.
    Private Function GetCell() As ICell
        Dim r As IRow = sheet.Sheet.GetRow(row)
        If r Is Nothing Then r = sheet.Sheet.CreateRow(row)
        Dim c As ICell = r.GetCell(col)
        If c Is Nothing Then c = r.CreateCell(col)
        Return c
    End Function

    ' Text is written as text, anything else (the library writes Decimals) as a number.
    Public WriteOnly Property Value As Object
        Set(ByVal value As Object)
            Dim c As ICell = GetCell()
            If TypeOf value Is String Then
                c.SetCellValue(CStr(value))
            Else
                c.SetCellValue(Convert.ToDouble(value, Globalization.CultureInfo.InvariantCulture))
            End If
        End Set
    End Property

    Public WriteOnly Property Style As XLStyle
        Set(ByVal value As XLStyle)
            GetCell().CellStyle = value.ToCellStyle()
        End Set
    End Property

End Class

Public Class XLStyle

    Private ReadOnly book As C1XLBook
    Private mBorderLeft As XLLineStyleEnum
    Private mAlignHorz As XLAlignHorzEnum
    ' The NPOI style, made when the style is first given to a cell; the library sets the border and
    ' the alignment before that.
    Private CellStyle As ICellStyle

    Public Sub New(ByVal book As C1XLBook)
        Me.book = book
    End Sub

    Public WriteOnly Property BorderLeft As XLLineStyleEnum
        Set(ByVal value As XLLineStyleEnum)
            mBorderLeft = value
        End Set
    End Property

    Public WriteOnly Property AlignHorz As XLAlignHorzEnum
        Set(ByVal value As XLAlignHorzEnum)
            mAlignHorz = value
        End Set
    End Property

    Friend Function ToCellStyle() As ICellStyle
        If CellStyle Is Nothing Then
            CellStyle = book.Workbook.CreateCellStyle()
            CellStyle.BorderLeft = CType(mBorderLeft, BorderStyle)
            CellStyle.Alignment = CType(mAlignHorz, HorizontalAlignment)
        End If
        Return CellStyle
    End Function

End Class

' Stand-in for the Excel host (Microsoft.Office.Interop.Excel), written for this project: it edits the .xlsx file through ClosedXML.
' Only the members the program calls; indexes are 1-based as in Excel.
Option Strict Off
Imports ClosedXML.Excel

Namespace Microsoft.Office.Interop.Excel

    Public Class Application
        Public Property Visible As Boolean
        Public Property DisplayAlerts As Boolean = True
        Public ReadOnly Property Workbooks As New Workbooks

        ' The last opened workbook that is still open.
        Public ReadOnly Property ActiveWorkbook As Workbook
            Get
                If Workbooks.List.Count = 0 Then Throw New InvalidOperationException("No workbook is open.")
                Return Workbooks.List(Workbooks.List.Count - 1)
            End Get
        End Property

        Public ReadOnly Property Sheets As Sheets
            Get
                Return ActiveWorkbook.Sheets
            End Get
        End Property

        Public ReadOnly Property ActiveSheet As Worksheet
            Get
                Return ActiveWorkbook.ActiveSheet
            End Get
        End Property

        Public Sub Quit()
            For Each wb In Workbooks.List.ToArray() : wb.Close() : Next
        End Sub
    End Class

    Public Class Workbooks
        Friend ReadOnly List As New List(Of Workbook)

        ' Loads the file; throws when it can't be opened. UpdateLinks, ReadOnly, Format and Password are ignored.
        Public Function Open(Filename As String, Optional UpdateLinks As Object = Nothing, Optional [ReadOnly] As Object = Nothing,
                             Optional Format As Object = Nothing, Optional Password As Object = Nothing) As Workbook
            Dim wb As New Workbook(Me, New XLWorkbook(Filename))
            List.Add(wb)
            Return wb
        End Function
    End Class

    Public Class Workbook
        Private ReadOnly Owner As Workbooks, Book As XLWorkbook
        Public ReadOnly Property Sheets As Sheets

        Friend Sub New(owner As Workbooks, book As XLWorkbook)
            Me.Owner = owner : Me.Book = book : Sheets = New Sheets(book)
        End Sub

        ' The sheet ClosedXML marks TabActive, else the first.
        Public ReadOnly Property ActiveSheet As Worksheet
            Get
                Return New Worksheet(If(Book.Worksheets.FirstOrDefault(Function(w) w.TabActive), Book.Worksheet(1)))
            End Get
        End Property

        Public Sub Save()
            Book.Save()
        End Sub

        Public Sub SaveAs(Filename As String)
            Book.SaveAs(Filename)
        End Sub

        ' Closes without saving.
        Public Sub Close()
            If Owner.List.Remove(Me) Then Book.Dispose()
        End Sub
    End Class

    Public Class Sheets
        Private ReadOnly Book As XLWorkbook
        Friend Sub New(book As XLWorkbook)
            Me.Book = book
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Book.Worksheets.Count
            End Get
        End Property

        ' By 1-based position.
        Default Public ReadOnly Property Item(Index As Object) As Worksheet
            Get
                Return New Worksheet(Book.Worksheet(CInt(Index)))
            End Get
        End Property
    End Class

    Public Class Worksheet
        Private ReadOnly Sheet As IXLWorksheet
        Friend Sub New(sheet As IXLWorksheet)
            Me.Sheet = sheet
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return Sheet.Name
            End Get
        End Property

        ' Makes this the workbook's active sheet and its only selected one.
        Public Sub [Select]()
            For Each ws In Sheet.Workbook.Worksheets : ws.TabActive = False : ws.TabSelected = False : Next
            Sheet.TabActive = True : Sheet.TabSelected = True
        End Sub

        ' An A1 address: "B3:G3", "C5", "3:3", "B:B".
        Public Function Range(Cell1 As String) As Range
            Dim a = Sheet.Range(Cell1).RangeAddress
            Return New Range(Sheet, a.FirstAddress.RowNumber, a.FirstAddress.ColumnNumber, a.LastAddress.RowNumber, a.LastAddress.ColumnNumber)
        End Function

        ' All cells of the sheet; Cells(row, col) is one cell.
        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Sheet, 1, 1, XLHelper.MaxRowNumber, XLHelper.MaxColumnNumber)
            End Get
        End Property
    End Class

    ' A rectangle of cells; Columns and Rows are the same cells, counted by columns or by rows.
    Public Class Range
        Private ReadOnly Sheet As IXLWorksheet, Row1, Col1, Row2, Col2 As Integer, CountBy As Char
        Friend Sub New(sheet As IXLWorksheet, row1 As Integer, col1 As Integer, row2 As Integer, col2 As Integer, Optional countBy As Char = "x"c)
            Me.Sheet = sheet : Me.Row1 = row1 : Me.Col1 = col1 : Me.Row2 = row2 : Me.Col2 = col2 : Me.CountBy = countBy
        End Sub

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Sheet, Row1, Col1, Row2, Col2)
            End Get
        End Property
        Public ReadOnly Property Columns As Range
            Get
                Return New Range(Sheet, Row1, Col1, Row2, Col2, "c"c)
            End Get
        End Property
        Public ReadOnly Property Rows As Range
            Get
                Return New Range(Sheet, Row1, Col1, Row2, Col2, "r"c)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return If(CountBy = "r"c, 1, Col2 - Col1 + 1) * If(CountBy = "c"c, 1, Row2 - Row1 + 1)
            End Get
        End Property

        ' Item(i): the i-th cell, row by row. Item(row, col): relative to the top-left cell.
        Default Public ReadOnly Property Item(RowIndex As Object, Optional ColumnIndex As Object = Nothing) As Range
            Get
                Dim r = CInt(RowIndex) - 1, c = 0
                If ColumnIndex Is Nothing Then c = r Mod (Col2 - Col1 + 1) : r \= Col2 - Col1 + 1 Else c = CInt(ColumnIndex) - 1
                Return New Range(Sheet, Row1 + r, Col1 + c, Row1 + r, Col1 + c)
            End Get
        End Property

        ' The top-left cell's shown text; "" for an empty cell.
        Public ReadOnly Property Text As String
            Get
                Return Sheet.Cell(Row1, Col1).GetFormattedString()
            End Get
        End Property

        ' Writes the text into every cell.
        Public WriteOnly Property Value As Object
            Set(v As Object)
                For Each cell In Sheet.Range(Row1, Col1, Row2, Col2).Cells()
                    cell.SetValue(CStr(v))
                Next
            End Set
        End Property

        Public ReadOnly Property Font As Font
            Get
                Return New Font(Sheet.Range(Row1, Col1, Row2, Col2))
            End Get
        End Property
    End Class

    Public Class Font
        Private ReadOnly Cells As IXLRange
        Friend Sub New(cells As IXLRange)
            Me.Cells = cells
        End Sub

        ' Every cell of the range.
        Public WriteOnly Property Bold As Boolean
            Set(v As Boolean)
                Cells.Style.Font.Bold = v
            End Set
        End Property
    End Class

End Namespace

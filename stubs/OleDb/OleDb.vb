' Stand-in for OleDb with the ACE provider, written for this project: Mono has no OleDb, and the ACE provider is a
' Windows component. It reads the .xlsx file through ClosedXML, as the provider does for "Excel 12.0;HDR=No".
' Its classes sit in the program's own namespace (JK_Import_RO_Callanor and JK_Import_RO_Callanor.OleDb): Visual Basic
' looks a name up there before a file's Imports, so Form1's unchanged lines New OleDbConnection(...),
' OleDbSchemaGuid.Tables and New OleDb.OleDbCommand(...) bind to them. Only the members the program calls.
Option Strict Off
Imports System.Data
Imports System.IO
Imports System.Text.RegularExpressions
Imports ClosedXML.Excel

Namespace JK_Import_RO_Callanor

    Public NotInheritable Class OleDbSchemaGuid
        Public Shared ReadOnly Tables As New Guid("c8b52229-5cf3-11ce-ade5-00aa0044773d")
    End Class

    Public Class OleDbConnection
        Private ReadOnly Plik As String
        Friend Skoroszyt As XLWorkbook

        ' Only the Data Source of the connection string is read: the workbook.
        Public Sub New(connectionString As String)
            Plik = New Common.DbConnectionStringBuilder() With {.ConnectionString = connectionString}("Data Source")
        End Sub

        ' Loads the workbook from memory, so the file is not kept open; throws when it is missing or is not a workbook.
        Public Sub Open()
            Skoroszyt = New XLWorkbook(New MemoryStream(File.ReadAllBytes(Plik)))
        End Sub

        ' One row a sheet, ordered by name: TABLE_NAME is Name$, in apostrophes where the name holds another character
        ' than a letter, a digit or "_".
        Public Function GetOleDbSchemaTable(schema As Guid, restrictions As Object()) As DataTable
            Dim Tabela As New DataTable
            Tabela.Columns.Add("TABLE_NAME", GetType(String))
            For Each Nazwa In Otwarty().Worksheets.Select(Function(w) w.Name).OrderBy(Function(n) n, StringComparer.OrdinalIgnoreCase)
                Tabela.Rows.Add(If(Regex.IsMatch(Nazwa, "^\w+$"), Nazwa & "$", "'" & Nazwa & "$'"))
            Next
            Return Tabela
        End Function

        Friend Function Otwarty() As XLWorkbook
            If Skoroszyt Is Nothing Then Throw New InvalidOperationException("The connection is not open.")
            Return Skoroszyt
        End Function

        Public Sub Close()
            If Skoroszyt IsNot Nothing Then Skoroszyt.Dispose()
            Skoroszyt = Nothing
        End Sub

        Public Sub Dispose()
            Close()
        End Sub
    End Class

End Namespace

Namespace JK_Import_RO_Callanor.OleDb

    Public Class OleDbCommand
        Friend ReadOnly Sql As String, Connection As OleDbConnection

        Public Sub New(cmdText As String, connection As OleDbConnection)
            Sql = cmdText : Me.Connection = connection
        End Sub

        Public Sub Dispose()
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Private ReadOnly Polecenie As OleDbCommand

        Public Sub New(selectCommand As OleDbCommand)
            Polecenie = selectCommand
        End Sub

        ' SELECT * FROM [Name$A3:DA3]: columns F1...Fn, one a column of the range, and one row a sheet row of the range
        ' up to its last row that holds a value; a number as Double, a date as Date, text as String, an empty cell as DBNull.
        Public Function Fill(dataTable As DataTable) As Integer
            Dim Zapytanie = Regex.Match(Polecenie.Sql, "^\s*SELECT\s+\*\s+FROM\s+\[(.*)\$([^$]*)\]\s*$", RegexOptions.IgnoreCase)
            If Not Zapytanie.Success Then Throw New InvalidOperationException("Syntax error in query: " & Polecenie.Sql)
            Dim Arkusz As IXLWorksheet = Nothing
            If Not Polecenie.Connection.Otwarty().TryGetWorksheet(Zapytanie.Groups(1).Value, Arkusz) Then
                Throw New InvalidOperationException("The sheet '" & Zapytanie.Groups(1).Value & "' does not exist.")
            End If
            Dim Zakres = Arkusz.Range(Zapytanie.Groups(2).Value)
            For k = 1 To Zakres.ColumnCount
                dataTable.Columns.Add("F" & k, GetType(Object))
            Next
            Dim Wiersze = Zakres.Rows().ToList()
            Dim Ostatni = Wiersze.FindLastIndex(Function(w) Not w.IsEmpty())
            For r = 0 To Ostatni
                dataTable.Rows.Add(Wiersze(r).Cells().Select(AddressOf Wartosc).ToArray())
            Next
            Return Ostatni + 1
        End Function

        Private Shared Function Wartosc(Komorka As IXLCell) As Object
            Dim v = Komorka.Value
            Select Case v.Type
                Case XLDataType.Blank, XLDataType.Error : Return DBNull.Value
                Case XLDataType.Number : Return v.GetNumber()
                Case XLDataType.DateTime : Return v.GetDateTime()
                Case Else : Return Komorka.GetFormattedString()
            End Select
        End Function

        Public Sub Dispose()
        End Sub
    End Class

End Namespace

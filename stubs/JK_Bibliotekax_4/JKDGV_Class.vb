' Part of the working replacement of the library JK_Bibliotekax_4, written for this project.
Imports System.Reflection

''' <summary>
''' A helper around a DataGridView: column header texts set before binding, and binding of a list
''' of objects, one row per element and one column per simple public property.
''' </summary>
Public Class JKDGV_Class

    ''' <summary>Accepted for the caller's sake: every simple property gets a column.</summary>
    Public Class Kolumny_Class
    End Class

    Public Enum DataSource_Type_Enum
        DataSource_EXCEL_Ilosc_Wierszy_25
    End Enum

    Private DGV As DataGridView
    Private CheckBox_Edycja As CheckBox
    Private Dopasuj_Wiersze As Boolean

    ''' <summary>
    ''' The search, refresh, data-source, menu, column-size and data parameters are accepted for the caller's sake and
    ''' not used. Wysokosc_Wiersza &gt; 0 sets the row height, -1 fits it to the text.
    ''' </summary>
    Public Sub New(DGV As DataGridView, Kolumny As Kolumny_Class,
                   Optional CheckBox_Edycja As CheckBox = Nothing,
                   Optional TextBox_Szukaj As Object = Nothing,
                   Optional ComboBox_Kolumna_Szukania As Object = Nothing,
                   Optional Label_Liczba_Wierszy As Object = Nothing,
                   Optional CheckBox_AutoSzukanie As CheckBox = Nothing,
                   Optional Button_Odswiez As Button = Nothing,
                   Optional Menu_Kontekstowe As Boolean = True,
                   Optional Menu_Dodatkowe As Object = Nothing,
                   Optional Forma As Object = Nothing,
                   Optional Polaczenie As Object = Nothing,
                   Optional Tabela As Object = Nothing,
                   Optional Kolumna_Klucza As Object = Nothing,
                   Optional DataSource_Type As DataSource_Type_Enum = DataSource_Type_Enum.DataSource_EXCEL_Ilosc_Wierszy_25,
                   Optional Zdarzenie_Po_Odswiezeniu As Object = Nothing,
                   Optional Zapytanie_SQL As String = "",
                   Optional Filtr As String = "",
                   Optional Sortowanie As String = "",
                   Optional Autorozmiar_Kolumn As Boolean = False,
                   Optional Wysokosc_Wiersza As Integer = -1,
                   Optional Kolumna_Sortowania As Object = Nothing,
                   Optional Dane As Object = Nothing)
        Me.DGV = DGV
        Me.CheckBox_Edycja = CheckBox_Edycja

        DGV.AutoGenerateColumns = False
        ' A height of -1 fits the rows to their text.
        If Wysokosc_Wiersza > 0 Then DGV.RowTemplate.Height = Wysokosc_Wiersza Else Dopasuj_Wiersze = True
    End Sub

    ''' <summary>The grid becomes read-only.</summary>
    Public Sub Ukryj_Menu_Tylko_Odczyt_Danych()
        DGV.ReadOnly = True
        DGV.AllowUserToAddRows = False
        DGV.AllowUserToDeleteRows = False
        DGV.EditMode = DataGridViewEditMode.EditProgrammatically
        If CheckBox_Edycja IsNot Nothing Then
            CheckBox_Edycja.Checked = False
            CheckBox_Edycja.Enabled = False
        End If
    End Sub

    ''' <summary>Sets the header text of the column, creating the column (bound by that name) if missing.</summary>
    Public Sub Ustaw_HeaderText_Kolumny(Kolumna As String, Tekst As String)
        Dim K = Dodaj_Kolumne(Kolumna)
        K.HeaderText = Tekst
    End Sub

    Private Function Dodaj_Kolumne(Nazwa As String) As DataGridViewColumn
        Dim K = DGV.Columns(Nazwa)
        If K Is Nothing Then
            K = New DataGridViewTextBoxColumn With {.Name = Nazwa, .DataPropertyName = Nazwa, .HeaderText = Nazwa}
            DGV.Columns.Add(K)
        End If
        Return K
    End Function

    ''' <summary>
    ''' Binds the list again: a column for each public readable property of a simple type (string,
    ''' number, date, enum, or their Nullable) of the element type; existing columns stay as they are.
    ''' </summary>
    Public Sub Odswiez_DGV(Lista As Object)
        DGV.DataSource = Nothing
        If Lista Is Nothing Then Return
        Dim Typ As Type = Typ_Elementu(Lista)
        If Typ IsNot Nothing Then
            For Each P In Typ.GetProperties(BindingFlags.Public Or BindingFlags.Instance)
                If P.CanRead AndAlso P.GetIndexParameters().Length = 0 AndAlso Czy_Prosty(P.PropertyType) Then Dodaj_Kolumne(P.Name)
            Next
        End If
        DGV.DataSource = New BindingSource(Lista, "")
        If Dopasuj_Wiersze Then DGV.AutoResizeRows(DataGridViewAutoSizeRowsMode.AllCells)
    End Sub

    Private Shared Function Typ_Elementu(Lista As Object) As Type
        For Each I In Lista.GetType().GetInterfaces()
            If I.IsGenericType AndAlso I.GetGenericTypeDefinition() Is GetType(IEnumerable(Of )) Then Return I.GetGenericArguments()(0)
        Next
        Return Nothing
    End Function

    Private Shared Function Czy_Prosty(T As Type) As Boolean
        T = If(Nullable.GetUnderlyingType(T), T)
        Return T.IsPrimitive OrElse T.IsEnum OrElse T Is GetType(String) OrElse T Is GetType(Decimal) OrElse
               T Is GetType(Date) OrElse T Is GetType(DateTimeOffset) OrElse T Is GetType(TimeSpan)
    End Function

End Class

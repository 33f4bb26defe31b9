' Imports order rows from an Excel workbook or a Google sheet and turns them into documents that
' GenerujDokumenty saves. The constructor registers the mapping settings, and each later step
' reads those same keys back through JK_Rejestry. For a local file, Wczytaj_plik_XLS opens an OLE
' DB connection and lists the sheets. Button_WczytajArkusz_Click then reads the header row and the
' data range, names the data columns after the headers, closes the connection and passes the table
' to DekodujDane. The Google button fetches a token and a range and hands that table straight to
' DekodujDane, which groups rows into documents, fills the grid and enables Button_Zapisz.
Imports JK_Bibliotekax_4
Imports System.Data.OleDb
Imports JK_Bibliotekax_4.JKDGV_Class

Public Class Form1
    ''' <summary>
    ''' Opened by Wczytaj_plik_XLS and closed and disposed by Button_WczytajArkusz_Click after one
    ''' sheet is read, so reading another sheet needs the file loaded again.
    ''' </summary>
    Public excelConnection As OleDbConnection
    Public connectionString As String
    ''' <summary>
    ''' Grid wrapper created in Form1_Load over DGV; DekodujDane refreshes it with the documents it
    ''' builds.
    ''' </summary>
    Public JKDGV As JKDGV_Class
    ''' <summary>
    ''' Shown while a file is opened and a sheet is read, and hidden on success and in each error
    ''' handler.
    ''' </summary>
    Public JK_Progres As New JK_Bibliotekax_4.JK_Progress
    ''' <summary>
    ''' True until Form1_Load finishes, so selection changes raised while the form is being set up
    ''' are not saved as the last used sheet.
    ''' </summary>
    Dim _load As Boolean = True
    ''' <summary>
    ''' True while Wczytaj_plik_XLS binds the sheet list, so ComboBox_Arkusz_SelectedIndexChanged
    ''' does not store the sheets the binding passes through.
    ''' </summary>
    Dim w_trakcie_Wczytaj_plik_XLS As Boolean = False

    ''' <summary>
    ''' Runs after the constructor has registered the settings, builds the grid, and titles two of
    ''' its columns from mapping settings before clearing _load.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        _Czy_Wersja_Demo = _Czy_Wersja_Demo

        ' Stores under Parametry2 a value computed from the current time, so it is rewritten on
        ' each start.
        JK_Rejestry.Rejestr_Zapisz("Parametry2", JK_Kr(JK_Kr(Now.ToString & 12345)), False)

        TSL_Status.Text = ""

        Dim _Kolumny_Class As New JKDGV_Class.Kolumny_Class

        ' The wrapper gets DGV, an empty column set, new controls named CheckBox_EditOnGrid
        ' (unchecked), CheckBox_AutoSzukanie (checked) and Button_Odswiez, and
        ' GenerujDokumenty._DokumentyHA as its documents.
        JKDGV = New JKDGV_Class(DGV, _Kolumny_Class, New CheckBox With {.Name = "CheckBox_EditOnGrid", .Checked = False}, Nothing, Nothing, Nothing, New CheckBox With {.Name = "CheckBox_AutoSzukanie", .Checked = True}, New Button With {.Name = "Button_Odswiez"}, True, Nothing, Nothing, Nothing, Nothing, Nothing, JKDGV_Class.DataSource_Type_Enum.DataSource_EXCEL_Ilosc_Wierszy_25, Nothing, "", "", "", False, -1, Nothing, GenerujDokumenty._DokumentyHA)

        JKDGV.Ukryj_Menu_Tylko_Odczyt_Danych()

        ' The grid shows the sheet's own heading texts for the operation date and the full number.
        ' With the defaults these are Data realizacji and Nr zamowienia klienta.
        JKDGV.Ustaw_HeaderText_Kolumny("Data_Operacji", JK_Rejestry.Rejestr_Odczytaj("Mapowanie kolumn nagłówka Termin rezerwacji", False).ToString)
        JKDGV.Ustaw_HeaderText_Kolumny("Numer_Pelny", JK_Rejestry.Rejestr_Odczytaj("Mapowanie kolumn nagłówka Nr zamowienia klientai", False).ToString)


        _load = False

    End Sub


    ''' <summary>
    ''' Registers each additional setting with its default, its group and, for Tak/Nie or
    ''' Brutto/Netto settings, the allowed values, then connects and checks the result.
    ''' </summary>
    Public Sub New()

        InitializeComponent()

        ' These key texts are the same strings later passed to JK_Rejestry.Rejestr_Odczytaj, so a
        ' key must stay identical character for character, spelling as written, in both places.
        MyApp_Par_Dodatkowe.AddNew("Czy zapisywać dokumenty do Bufora <Tak/Nie>", "Tak", "Arkusz danych", {"Tak", "Nie"})
        MyApp_Par_Dodatkowe.AddNew("Kod kontrahenta jednorazowego", "!NIEOKREŚLONY!", "Arkusz danych")
        MyApp_Par_Dodatkowe.AddNew("Zakładaj wiele atrybutów dokumentu jeżeli wartość jest dłuższa niż 1024 znaków <Tak/Nie>", "Tak", "Arkusz danych", {"Tak", "Nie"})
        MyApp_Par_Dodatkowe.AddNew("Zakładaj wiele atrybutów pozycji jeżeli wartość jest dłuższa niż 100 znaków <Tak/Nie>", "Tak", "Arkusz danych", {"Tak", "Nie"})
        MyApp_Par_Dodatkowe.AddNew("Symbol dokumentu RO", "RO", "Arkusz danych")
        ' Both ranges span columns A to DA, so the header table and the data table have the same
        ' width and header cell i names data column i. The defaults take headers from row 3 and
        ' data from rows 4 to 9.
        MyApp_Par_Dodatkowe.AddNew("Wiersz arkusza zawierjący nagłówki kolumn", "A3:DA3", "Arkusz danych")
        MyApp_Par_Dodatkowe.AddNew("Zakres wierszy zawierający dane", "A4:DA9", "Arkusz danych")
        ' Entries are separated by # and each has the form column heading^attribute code. For
        ' example, Alloy^GATUNEK/GRADE copies the ALLOY cell of each imported row into an
        ' attribute with code GATUNEK/GRADE.
        MyApp_Par_Dodatkowe.AddNew("Mapowanie kolumn z wartościami atrybutów do kodów atrybutów w Optimie <nazwa kolumny^kod atrybutu#...>", "Tydzien wykonania^Tydzień wykonania#Alloy^GATUNEK/GRADE#OD1^WYM1_ZEWN#ID 1^WYM1_WEWN#L 1^WYM1_DLUG#OD2^WYM2_ZEWN#ID 2^WYM2_WEWN#L 2^WYM2_DLUG#OD3^WYM3_ZEWN#ID 3^WYM3_WEWN#L 3^WYM3_DLUG#Total KG^WAGA/WEIGHT#1 pc KG^WAGA_JEDNOSTKOWA", "Arkusz danych")

        ' DekodujDane imports only rows whose cell in this column is filled and equals 1.
        MyApp_Par_Dodatkowe.AddNew("Mapowanie kolumn Czy importować wiersz", "Zlecenie", "Arkusz danych")

        MyApp_Par_Dodatkowe.AddNew("Mapowanie kolumn nagłówka Data wystawienia", "date", "Arkusz danych")
        MyApp_Par_Dodatkowe.AddNew("Mapowanie kolumn nagłówka Termin rezerwacji", "Data realizacji", "Arkusz danych")
        MyApp_Par_Dodatkowe.AddNew("Mapowanie kolumn nagłówka Kod Nabywcy (OPTIMA)", "Kod Nabywcy (OPTIMA)", "Arkusz danych")
        MyApp_Par_Dodatkowe.AddNew("Mapowanie kolumn nagłówka Kod Odbiorcy (OPTIMA)", "Kod Odbiorcy (OPTIMA)", "Arkusz danych")
        MyApp_Par_Dodatkowe.AddNew("Mapowanie kolumn nagłówka Waluta", "Waluta", "Arkusz danych")
        MyApp_Par_Dodatkowe.AddNew("Mapowanie kolumn nagłówka Nr zamowienia klientai", "Nr zamowienia klienta", "Arkusz danych")
        ' DekodujDane skips any row whose cell in this column already holds text, so rows that
        ' carry an RO number are not imported again.
        MyApp_Par_Dodatkowe.AddNew("Mapowanie kolumn - kolumna do zapisu numero RO", "Nr RO", "Arkusz danych")

        MyApp_Par_Dodatkowe.AddNew("Mapowanie kolumn nagłówka Uwagi1", "opis wymiarów", "Arkusz danych")
        MyApp_Par_Dodatkowe.AddNew("Mapowanie kolumn nagłówka Uwagi2", "Opisy dodatkowe", "Arkusz danych")

        MyApp_Par_Dodatkowe.AddNew("Mapowanie kolumn pozycji Kod towaru", "Kod towaru (OPTIMA)", "Arkusz danych")
        MyApp_Par_Dodatkowe.AddNew("Mapowanie kolumn pozycji Cena", "TOTAL PRICE / PIECE", "Arkusz danych")
        MyApp_Par_Dodatkowe.AddNew("Mapowanie kolumn pozycji Ilość", "Nr of pcs.", "Arkusz danych")

        ' Codes are separated by ^. For a position with one of these codes, DekodujDane takes the
        ' price per kilogram and the total weight in kilograms instead of the piece price and
        ' count.
        MyApp_Par_Dodatkowe.AddNew("Kody w Optimie liczone od wagi <kod1^kod2^kod3^...>", "99999BS^99999BR", "Arkusz danych")
        ' For these codes the price is the finished machined price for one piece, and the quantity
        ' is the piece count.
        MyApp_Par_Dodatkowe.AddNew("Kody w Optimie liczone od wagi po obróbce <kod1^kod2^kod3^...>", "99999BW", "Arkusz danych")

        MyApp_Par_Dodatkowe.AddNew("Mapowanie kolumn pozycji Total KG", "Total KG", "Arkusz danych")
        MyApp_Par_Dodatkowe.AddNew("Mapowanie kolumn pozycji TOTAL PRICE / KG", "TOTAL PRICE / KG", "Arkusz danych")
        MyApp_Par_Dodatkowe.AddNew("Mapowanie kolumn pozycji Total price for 1 pcs finish machined", "Total price for 1 pcs finish machined", "Arkusz danych")

        ' Each service has three settings: the column holding its price, the column holding its
        ' description and the item code given to its extra position. By default the item code is
        ' the text Kod w Optimie until it is configured.
        MyApp_Par_Dodatkowe.AddNew("Mapowanie kolumn pozycji 3.1+HB", "3.1+HB", "Arkusz danych")
        MyApp_Par_Dodatkowe.AddNew("Mapowanie kolumn pozycji 3.1+HB description", "3.1+HB description", "Arkusz danych")
        MyApp_Par_Dodatkowe.AddNew("Mapowanie kolumn pozycji 3.1+HB - Kod w Optimie", "Kod w Optimie", "Arkusz danych")

        MyApp_Par_Dodatkowe.AddNew("Mapowanie kolumn pozycji PT TEST", "PT TEST", "Arkusz danych")
        MyApp_Par_Dodatkowe.AddNew("Mapowanie kolumn pozycji PT TEST description", "PT TEST description", "Arkusz danych")
        MyApp_Par_Dodatkowe.AddNew("Mapowanie kolumn pozycji PT TEST - Kod w Optimie", "Kod w Optimie", "Arkusz danych")

        MyApp_Par_Dodatkowe.AddNew("Mapowanie kolumn pozycji US TEST", "US TEST", "Arkusz danych")
        MyApp_Par_Dodatkowe.AddNew("Mapowanie kolumn pozycji US TEST description", "US TEST description", "Arkusz danych")
        MyApp_Par_Dodatkowe.AddNew("Mapowanie kolumn pozycji US TEST - Kod w Optimie", "Kod w Optimie", "Arkusz danych")

        MyApp_Par_Dodatkowe.AddNew("Mapowanie kolumn pozycji Dimensional protocol", "Dimensional protocol", "Arkusz danych")
        MyApp_Par_Dodatkowe.AddNew("Mapowanie kolumn pozycji Dimensional protocol description", "Dimensional protocol description", "Arkusz danych")
        MyApp_Par_Dodatkowe.AddNew("Mapowanie kolumn pozycji Dimensional protocol - Kod w Optimie", "Kod w Optimie", "Arkusz danych")

        MyApp_Par_Dodatkowe.AddNew("Mapowanie kolumn pozycji HT", "HT", "Arkusz danych")
        MyApp_Par_Dodatkowe.AddNew("Mapowanie kolumn pozycji HT description", "HT description", "Arkusz danych")
        MyApp_Par_Dodatkowe.AddNew("Mapowanie kolumn pozycji HT - Kod w Optimie", "Kod w Optimie", "Arkusz danych")

        MyApp_Par_Dodatkowe.AddNew("Mapowanie kolumn pozycji X-ray", "X-ray", "Arkusz danych")
        MyApp_Par_Dodatkowe.AddNew("Mapowanie kolumn pozycji X-ray description", "X-ray description", "Arkusz danych")
        MyApp_Par_Dodatkowe.AddNew("Mapowanie kolumn pozycji X-ray - Kod w Optimie", "Kod w Optimie", "Arkusz danych")

        MyApp_Par_Dodatkowe.AddNew("Mapowanie kolumn pozycji STRUCTURE TEST", "STRUCTURE TEST", "Arkusz danych")
        MyApp_Par_Dodatkowe.AddNew("Mapowanie kolumn pozycji STRUCTURE TEST description", "STRUCTURE TEST description", "Arkusz danych")
        MyApp_Par_Dodatkowe.AddNew("Mapowanie kolumn pozycji STRUCTURE TEST - Kod w Optimie", "Kod w Optimie", "Arkusz danych")


        MyApp_Par_Dodatkowe.AddNew("Mapowanie kolumn pozycji Transport", "Transport", "Arkusz danych")
        MyApp_Par_Dodatkowe.AddNew("Mapowanie kolumn pozycji Transport description", "Transport description", "Arkusz danych")
        MyApp_Par_Dodatkowe.AddNew("Mapowanie kolumn pozycji Transport - Kod w Optimie", "Kod w Optimie", "Arkusz danych")

        MyApp_Par_Dodatkowe.AddNew("Mapowanie kolumn pozycji Drawing", "Drawing", "Arkusz danych")
        MyApp_Par_Dodatkowe.AddNew("Ścieżka zapisu załączników Drawing", "c:\", "Arkusz danych")

        MyApp_Par_Dodatkowe.AddNew("Mapowanie kolumn pozycji Order document", "Order document", "Arkusz danych")
        MyApp_Par_Dodatkowe.AddNew("Ścieżka zapisu załączników Order document", "c:\", "Arkusz danych")

        ' Only the exact value Brutto gives gross documents; any other value gives net ones.
        MyApp_Par_Dodatkowe.AddNew("Wartości w arkuszu są wartościami:", "Netto", "Arkusz danych", {"Brutto", "Netto"})


        ' These settings feed the token request in Button_Wczytaj_Google_Click, which reads them
        ' back by these exact keys, OOGLE_CLIENT_SECRET included.
        MyApp_Par_Dodatkowe.AddNew("GOOGLE_CLIENT_ID", "<GOOGLE_CLIENT_ID>", "Połączenie do Google")
        MyApp_Par_Dodatkowe.AddNew("OOGLE_CLIENT_SECRET", "<GOOGLE_CLIENT_SECRET>", "Połączenie do Google")
        MyApp_Par_Dodatkowe.AddNew("GOOGLE_Sheet_ID", "<GOOGLE_SHEET_ID>", "Połączenie do Google")
        MyApp_Par_Dodatkowe.AddNew("Nazwa_Arkusza", "MAIN CALCULATOR SHEET", "Połączenie do Google")

        _Bledy_Do_Statusu = True
        _Bledy_Do_Komunikatu = False

        Ustal_Connection(Me, "KB;KP")

        ' Tag is tested right after Ustal_Connection. When it equals False, End terminates the
        ' application from inside the constructor, so the form never opens.
        If Tag = False Then
            End
        End If

    End Sub

    ''' <summary>
    ''' Opens a local workbook. Saving stays disabled even on success, because a sheet must still be
    ''' read with Button_WczytajArkusz, and DekodujDane then enables saving.
    ''' </summary>
    Private Sub Button_Wczytaj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Wczytaj.Click
        ' Records the data source for later steps: False for a local file, True in the Google
        ' handler.
        JK_Google.Otwarto_Z_Google = False
        TSL_Status_Ustaw_IkoneTekst(Me, My.Resources.IMPORTUJ, "Rozpoczynam wczytywanie pliku...")
        If Wczytaj_plik_XLS() = True Then
            Button_Zapisz.Enabled = False
            TSL_Status_Ustaw_IkoneTekst(Me, My.Resources.META_ZIELONA_16x16, "Plik wczytany.")
            ' Restores the sheet chosen last time. This runs after the loading flag is cleared, so
            ' the change event stores the same name again.
            ComboBox_Arkusz.Text = JK_Rejestry.Rejestr_Odczytaj_DopiszJakNieMa("Ostatnio używany arkusz")
        Else
            Button_Zapisz.Enabled = False
            TSL_Status_Ustaw_IkoneTekst(Me, My.Resources.META_CZERWONA_16x16, "Błąd wczytania pliku!")
        End If
    End Sub

    ''' <summary>
    ''' Reads the configured Google sheet with the same header row and data range settings as the
    ''' Excel path and decodes it at once, so there is no sheet selection step. The Excel group is
    ''' disabled for this source.
    ''' </summary>
    Private Sub Button_Wczytaj_Google_Click(sender As Object, e As EventArgs) Handles Button_Wczytaj_Google.Click

        JK_Google.Otwarto_Z_Google = True
        GroupBox_XLS.Enabled = False
        Button_Zapisz.Enabled = False
        TSL_Status_Ustaw_IkoneTekst(Me, My.Resources.IMPORTUJ, "Rozpoczynam wczytywanie pliku...")

        Dim _Google_Sheets_OAuth2_Token_Class As New JK_Google.Sheets_OAuth2_Token_Class

        _Google_Sheets_OAuth2_Token_Class._GOOGLE_CLIENT_ID = JK_Rejestry.Rejestr_Odczytaj("GOOGLE_CLIENT_ID")
        _Google_Sheets_OAuth2_Token_Class._GOOGLE_CLIENT_SECRET = JK_Rejestry.Rejestr_Odczytaj("OOGLE_CLIENT_SECRET")
        _Google_Sheets_OAuth2_Token_Class._GOOGLE_Sheet_ID = JK_Rejestry.Rejestr_Odczytaj("GOOGLE_Sheet_ID")
        _Google_Sheets_OAuth2_Token_Class.Nazwa_Arkusza = JK_Rejestry.Rejestr_Odczytaj("Nazwa_Arkusza")
        _Google_Sheets_OAuth2_Token_Class.Zakres_NazwKolumn = JK_Rejestry.Rejestr_Odczytaj("Wiersz arkusza zawierjący nagłówki kolumn").ToString
        _Google_Sheets_OAuth2_Token_Class.Zakres_Danych = JK_Rejestry.Rejestr_Odczytaj("Zakres wierszy zawierający dane").ToString


        ' The returned object replaces the request. Its Wynik tells whether a token was obtained,
        ' and only then is the range read.
        _Google_Sheets_OAuth2_Token_Class = JK_Google.Sheets_OAuth2_Get_Token(_Google_Sheets_OAuth2_Token_Class)

        If _Google_Sheets_OAuth2_Token_Class.Wynik = True Then

            ' DekodujDane finds the table's columns by the same mapping settings used for Excel,
            ' so the Google column names must match them.
            Dim _Tabela As DataTable = JK_Google.Sheets_ReadaSingleRange(_Google_Sheets_OAuth2_Token_Class)

            DekodujDane(_Tabela)

            TSL_Status_Ustaw_IkoneTekst(Me, My.Resources.META_ZIELONA_16x16, "Plik wczytany.")
            Button_Zapisz.Enabled = True

        Else
            Button_Zapisz.Enabled = False
            TSL_Status_Ustaw_IkoneTekst(Me, My.Resources.META_CZERWONA_16x16, "Błąd wczytania pliku!")
        End If


    End Sub

    ''' <summary>
    ''' Clears JK_OPT_Sesja and starts generation with this form. Any exception is caught and
    ''' dropped, and the button is disabled afterwards in every case, so loaded data cannot be saved
    ''' a second time without loading again.
    ''' </summary>
    Private Sub Button_Zapisz_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Zapisz.Click
        Try
            JK_OPT_Sesja = Nothing
            GenerujDokumenty.Generuj_Dokumenty(Me)

        Catch ex As Exception
        End Try

        Button_Zapisz.Enabled = False

    End Sub

    ''' <summary>
    ''' Returns True only when a file was chosen, opened and its sheet list bound with the first
    ''' sheet selected. Any failure shows a message and returns False.
    ''' </summary>
    Private Function Wczytaj_plik_XLS() As Boolean

        Wczytaj_plik_XLS = False

        w_trakcie_Wczytaj_plik_XLS = True

        Try
            Button_Zapisz.Enabled = False
            OpenFileDialog1.Filter = "Excel 2007|*.xlsx|Excel 97-2003|*.xls"
            ' The pattern placed in FileName also marks that no file was chosen; the test below
            ' relies on it.
            OpenFileDialog1.FileName = "*.xlsx"
            OpenFileDialog1.ShowDialog()
            Me.Refresh()

            ' Cancelling leaves FileName at *.xlsx, which this test treats as no file, so nothing
            ' is opened and the function returns False.
            If Not OpenFileDialog1.FileName = "*.xls" And Not OpenFileDialog1.FileName = "*.xlsx" Then

                JK_Progres_Pokaz_Center_Form(Me, JK_Progres)

                Try
                    ' HDR=No makes the provider treat every row as data; the header texts are read
                    ' separately in Button_WczytajArkusz_Click.
                    connectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & OpenFileDialog1.FileName & ";Extended Properties='Excel 12.0;HDR=No';"
                    ' A connection left open by an earlier file is closed, so that file is released.
                    If excelConnection IsNot Nothing Then excelConnection.Close()
                    excelConnection = New OleDbConnection(connectionString)
                    excelConnection.Open()

                Catch ex As Exception

                    JK_Progres_Ukryj(JK_Progres)

                    JK_Komunikat(_Tlo._Tlo_Czerwone, _Ikona.Blad, "Błąd", ex.Message, "", _Button_Ikona.Blad, "", _Button_Ikona.Brak, True)
                    ' The unopened connection is not used: the outer handler ends the load.
                    Throw

                End Try

                ' The restriction TABLE on TABLE_TYPE lists the workbook's worksheets and named
                ' ranges. Their TABLE_NAME values, such as Arkusz1$, are what the sheet combo
                ' shows.
                Dim dt As DataTable = excelConnection.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})

                ComboBox_Arkusz.DataSource = dt
                ComboBox_Arkusz.DisplayMember = "TABLE_NAME"
                ' If the workbook has no tables, setting index 0 throws and the outer handler
                ' reports it.
                ComboBox_Arkusz.SelectedIndex = 0
                ComboBox_Arkusz.Enabled = True


                Wczytaj_plik_XLS = True

                GroupBox_XLS.Enabled = True
                Button_WczytajArkusz.Enabled = True
                JK_Progres_Ukryj(JK_Progres)


            End If

        Catch ex As Exception
            GroupBox_XLS.Enabled = False
            JK_Progres_Ukryj(JK_Progres)

            JK_Komunikat(_Tlo._Tlo_Czerwone, _Ikona.Blad, "Błąd", "Sprawdź czy jest wybrany prawidłowy Typ pliku do importu!|||" & ex.Message, "", _Button_Ikona.Blad, "", _Button_Ikona.Brak, True)
        End Try

        ' The flag is cleared on both the success and the failure path, because the outer handler
        ' catches every exception.
        w_trakcie_Wczytaj_plik_XLS = False

    End Function

    ''' <summary>
    ''' Reads the chosen sheet in two queries: first the header row, whose values become column
    ''' names, then the data range. It needs the connection opened by Wczytaj_plik_XLS.
    ''' </summary>
    Private Sub Button_WczytajArkusz_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_WczytajArkusz.Click

        Button_Zapisz.Enabled = False

        Dim Zapytanie_SQL As String = ""

        Try
            JK_Progres_Pokaz_Center_Form(Me, JK_Progres)

            ' Rebuilt on each read, so headers from an earlier sheet never remain.
            _DataTable_Kolumny = New DataTable

            Dim Wiersz_z_Nazwami_Kolumn As String = JK_Rejestry.Rejestr_Odczytaj("Wiersz arkusza zawierjący nagłówki kolumn").ToString.Trim

            Dim Zakres_Wierszy_z_Danymi As String = JK_Rejestry.Rejestr_Odczytaj("Zakres wierszy zawierający dane").ToString.Trim

            ' Sheet names from the schema may be wrapped in apostrophes, which are stripped
            ' before the range is appended. Sheet Arkusz1$ with range A3:DA3 gives SELECT *
            ' FROM [Arkusz1$A3:DA3]. Zapytanie_SQL is declared outside the Try so the handler can
            ' show the failing query.
            Zapytanie_SQL = "SELECT  * FROM [" & ComboBox_Arkusz.Text.Trim.Replace("'", "") & Wiersz_z_Nazwami_Kolumn & "] "
            Dim Polecenie_Naglowki As New OleDb.OleDbCommand(Zapytanie_SQL, excelConnection)
            Dim Adapter_Naglowki As New OleDb.OleDbDataAdapter(Polecenie_Naglowki)

            Adapter_Naglowki.Fill(_DataTable_Kolumny)

            Dim _ExcelDataTable As New DataTable

            ' Same sheet, but the data range. With the defaults this reads rows 4 to 9, and HDR=No
            ' keeps row 4 as data.
            Zapytanie_SQL = "SELECT  * FROM [" & ComboBox_Arkusz.Text.Trim.Replace("'", "") & Zakres_Wierszy_z_Danymi & "] "
            Dim Polecenie_Dane As New OleDb.OleDbCommand(Zapytanie_SQL, excelConnection)
            Dim Adapter_Dane As New OleDb.OleDbDataAdapter(Polecenie_Dane)

            Adapter_Dane.Fill(_ExcelDataTable)

            ' Data column i takes the upper-cased text of header cell i. Empty header cells leave
            ' the provider's default names F1, F2 and so on. Rows(0) requires the header query to
            ' return a row; if it returns none, the handler shows the query.
            For i As Integer = 0 To _DataTable_Kolumny.Columns.Count - 1
                If IsDBNull(_DataTable_Kolumny.Rows(0).Item(i)) = False Then
                    ' Upper-casing matches the upper-cased lookup of attribute columns in
                    ' DekodujDane; a header Alloy becomes column ALLOY.
                    _ExcelDataTable.Columns(i).ColumnName = _DataTable_Kolumny.Rows(0).Item(i).ToString.ToUpper

                End If
            Next


            _ExcelDataTable.AcceptChanges()
            Adapter_Dane.Dispose()
            Polecenie_Dane.Dispose()

            ' The connection is released here, so another sheet needs the file loaded again.
            ' Disabling the Excel group enforces that order.
            excelConnection.Close()
            excelConnection.Dispose()
            GroupBox_XLS.Enabled = False

            ' Errors raised while building documents are also caught below and shown together
            ' with the last query in Zapytanie_SQL.
            DekodujDane(_ExcelDataTable)

        Catch ex As Exception

            JK_Progres_Ukryj(JK_Progres)

            JK_Komunikat(_Tlo._Tlo_Czerwone, _Ikona.Blad, "Błąd", "Zapytanie SQL:|" & Zapytanie_SQL & "||" & ex.Message, "", _Button_Ikona.Blad, "", _Button_Ikona.Brak, True)
        End Try

    End Sub

    ''' <summary>
    ''' Turns rows into documents. Consecutive qualifying rows with the same customer order number
    ''' form one document, whose header comes from the first of those rows. Each row adds one main
    ''' position plus one extra position for each filled service column, and mapped attribute
    ''' columns become attributes of the main position.
    ''' </summary>
    Private Sub DekodujDane(_DataTable As DataTable)

        ' The collection is replaced on each decode, so documents from earlier loads are
        ' discarded.
        _DokumentyHA = New JK_Struktury.Dokumenty_HA_Class

        ' Marks that no document has been started yet. It is compared below to decide whether a
        ' finished document exists to add.
        Dim x_Nr_Zlec As String = "GarlaToGarlaToGarlaTo"

        ' Splitting on # gives one column^code entry each. With the default value the first entry
        ' is Tydzien wykonania^Tydzień wykonania.
        Dim _Mapowanie_dodatkowych_kolumn_Tabela As String() = JK_Rejestry.Rejestr_Odczytaj("Mapowanie kolumn z wartościami atrybutów do kodów atrybutów w Optimie <nazwa kolumny^kod atrybutu#...>").ToString.Trim.Split("#")


        Dim Mapowanie_kolumn_nagłówka_Czy_importować_wiersz As String = JK_Rejestry.Rejestr_Odczytaj("Mapowanie kolumn Czy importować wiersz")
        Dim Mapowanie_kolumn_Nr_RO As String = JK_Rejestry.Rejestr_Odczytaj("Mapowanie kolumn - kolumna do zapisu numero RO").ToString.Trim

        Dim Mapowanie_kolumn_nagłówka_Data_wystawienia As String = JK_Rejestry.Rejestr_Odczytaj("Mapowanie kolumn nagłówka Data wystawienia")
        Dim Mapowanie_kolumn_nagłówka_Termin_rezerwacji As String = JK_Rejestry.Rejestr_Odczytaj("Mapowanie kolumn nagłówka Termin rezerwacji")
        Dim Mapowanie_kolumn_nagłówka_Kod_Nabywcy_Optima As String = JK_Rejestry.Rejestr_Odczytaj("Mapowanie kolumn nagłówka Kod Nabywcy (OPTIMA)")
        Dim Mapowanie_kolumn_nagłówka_Kod_Odbiorcy_Optima As String = JK_Rejestry.Rejestr_Odczytaj("Mapowanie kolumn nagłówka Kod Odbiorcy (OPTIMA)")
        Dim Mapowanie_kolumn_nagłówka_Waluta As String = JK_Rejestry.Rejestr_Odczytaj("Mapowanie kolumn nagłówka Waluta")
        Dim Mapowanie_kolumn_nagłówka_Nr_zamowienia_klienta As String = JK_Rejestry.Rejestr_Odczytaj("Mapowanie kolumn nagłówka Nr zamowienia klientai")

        Dim Mapowanie_kolumn_nagłówka_Uwagi1 As String = JK_Rejestry.Rejestr_Odczytaj("Mapowanie kolumn nagłówka Uwagi1")
        Dim Mapowanie_kolumn_nagłówka_Uwagi2 As String = JK_Rejestry.Rejestr_Odczytaj("Mapowanie kolumn nagłówka Uwagi2")

        Dim Mapowanie_kolumn_pozycji_Symbol_towaru_Optima As String = JK_Rejestry.Rejestr_Odczytaj("Mapowanie kolumn pozycji Kod towaru")

        Dim Mapowanie_kolumn_pozycji_Cena As String = JK_Rejestry.Rejestr_Odczytaj("Mapowanie kolumn pozycji Cena")
        Dim Mapowanie_kolumn_pozycji_Ilość As String = JK_Rejestry.Rejestr_Odczytaj("Mapowanie kolumn pozycji Ilość")

        Dim Kody_Optima_liczone_od_wagi As New List(Of String)
        Kody_Optima_liczone_od_wagi.AddRange(JK_Rejestry.Rejestr_Odczytaj("Kody w Optimie liczone od wagi <kod1^kod2^kod3^...>").ToString.Split("^"))
        Dim Mapowanie_kolumn_pozycji_Ilosc_Kod_Total_KG As String = JK_Rejestry.Rejestr_Odczytaj("Mapowanie kolumn pozycji Total KG")
        Dim Mapowanie_kolumn_pozycji_Cena_Kod_TOTAL_PRICE_KG As String = JK_Rejestry.Rejestr_Odczytaj("Mapowanie kolumn pozycji TOTAL PRICE / KG")

        ' Codes are upper-cased once here; the lookup below upper-cases the row's code too, so
        ' 99999bs in a row matches 99999BS.
        For i As Integer = 0 To Kody_Optima_liczone_od_wagi.Count - 1
            Kody_Optima_liczone_od_wagi(i) = Kody_Optima_liczone_od_wagi(i).ToUpper
        Next

        Dim Kody_Optima_liczone_od_wagi_po_obrobce As New List(Of String)
        Kody_Optima_liczone_od_wagi_po_obrobce.AddRange(JK_Rejestry.Rejestr_Odczytaj("Kody w Optimie liczone od wagi po obróbce <kod1^kod2^kod3^...>").ToString.Split("^"))
        Dim Mapowanie_kolumn_pozycji_Cena_Kod_Total_price_for_1_pcs_finish_machined As String = JK_Rejestry.Rejestr_Odczytaj("Mapowanie kolumn pozycji Total price for 1 pcs finish machined")

        For i As Integer = 0 To Kody_Optima_liczone_od_wagi_po_obrobce.Count - 1
            Kody_Optima_liczone_od_wagi_po_obrobce(i) = Kody_Optima_liczone_od_wagi_po_obrobce(i).ToUpper
        Next

        ' IIf evaluates both branches. Only the text Brutto selects gross; every other value,
        ' including empty, selects net.
        Dim Wartosci_w_arkuszu_są_wartościami As Dokument_Typ_NB_Enum = IIf(JK_Rejestry.Rejestr_Odczytaj("Wartości w arkuszu są wartościami:").ToString = "Brutto", Dokument_Typ_NB_Enum.Brutto, Dokument_Typ_NB_Enum.Netto)

        Dim Mapowanie_kolumn_pozycji_3_1_HB As String = JK_Rejestry.Rejestr_Odczytaj("Mapowanie kolumn pozycji 3.1+HB").ToString.Trim
        Dim Mapowanie_kolumn_pozycji_3_1_HB_description As String = JK_Rejestry.Rejestr_Odczytaj("Mapowanie kolumn pozycji 3.1+HB description").ToString.Trim
        Dim Mapowanie_kolumn_pozycji_3_1_HB_Kod_w_Optimie As String = JK_Rejestry.Rejestr_Odczytaj("Mapowanie kolumn pozycji 3.1+HB - Kod w Optimie").ToString.Trim

        Dim Mapowanie_kolumn_pozycji_PT_TEST As String = JK_Rejestry.Rejestr_Odczytaj("Mapowanie kolumn pozycji PT TEST").ToString.Trim
        Dim Mapowanie_kolumn_pozycji_PT_TEST_description As String = JK_Rejestry.Rejestr_Odczytaj("Mapowanie kolumn pozycji PT TEST description").ToString.Trim
        Dim Mapowanie_kolumn_pozycji_PT_TEST_Kod_w_Optimie As String = JK_Rejestry.Rejestr_Odczytaj("Mapowanie kolumn pozycji PT TEST - Kod w Optimie").ToString.Trim


        Dim Mapowanie_kolumn_pozycji_US_TEST As String = JK_Rejestry.Rejestr_Odczytaj("Mapowanie kolumn pozycji US TEST").ToString.Trim
        Dim Mapowanie_kolumn_pozycji_US_TEST_description As String = JK_Rejestry.Rejestr_Odczytaj("Mapowanie kolumn pozycji US TEST description").ToString.Trim
        Dim Mapowanie_kolumn_pozycji_US_TEST_Kod_w_Optimie As String = JK_Rejestry.Rejestr_Odczytaj("Mapowanie kolumn pozycji US TEST - Kod w Optimie").ToString.Trim

        Dim Mapowanie_kolumn_pozycji_Dimensional_protocol As String = JK_Rejestry.Rejestr_Odczytaj("Mapowanie kolumn pozycji Dimensional protocol").ToString.Trim
        Dim Mapowanie_kolumn_pozycji_Dimensional_protocol_description As String = JK_Rejestry.Rejestr_Odczytaj("Mapowanie kolumn pozycji Dimensional protocol description").ToString.Trim
        Dim Mapowanie_kolumn_pozycji_Dimensional_protocol_Kod_w_Optimie As String = JK_Rejestry.Rejestr_Odczytaj("Mapowanie kolumn pozycji Dimensional protocol - Kod w Optimie").ToString.Trim


        Dim Mapowanie_kolumn_pozycji_HT As String = JK_Rejestry.Rejestr_Odczytaj("Mapowanie kolumn pozycji HT").ToString.Trim
        Dim Mapowanie_kolumn_pozycji_HT_description As String = JK_Rejestry.Rejestr_Odczytaj("Mapowanie kolumn pozycji HT description").ToString.Trim
        Dim Mapowanie_kolumn_pozycji_HT_Kod_w_Optimie As String = JK_Rejestry.Rejestr_Odczytaj("Mapowanie kolumn pozycji HT - Kod w Optimie").ToString.Trim

        Dim Mapowanie_kolumn_pozycji_X_ray As String = JK_Rejestry.Rejestr_Odczytaj("Mapowanie kolumn pozycji X-ray").ToString.Trim
        Dim Mapowanie_kolumn_pozycji_X_ray_description As String = JK_Rejestry.Rejestr_Odczytaj("Mapowanie kolumn pozycji X-ray description").ToString.Trim
        Dim Mapowanie_kolumn_pozycji_X_ray_Kod_w_Optimie As String = JK_Rejestry.Rejestr_Odczytaj("Mapowanie kolumn pozycji X-ray - Kod w Optimie").ToString.Trim

        Dim Mapowanie_kolumn_pozycji_STRUCTURE_TEST As String = JK_Rejestry.Rejestr_Odczytaj("Mapowanie kolumn pozycji STRUCTURE TEST").ToString.Trim
        Dim Mapowanie_kolumn_pozycji_STRUCTURE_TEST_description As String = JK_Rejestry.Rejestr_Odczytaj("Mapowanie kolumn pozycji STRUCTURE TEST description").ToString.Trim
        Dim Mapowanie_kolumn_pozycji_STRUCTURE_TEST_Kod_w_Optimie As String = JK_Rejestry.Rejestr_Odczytaj("Mapowanie kolumn pozycji STRUCTURE TEST - Kod w Optimie").ToString.Trim


        Dim Mapowanie_kolumn_pozycji_Transport As String = JK_Rejestry.Rejestr_Odczytaj("Mapowanie kolumn pozycji Transport").ToString.Trim
        Dim Mapowanie_kolumn_pozycji_Transport_description As String = JK_Rejestry.Rejestr_Odczytaj("Mapowanie kolumn pozycji Transport description").ToString.Trim
        Dim Mapowanie_kolumn_pozycji_Transport_Kod_w_Optimie As String = JK_Rejestry.Rejestr_Odczytaj("Mapowanie kolumn pozycji Transport - Kod w Optimie").ToString.Trim

        Dim Mapowanie_kolumn_pozycji_Drawing As String = JK_Rejestry.Rejestr_Odczytaj("Mapowanie kolumn pozycji Drawing").ToString.Trim
        Dim Sciezka_zapisu_zalacznikow_Drawing As String = JK_LastChar(JK_Rejestry.Rejestr_Odczytaj("Ścieżka zapisu załączników Drawing").ToString.Trim, "\")

        Dim Mapowanie_kolumn_pozycji_Order_document As String = JK_Rejestry.Rejestr_Odczytaj("Mapowanie kolumn pozycji Order document").ToString.Trim
        Dim Sciezka_zapisu_zalacznikow_Order_document As String = JK_LastChar(JK_Rejestry.Rejestr_Odczytaj("Ścieżka zapisu załączników Order document").ToString.Trim, "\")

        ' A row passes only when the import column is filled and equals 1, the order number is not
        ' null, and the RO column is null or blank.
        For Each Wiersz As DataRow In _DataTable.Rows

            If IsDBNull(Wiersz.Item(Mapowanie_kolumn_nagłówka_Czy_importować_wiersz)) = False Then

                If (Wiersz.Item(Mapowanie_kolumn_nagłówka_Czy_importować_wiersz) & "").ToString.Trim <> "" Then

                    If Wiersz.Item(Mapowanie_kolumn_nagłówka_Czy_importować_wiersz) = 1 Then

                        If Not IsDBNull(Wiersz.Item(Mapowanie_kolumn_nagłówka_Nr_zamowienia_klienta)) Then

                            If IsDBNull(Wiersz.Item(Mapowanie_kolumn_Nr_RO)) = True OrElse (Wiersz.Item(Mapowanie_kolumn_Nr_RO) & "").ToString.Trim = "" Then

                                If x_Nr_Zlec <> "" Then
                                    ' A new document starts whenever the trimmed order number
                                    ' differs from that of the previous qualifying row. Rows of
                                    ' one order separated by another order give two documents:
                                    ' order numbers A, A, B, A give three.
                                    If x_Nr_Zlec <> (Wiersz.Item(Mapowanie_kolumn_nagłówka_Nr_zamowienia_klienta) & "").ToString.Trim Then
                                        ' When the number changes, the finished document is added.
                                        ' The first change only starts a document, and the last
                                        ' document is added after the loop.
                                        If x_Nr_Zlec <> "GarlaToGarlaToGarlaTo" Then
                                            _DokumentyHA.AddNew(_DokumentHA)
                                        End If

                                        _DokumentHA = New JK_Struktury.Dokument_HA_Class

                                        _DokumentHA.Data_Dokumentu = JK_Data_Parse(Wiersz.Item(Mapowanie_kolumn_nagłówka_Data_wystawienia)).Value
                                        _DokumentHA.Data_Operacji = JK_Data_Parse((Wiersz.Item(Mapowanie_kolumn_nagłówka_Termin_rezerwacji) & "").ToString.Trim).Value
                                        _DokumentHA.Platnik.Kod = (Wiersz.Item(Mapowanie_kolumn_nagłówka_Kod_Nabywcy_Optima) & "").ToString.Trim
                                        _DokumentHA.Odbiorca.Kod = (Wiersz.Item(Mapowanie_kolumn_nagłówka_Kod_Odbiorcy_Optima) & "").ToString.Trim
                                        _DokumentHA.Waluta = (Wiersz.Item(Mapowanie_kolumn_nagłówka_Waluta) & "").ToString.Trim

                                        ' Numer_Pelny keeps the cell value as read, while the
                                        ' grouping key in x_Nr_Zlec is the trimmed text.
                                        _DokumentHA.Numer_Pelny = Wiersz.Item(Mapowanie_kolumn_nagłówka_Nr_zamowienia_klienta)

                                        _DokumentHA.Typ_NB = Wartosci_w_arkuszu_są_wartościami

                                        x_Nr_Zlec = (Wiersz.Item(Mapowanie_kolumn_nagłówka_Nr_zamowienia_klienta) & "").ToString.Trim

                                    End If
                                End If


                                _PozycjaHA = New Dokument_HA_Class.Pozycja_HA
                                _PozycjaHA.KodTowaru = Wiersz.Item(Mapowanie_kolumn_pozycji_Symbol_towaru_Optima)

                                ' Three pricing rules are chosen by the upper-cased item code.
                                ' Weight codes take price per kg and total kg as quantity.
                                ' Post-machining codes take the finished price per piece with the
                                ' piece count. Other codes take the price and count columns. Dots
                                ' become commas before CDbl, so parsing expects a culture with a
                                ' comma decimal separator: a cell 2.125 becomes 2,125, is read as
                                ' 2.125 and rounds away from zero to 2.13.
                                If Kody_Optima_liczone_od_wagi.Contains(Wiersz.Item(Mapowanie_kolumn_pozycji_Symbol_towaru_Optima).ToString.ToUpper) Then
                                    _PozycjaHA.CenaWWD = Math.Round(CDbl(Wiersz.Item(Mapowanie_kolumn_pozycji_Cena_Kod_TOTAL_PRICE_KG).ToString.Replace(".", ",")), 2, MidpointRounding.AwayFromZero)
                                    _PozycjaHA.Ilosc = Math.Round(CDbl(Wiersz.Item(Mapowanie_kolumn_pozycji_Ilosc_Kod_Total_KG).ToString.Replace(".", ",")), 2, MidpointRounding.AwayFromZero)
                                ElseIf Kody_Optima_liczone_od_wagi_po_obrobce.Contains(Wiersz.Item(Mapowanie_kolumn_pozycji_Symbol_towaru_Optima).ToString.ToUpper) Then
                                    _PozycjaHA.CenaWWD = Math.Round(CDbl(Wiersz.Item(Mapowanie_kolumn_pozycji_Cena_Kod_Total_price_for_1_pcs_finish_machined).ToString.Replace(".", ",")), 2, MidpointRounding.AwayFromZero)
                                    _PozycjaHA.Ilosc = Math.Round(CDbl(Wiersz.Item(Mapowanie_kolumn_pozycji_Ilość).ToString.Replace(".", ",")), 2, MidpointRounding.AwayFromZero)
                                Else
                                    _PozycjaHA.CenaWWD = Math.Round(CDbl(Wiersz.Item(Mapowanie_kolumn_pozycji_Cena).ToString.Replace(".", ",")), 2, MidpointRounding.AwayFromZero)
                                    _PozycjaHA.Ilosc = Math.Round(CDbl(Wiersz.Item(Mapowanie_kolumn_pozycji_Ilość).ToString.Replace(".", ",")), 2, MidpointRounding.AwayFromZero)
                                End If
                                ' The two note cells are joined with a line break. The outer Trim
                                ' drops the break when either cell is empty, so a row with text
                                ' only in Uwagi2 gives just that text.
                                _PozycjaHA.Opis = ((Wiersz.Item(Mapowanie_kolumn_nagłówka_Uwagi1) & "").ToString.Trim & vbCrLf & (Wiersz.Item(Mapowanie_kolumn_nagłówka_Uwagi2) & "").ToString.Trim).Trim

                                Dim _Mapowanie_dodatkowych_kolumn() As String

                                ' Each entry needs its ^ separator. The column is checked in upper
                                ' case, and a null cell adds no attribute.
                                For Each _Mapowanie As String In _Mapowanie_dodatkowych_kolumn_Tabela

                                    _Mapowanie_dodatkowych_kolumn = _Mapowanie.Split("^")

                                    If _DataTable.Columns.Contains(_Mapowanie_dodatkowych_kolumn(0).ToUpper) Then

                                        If Not IsDBNull(Wiersz.Item(_Mapowanie_dodatkowych_kolumn(0))) Then

                                            _PozycjaHA.Atrybuty.DodajAtrybut(New JK_Struktury.Atrybuty_Class.Atrybut() With {
                                            .Kod = _Mapowanie_dodatkowych_kolumn(1),
                                            .Wartosc = Wiersz.Item(_Mapowanie_dodatkowych_kolumn(0))})

                                        End If
                                    End If

                                Next


                                ' The main position is added before the extra ones, so each row's
                                ' positions follow the order main position, then the services in
                                ' the fixed order below.
                                _DokumentHA.DodajPozycje(_PozycjaHA)

                                'pozycje dodatkowe


                                If _DataTable.Columns.Contains(Mapowanie_kolumn_pozycji_3_1_HB) Then
                                    ' Each service block adds a position only when its price
                                    ' column exists and its cell is not blank. Quantity is always
                                    ' 1, the price is parsed like the main price, and the
                                    ' description column must exist too or Item throws.
                                    If (Wiersz.Item(Mapowanie_kolumn_pozycji_3_1_HB) & "").ToString.Trim <> "" Then
                                        _PozycjaHA = New Dokument_HA_Class.Pozycja_HA With {
                                            .KodTowaru = Mapowanie_kolumn_pozycji_3_1_HB_Kod_w_Optimie,
                                            .CenaWWD = Math.Round(CDbl(Wiersz.Item(Mapowanie_kolumn_pozycji_3_1_HB).ToString.Replace(".", ",")), 2, MidpointRounding.AwayFromZero),
                                            .Ilosc = 1,
                                            .Opis = (Wiersz.Item(Mapowanie_kolumn_pozycji_3_1_HB_description) & "").ToString.Trim}

                                        _DokumentHA.DodajPozycje(_PozycjaHA)

                                    End If
                                End If

                                If _DataTable.Columns.Contains(Mapowanie_kolumn_pozycji_PT_TEST) Then
                                    If (Wiersz.Item(Mapowanie_kolumn_pozycji_PT_TEST) & "").ToString.Trim <> "" Then
                                        _PozycjaHA = New Dokument_HA_Class.Pozycja_HA With {
                                            .KodTowaru = Mapowanie_kolumn_pozycji_PT_TEST_Kod_w_Optimie,
                                            .CenaWWD = Math.Round(CDbl(Wiersz.Item(Mapowanie_kolumn_pozycji_PT_TEST).ToString.Replace(".", ",")), 2, MidpointRounding.AwayFromZero),
                                            .Ilosc = 1,
                                            .Opis = (Wiersz.Item(Mapowanie_kolumn_pozycji_PT_TEST_description) & "").ToString.Trim}

                                        _DokumentHA.DodajPozycje(_PozycjaHA)

                                    End If
                                End If

                                If _DataTable.Columns.Contains(Mapowanie_kolumn_pozycji_US_TEST) Then
                                    If (Wiersz.Item(Mapowanie_kolumn_pozycji_US_TEST) & "").ToString.Trim <> "" Then
                                        _PozycjaHA = New Dokument_HA_Class.Pozycja_HA With {
                                            .KodTowaru = Mapowanie_kolumn_pozycji_US_TEST_Kod_w_Optimie,
                                            .CenaWWD = Math.Round(CDbl(Wiersz.Item(Mapowanie_kolumn_pozycji_US_TEST).ToString.Replace(".", ",")), 2, MidpointRounding.AwayFromZero),
                                            .Ilosc = 1,
                                            .Opis = (Wiersz.Item(Mapowanie_kolumn_pozycji_US_TEST_description) & "").ToString.Trim}

                                        _DokumentHA.DodajPozycje(_PozycjaHA)

                                    End If
                                End If


                                If _DataTable.Columns.Contains(Mapowanie_kolumn_pozycji_Dimensional_protocol) Then
                                    If (Wiersz.Item(Mapowanie_kolumn_pozycji_Dimensional_protocol) & "").ToString.Trim <> "" Then
                                        _PozycjaHA = New Dokument_HA_Class.Pozycja_HA With {
                                            .KodTowaru = Mapowanie_kolumn_pozycji_Dimensional_protocol_Kod_w_Optimie,
                                            .CenaWWD = Math.Round(CDbl(Wiersz.Item(Mapowanie_kolumn_pozycji_Dimensional_protocol).ToString.Replace(".", ",")), 2, MidpointRounding.AwayFromZero),
                                            .Ilosc = 1,
                                            .Opis = (Wiersz.Item(Mapowanie_kolumn_pozycji_Dimensional_protocol_description) & "").ToString.Trim}

                                        _DokumentHA.DodajPozycje(_PozycjaHA)

                                    End If
                                End If


                                If _DataTable.Columns.Contains(Mapowanie_kolumn_pozycji_HT) Then
                                    If (Wiersz.Item(Mapowanie_kolumn_pozycji_HT) & "").ToString.Trim <> "" Then
                                        _PozycjaHA = New Dokument_HA_Class.Pozycja_HA With {
                                            .KodTowaru = Mapowanie_kolumn_pozycji_HT_Kod_w_Optimie,
                                            .CenaWWD = Math.Round(CDbl(Wiersz.Item(Mapowanie_kolumn_pozycji_HT).ToString.Replace(".", ",")), 2, MidpointRounding.AwayFromZero),
                                            .Ilosc = 1,
                                            .Opis = (Wiersz.Item(Mapowanie_kolumn_pozycji_HT_description) & "").ToString.Trim}

                                        _DokumentHA.DodajPozycje(_PozycjaHA)

                                    End If
                                End If

                                If _DataTable.Columns.Contains(Mapowanie_kolumn_pozycji_X_ray) Then
                                    If (Wiersz.Item(Mapowanie_kolumn_pozycji_X_ray) & "").ToString.Trim <> "" Then
                                        _PozycjaHA = New Dokument_HA_Class.Pozycja_HA With {
                                            .KodTowaru = Mapowanie_kolumn_pozycji_X_ray_Kod_w_Optimie,
                                            .CenaWWD = Math.Round(CDbl(Wiersz.Item(Mapowanie_kolumn_pozycji_X_ray).ToString.Replace(".", ",")), 2, MidpointRounding.AwayFromZero),
                                            .Ilosc = 1,
                                            .Opis = (Wiersz.Item(Mapowanie_kolumn_pozycji_X_ray_description) & "").ToString.Trim}

                                        _DokumentHA.DodajPozycje(_PozycjaHA)

                                    End If
                                End If

                                If _DataTable.Columns.Contains(Mapowanie_kolumn_pozycji_STRUCTURE_TEST) Then
                                    If (Wiersz.Item(Mapowanie_kolumn_pozycji_STRUCTURE_TEST) & "").ToString.Trim <> "" Then
                                        _PozycjaHA = New Dokument_HA_Class.Pozycja_HA With {
                                            .KodTowaru = Mapowanie_kolumn_pozycji_STRUCTURE_TEST_Kod_w_Optimie,
                                            .CenaWWD = Math.Round(CDbl(Wiersz.Item(Mapowanie_kolumn_pozycji_STRUCTURE_TEST).ToString.Replace(".", ",")), 2, MidpointRounding.AwayFromZero),
                                            .Ilosc = 1,
                                            .Opis = (Wiersz.Item(Mapowanie_kolumn_pozycji_STRUCTURE_TEST_description) & "").ToString.Trim}

                                        _DokumentHA.DodajPozycje(_PozycjaHA)

                                    End If
                                End If


                                ' Transport follows the same rule as the services above and is the
                                ' last extra position of a row.
                                If _DataTable.Columns.Contains(Mapowanie_kolumn_pozycji_Transport) Then
                                    If (Wiersz.Item(Mapowanie_kolumn_pozycji_Transport) & "").ToString.Trim <> "" Then
                                        _PozycjaHA = New Dokument_HA_Class.Pozycja_HA With {
                                            .KodTowaru = Mapowanie_kolumn_pozycji_Transport_Kod_w_Optimie,
                                            .CenaWWD = Math.Round(CDbl(Wiersz.Item(Mapowanie_kolumn_pozycji_Transport).ToString.Replace(".", ",")), 2, MidpointRounding.AwayFromZero),
                                            .Ilosc = 1,
                                            .Opis = (Wiersz.Item(Mapowanie_kolumn_pozycji_Transport_description) & "").ToString.Trim}

                                        _DokumentHA.DodajPozycje(_PozycjaHA)

                                    End If
                                End If

                                oo()

                            End If
                        End If

                    End If

                End If

            End If

        Next

        ' Adds the last document. When no row qualified, the marker is still set and the
        ' collection stays empty.
        If x_Nr_Zlec <> "GarlaToGarlaToGarlaTo" Then

            _DokumentyHA.AddNew(_DokumentHA)

        End If

        ' Saving becomes possible only after a decode has run to this point without an exception.
        Button_Zapisz.Enabled = True

        ' The count shown is the number of documents, not of rows or positions.
        JK_Komunikat(_Tlo._Tlo_Zielone, _Ikona.Informacja, "Informacja", "Wczytano rekordów: " & _DokumentyHA.Lenght, "", _Button_Ikona.Blad, "", _Button_Ikona.Brak, False)

        JK_Progres_Ukryj(JK_Progres)

        ' The grid lists the documents just built, one per order group.
        JKDGV.Odswiez_DGV(_DokumentyHA.Dokumenty_HA)

        oo()

    End Sub


    ''' <summary>
    ''' Remembers the chosen sheet for the next file load, except while the form loads or the sheet
    ''' list is being bound.
    ''' </summary>
    Private Sub ComboBox_Arkusz_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox_Arkusz.SelectedIndexChanged
        If _load = True Or w_trakcie_Wczytaj_plik_XLS = True Then
            Exit Sub
        End If
        JK_Rejestry.Rejestr_Zapisz("Ostatnio używany arkusz", ComboBox_Arkusz.Text, False)
    End Sub

End Class

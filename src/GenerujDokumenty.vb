' Imports orders into the accounting database through the CDN objects and then writes the numbers
' of the saved documents back into the source Excel sheet. Generuj_Dokumenty logs in and walks
' _DokumentyHA in order. Each time Numer_Pelny changes, it opens a new document in a fresh session
' and adds that item's positions to the current document. A document is saved only when the next
' one starts or after the loop ends. Zapis_Sesji saves a session and records the pair NumerObcy →
' NumerPelny in Lista_Potwierdzen_Importu_Zlecen, which Zapisz_Potwierdzenia_Importu_Zlecen later
' matches against sheet rows through JK_ExcelApp_Class, using ranges and column names read with
' Rejestr_Odczytaj.
Option Explicit On
Option Strict Off

Imports System.Reflection

Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne
Imports JK_Bibliotekax_4.JK_Funkcje
Imports JK_Bibliotekax_4.JK_Struktury
Imports JK_Import_RO_Callanor.My.Resources


Public Module GenerujDokumenty

    ' Obiekty Optimy
    Dim Faktury As CDNHlmn.DokumentyHaMag
    ''' <summary>
    ''' Faktura holds the document being built across loop iterations until it is saved at the next
    ''' number change or after the loop, so it must stay module-level rather than local to one
    ''' iteration.
    ''' </summary>
    Dim Faktura As CDNHlmn.IDokumentHaMag
    Dim Kontrahenci As CDNBase.ICollection
    Dim Kontrahent As CDNHeal.IKontrahent
    Dim Towary As CDNTwrb1.Towary
    Dim Towar As CDNTwrb1.Towar

    ''' <summary>
    ''' Overwritten for every new document with the contractor that was found, or with the one-time
    ''' contractor when the lookup fails.
    ''' </summary>
    Public KontrahentPlatnik As CDNHeal.IKontrahent
    Public KontrahentOdbiorca As CDNHeal.IKontrahent

    Public GenerujDokumenty_BLAD As Boolean = False

    ''' <summary>
    ''' Must be filled before Generuj_Dokumenty runs; its Dokumenty_HA items are read in order, and
    ''' consecutive items with the same Numer_Pelny end up in one document.
    ''' </summary>
    Public _DokumentyHA As Dokumenty_HA_Class = Nothing
    Public _DokumentHA As Dokument_HA_Class = Nothing
    Public _PozycjaHA As Dokument_HA_Class.Pozycja_HA = Nothing

    Public _Atrybuty_Poz As Atrybuty_Class = Nothing
    Public _Atrybut_Poz As Atrybuty_Class.Atrybut = Nothing

    Public _DataTable_Kolumny = New System.Data.DataTable


    ''' <summary>
    ''' Key is the source order number (NumerObcy), value is the saved document's full number;
    ''' Zapis_Sesji fills it and Zapisz_Potwierdzenia_Importu_Zlecen reads it, and Generuj_Dokumenty
    ''' empties it at the start of each run.
    ''' </summary>
    Private Lista_Potwierdzen_Importu_Zlecen As New Dictionary(Of String, String)
    Private Sub Zapisz_Potwierdzenia_Importu_Zlecen()

        Form_Status_Dodaj_Opis("#SZapis do arkusza...", False, "", False, False)
        TSL_Status_Ustaw_IkoneTekst(Form1, My.Resources.ZAPISZ_OK_16x16, "Zapis do arkusza...", False, False)

        ' Workbooks loaded from Google are not written to; only a message is shown.
        If JK_Google.Otwarto_Z_Google = False Then

            Dim ExcelApp = New JK_ExcelApp_Class
            If ExcelApp.OpenSheet(Form1.OpenFileDialog1.FileName, "") Then


                'Otwarcie właściwego arkusza
                Dim SheetIndex = 1
                ' Removes apostrophes and then the last character of the combo text, e.g.
                ' "'Arkusz1$'" becomes "Arkusz1$" and then "Arkusz1", which is the name compared
                ' with each sheet name.
                Dim SheetName As String = Form1.ComboBox_Arkusz.Text.Trim.Replace("'", "")
                SheetName = Strings.Mid(SheetName, 1, Len(SheetName) - 1)


                'Określenie indeksu arkusza o nazwie
                For SheetIndex = 1 To ExcelApp.xlapp.Sheets.Count


                    Dim SName As String = ExcelApp.xlapp.Sheets.Item(SheetIndex).Name

                    If SName = SheetName Then
                        Exit For
                    End If


                Next

                ' Despite its name, this value is the range address of the header row; each column
                ' of that range is searched for a header text.
                Dim Nr_Kolumna As String = Rejestr_Odczytaj("Wiersz arkusza zawierjący nagłówki kolumn", False).ToString.Trim
                Dim Kolumna As String = Rejestr_Odczytaj("Mapowanie kolumn nagłówka Nr zamowienia klientai", False).ToString.Trim


                ExcelApp.xlapp.Sheets(SheetIndex).Select()
                'Przejście do właściwej komórki
                ExcelApp.xlcell = ExcelApp.xlapp.ActiveSheet.Range(Nr_Kolumna).Columns
                Dim i_kolumna As Integer = 1
                For i_kolumna = 1 To ExcelApp.xlcell.Count
                    ' i_kolumna becomes the position, within the header range, of the column whose
                    ' header equals the mapped order-number header.
                    If ExcelApp.xlcell.Cells.Item(i_kolumna).Text = Kolumna Then
                        Exit For
                    End If
                Next

                Dim Nr_Kolumna_Nr_RO As String = Rejestr_Odczytaj("Mapowanie kolumn - kolumna do zapisu numero RO", False).ToString.Trim
                'Przejście do właściwej komórki
                ExcelApp.xlcell = ExcelApp.xlapp.ActiveSheet.Range(Nr_Kolumna).Columns
                Dim i_kolumna_Nr_RO As Integer = 1
                For i_kolumna_Nr_RO = 1 To ExcelApp.xlcell.Count
                    ' The same search finds the column that receives the document number, again as
                    ' a position within the header range.
                    If ExcelApp.xlcell.Cells.Item(i_kolumna_Nr_RO).Text = Nr_Kolumna_Nr_RO Then
                        Exit For
                    End If
                Next


                Dim Zakres_wierszy As String = Rejestr_Odczytaj("Zakres wierszy zawierający dane", False).ToString
                ' Cells.Item(row, col) on this range counts from its top-left cell, so the header
                ' range and the data range must start in the same column for the positions found
                ' above to point to the right cells.
                ExcelApp.xlcell = ExcelApp.xlapp.ActiveSheet.Range(Zakres_wierszy)

                Dim i_wiersz As Integer = 1
                For i_wiersz = 1 To ExcelApp.xlcell.Rows.Count

                    ' Each data row is compared with every saved order number; the first match
                    ' writes the value and leaves only the inner loop, and rows with no match stay
                    ' unchanged.
                    For Each zamowienie In Lista_Potwierdzen_Importu_Zlecen
                        Dim zamowienie_txt = ExcelApp.xlcell.Cells.Item(i_wiersz, i_kolumna).text

                        If zamowienie_txt = zamowienie.Key Then

                            Form_Status_Dodaj_Opis("Zapisuję numer RO: " & zamowienie.Value, False, "", False, False)
                            TSL_Status_Ustaw_IkoneTekst(Form1, My.Resources.STOPY_16x16, "Zapisuję numer RO: " & zamowienie.Value, False, False)

                            ExcelApp.xlcell.Cells(i_wiersz, i_kolumna_Nr_RO).value = zamowienie.Value
                            Exit For
                        End If

                    Next

                Next


                ' Save_And_Close_ExcelFile closes the workbook and quits Excel whether or not the
                ' save succeeds, so ExcelApp is not used after this.
                If ExcelApp.Save_And_Close_ExcelFile = False Then
                    Form_Status_Dodaj_Opis("#CBłąd zapisu do arkusza!", False, "", False, False)
                    TSL_Status_Ustaw_IkoneTekst(Form1, My.Resources.META_CZERWONA_16x16, "Błąd zapisu do arkusza!", False, False)
                Else

                    Form_Status_Dodaj_Opis("#ZZapisano zmiany do arkusza.", False, "", False, False)
                    TSL_Status_Ustaw_IkoneTekst(Form1, My.Resources.META_ZIELONA_16x16, "Zapisano zmiany do arkusza.", False, False)

                End If


            Else
                Form_Status_Dodaj_Opis("#CBłąd otwarcia arkusza do zapisu!", False, "", False, False)
                TSL_Status_Ustaw_IkoneTekst(Form1, My.Resources.META_CZERWONA_16x16, "Błąd otwarcia arkusza do zapisu!", False, False)
            End If


        Else
            JK_Komunikat(_Tlo.Czerwony, _Ikona.Uwaga, "", "||Jeszcze nie aktualizuje arkusza GOOGLE!")
        End If

    End Sub


    ''' <summary>
    ''' rDokument is late-bound and must expose NumerObcy and NumerPelny; the pair is recorded only
    ''' when Save does not throw.
    ''' </summary>
    Public Sub Zapis_Sesji(rDokument)
        LOG_Zapisz_do_LOGu("Zapisuję do bazy...", "", "Ścieżka do plików LOG")

        Try
            JK_OPT_Sesja.Save()

            ' The first saved document for an order number wins; later duplicates are skipped, so
            ' Add never meets an existing key.
            If Lista_Potwierdzen_Importu_Zlecen.ContainsKey(rDokument.NumerObcy) = False Then
                Lista_Potwierdzen_Importu_Zlecen.Add(rDokument.NumerObcy, rDokument.NumerPelny)
            End If

        Catch ex As Exception
            _Bledy_Obsluga_Komunikatow_Catch("Błąd!", ex, _Tlo.Czerwony, _Ikona.Uwaga)
        End Try

        LOG_Zapisz_do_LOGu("Zapisano do bazy.", "", "Ścieżka do plików LOG")
    End Sub

    Public Function Generuj_Dokumenty(Optional Forma_Wolajaca As Form_Pusta = Nothing) As Boolean
        Dim Wynik As Boolean = False
        Dim Zapis_Potwierdzen_Rozpoczety As Boolean = False

        ' A fresh list per run keeps pairs from an earlier run out of the sheet write.
        Lista_Potwierdzen_Importu_Zlecen = New Dictionary(Of String, String)

        Try
            ' If login fails, the Else branch only shows the error status, and Wynik stays False.
            If JK_CDN_Logowanie_OPT("KB;HA", Nothing, New CDNBase.Application, JK_OPT_Login, False, Nothing, False) Then

                'Sprawdzenie licencji
                If _Czy_Wersja_Demo Then Form_Status_Dodaj_Opis("#CWersja DEMO zapisuje tylko 2 dokumenty!", False, "", False, False)
                'Pobranie opcji
                Dim _Licznik As Integer = 0
                Dim Numer_obcy As String = ""
                Dim Czy_Zapisac_Dokument As Boolean = True
                ' Options are compared as trimmed upper case against "TAK", so "tak" or " Tak "
                ' also enable them.
                Dim Czy_Do_Bufora As Boolean = Rejestr_Odczytaj("Czy zapisywać dokumenty do Bufora <Tak/Nie>", False).ToString.Trim.ToUpper = "TAK"

                Dim Kod_Kontrahenta_Jednorazowego As String = Rejestr_Odczytaj("Kod kontrahenta jednorazowego", False).ToString.Trim
                Dim Zakladaj_wiele_atrybutow As Boolean = Rejestr_Odczytaj("Zakładaj wiele atrybutów dokumentu jeżeli wartość jest dłuższa niż 1024 znaków <Tak/Nie>", False).ToString.Trim.ToUpper = "TAK"
                Dim Zakladaj_wiele_atrybutow_Pozycje As Boolean = Rejestr_Odczytaj("Zakładaj wiele atrybutów pozycji jeżeli wartość jest dłuższa niż 100 znaków <Tak/Nie>", False).ToString.Trim.ToUpper = "TAK"

                Dim Typ_Dokumentu As String = Rejestr_Odczytaj("Symbol dokumentu RO", False).ToString.Trim.ToUpper

                JK_OPT_Sesja = JK_OPT_Login.CreateSession()
                Kontrahenci = JK_OPT_Sesja.CreateObject("CDN.Kontrahenci", Nothing)
                ' Clearing the session makes the save check on the first item fail, so nothing is
                ' saved before the first document has been built.
                JK_OPT_Sesja = Nothing

                Dim Liczba_Dokumentow = _DokumentyHA.Dokumenty_HA.Count
                For Each dokument In _DokumentyHA.Dokumenty_HA

                    _Licznik += 1
                    ' A new document starts only when Numer_Pelny differs from the previous
                    ' item's; e.g. items A, A, B give two documents, the first with the positions
                    ' of both A items.
                    If Numer_obcy <> dokument.Numer_Pelny Then

                        'Jesli jest to kolejne WZ to Zapisuje poprzedni dokument
                        If Not (IsNothing(JK_OPT_Sesja)) And Czy_Zapisac_Dokument Then

                            Form_Status_Dodaj_Opis("Zapisuję dokument do bazy...", False, "", False, False)
                            TSL_Status_Ustaw_IkoneTekst(Forma_Wolajaca, My.Resources.Zapisz_do_Optimy_24x24, "Zapisuję dokument do bazy...", False, False)
                            Application.DoEvents()

                            Faktura.Bufor = IIf(Czy_Do_Bufora, 1, 0)
                            Zapis_Sesji(Faktura)
                            ' Clearing the flag after a save stops the code after the loop from
                            ' saving the same document again when the demo limit ends the loop.
                            Czy_Zapisac_Dokument = False
                            Form_Status_Dodaj_Opis("#NZapisano dokument: " & Faktura.NumerPelny, False, "", False, False)
                            TSL_Status_Ustaw_IkoneTekst(Forma_Wolajaca, My.Resources.ZAPISZ_OK, "Zapisano dokument: " & Faktura.NumerPelny, False, False)
                            Application.DoEvents()
                        End If

                        If _Czy_Wersja_Demo = True Then
                            ' _Licznik counts source items, not documents, and the check runs
                            ' after the previous document is saved; with items A, B, C, C is item
                            ' 3, so A and B are saved and the loop stops.
                            If _Licznik > 2 Then
                                Form_Status_Dodaj_Opis("#CWersja DEMO zapisuje tylko 2 dokumenty!", False, "", False, False)
                                Exit For
                            End If
                        End If

                        Czy_Zapisac_Dokument = True
                        JK_Redukuj_Pamiec()
                        Numer_obcy = dokument.Numer_Pelny

                        'Otwarcie sesji
                        JK_OPT_Sesja = JK_OPT_Login.CreateSession()
                        ' Each document gets its own session, which stays in JK_OPT_Sesja until
                        ' that document is saved.
                        Kontrahenci = JK_OPT_Sesja.CreateObject("CDN.Kontrahenci", Nothing)
                        Faktury = JK_OPT_Sesja.CreateObject("CDN.DokumentyHaMag", Nothing)
                        Faktura = Faktury.AddNew()

                        Form_Status_Dodaj_Opis("(" & _Licznik & " z " & Liczba_Dokumentow & ") Zakładam dokument do zlecenia: " & dokument.Numer_Pelny & "...", False, "", False, False)
                        TSL_Status_Ustaw_IkoneTekst(Forma_Wolajaca, My.Resources.STOPY_16x16, "(" & _Licznik & " z " & Liczba_Dokumentow & ") Zakładam dokument do zlecenia: " & vbNewLine & dokument.Numer_Pelny, False, False)

                        Faktura.Rodzaj = 308000
                        Faktura.TypDokumentu = 308 'zlecenie sprzedaży

                        Faktura.NumerObcy = Numer_obcy
                        ' The document definition is chosen by its active symbol from the options,
                        ' with quotes doubled inside the filter; the numerator then numbers the
                        ' document under that definition.
                        Dim DefinicjaDok = JK_OPT_Sesja.CreateObject("CDN.DefinicjeDokumentow").Item("DDf_Nieaktywna = 0 and DDf_Symbol='" & Typ_Dokumentu.Replace("'", "''") & "'")
                        Dim FakturaNumerator As OP_KASBOLib.Numerator = Faktura.Numerator
                        FakturaNumerator.DefinicjaDokumentu = DefinicjaDok

                        ' The sale date is the moment of import, while the issue date comes from
                        ' the source operation date.
                        Faktura.DataSprzedazy = Now
                        Faktura.DataWys = dokument.Data_Operacji

                        'PŁATNIK
                        If (dokument.Platnik.Kod & "") <> "" Then
                            Try
                                ' If no contractor has this code, Item throws, and the Catch uses
                                ' the one-time contractor and keeps the source code as the payer's
                                ' name.
                                KontrahentPlatnik = Kontrahenci.Item("Knt_Kod = '" & dokument.Platnik.Kod.Replace("'", "''") & "'")
                                Faktura.Podmiot = KontrahentPlatnik
                            Catch ex As Exception
                                Form_Status_Dodaj_Opis_Debug("#CBłąd! " & ex.Message, False, "", False)
                                KontrahentPlatnik = Kontrahenci.Item(" Knt_Kod = '" & Kod_Kontrahenta_Jednorazowego.Replace("'", "''") & "' ")
                                Faktura.Podmiot = KontrahentPlatnik
                                Faktura.PodNazwa1 = dokument.Platnik.Kod
                            End Try
                        Else
                            KontrahentPlatnik = Kontrahenci.Item(" Knt_Kod = '" & Kod_Kontrahenta_Jednorazowego.Replace("'", "''") & "' ")
                            Faktura.Podmiot = KontrahentPlatnik
                        End If

                        'ODBIORCA
                        oo()
                        If (dokument.Odbiorca.Kod & "") <> "" Then
                            Try
                                ' The recipient uses the same fallback as the payer, placing the
                                ' source code in OdbNazwa1.
                                KontrahentOdbiorca = Kontrahenci.Item("Knt_Kod = '" & dokument.Odbiorca.Kod.Replace("'", "''") & "'")
                                Faktura.Odbiorca = KontrahentOdbiorca
                            Catch ex As Exception
                                KontrahentOdbiorca = Kontrahenci.Item(" Knt_Kod = '" & Kod_Kontrahenta_Jednorazowego.Replace("'", "''") & "' ")
                                Faktura.Odbiorca = KontrahentOdbiorca
                                Faktura.OdbNazwa1 = dokument.Odbiorca.Kod
                            End Try
                        Else
                            KontrahentOdbiorca = Kontrahenci.Item(" Knt_Kod = '" & Kod_Kontrahenta_Jednorazowego.Replace("'", "''") & "' ")
                            Faktura.Odbiorca = KontrahentOdbiorca
                            Faktura.OdbNazwa1 = dokument.Odbiorca.Kod
                        End If

                        ' This runs after both contractors are set, so PodNipKraj already holds
                        ' the payer's value when it is copied.
                        If Faktura.Export = 10 And Faktura.OdbNipKraj = "" Then
                            Faktura.OdbNipKraj = Faktura.PodNipKraj
                        End If

                        Form_Status_Dodaj_Opis_Debug("#S     Wybrany odbiorca: [" & Faktura.Podmiot.Akronim & "] " & Faktura.Podmiot.Nazwa1, False, "", False)

                        ' Only a non-empty currency other than PLN is looked up; otherwise the
                        ' document keeps the currency it was created with.
                        If IsNothing(dokument.Waluta) = False Then
                            If dokument.Waluta.Trim <> "PLN" And dokument.Waluta.Trim <> "" Then
                                Dim Waluta = JK_OPT_Sesja.CreateObject("CDN.Waluty").Item("WNa_Nieaktualizowana = 0 and WNa_Symbol='" & dokument.Waluta.Replace("'", "''") & "'")
                                Faktura.Waluta = Waluta
                            End If
                        End If

                        ' Appending "" turns a Nothing description into an empty string before
                        ' ToUpper.
                        Faktura.Uwagi = (dokument.Opis & "").ToUpper.Trim
                        Faktura.TypNB = dokument.Typ_NB

                        'POBIERANIE ATRYBUTÓW DOKUMENTU
                        JK_OPT_Dodaj_Atrybuty_Do_Obiektu_HA(Faktura, JK_OPT_Dodaj_Atrybut_Do_Obiektu_HA_Enum_TypObiektu.Dokument, Zakladaj_wiele_atrybutow, dokument.Atrybuty, Form1, True)

                    End If

                    'DODANIE POZYCJI

                    Dim DodanoPozycje As Boolean = JK_OPT_Dodaj_Pozycje_HA2(JK_OPT_Sesja, Faktura, dokument.Pozycje, Form1, Zakladaj_wiele_atrybutow_Pozycje, True, False)


                    ' Positions are added for every item, including those that continue the
                    ' current document; one failed item marks the whole document as unsaved until
                    ' the next number resets the flag.
                    If DodanoPozycje = False Then
                        'Wystąpiły błędy przy pobieraniu danych

                        Czy_Zapisac_Dokument = False

                    End If

                Next

                'Zapisanie ostatniego dokumentu (jeżeli zostanie przerwana pętla)
                If Not (IsNothing(JK_OPT_Sesja)) And Czy_Zapisac_Dokument Then
                    ' Reached after the loop ends normally or through the demo limit; in the demo
                    ' case the flag is already False, so only an unsaved last document is written
                    ' here.
                    Form_Status_Dodaj_Opis_Debug("Zapisuję dokument do bazy...", False, "", False)
                    Faktura.Bufor = IIf(Czy_Do_Bufora, 1, 0)
                    Zapis_Sesji(Faktura)
                    Form_Status_Dodaj_Opis("#NZapisano dokument " & Faktura.NumerPelny, False, "", False, False)
                End If

                'Zamknięcie połączenia z Optimą
                Try : Wylogowanie(Nothing, False) : Catch ex As Exception : End Try

                ' Set before the write so that, if the sheet write itself throws, the Catch does
                ' not start it a second time.
                Zapis_Potwierdzen_Rozpoczety = True
                Zapisz_Potwierdzenia_Importu_Zlecen()

                Form_Status_Dodaj_Opis("#ZKoniec importu.", False, "", False, False)
                TSL_Status_Ustaw_IkoneTekst(Forma_Wolajaca, My.Resources.META_ZIELONA_32x32, "Koniec importu.", False, False)
                Application.DoEvents()

                Wynik = True
                ' This return skips the logout after the Try, which has already run above.
                Return Wynik

            Else
                TSL_Status_Ustaw_IkoneTekst(Forma_Wolajaca, My.Resources.META_CZERWONA_32x32, "Koniec importu (z błędami).", False, False)

            End If

        Catch ex As Exception
            _Bledy_Obsluga_Komunikatow_Catch("#CBłąd!", ex, _Tlo.Czerwony, _Ikona.Uwaga)
            ' The numbers of the documents saved before the error still go to the sheet.
            If Zapis_Potwierdzen_Rozpoczety = False Then Zapisz_Potwierdzenia_Importu_Zlecen()
        End Try

        'Zamknięcie połączenia z Optimą
        Try : Wylogowanie(Nothing, False) : Catch ex As Exception : End Try

        ' False when login failed or an exception was caught.
        Return Wynik
    End Function


    ''' <summary>
    ''' Wraps a hidden Excel instance; Save_And_Close_ExcelFile or SaveAs_And_Close_ExcelFile ends
    ''' it, whether the save succeeds or fails.
    ''' </summary>
    Public Class JK_ExcelApp_Class
        Public xlapp As Microsoft.Office.Interop.Excel.Application
        Public xlbook As Microsoft.Office.Interop.Excel.Workbook
        Public xlsheet As Microsoft.Office.Interop.Excel.Worksheet
        Public xlcell As Microsoft.Office.Interop.Excel.Range

        ''' <summary>
        ''' Starts a hidden Excel with alerts off and opens the workbook for writing with the given
        ''' password; on failure it quits the instance it started and returns False.
        ''' </summary>
        Public Function OpenSheet(ByVal FileName As String, ByVal password As String) As Boolean

            Try


                xlapp = New Microsoft.Office.Interop.Excel.Application
                xlapp.Visible = False
                xlapp.DisplayAlerts = False

                xlbook = xlapp.Workbooks.Open(FileName, , False, , password)
                ' xlsheet is always the first sheet; callers choose another sheet by selecting it
                ' through xlapp.
                xlsheet = xlapp.Sheets(1)


                Return True

            Catch ex As Exception

                _Bledy_Obsluga_Komunikatow_Catch("#CBłąd! (JK_ExcelApp.OpenSheet) ", ex, _Tlo.Czerwony, _Ikona.Uwaga)
                If xlapp IsNot Nothing Then xlapp.Quit()

                Return False

            End Try
        End Function

        ''' <summary>
        ''' row and col are sheet coordinates on the selected sheet, not offsets within a range; the
        ''' written cell is also set to bold.
        ''' </summary>
        Public Function WriteCell(ByVal SheetIndex As Integer, ByVal row As Integer, ByVal col As Integer, ByVal txt As String) As Boolean

            Try

                xlapp.Sheets(SheetIndex).Select()
                xlcell = xlapp.ActiveSheet.Cells(row, col)
                xlcell.Value = txt

                xlapp.ActiveSheet.Cells(row, col).font.bold = True

                oo()

                Return True

            Catch ex As Exception

                oo()

                _Bledy_Obsluga_Komunikatow_Catch("#CBłąd! (JK_ExcelApp.WriteCell) ", ex, _Tlo.Czerwony, _Ikona.Uwaga)
                Return False

            End Try

        End Function

        Public Function SaveAs_And_Close_ExcelFile(FileName As String) As Boolean
            ' Alerts are turned off so Excel does not stop on a prompt, for example when the
            ' target file already exists.
            xlapp.DisplayAlerts = False

            Try

                xlapp.ActiveWorkbook.SaveAs(FileName)

            Catch ex As Exception

                _Bledy_Obsluga_Komunikatow_Catch("#CBłąd! (JK_ExcelApp.saveAs_And_Close_ExcelFile) ", ex, _Tlo.Czerwony, _Ikona.Uwaga)
                ' On failure the workbook is closed and Excel quits before False is returned, so
                ' the instance is not left running.
                xlbook.Close()
                xlapp.Quit()

                Return False

            End Try

            xlbook.Close()

            xlapp.Quit()

            ' Dropping the reference and forcing a collection lets the Excel object be collected
            ' right after Quit.
            xlapp = Nothing
            GC.Collect()

            Return True
        End Function

        Public Function Save_And_Close_ExcelFile() As Boolean

            xlapp.DisplayAlerts = False

            Try

                ' Save writes to the file the workbook was opened from, keeping its name and
                ' format.
                xlapp.ActiveWorkbook.Save()

            Catch ex As Exception

                _Bledy_Obsluga_Komunikatow_Catch("#CBłąd! (JK_ExcelApp.save_And_Close_ExcelFile) ", ex, _Tlo.Czerwony, _Ikona.Uwaga)
                xlbook.Close()
                xlapp.Quit()
                Return False

            End Try

            xlbook.Close()
            xlapp.Quit()

            xlapp = Nothing
            GC.Collect()

            Return True
        End Function
    End Class

End Module

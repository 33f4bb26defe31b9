''' <summary>RO documents created in Optima (the stand-in over the company database).</summary>
Public Class Testy_Optima

    ''' <summary>
    ''' Runs a query on the company database and joins each row's values with single spaces, so a
    ''' whole result is compared as an array of strings. A null becomes an empty string, which
    ''' leaves two spaces in a row.
    ''' </summary>
    Private Shared Function Wiersze(Sql As String) As String()
        Return Zapytanie(Sql).Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", r.ItemArray)).ToArray
    End Function

    ''' <summary>
    ''' Writes the two parameters the save reads: whether RO documents go to the buffer
    ''' ("Tak"/"Nie"), and whether sheet values are net or gross.
    ''' </summary>
    Private Shared Sub Ustaw(Bufor As String, Wartosci As String)
        JK_Rejestry.Rejestr_Zapisz("Czy zapisywać dokumenty do Bufora <Tak/Nie>", Bufor)
        JK_Rejestry.Rejestr_Zapisz("Wartości w arkuszu są wartościami:", Wartosci)
    End Sub

    <Fact>
    Public Sub Zapis_Tworzy_Dokumenty_RO_Z_Arkusza_Google()
        ' Loads the Google sample with the buffer on and net values, then saves. Of the three
        ' orders only RO/1/2026 and RO/2/2026 are written, in TrN_TrNID order.
        W_Programie(Sub(Program)
                        Zaladuj_Baze()
                        Ustaw("Tak", "Netto")
                        Ustaw_Google("arkusz-zamowien")
                        Program.Button_Wczytaj_Google.PerformClick()
                        Dim Komunikaty = Z_Oknami(Of Form_Komunikat)(Sub() Program.Button_Zapisz.PerformClick())

                        ' Three orders, two saved in the demo version; an unknown buyer code becomes the one-off contractor's name.
                        Assert.Equal({"RO/1/2026 ZAM/001 KLIENT1 = ODBIORCA1 = EUR 1 1", "RO/2/2026 ZAM/002 !NIEOKREŚLONY! NOWY_KLIENT !NIEOKREŚLONY!  PLN 1 1"},
                                     Wiersze("SELECT TrN_NumerPelny, TrN_NumerObcy, p.Knt_Kod, CASE WHEN TrN_PodNazwa1 = p.Knt_Nazwa1 THEN '=' ELSE TrN_PodNazwa1 END, o.Knt_Kod, " &
                                             "CASE WHEN TrN_OdbNazwa1 = o.Knt_Nazwa1 THEN '=' ELSE TrN_OdbNazwa1 END, TrN_Waluta, TrN_Bufor, TrN_TypNB FROM cdn.TraNag " &
                                             "JOIN cdn.Kontrahenci p ON p.Knt_KntID = TrN_PodID JOIN cdn.Kontrahenci o ON o.Knt_KntID = TrN_OdbID ORDER BY TrN_TrNID"))
                        ' The items of RO/1/2026 keep the sheet order: the main item, then the two
                        ' services that follow it, then the second item, each with its loaded
                        ' quantity and net price.
                        Assert.Equal({"99999BS 12,5 3,13", "Kod w Optimie 1 50", "Kod w Optimie 1 15,5", "99999BW 2 10,01"},
                                     Wiersze("SELECT Twr_Kod, TrE_Ilosc, TrE_Cena0WD FROM cdn.TraElem JOIN cdn.Towary ON Twr_TwrId = TrE_TwrId " &
                                             "JOIN cdn.TraNag ON TrN_TrNID = TrE_TrNId WHERE TrN_NumerPelny = 'RO/1/2026' ORDER BY TrE_TrEID"))
                        ' The attributes of the lowest element id, in insertion order, hold the
                        ' text values taken from the mapped columns.
                        Assert.Equal({"Tydzień wykonania 51", "GATUNEK/GRADE 42CrMo4", "WYM1_ZEWN 100", "WAGA/WEIGHT 12.5"},
                                     Wiersze("SELECT DeA_Kod, DAt_WartoscTxt FROM cdn.DokAtrybuty JOIN cdn.DefAtrybuty ON DeA_DeAID = DAt_DeAID " &
                                             "WHERE DAt_TrEID = (SELECT MIN(TrE_TrEID) FROM cdn.TraElem) ORDER BY DAt_DAtID"))
                        Assert.Contains("Wersja DEMO zapisuje tylko 2 dokumenty!", Status())
                        Assert.Contains("Koniec importu.", Status())
                        ' The texts come from the modal messages closed during the save.
                        Assert.Contains(Komunikaty, Function(k) k.Contains("Jeszcze nie aktualizuje arkusza GOOGLE!"))
                    End Sub)
    End Sub

    <Fact>
    Public Sub Dokument_Z_Nieznanym_Towarem_Pominiety_Bufor_I_Brutto_Z_Parametrow()
        ' With the buffer off and gross values, the document whose item code is not in the
        ' database is left out. Order B alone becomes RO/1/2026, with TrN_Bufor 0 and TrN_TypNB 2,
        ' and the status window names the missing code.
        W_Programie(Sub(Program)
                        Zaladuj_Baze()
                        Ustaw("Nie", "Brutto")
                        Try
                            Wczytaj_Z_Google(Program, "bledny-towar", Wiersz("1", "A", "BRAK_TOWARU"), Wiersz("1", "B", "TOWAR1"))
                            Z_Oknami(Of Form_Komunikat)(Sub() Program.Button_Zapisz.PerformClick())

                            Assert.Equal({"RO/1/2026 B 0 2"}, Wiersze("SELECT TrN_NumerPelny, TrN_NumerObcy, TrN_Bufor, TrN_TypNB FROM cdn.TraNag"))
                            Assert.Contains("BRAK_TOWARU", Status())
                        Finally
                            ' Parameters live in a store shared by every test run on the same
                            ' program window, so the defaults go back even when an assert fails.
                            Ustaw("Tak", "Netto")
                        End Try
                    End Sub)
    End Sub

End Class

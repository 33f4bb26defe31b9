''' <summary>Orders read from a Google Sheet (through the stand-in) into documents, and the sheet written back.</summary>
Public Class Testy_Google

    ''' <summary>
    ''' Flattens an item into code, quantity, "x", net price, description and its attributes as
    ''' Kod=Wartosc joined by semicolons, so one string comparison checks the whole item. An
    ''' attribute with an empty value still shows as "Kod=" at the end.
    ''' </summary>
    Private Shared Function Opis(Pozycja As Dokument_HA_Class.Pozycja_HA) As String
        Return Pozycja.KodTowaru & " " & Pozycja.Ilosc & " x " & Pozycja.CenaWWD & " " & Pozycja.Opis & " " &
            String.Join(";", Pozycja.Atrybuty.Atrybuty.Select(Function(a) a.Kod & "=" & a.Wartosc))
    End Function

    <Fact>
    Public Sub Przycisk_Google_Wczytuje_Arkusz_Przykladowy()
        ' Loads the sheet "arkusz-zamowien" through the Google button with the default range
        ' A4:DA9, then checks the documents built, the grid bound to them, and the message window
        ' left behind.
        W_Programie(Sub(Program)
                        Ustaw_Google("arkusz-zamowien")
                        Program.Button_Wczytaj_Google.PerformClick()

                        Assert.Equal("Plik wczytany.", Program.TSL_Status.Text)
                        Assert.True(Program.Button_Zapisz.Enabled)
                        ' The load leaves its message window shown without a dialog. Z_Oknami only
                        ' handles modal windows, so it is not used here and the window stays open.
                        Assert.Contains(Application.OpenForms.OfType(Of Form_Komunikat), Function(k) k.Visible And Not k.Modal)
                        Dim Dokumenty = GenerujDokumenty._DokumentyHA.Dokumenty_HA
                        Assert.Equal({"ZAM/001", "ZAM/002", "ZAM/004"}, Dokumenty.Select(Function(d) d.Numer_Pelny))
                        ' The grid holds one row per document, in the same order, read through the
                        ' formatted value of the Numer_Pelny column.
                        Assert.Equal({"ZAM/001", "ZAM/002", "ZAM/004"}, Program.DGV.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells("Numer_Pelny").FormattedValue))
                        Assert.Equal("KLIENT1 ODBIORCA1 EUR 2026-12-20 Netto", String.Join(" ", Dokumenty(0).Platnik.Kod, Dokumenty(0).Odbiorca.Kod, Dokumenty(0).Waluta, Dokumenty(0).Data_Operacji.ToString("yyyy-MM-dd"), Dokumenty(0).Typ_NB))
                        ' By weight (price per kg, total kg), rounded away from zero; the services follow their item in
                        ' the fixed order; attributes only for the mapped columns present.
                        Assert.Equal({"99999BS 12,5 x 3,13 fi 100 x 50" & vbCrLf & "cięcie na wymiar Tydzień wykonania=51;GATUNEK/GRADE=42CrMo4;WYM1_ZEWN=100;WAGA/WEIGHT=12.5",
                                      "Kod w Optimie 1 x 50 Atest 3.1 + twardość ",
                                      "Kod w Optimie 1 x 15,5 Badanie PT ",
                                      "99999BW 2 x 10,01 fi 80 x 40 Tydzień wykonania=52;GATUNEK/GRADE=S355;WYM1_ZEWN=80;WAGA/WEIGHT="},
                                     Dokumenty(0).Pozycje.Select(AddressOf Opis))
                        ' A buyer code unknown to the company database is kept as the payer code
                        ' instead of stopping the document.
                        Assert.Equal("NOWY_KLIENT", Dokumenty(1).Platnik.Kod)
                        Assert.Equal({"TOWAR1 3 x 7,5", "Kod w Optimie 1 x 120"}, Dokumenty(1).Pozycje.Select(Function(p) p.KodTowaru & " " & p.Ilosc & " x " & p.CenaWWD))
                    End Sub)
    End Sub

    <Fact>
    Public Sub Wiersze_Pominiete_I_Grupowane_Po_Kolejnych_Numerach()
        W_Programie(Sub(Program)
                        ' Rows are skipped when Zlecenie is not "1" (here "0" and empty), and the
                        ' Z row, whose only difference is a filled Nr RO, is skipped too. Only
                        ' consecutive rows with the same number share a document. The last "A",
                        ' which comes after "B", therefore starts a new one, giving A with 2
                        ' items, then B with 1, then A with 1.
                        Wczytaj_Z_Google(Program, "reguly",
                                         Wiersz("1", "A", "TOWAR1", "Alloy", "S355"),
                                         Wiersz("1", "A", "TOWAR1"),
                                         Wiersz("0", "X", "TOWAR1"),
                                         Wiersz("", "Y", "TOWAR1"),
                                         Wiersz("1", "Z", "TOWAR1", "Nr RO", "RO/1/2026"),
                                         Wiersz("1", "B", "TOWAR1"),
                                         Wiersz("1", "A", "TOWAR1"))

                        Dim Dokumenty = GenerujDokumenty._DokumentyHA.Dokumenty_HA
                        Assert.Equal({"A 2", "B 1", "A 1"}, Dokumenty.Select(Function(d) d.Numer_Pelny & " " & d.Pozycje.Count))
                        ' Total KG is an empty cell (an attribute with no value); the columns after Alloy are left out by the sheet.
                        Assert.Equal("TOWAR1 1 x 10  GATUNEK/GRADE=S355;WAGA/WEIGHT=", Opis(Dokumenty(0).Pozycje(0)))
                    End Sub)
    End Sub

    <Fact>
    Public Sub Odmowa_Logowania_Google_Zostawia_Zapis_Wylaczony()
        ' A wrong client secret makes the OAuth2 sign-in fail. The status bar reports a load
        ' error, the save button stays disabled, and the status window holds the failure text.
        W_Programie(Sub(Program)
                        Ustaw_Google("arkusz-zamowien", Sekret:="zly-sekret")
                        Program.Button_Wczytaj_Google.PerformClick()

                        Assert.Equal("Błąd wczytania pliku!", Program.TSL_Status.Text)
                        Assert.False(Program.Button_Zapisz.Enabled)
                        Assert.Contains("OAuth2 failed to complete.", Status())
                    End Sub)
    End Sub

    <Fact>
    Public Sub Update_Zapisuje_Dwie_Komorki_Arkusza()
        W_Programie(Sub(Program)
                        ' Keeps the stored sheet from before the update, so the cells written can
                        ' be compared against it.
                        Dim Przed = Odczytaj_Arkusz("arkusz-zamowien")
                        Dim Token As New JK_Google.Sheets_OAuth2_Token_Class With {._GOOGLE_CLIENT_ID = KLIENT, ._GOOGLE_CLIENT_SECRET = SEKRET,
                            ._GOOGLE_Sheet_ID = "arkusz-zamowien", .Nazwa_Arkusza = "MAIN CALCULATOR SHEET", .Zakres_Danych = "A4:DA9"}
                        ' Gets a token directly, without the form, for the sheet and range set
                        ' above. Wynik must be true before Update may use it.
                        Token = JK_Google.Sheets_OAuth2_Get_Token(Token)
                        Assert.True(Token.Wynik)

                        JK_Google.Update(Token)

                        Dim Po = Odczytaj_Arkusz("arkusz-zamowien")
                        ' Rows 7 and 8 of the stored array (indices 6 and 7) get "$120" and
                        ' "$155.50" in their second cell.
                        Assert.Equal("$120", Po(6)(1).ToString)
                        Assert.Equal("$155.50", Po(7)(1).ToString)
                        ' With those two cells patched into the earlier copy, the whole sheet must
                        ' match, which shows that Update writes no other cell.
                        Przed(6)(1) = "$120"
                        Przed(7)(1) = "$155.50"
                        Assert.Equal(Przed.ToString, Po.ToString)
                    End Sub)
    End Sub

End Class

Imports System.IO
Imports ClosedXML.Excel

''' <summary>Orders read from an Excel workbook (OleDb with the ACE provider, on its stand-in) and the RO numbers written back.</summary>
Public Class Testy_Excel

    ''' <summary>Clicks "Otwórz plik do importu" and answers the open dialog with the file, as a user types it; returns the messages closed after it.</summary>
    Private Shared Function Otworz(Program As Form1, Plik As String) As List(Of String)
        Return Z_Oknami(Of Form)(Sub() Program.Button_Wczytaj.PerformClick(),
                                 Sub(Okno)
                                     If TypeOf Okno Is Form_Komunikat Then Okno.Close() : Return
                                     Okno.ActiveControl.Text = Plik
                                     Okno.AcceptButton.PerformClick()
                                 End Sub).Skip(1).ToList
    End Function

    ''' <summary>
    ''' A workbook whose first sheet is "Inne" and whose second, "Zamowienia klienta", holds the headers in row 3 and from row 4
    ''' the rows: order, import flag, item, pieces, price and, where given, currency (else PLN); numbers as numbers.
    ''' </summary>
    Private Shared Function Skoroszyt_Zamowien(ParamArray Wiersze As Object()()) As String
        Dim Plik = Path.Combine(Path.GetTempPath(), "jk_" & Guid.NewGuid.ToString("N") & ".xlsx")
        Using Skoroszyt As New XLWorkbook
            Skoroszyt.AddWorksheet("Inne").Cell(1, 1).Value = "bez zmian"
            Dim Dane = Skoroszyt.AddWorksheet("Zamowienia klienta")
            Dane.Cell(1, 1).Value = "MAIN CALCULATOR SHEET"
            For k = 0 To Naglowki.Length - 1
                Dane.Cell(3, k + 1).Value = Naglowki(k)
            Next
            For r = 0 To Wiersze.Length - 1
                Dim W = Dane.Row(4 + r)
                W.Cell(4).Value = CStr(Wiersze(r)(0))
                If Wiersze(r)(1) IsNot Nothing Then W.Cell(1).Value = CDbl(Wiersze(r)(1))
                W.Cell(2).Value = New Date(2026, 12, 1) : W.Cell(3).Value = New Date(2026, 12, 20)
                W.Cell(5).Value = "KLIENT1" : W.Cell(6).Value = "KLIENT1" : W.Cell(7).Value = If(Wiersze(r).Length > 5, CStr(Wiersze(r)(5)), "PLN")
                W.Cell(8).Value = CStr(Wiersze(r)(2)) : W.Cell(9).Value = CDbl(Wiersze(r)(3)) : W.Cell(10).Value = CDbl(Wiersze(r)(4))
                W.Cell(13).Value = 5.25
            Next
            Skoroszyt.SaveAs(Plik)
        End Using
        Return Plik
    End Function

    ''' <summary>The Nr RO column of the rows from row 4 on, as the saved workbook holds them.</summary>
    Private Shared Function Numery_RO(Plik As String, Wierszy As Integer) As String()
        Using Skoroszyt As New XLWorkbook(Plik)
            Return Enumerable.Range(4, Wierszy).Select(Function(r) Skoroszyt.Worksheet("Zamowienia klienta").Cell(r, 25).GetString).ToArray
        End Using
    End Function

    <Fact>
    Public Sub Zamowienia_Z_Arkusza_Skoroszytu_Zapisane_Z_Numerami_RO()
        W_Programie(Sub(Program)
                        Zaladuj_Baze()
                        JK_Rejestry.Rejestr_Zapisz("Zakres wierszy zawierający dane", "A4:DA9")
                        ' Row 6 is not to be imported; the first order's number has spaces around it.
                        Dim Plik = Skoroszyt_Zamowien({" ZAM/001 ", 1, "TOWAR1", 2, 10.125}, {" ZAM/001 ", 1, "99999BW", 3, 0}, {"ZAM/005", Nothing, "TOWAR1", 1, 1},
                                                      {"ZAM/002", 1, "TOWAR1", 1, 7}, {"ZAM/003", 1, "TOWAR1", 1, 1})

                        Assert.Empty(Otworz(Program, Plik))
                        Assert.Equal({"Inne$", "'Zamowienia klienta$'"}, Program.ComboBox_Arkusz.Items.Cast(Of DataRowView).Select(Function(r) CStr(r("TABLE_NAME"))))
                        Program.ComboBox_Arkusz.SelectedIndex = 1
                        Assert.Empty(Z_Oknami(Of Form_Komunikat)(Sub() Program.Button_WczytajArkusz.PerformClick()))

                        ' Rows grouped by order, prices rounded half away from zero; a finish-machined code takes the machined price.
                        Dim Dokumenty = GenerujDokumenty._DokumentyHA.Dokumenty_HA
                        Assert.Equal({" ZAM/001 ", "ZAM/002", "ZAM/003"}, Dokumenty.Select(Function(d) CStr(d.Numer_Pelny)))
                        Assert.Equal({"TOWAR1 2 10,13", "99999BW 3 5,25"}, Dokumenty(0).Pozycje.Select(Function(p) p.KodTowaru & " " & p.Ilosc & " " & p.CenaWWD))
                        Assert.Equal(New Date(2026, 12, 20), Dokumenty(0).Data_Operacji)
                        Assert.True(Program.Button_Zapisz.Enabled)

                        Z_Oknami(Of Form_Komunikat)(Sub() Program.Button_Zapisz.PerformClick())

                        Assert.Contains("Zapisano zmiany do arkusza.", Status())
                        Assert.Equal({"RO/1/2026", "RO/1/2026", "", "RO/2/2026", ""}, Numery_RO(Plik, 5))
                        Using Skoroszyt As New XLWorkbook(Plik)
                            Assert.Equal(1, Skoroszyt.Worksheet("Inne").CellsUsed.Count)
                        End Using

                        Program.OpenFileDialog1.FileName = Plik & ".brak"
                        Program.Button_Zapisz.Enabled = True
                        Program.Button_Zapisz.PerformClick()
                        Assert.Contains("Błąd otwarcia arkusza do zapisu!", Status())

                        ' The second order's currency is unknown: the import stops there, and the first order's number still goes to the sheet.
                        Zaladuj_Baze()
                        Plik = Skoroszyt_Zamowien({"ZAM/010", 1, "TOWAR1", 1, 1}, {"ZAM/011", 1, "TOWAR1", 1, 1, "XYZ"})
                        Otworz(Program, Plik)
                        Program.ComboBox_Arkusz.SelectedIndex = 1
                        Z_Oknami(Of Form_Komunikat)(Sub() Program.Button_WczytajArkusz.PerformClick())
                        Z_Oknami(Of Form_Komunikat)(Sub() Program.Button_Zapisz.PerformClick())
                        Assert.Equal({"RO/1/2026", ""}, Numery_RO(Plik, 2))
                    End Sub)
    End Sub

    <Fact>
    Public Sub Plik_Ktory_Nie_Jest_Skoroszytem_Zglasza_Blad()
        W_Programie(Sub(Program)
                        Dim Plik = Path.Combine(Path.GetTempPath(), "jk_" & Guid.NewGuid.ToString("N") & ".xlsx")
                        File.WriteAllText(Plik, "to nie jest skoroszyt")

                        Dim Komunikaty = Otworz(Program, Plik)

                        Assert.Contains(Komunikaty, Function(k) k.Contains("Sprawdź czy jest wybrany prawidłowy Typ pliku do importu!"))
                        Assert.Equal("Błąd wczytania pliku!", Program.TSL_Status.Text)
                        Assert.False(Program.Button_Zapisz.Enabled Or Program.GroupBox_XLS.Enabled)
                        Assert.True(Program.Visible)
                    End Sub)
    End Sub

End Class

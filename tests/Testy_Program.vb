''' <summary>The start, the parameters and the contractor picker.</summary>
Public Class Testy_Program

    <Fact>
    Public Sub Start_Otwiera_Okno_Glowne_Z_Naglowkami_Z_Mapowania()
        W_Programie(Sub(Program)
                        ' The window built through the start file's OnCreateMainForm must be the
                        ' project's default Form1 instance, so code that reaches the form through
                        ' My.Forms sees the shown window.
                        Assert.Same(Global.JK_Import_RO_Callanor.My.MyProject.Forms.Form1, Program)
                        Assert.True(Program.Visible)
                        Assert.True(Program.SS_Gorny.Visible And Program.SS_Dolny.Visible)
                        Assert.Equal("RO", JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu RO"))
                        Assert.Equal("Data realizacji", Program.DGV.Columns("Data_Operacji").HeaderText)
                        Assert.Equal("Nr zamowienia klienta", Program.DGV.Columns("Numer_Pelny").HeaderText)
                    End Sub)
    End Sub

    <Fact>
    Public Sub Parametr_Zmieniony_W_Edytorze_Z_Opcji_Jest_Odczytywany()
        W_Programie(Sub(Program)
                        Dim Wybor As Object() = Nothing
                        Try
                            ' Opens the parameter editor from the menu. The step sets the RO
                            ' symbol to "RX" in the grid, copies the choices offered by the buffer
                            ' combo cell, then clicks save.
                            Z_Oknami(Of Form_Parametry)(Sub() Program.TSMI_Parametry.PerformClick(),
                                Sub(Edytor)
                                    For Each Wiersz As DataGridViewRow In Edytor.DGV.Rows
                                        If Wiersz.Cells("Parametr").Value = "Symbol dokumentu RO" Then Wiersz.Cells("Wartosc").Value = "RX"
                                        If Wiersz.Cells("Parametr").Value = "Czy zapisywać dokumenty do Bufora <Tak/Nie>" Then
                                            Wybor = CType(Wiersz.Cells("Wartosc"), DataGridViewComboBoxCell).Items.Cast(Of Object).ToArray
                                        End If
                                    Next
                                    Edytor.Button_Zapisz.PerformClick()
                                End Sub)
                            ' Reading the value back through JK_Rejestry shows that the editor
                            ' writes to the same store the program reads.
                            Assert.Equal("RX", JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu RO"))
                            Assert.Equal({"Tak", "Nie"}, Wybor)
                        Finally
                            ' Puts back the default symbol that other tests and the start test
                            ' expect.
                            JK_Rejestry.Rejestr_Zapisz("Symbol dokumentu RO", "RO")
                        End Try
                    End Sub)
    End Sub

    <Fact>
    Public Sub Form6_Zwraca_Wybranego_Kontrahenta()
        W_Programie(Sub(Program)
                        ' Contractors are read straight from the database ordered by code, the
                        ' order the picker's grid is expected to list them in.
                        Dim Kontrahenci = Zapytanie("SELECT Knt_KntID, Knt_Kod, Knt_Nazwa1 FROM cdn.Kontrahenci ORDER BY Knt_Kod")
                        Dim Okno As New Form6
                        Dim Kody As New List(Of String)
                        Dim OK_Przed_Wyborem As Boolean = True, ID_Widoczne As Boolean = True
                        ' The first dialog records the codes it lists, whether the ID column shows
                        ' and whether OK is enabled, then selects the second row and clicks OK.
                        Z_Oknami(Of Form6)(Sub() Okno.ShowDialog(),
                            Sub(Dialog)
                                Kody.AddRange(Dialog.DGV_DOK.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("DGV_Kod").Value)))
                                ID_Widoczne = Dialog.DGV_ID.Visible
                                OK_Przed_Wyborem = Dialog.Button_OK.Enabled
                                Dialog.DGV_DOK.Rows(1).Selected = True
                                Dialog.Button_OK.PerformClick()
                            End Sub)
                        Assert.Equal(Kontrahenci.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Knt_Kod"))), Kody)
                        ' OK starts disabled until a row is selected, and the ID column is hidden.
                        Assert.False(OK_Przed_Wyborem Or ID_Widoczne)
                        Assert.Equal(CStr(Kontrahenci.Rows(1)("Knt_KntID")), Okno.Wybrane_ID)
                        ' Wybrane_Nazwa is "[code] name"; for example, code K1 and name N1 give
                        ' "[K1] N1".
                        Assert.Equal("[" & Kontrahenci.Rows(1)("Knt_Kod") & "] " & Kontrahenci.Rows(1)("Knt_Nazwa1"), Okno.Wybrane_Nazwa)

                        Dim Dwuklik As New Form6
                        Z_Oknami(Of Form6)(Sub() Dwuklik.ShowDialog(),
                            Sub(Dialog)
                                Dialog.DGV_DOK.Rows(2).Selected = True
                                ' Raises the grid's protected double-click handler through
                                ' reflection for column 1, row 2, with the left button clicked
                                ' twice. The double-click alone, with no OK, must pick that row's
                                ' contractor.
                                GetType(DataGridView).GetMethod("OnCellMouseDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Dialog.DGV_DOK,
                                    {New DataGridViewCellMouseEventArgs(1, 2, 0, 0, New MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0))})
                            End Sub)
                        Assert.Equal(CStr(Kontrahenci.Rows(2)("Knt_KntID")), Dwuklik.Wybrane_ID)

                        Dim Zamkniete As New Form6
                        ' With no step, Z_Oknami simply closes the dialog, and Wybrane_ID keeps
                        ' "-1" when nothing was chosen.
                        Z_Oknami(Of Form6)(Sub() Zamkniete.ShowDialog())
                        Assert.Equal("-1", Zamkniete.Wybrane_ID)
                    End Sub)
    End Sub

End Class

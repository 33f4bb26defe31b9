' Part of the working replacement of the library JK_Bibliotekax_4, written for this project.
''' <summary>
''' The parameter editor: every parameter registered with MyApp_Par_Dodatkowe.AddNew, ordered by
''' group, with its saved value; a choice list where the parameter has one. Zapisz saves them all.
''' </summary>
Public Class Form_Parametry
    Inherits Form

    Public DGV As New DataGridView
    Public WithEvents Button_Zapisz As New Button With {.Text = "Zapisz", .Name = "Button_Zapisz"}
    Public WithEvents Button_Anuluj As New Button With {.Text = "Anuluj", .Name = "Button_Anuluj"}

    Public Sub New()
        Text = "Parametry programu"
        Size = New Size(900, 560)
        StartPosition = FormStartPosition.CenterScreen
        ShowInTaskbar = False

        With DGV
            .Name = "DGV"
            .Dock = DockStyle.Fill
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .RowHeadersVisible = False
            .SelectionMode = DataGridViewSelectionMode.CellSelect
            .Columns.Add(New DataGridViewTextBoxColumn With {.Name = "Grupa", .HeaderText = "Grupa", .ReadOnly = True, .Width = 150})
            .Columns.Add(New DataGridViewTextBoxColumn With {.Name = "Parametr", .HeaderText = "Parametr", .ReadOnly = True, .Width = 380})
            .Columns.Add(New DataGridViewTextBoxColumn With {.Name = "Wartosc", .HeaderText = "Wartość",
                         .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill})
        End With

        For Each P In MyApp_Par_Dodatkowe.Lista.OrderBy(Function(x) x.Grupa)
            Dim Wartosc As String = Rejestr_Odczytaj(P.Nazwa, False).ToString
            Dim Wiersz As New DataGridViewRow
            Wiersz.Cells.Add(New DataGridViewTextBoxCell With {.Value = P.Grupa})
            Wiersz.Cells.Add(New DataGridViewTextBoxCell With {.Value = P.Nazwa})
            If P.Wybor Is Nothing Then
                Wiersz.Cells.Add(New DataGridViewTextBoxCell With {.Value = Wartosc})
            Else
                Dim Lista As New DataGridViewComboBoxCell
                Lista.Items.AddRange(P.Wybor)
                ' A saved value outside the list is offered too, so the cell can show it.
                If Not P.Wybor.Contains(Wartosc) Then Lista.Items.Add(Wartosc)
                Lista.Value = Wartosc
                Wiersz.Cells.Add(Lista)
            End If
            DGV.Rows.Add(Wiersz)
        Next

        Dim Dol As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 40,
            .FlowDirection = FlowDirection.RightToLeft, .Padding = New Padding(4)}
        Button_Zapisz.Size = New Size(100, 28)
        Button_Anuluj.Size = New Size(100, 28)
        Dol.Controls.Add(Button_Anuluj)
        Dol.Controls.Add(Button_Zapisz)
        Controls.Add(DGV)
        Controls.Add(Dol)
        AcceptButton = Button_Zapisz
        CancelButton = Button_Anuluj
    End Sub

    Private Sub Button_Zapisz_Click(sender As Object, e As EventArgs) Handles Button_Zapisz.Click
        DGV.EndEdit()
        For Each Wiersz As DataGridViewRow In DGV.Rows
            Rejestr_Zapisz(Wiersz.Cells("Parametr").Value.ToString, Wiersz.Cells("Wartosc").Value & "")
        Next
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub Button_Anuluj_Click(sender As Object, e As EventArgs) Handles Button_Anuluj.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

End Class

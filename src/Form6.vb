' A picker dialog that fills a grid from Tabela_Select and keeps OK disabled until a row is
' selected. OK or a double-click copies the selected row's ID and a "[code] name" label into the
' public fields, then closes with DialogResult.OK.
Imports JK_Bibliotekax_4

Public Class Form6
    ''' <summary>
    ''' While true, SelectionChanged returns early, so selection changes raised by binding and
    ''' ClearSelection during load leave OK disabled.
    ''' </summary>
    Dim _load As Boolean = True
    ''' <summary>
    ''' Stays "-1" until OK is pressed; the OK handler first resets it to "".
    ''' </summary>
    Public Wybrane_ID As String = "-1"
    Public Wybrane_Nazwa As String = ""

    Private Sub Form6_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        SS_Dolny.Visible = False
        SS_Gorny.Visible = True

        DGV_DOK.AutoGenerateColumns = False
        DGV_DOK.DataSource = Nothing

        Wczytaj_Dane()

        DGV_DOK.ClearSelection()
        Button_OK.Enabled = False

        _load = False
    End Sub

    Private Sub Button_OK_Click(sender As Object, e As EventArgs) Handles Button_OK.Click
        Wybrane_ID = ""
        Wybrane_Nazwa = ""
        If DGV_DOK.SelectedRows.Count > 0 Then
            Wybrane_ID = DGV_DOK.SelectedRows(0).Cells("DGV_ID").Value
            ' For code "A1" and name "Smith", this gives "[A1] Smith".
            Wybrane_Nazwa = "[" & DGV_DOK.SelectedRows(0).Cells("DGV_Kod").Value & "] " & DGV_DOK.SelectedRows(0).Cells("DGV_Nazwa1").Value
        End If

        DialogResult = DialogResult.OK
        Close()
    End Sub

    Sub Wczytaj_Dane()
        DGV_DOK.AutoGenerateColumns = False
        ' With auto-generation off, only the grid's predefined columns display the returned data.
        DGV_DOK.DataSource = Tabela_Select("Knt_Kod , Knt_KntID, Knt_Nazwa1", "CDN.Kontrahenci", "", "Knt_Kod", False, 0)
    End Sub

    Private Sub DGV_DOK_CellMouseDoubleClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DGV_DOK.CellMouseDoubleClick
        If DGV_DOK.SelectedRows.Count > 0 Then
            ' Reuses the OK handler, so a double-click sets the same result fields and
            ' DialogResult.
            Button_OK.PerformClick()
        End If
    End Sub

    Private Sub DGV_DOK_SelectionChanged(sender As Object, e As EventArgs) Handles DGV_DOK.SelectionChanged
        If _load Then
            Return
        End If
        If DGV_DOK.SelectedRows.Count > 0 Then
            Button_OK.Enabled = True
        Else
            Button_OK.Enabled = False
        End If
    End Sub

    Private Sub DGV_DOK_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DGV_DOK.CellContentClick

    End Sub
End Class

' Part of the working replacement of the library JK_Bibliotekax_4, written for this project.
''' <summary>
''' JK_Komunikat: a small coloured message window with an icon and a button; "|" in the text
''' breaks the line.
''' </summary>
Public Module Module_Komunikat

    Public Enum _Tlo
        _Tlo_Czerwone
        _Tlo_Zielone
        Czerwony
        Zielone_Tlo_Biale_Obramowanie
    End Enum

    Public Enum _Ikona
        Blad
        Informacja
        Uwaga
        Alert_Ikona
    End Enum

    ''' <summary>
    ''' Zamknij gives the button the default text "Zamknij", others "OK". Brak (also what Nothing
    ''' gives) is what every call passes for the second button, which is never shown.
    ''' </summary>
    Public Enum _Button_Ikona
        Brak = 0
        Blad
        Zamknij
    End Enum

    ''' <summary>
    ''' Shows the message. Czekaj: True waits (modal) and returns the button's result; False shows
    ''' it and returns DialogResult.None at once. The second button, time limit, width, details, owner
    ''' and image are accepted for the caller's sake and not used.
    ''' </summary>
    Public Function JK_Komunikat(Tlo As _Tlo, Ikona As _Ikona, Tytul As String, Tekst As String,
                                 Optional Przycisk1_Tekst As String = "",
                                 Optional Przycisk1_Ikona As _Button_Ikona = _Button_Ikona.Zamknij,
                                 Optional Przycisk2_Tekst As String = "",
                                 Optional Przycisk2_Ikona As _Button_Ikona = _Button_Ikona.Brak,
                                 Optional Czekaj As Boolean = True,
                                 Optional Limit_Czasu_ms As Integer = -1,
                                 Optional Wynik_Przycisku1 As DialogResult = DialogResult.OK,
                                 Optional Szerokosc As Integer = -1,
                                 Optional Szczegoly As String = "",
                                 Optional Forma_Nadrzedna As Form = Nothing,
                                 Optional Obraz As Image = Nothing) As DialogResult
        Dim Okno As New Form_Komunikat(Tlo, Ikona, Tytul, Tekst, Przycisk1_Tekst, Przycisk1_Ikona, Wynik_Przycisku1)
        If Czekaj Then
            Using Okno
                Return Okno.ShowDialog()
            End Using
        End If
        Okno.TopMost = True
        Okno.Show()
        Return DialogResult.None
    End Function

End Module

Public Class Form_Komunikat
    Inherits Form

    Public Label_Tekst As Label
    Public Button_1 As Button

    Public Sub New(Tlo As _Tlo, Ikona As _Ikona, Tytul As String, Tekst As String,
                   Przycisk1_Tekst As String, Przycisk1_Ikona As _Button_Ikona, Wynik_Przycisku1 As DialogResult)
        Dim Kolor As Color = If(Tlo = _Tlo._Tlo_Czerwone OrElse Tlo = _Tlo.Czerwony, Color.FromArgb(192, 40, 40), Color.FromArgb(40, 140, 60))
        Dim W As Integer = 460

        Text = If(Tytul = "", "Komunikat", Tytul)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ' The frame colour shows around the inner panel: white for the bordered variant.
        BackColor = If(Tlo = _Tlo.Zielone_Tlo_Biale_Obramowanie, Color.White, Kolor)
        Padding = New Padding(6)
        Dim Panel As New Panel With {.Dock = DockStyle.Fill, .BackColor = Kolor}

        Dim Ikonka As Icon = SystemIcons.Error
        Select Case Ikona
            Case _Ikona.Informacja : Ikonka = SystemIcons.Information
            Case _Ikona.Uwaga : Ikonka = SystemIcons.Warning
            Case _Ikona.Alert_Ikona : Ikonka = SystemIcons.Exclamation
        End Select
        Dim PB As New PictureBox With {.Location = New Point(12, 14), .Size = New Size(32, 32),
            .SizeMode = PictureBoxSizeMode.Zoom, .BackColor = Color.Transparent,
            .Image = Ikonka.ToBitmap()}

        Label_Tekst = New Label With {.Text = Tekst.Replace("|", vbCrLf), .ForeColor = Color.White, .BackColor = Color.Transparent,
            .Font = New Font(Font.FontFamily, 9.5!, FontStyle.Bold), .Location = New Point(56, 14)}
        Label_Tekst.Size = Label_Tekst.GetPreferredSize(New Size(W - 80, 0))
        If Label_Tekst.Width > W - 80 Then Label_Tekst.Width = W - 80
        Dim Y As Integer = Math.Max(Label_Tekst.Bottom, PB.Bottom) + 16

        Button_1 = New Button With {.Text = If(Przycisk1_Tekst <> "", Przycisk1_Tekst, If(Przycisk1_Ikona = _Button_Ikona.Zamknij, "Zamknij", "OK")),
            .DialogResult = Wynik_Przycisku1, .Size = New Size(110, 30), .BackColor = SystemColors.Control}
        Button_1.Location = New Point(W - 12 - 12 - Button_1.Width, Y)

        ' A window shown without waiting is not closed by a button's DialogResult alone.
        AddHandler Button_1.Click, Sub() Close()
        Panel.Controls.AddRange(New Control() {PB, Label_Tekst, Button_1})
        Controls.Add(Panel)
        ClientSize = New Size(W, Y + Button_1.Height + 12 + 12)
        AcceptButton = Button_1
        CancelButton = Button_1
    End Sub

End Class

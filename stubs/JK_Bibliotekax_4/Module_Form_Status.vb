' Part of the working replacement of the library JK_Bibliotekax_4, written for this project.
''' <summary>
''' The status log window: each call appends one line. A prefix #C (red), #Z (green), #N (navy,
''' bold) or #S (gray) sets the colour and is not shown.
''' </summary>
Public Module Module_Form_Status

    Public _Form_Status As Form_Status

    ''' <summary>
    ''' Shows the window if hidden; Zapisz_do_LOGu also writes the line to the log file. Wyczysc, Tytul
    ''' and Bez_Pokazywania are accepted for the caller's sake and not used.
    ''' </summary>
    Public Sub Form_Status_Dodaj_Opis(Tekst As String, Optional Wyczysc As Boolean = False, Optional Tytul As String = "",
                                      Optional Bez_Pokazywania As Boolean = False, Optional Zapisz_do_LOGu As Boolean = False)
        If _Form_Status Is Nothing OrElse _Form_Status.IsDisposed Then _Form_Status = New Form_Status
        If _Form_Status.InvokeRequired Then
            _Form_Status.Invoke(Sub() Form_Status_Dodaj_Opis(Tekst, Zapisz_do_LOGu:=Zapisz_do_LOGu))
            Return
        End If

        Dim Linia As String = If(Tekst, "")
        Dim Kolor As Color = Color.Black
        Dim Styl As FontStyle = FontStyle.Regular
        If Linia.Length >= 2 AndAlso Linia(0) = "#"c AndAlso "CZNS".Contains(Linia(1)) Then
            Select Case Linia(1)
                Case "C"c : Kolor = Color.Red
                Case "Z"c : Kolor = Color.Green
                Case "N"c : Kolor = Color.Navy : Styl = FontStyle.Bold
                Case "S"c : Kolor = Color.Gray
            End Select
            Linia = Linia.Substring(2)
        End If

        With _Form_Status
            If Not .Visible Then .Show()
            .RTB_Opis.SelectionStart = .RTB_Opis.TextLength
            .RTB_Opis.SelectionLength = 0
            .RTB_Opis.SelectionColor = Kolor
            .RTB_Opis.SelectionFont = New Font(.RTB_Opis.Font, Styl)
            .RTB_Opis.SelectedText = Linia & vbLf
            .RTB_Opis.SelectionStart = .RTB_Opis.TextLength
            .RTB_Opis.ScrollToCaret()
        End With
        If Zapisz_do_LOGu Then LOG_Zapisz_do_LOGu(Linia, "", "Ścieżka do plików LOG")
        Application.DoEvents()
    End Sub

    ''' <summary>Form_Status_Dodaj_Opis that always writes the line to the log file as well.</summary>
    Public Sub Form_Status_Dodaj_Opis_Debug(Tekst As String, Optional Wyczysc As Boolean = False, Optional Tytul As String = "",
                                            Optional Bez_Pokazywania As Boolean = False)
        Form_Status_Dodaj_Opis(Tekst, Zapisz_do_LOGu:=True)
    End Sub

End Module

Public Class Form_Status
    Inherits Form

    Public RTB_Opis As New RichTextBox With {.Name = "RTB_Opis", .Dock = DockStyle.Fill, .ReadOnly = True,
        .BackColor = Color.White, .Font = New Font("Microsoft Sans Serif", 9.0!), .WordWrap = True}

    Public Sub New()
        Text = "Status"
        Size = New Size(640, 420)
        StartPosition = FormStartPosition.Manual
        Location = New Point(40, 40)
        Controls.Add(RTB_Opis)
    End Sub

End Class

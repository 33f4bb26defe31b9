' Part of the working replacement of the library JK_Bibliotekax_4, written for this project.
''' <summary>The status label of a Form_Pusta, and the progress window.</summary>
Public Module JK_Funkcje_Graficzne

    ''' <summary>
    ''' Sets the image and text of the form's status label; nothing happens when the form is not a
    ''' Form_Pusta. Dopisz_do_Statusu and DoEvents are accepted for the caller's sake and not used.
    ''' </summary>
    Public Sub TSL_Status_Ustaw_IkoneTekst(Forma As Form, Obraz As Image, Tekst As String,
                                           Optional Dopisz_do_Statusu As Boolean = False, Optional DoEvents As Boolean = False)
        Dim F = TryCast(Forma, Form_Pusta)
        If F Is Nothing OrElse F.IsDisposed Then Return
        F.TSL_Status.Image = Obraz
        F.TSL_Status.Text = Tekst
        F.SS_Dolny.Refresh()
    End Sub

    ''' <summary>Shows the progress window, without waiting, centred over the form and kept above it.</summary>
    Public Sub JK_Progres_Pokaz_Center_Form(Forma As Form, Progres As JK_Progress)
        If Progres Is Nothing OrElse Progres.IsDisposed Then Return
        If Forma IsNot Nothing AndAlso Forma.Visible AndAlso Forma IsNot Progres Then
            Progres.Owner = Forma
            Progres.Location = New Point(Forma.Left + (Forma.Width - Progres.Width) \ 2, Forma.Top + (Forma.Height - Progres.Height) \ 2)
        Else
            Dim Ekran = Screen.PrimaryScreen.WorkingArea
            Progres.Location = New Point(Ekran.Left + (Ekran.Width - Progres.Width) \ 2, Ekran.Top + (Ekran.Height - Progres.Height) \ 2)
        End If
        Progres.Show()
        Progres.BringToFront()
        Progres.Refresh()
        Application.DoEvents()
    End Sub

    Public Sub JK_Progres_Ukryj(Progres As JK_Progress)
        If Progres Is Nothing OrElse Progres.IsDisposed Then Return
        Progres.Hide()
    End Sub

End Module

''' <summary>A small borderless window with a marquee progress bar.</summary>
Public Class JK_Progress
    Inherits Form

    Public Label_Opis As New Label With {.Text = "Proszę czekać...", .Dock = DockStyle.Top, .Height = 24,
        .TextAlign = ContentAlignment.MiddleCenter}
    Public PB As New ProgressBar With {.Style = ProgressBarStyle.Marquee, .MarqueeAnimationSpeed = 30, .Dock = DockStyle.Fill}

    Public Sub New()
        FormBorderStyle = FormBorderStyle.None
        ShowInTaskbar = False
        StartPosition = FormStartPosition.Manual
        BackColor = Color.White
        Padding = New Padding(10)
        ClientSize = New Size(280, 70)
        Controls.Add(PB)
        Controls.Add(Label_Opis)
    End Sub

End Class

' Part of the working replacement of the library JK_Bibliotekax_4, written for this project.
''' <summary>
''' General helpers of the library: licence state, error handling, the log, texts and dates.
''' </summary>
Public Module JK_Funkcje

    ''' <summary>Where caught errors go: the status window and/or a message.</summary>
    Public _Bledy_Do_Statusu As Boolean = True
    Public _Bledy_Do_Komunikatu As Boolean = True

    ''' <summary>
    ''' True while the licence is not verified. The licence server can't be reached from here
    ''' and always refuses, so the program runs as its demo version; the value can't be set.
    ''' </summary>
    Public Property _Czy_Wersja_Demo As Boolean
        Get
            Return Not Licencja_Zweryfikowana()
        End Get
        Set(value As Boolean)
        End Set
    End Property

    Private Function Licencja_Zweryfikowana() As Boolean
        Return False
    End Function

    ''' <summary>Hides a value: a one-way encoding (SHA-256, Base64); nothing decodes it.</summary>
    Public Function JK_Kr(Tekst As String) As String
        Using Skrot = Security.Cryptography.SHA256.Create()
            Return Convert.ToBase64String(Skrot.ComputeHash(Text.Encoding.UTF8.GetBytes(Tekst & "")))
        End Using
    End Function

    ''' <summary>A date from a date or a date text; Nothing for an empty or unreadable value.</summary>
    Public Function JK_Data_Parse(Wartosc As Object) As Date?
        If TypeOf Wartosc Is Date Then Return CDate(Wartosc)
        Dim Data As Date
        If Date.TryParse((Wartosc & "").ToString.Trim, Data) Then Return Data
        Return Nothing
    End Function

    ''' <summary>Ends the text with the given character, e.g. "c:\dane" and "\" give "c:\dane\".</summary>
    Public Function JK_LastChar(Tekst As String, Znak As String) As String
        If Tekst.EndsWith(Znak) Then Return Tekst
        Return Tekst & Znak
    End Function

    ''' <summary>Lets the window repaint during long loops.</summary>
    Public Sub oo()
        Application.DoEvents()
    End Sub

    Public Sub JK_Redukuj_Pamiec()
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub

    ''' <summary>
    ''' Reports a caught error to the status window (when _Bledy_Do_Statusu) and/or as a message
    ''' (when _Bledy_Do_Komunikatu).
    ''' </summary>
    Public Sub _Bledy_Obsluga_Komunikatow_Catch(Tytul As String, ex As Exception, Tlo As _Tlo, Ikona As _Ikona)
        LOG_Zapisz_do_LOGu(Tytul & " " & ex.Message, "", "Ścieżka do plików LOG")
        If _Bledy_Do_Statusu Then Form_Status_Dodaj_Opis("#C" & Tytul.Replace("#C", "") & " " & ex.Message)
        If _Bledy_Do_Komunikatu Then JK_Komunikat(Tlo, Ikona, Tytul.Replace("#C", ""), ex.Message)
    End Sub

    ''' <summary>
    ''' Appends a dated line to the log file (Plik, or LOG_yyyyMMdd.txt where it is "") in the
    ''' folder saved under the parameter Klucz_Sciezki.
    ''' </summary>
    Public Sub LOG_Zapisz_do_LOGu(Tekst As String, Plik As String, Klucz_Sciezki As String)
        Try
            Dim Folder As String = Rejestr_Odczytaj(Klucz_Sciezki, False).ToString
            IO.Directory.CreateDirectory(Folder)
            If Plik = "" Then Plik = "LOG_" & Now.ToString("yyyyMMdd") & ".txt"
            IO.File.AppendAllText(IO.Path.Combine(Folder, Plik), Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & Tekst & vbCrLf)
        Catch ex As Exception
            ' A log that can't be written never stops the job.
        End Try
    End Sub

End Module

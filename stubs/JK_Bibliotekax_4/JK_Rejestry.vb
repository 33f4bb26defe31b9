' Part of the working replacement of the library JK_Bibliotekax_4, written for this project.
Imports Microsoft.Win32

''' <summary>
''' Program settings, kept in the registry of the current user under Software\JK\&lt;program&gt;
''' (Mono keeps that registry in the user's home folder).
''' </summary>
Public Module JK_Rejestry

    Private ReadOnly Property Klucz() As String
        Get
            Dim Program = Reflection.Assembly.GetEntryAssembly()
            Return "Software\JK\" & If(Program Is Nothing, "JK", Program.GetName().Name)
        End Get
    End Property

    ''' <summary>
    ''' Returns the saved value, the registered default, or "" where there is neither; Komunikat_Bledu reports a missing key
    ''' in the status window.
    ''' </summary>
    Public Function Rejestr_Odczytaj(Nazwa As String, Optional Komunikat_Bledu As Boolean = True) As Object
        Using Rejestr = Registry.CurrentUser.CreateSubKey(Klucz)
            Dim Wartosc = Rejestr.GetValue(Nazwa)
            ' A registered parameter with no saved value gives its default (the library's own are registered on first use).
            If Wartosc Is Nothing Then Wartosc = MyApp_Par_Dodatkowe.Lista.Find(Function(p) p.Nazwa = Nazwa)?.Domyslna
            If Wartosc Is Nothing Then
                If Komunikat_Bledu Then Form_Status_Dodaj_Opis("#CBrak parametru: " & Nazwa)
                Return ""
            End If
            Return Wartosc
        End Using
    End Function

    Public Function Rejestr_Odczytaj_DopiszJakNieMa(Nazwa As String) As Object
        If Not Czy_Jest(Nazwa) Then Rejestr_Zapisz(Nazwa, "")
        Return Rejestr_Odczytaj(Nazwa, False)
    End Function

    Public Sub Rejestr_Zapisz(Nazwa As String, Wartosc As Object, Optional Komunikat_Bledu As Boolean = True)
        Try
            Using Rejestr = Registry.CurrentUser.CreateSubKey(Klucz)
                Rejestr.SetValue(Nazwa, (Wartosc & "").ToString)
            End Using
        Catch ex As Exception
            If Komunikat_Bledu Then Form_Status_Dodaj_Opis("#CBłąd zapisu parametru " & Nazwa & ": " & ex.Message)
        End Try
    End Sub

    Public Function Czy_Jest(Nazwa As String) As Boolean
        Using Rejestr = Registry.CurrentUser.CreateSubKey(Klucz)
            Return Rejestr.GetValue(Nazwa) IsNot Nothing
        End Using
    End Function

End Module

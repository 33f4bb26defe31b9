' Part of the working replacement of the library JK_Bibliotekax_4, written for this project.
''' <summary>
''' The session with Optima: login, logout, and the elements and attributes added to its documents.
''' </summary>
Public Module Module_Optima

    Public JK_OPT_Login As CDNBase.ILogin
    Public JK_OPT_Sesja As CDNBase.AdoSession

    Public Enum JK_OPT_Dodaj_Atrybut_Do_Obiektu_HA_Enum_TypObiektu
        Dokument
        Pozycja
    End Enum

    ''' <summary>
    ''' Logs into Optima with the operator and password of the library's parameters, into Firma or,
    ''' where it is Nothing, the company of the parameters; Moduly names the modules wanted.
    ''' </summary>
    Public Function JK_CDN_Logowanie_OPT(Moduly As String, Forma As Form, Aplikacja As CDNBase.Application, ByRef Login As CDNBase.ILogin,
                                         Komunikat_Bledu As Boolean, Firma As String, Debug As Boolean) As Boolean
        If Firma Is Nothing Then Firma = Rejestr_Odczytaj("Firma Optimy (baza firmowa)", False)
        Try
            Login = Aplikacja.Login(Rejestr_Odczytaj("Operator Optimy", False), Rejestr_Odczytaj("Hasło operatora Optimy", False), Firma)
            Form_Status_Dodaj_Opis("#ZZalogowano do Optimy (" & Firma & ").")
            Return True
        Catch ex As Exception
            Form_Status_Dodaj_Opis("#CBłąd logowania do Optimy! " & ex.Message)
            If Komunikat_Bledu Then JK_Komunikat(_Tlo._Tlo_Czerwone, _Ikona.Blad, "Błąd logowania do Optimy!", ex.Message)
            Return False
        End Try
    End Function

    Public Sub Wylogowanie(Forma As Form, Komunikat As Boolean)
        JK_OPT_Sesja = Nothing
        If JK_OPT_Login Is Nothing Then Exit Sub
        JK_OPT_Login = Nothing
        Form_Status_Dodaj_Opis("Wylogowano z Optimy.")
    End Sub

    ''' <summary>
    ''' Adds the attributes to a document or an element. With Dziel_Dlugie a value longer than
    ''' Optima takes (1024 characters for a document, 100 for an element) becomes several
    ''' attributes of the same code. False, and a red status line, where one can't be added.
    ''' </summary>
    Public Function JK_OPT_Dodaj_Atrybuty_Do_Obiektu_HA(Obiekt As Object, TypObiektu As JK_OPT_Dodaj_Atrybut_Do_Obiektu_HA_Enum_TypObiektu, Dziel_Dlugie As Boolean,
                                                        Atrybuty As Atrybuty_Class, Forma As Form, Komunikat_Bledu As Boolean) As Boolean
        Dim Wynik As Boolean = True
        Dim Dlugosc As Integer = If(TypObiektu = JK_OPT_Dodaj_Atrybut_Do_Obiektu_HA_Enum_TypObiektu.Dokument, 1024, 100)
        Dim Definicje = JK_OPT_Sesja.CreateObject("CDN.DefinicjeAtrybutow", Nothing)
        For Each Atrybut In Atrybuty.Atrybuty
            Try
                Dim Definicja = Definicje.Item(Znajdz_ID("cdn.DefAtrybuty", "DeA_DeAID", "DeA_Kod", Atrybut.Kod))
                Dim Wartosc As String = Atrybut.Wartosc & ""
                Do
                    Dim Nowy = Obiekt.Atrybuty.AddNew()
                    Nowy.DefAtrybut = Definicja
                    Nowy.Wartosc = If(Dziel_Dlugie, Strings.Left(Wartosc, Dlugosc), Wartosc)
                    Wartosc = If(Dziel_Dlugie, Mid(Wartosc, Dlugosc + 1), "")
                Loop While Wartosc <> ""
            Catch ex As Exception
                Zglos_Blad("Błąd dodania atrybutu " & Atrybut.Kod, ex, Komunikat_Bledu)
                Wynik = False
            End Try
        Next
        Return Wynik
    End Function

    ''' <summary>
    ''' Adds one element per position: the item found by its code, quantity, price, description and
    ''' attributes. False, and a red status line, where a position can't be added.
    ''' </summary>
    Public Function JK_OPT_Dodaj_Pozycje_HA2(Sesja As CDNBase.AdoSession, Dokument As Object, Pozycje As List(Of Dokument_HA_Class.Pozycja_HA), Forma As Form,
                                             Dziel_Dlugie As Boolean, Komunikat_Bledu As Boolean, Debug As Boolean) As Boolean
        Dim Wynik As Boolean = True
        Dim Towary = Sesja.CreateObject("CDN.Towary", Nothing)
        For Each Pozycja In Pozycje
            Try
                Dim Towar = Towary.Item(Znajdz_ID("cdn.Towary", "Twr_TwrId", "Twr_Kod", Pozycja.KodTowaru))
                Dim Element = Dokument.Elementy.AddNew()
                Element.Towar = Towar
                Element.Ilosc = Pozycja.Ilosc
                Element.Cena0WD = Pozycja.CenaWWD
                Element.Opis = Pozycja.Opis
                If Not JK_OPT_Dodaj_Atrybuty_Do_Obiektu_HA(Element, JK_OPT_Dodaj_Atrybut_Do_Obiektu_HA_Enum_TypObiektu.Pozycja, Dziel_Dlugie, Pozycja.Atrybuty, Forma, Komunikat_Bledu) Then Wynik = False
            Catch ex As Exception
                Zglos_Blad("Błąd dodania pozycji " & Pozycja.KodTowaru, ex, Komunikat_Bledu)
                Wynik = False
            End Try
        Next
        Return Wynik
    End Function

    ''' <summary>A red status line and, where the caller and the program want it, a message.</summary>
    Private Sub Zglos_Blad(Opis As String, ex As Exception, Komunikat_Bledu As Boolean)
        Form_Status_Dodaj_Opis("#C" & Opis & ": " & ex.Message)
        If Komunikat_Bledu And _Bledy_Do_Komunikatu Then JK_Komunikat(_Tlo._Tlo_Czerwone, _Ikona.Blad, Opis, ex.Message)
    End Sub

End Module

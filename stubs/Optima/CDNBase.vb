' Stand-in for the COM API of the Optima ERP, written for this project: it works on the company database (PostgreSQL, schema cdn).
' CDNBase: login, the session (CreateObject, Save) and the collection every list object is.
Option Strict Off
Imports Npgsql

Namespace CDNBase

    Public Class Application
        ''' <summary>Connects to database Firma on the server given by OPTIMA_SERWER and checks the operator in cdn.Operatorzy.</summary>
        Public Function Login([Operator] As String, Haslo As String, Firma As String) As ILogin
            Dim Serwer = Environment.GetEnvironmentVariable("OPTIMA_SERWER")
            If String.IsNullOrEmpty(Serwer) Then Serwer = "Host=127.0.0.1;Port=54329;Username=postgres"
            Dim b As New NpgsqlConnectionStringBuilder(Serwer) With {.Database = Firma}
            Dim Liczba As Long
            Try
                Using c = Baza.Otworz(b.ConnectionString)
                    Liczba = CLng(Baza.Polecenie(c, "SELECT count(*) FROM cdn.Operatorzy WHERE Ope_Kod = @p0 AND coalesce(Ope_Haslo, '') = @p1", [Operator] & "", Haslo & "").ExecuteScalar())
                End Using
            Catch ex As Exception
                Throw New Exception("Nie można połączyć się z bazą firmy '" & Firma & "' na serwerze " & b.Host & ":" & b.Port & ": " & ex.Message, ex)
            End Try
            If Liczba = 0 Then Throw New Exception("Logowanie do firmy '" & Firma & "' nieudane: nie ma operatora '" & [Operator] & "' albo hasło jest błędne.")
            Return New ILogin With {.Polaczenie = b.ConnectionString}
        End Function
    End Class

    Public Class ILogin
        Friend Polaczenie As String
        Public Function CreateSession() As AdoSession
            Return New AdoSession With {.Polaczenie = Polaczenie}
        End Function
    End Class

    Public Class AdoSession
        Friend Polaczenie As String
        Friend ReadOnly Dokumenty As New List(Of CDNHlmn.IDokumentHaMag)

        Public Function CreateObject(ProgID As String, Optional Arg As Object = Nothing) As Object
            Select Case ProgID.Trim().ToUpperInvariant()
                Case "CDN.KONTRAHENCI"
                    Return New ICollection(Me, "cdn.Kontrahenci", "Knt_KntID", Function(w) New CDNHeal.IKontrahent With {.ID = w("Knt_KntID"), .Akronim = w("Knt_Kod"), .Nazwa1 = w("Knt_Nazwa1"), .NipKraj = w("Knt_NipKraj") & "", .Export = w("Knt_Export")})
                Case "CDN.TOWARY"
                    Return New CDNTwrb1.Towary(Me)
                Case "CDN.DEFINICJEDOKUMENTOW"
                    Return New ICollection(Me, "cdn.DokDefinicje", "DDf_DDfID", Function(w) New CDNHeal.DefinicjaDokumentu With {.ID = w("DDf_DDfID"), .Symbol = w("DDf_Symbol")})
                Case "CDN.WALUTY"
                    Return New ICollection(Me, "cdn.WalNazwy", "WNa_WNaID", Function(w) New CDNHeal.Waluta With {.Symbol = w("WNa_Symbol")})
                Case "CDN.DEFINICJEATRYBUTOW"
                    Return New ICollection(Me, "cdn.DefAtrybuty", "DeA_DeAID", Function(w) New CDNTwrb1.DefAtrybut With {.ID = w("DeA_DeAID")})
                Case "CDN.DOKUMENTYHAMAG"
                    Return New CDNHlmn.DokumentyHaMag(Me)
            End Select
            ' Any other ProgID throws here, while the real Optima API offers many more objects
            ' than these six.
            Throw New ArgumentException("Obiekt Optimy '" & ProgID & "' nie jest obsługiwany przez zastępnik API.")
        End Function

        ''' <summary>Writes every document added in this session and not saved yet, in one transaction.</summary>
        Public Sub Save()
            Dim Nowe = Dokumenty.FindAll(Function(d) Not d.Zapisany)
            If Nowe.Count = 0 Then Return
            Dim Wyniki As New List(Of Object())
            Try
                Using c = Baza.Otworz(Polaczenie), t = c.BeginTransaction()
                    ' Serialises numbering between sessions.
                    Baza.Polecenie(c, "LOCK TABLE cdn.TraNag IN SHARE ROW EXCLUSIVE MODE").ExecuteNonQuery()
                    For Each d In Nowe
                        Dim Def = d.Numerator.DefinicjaDokumentu
                        Dim Rok = d.DataWys.Year
                        Dim Nr = CInt(Baza.Polecenie(c, "SELECT coalesce(max(TrN_NumerNr), 0) + 1 FROM cdn.TraNag WHERE TrN_DDfId = @p0 AND extract(year FROM TrN_DataWys) = @p1", Baza.Id(Def), Rok).ExecuteScalar())
                        Dim Pelny = If(Def Is Nothing, "", Def.Symbol) & "/" & Nr & "/" & Rok
                        Dim TrNID = Baza.Wstaw(c, "cdn.TraNag", "TrN_TrNID", "TrN_DDfId, TrN_TypDokumentu, TrN_Rodzaj, TrN_NumerNr, TrN_NumerPelny, TrN_NumerObcy, TrN_DataWys, TrN_DataSprzedazy, TrN_PodID, TrN_PodNazwa1, TrN_PodNipKraj, TrN_OdbID, TrN_OdbNazwa1, TrN_OdbNipKraj, TrN_Export, TrN_Waluta, TrN_Uwagi, TrN_Bufor, TrN_TypNB",
                            Baza.Id(Def), d.TypDokumentu, d.Rodzaj, Nr, Pelny, d.NumerObcy, d.DataWys.Date, d.DataSprzedazy.Date, Baza.Id(d.Podmiot), d.PodNazwa1, d.PodNipKraj, Baza.Id(d.Odbiorca), d.OdbNazwa1, d.OdbNipKraj,
                            d.Export, If(d.Waluta Is Nothing, "PLN", d.Waluta.Symbol), d.Uwagi, d.Bufor, d.TypNB)
                        Baza.Wstaw_Atrybuty(c, d.Atrybuty, TrNID, Nothing)
                        Dim Lp = 0
                        For Each e As CDNHlmn.IElementHaMag In d.Elementy.Lista
                            Lp += 1
                            Dim TrEID = Baza.Wstaw(c, "cdn.TraElem", "TrE_TrEID", "TrE_TrNId, TrE_Lp, TrE_TwrId, TrE_Ilosc, TrE_Cena0WD, TrE_Opis", TrNID, Lp, Baza.Id(e.Towar), CDec(e.Ilosc), CDec(e.Cena0WD), e.Opis)
                            Baza.Wstaw_Atrybuty(c, e.Atrybuty, Nothing, TrEID)
                        Next
                        Wyniki.Add({d, Pelny})
                    Next
                    t.Commit()
                End Using
            Catch ex As Exception
                ' Disposing the uncommitted transaction rolled it back.
                Throw New Exception("Błąd zapisu dokumentu do bazy Optimy (nic nie zapisano): " & ex.Message, ex)
            End Try
            For Each w In Wyniki
                Dim d As CDNHlmn.IDokumentHaMag = w(0)
                d.NumerPelny = w(1) : d.Zapisany = True
            Next
        End Sub
    End Class

    ''' <summary>A list object: Item reads the first row of its table fitting the filter; AddNew adds a new item in memory.</summary>
    Public Class ICollection
        Protected Friend ReadOnly Sesja As AdoSession
        Private ReadOnly Tabela As String
        Private ReadOnly Klucz As String
        Private ReadOnly Z_Wiersza As Func(Of Dictionary(Of String, Object), Object)
        Private ReadOnly Nowy As Func(Of Object)
        Friend ReadOnly Lista As New List(Of Object)

        Friend Sub New(Sesja As AdoSession, Tabela As String, Klucz As String, Z_Wiersza As Func(Of Dictionary(Of String, Object), Object), Optional Nowy As Func(Of Object) = Nothing)
            Me.Sesja = Sesja : Me.Tabela = Tabela : Me.Klucz = Klucz : Me.Z_Wiersza = Z_Wiersza : Me.Nowy = Nowy
        End Sub

        ''' <summary>Filter is SQL text used as it is after WHERE, or the ID (an Integer) of the row.</summary>
        Public Function Item(Filter As Object) As Object
            Dim w As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            Try
                Using c = Baza.Otworz(Sesja.Polaczenie), r = If(TypeOf Filter Is Integer, Baza.Polecenie(c, "SELECT * FROM " & Tabela & " WHERE " & Klucz & " = @p0", Filter), Baza.Polecenie(c, "SELECT * FROM " & Tabela & " WHERE " & Filter)).ExecuteReader()
                    If r.Read() Then
                        For i = 0 To r.FieldCount - 1
                            w(r.GetName(i)) = If(r.IsDBNull(i), Nothing, r.GetValue(i))
                        Next
                    End If
                End Using
            Catch ex As Exception
                Throw New Exception("Błąd odczytu z " & Tabela & " dla warunku [" & Filter & "]: " & ex.Message, ex)
            End Try
            If w.Count = 0 Then Throw New Exception("Nie znaleziono w " & Tabela & " rekordu spełniającego warunek [" & Filter & "].")
            Return Z_Wiersza(w)
        End Function

        Public Overridable Function AddNew() As Object
            ' Only collections given a factory can add: documents, and the elements and attributes
            ' of a document or element. The dictionary collections have Nowy as Nothing, so
            ' calling it throws a NullReferenceException, while the real API lets AddNew create,
            ' for example, a new contractor.
            Dim o = Nowy()
            Lista.Add(o)
            Return o
        End Function
    End Class

    Friend Module Baza
        Function Otworz(Polaczenie As String) As NpgsqlConnection
            Dim c As New NpgsqlConnection(Polaczenie)
            c.Open()
            Return c
        End Function

        ''' <summary>A command whose parameters @p0, @p1... are the given values (Nothing as NULL).</summary>
        Function Polecenie(c As NpgsqlConnection, Sql As String, ParamArray Wartosci() As Object) As NpgsqlCommand
            Dim k As New NpgsqlCommand(Sql, c)
            For i = 0 To Wartosci.Length - 1
                k.Parameters.AddWithValue("p" & i, If(Wartosci(i), DBNull.Value))
            Next
            Return k
        End Function

        Function Wstaw(c As NpgsqlConnection, Tabela As String, Klucz As String, Kolumny As String, ParamArray Wartosci() As Object) As Integer
            Dim Pola = String.Join(", ", Enumerable.Range(0, Wartosci.Length).Select(Function(i) "@p" & i))
            Return CInt(Polecenie(c, "INSERT INTO " & Tabela & " (" & Kolumny & ") VALUES (" & Pola & ") RETURNING " & Klucz, Wartosci).ExecuteScalar())
        End Function

        Sub Wstaw_Atrybuty(c As NpgsqlConnection, Atrybuty As ICollection, TrNID As Object, TrEID As Object)
            For Each a As CDNHlmn.IDokAtrybut In Atrybuty.Lista
                Wstaw(c, "cdn.DokAtrybuty", "DAt_DAtID", "DAt_TrNID, DAt_TrEID, DAt_DeAID, DAt_WartoscTxt", TrNID, TrEID, Id(a.DefAtrybut), a.Wartosc)
            Next
        End Sub

        ''' <summary>The ID of an item, or Nothing (NULL) for no item.</summary>
        Function Id(o As Object) As Object
            Return If(o Is Nothing, Nothing, o.ID)
        End Function
    End Module

End Namespace

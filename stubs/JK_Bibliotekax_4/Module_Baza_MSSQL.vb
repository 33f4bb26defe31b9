' Part of the working replacement of the library JK_Bibliotekax_4, written for this project.
Imports Npgsql

''' <summary>
''' The connection to the company database. Optima keeps it on SQL Server; here PostgreSQL
''' (through Npgsql) stands in for it, so the SQL the program gives runs there as it is.
''' </summary>
Public Module Module_Baza_MSSQL

    Public JK_Polaczenie As NpgsqlConnection

    ''' <summary>
    ''' Opens the connection to the databases named in Bazy ("KB;KP"; here both are the company
    ''' database) from the library's parameters; Forma.Tag tells the caller whether it worked.
    ''' </summary>
    Public Sub Ustal_Connection(Forma As Form, Bazy As String)
        Try
            JK_Polaczenie = New NpgsqlConnection(Rejestr_Odczytaj("Serwer bazy danych", False) & ";Database=" & Rejestr_Odczytaj("Firma Optimy (baza firmowa)", False))
            JK_Polaczenie.Open()
            Forma.Tag = True
        Catch ex As Exception
            JK_Komunikat(_Tlo._Tlo_Czerwone, _Ikona.Blad, "Błąd połączenia z bazą danych", "Nie można połączyć się z bazą danych!||" & ex.Message, "", _Button_Ikona.Zamknij, "", _Button_Ikona.Brak, True)
            Forma.Tag = False
        End Try
    End Sub

    ''' <summary>SELECT Pola FROM Tabela [WHERE Warunek] [ORDER BY Sortowanie], DISTINCT and the first Ile rows where asked.</summary>
    Public Function Tabela_Select(Pola As String, Tabela As String, Warunek As String, Sortowanie As String, Optional Distinct As Boolean = False, Optional Ile As Integer = 0) As DataTable
        Dim Zapytanie As String = "SELECT " & If(Distinct, "DISTINCT ", "") & Pola & " FROM " & Tabela &
            If(Warunek <> "", " WHERE " & Warunek, "") & If(Sortowanie <> "", " ORDER BY " & Sortowanie, "") & If(Ile > 0, " LIMIT @Ile", "")
        Dim Wynik As New DataTable
        Using Polecenie As New NpgsqlCommand(Zapytanie, JK_Polaczenie), Adapter As New NpgsqlDataAdapter(Polecenie)
            Polecenie.Parameters.AddWithValue("Ile", Ile)
            Adapter.Fill(Wynik)
        End Using
        Return Wynik
    End Function

    ''' <summary>The ID of the row of Tabela whose Pole_Kod is Kod; throws where there is none.</summary>
    Public Function Znajdz_ID(Tabela As String, Pole_ID As String, Pole_Kod As String, Kod As String) As Integer
        Using Polecenie As New NpgsqlCommand("SELECT " & Pole_ID & " FROM " & Tabela & " WHERE " & Pole_Kod & " = @Kod", JK_Polaczenie)
            Polecenie.Parameters.AddWithValue("Kod", Kod)
            Dim ID = Polecenie.ExecuteScalar()
            If ID Is Nothing Then Throw New Exception("Nie znaleziono kodu '" & Kod & "' w " & Tabela & "!")
            Return ID
        End Using
    End Function

End Module

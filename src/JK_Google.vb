Imports System.Data.SqlClient
Imports Chilkat
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne
Imports JK_Bibliotekax_4.Module_Przegladarka_Based
Imports JK_Bibliotekax_4.Module_Form_Status
Imports JK_Bibliotekax_4.Module_Komunikat
Imports JK_Bibliotekax_4.Module_Czekaj
Imports JK_Bibliotekax_4.Module_Konwertuj
Imports JK_Bibliotekax_4.Module_Baza_MSSQL_Funkcje_Uniwersalne
Imports JK_Bibliotekax_4.Module_Baza_MSSQL
Imports JK_Bibliotekax_4.Module_Exe_File
Imports Excel = Microsoft.Office.Interop.Excel   'Dodatkowe Rozszerzenie "Microsoft Excel (Microsoft Excel 16.0 Object Library)" odnalezlem dodajac w projkekcie zwykla juz zawarta w VS bilioteke komunikacyjna MS allokacja z VB-MS 

Public Module JK_Google

    ''' <summary>
    ''' Holds the inputs (client credentials, sheet ID, sheet name, header and data ranges) and the
    ''' outputs of the sign-in (the Wynik fields) in one value.
    ''' </summary>
    Public Structure Sheets_OAuth2_Token_Class

        Dim _GOOGLE_CLIENT_ID As String
        Dim _GOOGLE_CLIENT_SECRET As String
        Dim _GOOGLE_Sheet_ID As String

        Dim Wynik As Boolean
        Dim Wynik_AccessToken As String
        Dim Wynik_AccessTokenResponse As String
        Dim Wynik_Last_Return_Info As String

        Dim Nazwa_Arkusza As String
        Dim Zakres_Danych As String
        Dim Zakres_NazwKolumn As String

    End Structure

    Public Otwarto_Z_Google As Boolean = False
    ''' <summary>
    ''' The structure is passed and returned by value, so the caller must use the returned copy. On
    ''' every failure path Wynik is False and Wynik_AccessToken is empty.
    ''' </summary>
    Public Function Sheets_OAuth2_Get_Token(_Sheets_OAuth2_Token_Class As Sheets_OAuth2_Token_Class) As Sheets_OAuth2_Token_Class

        Dim OAuth2_1 As New Chilkat.OAuth2

        ' The browser is redirected to localhost on this port after consent, so the port must be
        ' free while the flow runs.
        OAuth2_1.ListenPort = 55568
        OAuth2_1.AuthorizationEndpoint = "https://accounts.google.com/o/oauth2/v2/auth"
        OAuth2_1.TokenEndpoint = "https://www.googleapis.com/oauth2/v4/token"
        OAuth2_1.ClientId = _Sheets_OAuth2_Token_Class._GOOGLE_CLIENT_ID
        OAuth2_1.ClientSecret = _Sheets_OAuth2_Token_Class._GOOGLE_CLIENT_SECRET

        'Use Proof Key for Code Exchange (PKCE)
        OAuth2_1.CodeChallenge = True
        ' S256 sends the SHA-256 hash of the code verifier rather than the verifier itself.
        OAuth2_1.CodeChallengeMethod = "S256"

        OAuth2_1.Scope = "https://www.googleapis.com/auth/spreadsheets"   'Do odczytu i zapisu ustawienia tego zakresu autoryzacji

        Dim uri As String = OAuth2_1.StartAuth()

        ' If StartAuth fails, no browser is opened and nothing is left listening.
        If (OAuth2_1.LastMethodSuccess <> True) Then
            Form_Status_Dodaj_Opis("#CBłąd! (JK_Google.Sheets_OAuth2_Get_Token): " & OAuth2_1.LastErrorText, False, "", False, False)
            _Sheets_OAuth2_Token_Class.Wynik = False
            _Sheets_OAuth2_Token_Class.Wynik_AccessToken = ""
            _Sheets_OAuth2_Token_Class.Wynik_AccessTokenResponse = OAuth2_1.AccessTokenResponse
            _Sheets_OAuth2_Token_Class.Wynik_Last_Return_Info = OAuth2_1.LastErrorText

            Return _Sheets_OAuth2_Token_Class
        End If

        '  This causes the OAuth2 authorization request to open in your browser.
        '  It can be for any (local or remote) browser installed on your computer.
        Process.Start(uri)

        '  Wait for the authorization.
        '  The user will now be using the web browser.
        '  The OAuth2 object running in the background is listening for the 
        '  incoming HTTP GET to the localhost and port 55568.
        '  It will respond with a response that causes the browser to 
        '  display a page with a message indicating the authorization is complete.
        '  A maximum of 30 seconds will be spent waiting for the incoming connection.
        Dim i As Integer = 0
        ' Polls every 100 ms. 30000 / 100 = 300 polls, so this blocks the calling thread for at
        ' most 30 seconds. States below 3 mean the flow is still in progress.
        While (i < 30000 And OAuth2_1.AuthFlowState < 3)
            OAuth2_1.SleepMs(100)
            i = i + 100
        End While

        If (OAuth2_1.AuthFlowState < 3) Then
            ' Ends the background wait on the listen port before returning.
            OAuth2_1.Cancel()
            Form_Status_Dodaj_Opis("#CBłąd! (JK_Google.Sheets_OAuth2_Get_Token): No response from the browser!", False, "", False, False)
            _Sheets_OAuth2_Token_Class.Wynik = False
            _Sheets_OAuth2_Token_Class.Wynik_AccessToken = ""
            _Sheets_OAuth2_Token_Class.Wynik_AccessTokenResponse = OAuth2_1.AccessTokenResponse
            _Sheets_OAuth2_Token_Class.Wynik_Last_Return_Info = "No response from the browser!"
            Return _Sheets_OAuth2_Token_Class
        End If

        If (OAuth2_1.AuthFlowState = 5) Then
            Form_Status_Dodaj_Opis("#CBłąd! (JK_Google.Sheets_OAuth2_Get_Token): OAuth2 failed to complete." & OAuth2_1.FailureInfo, False, "", False, False)
            _Sheets_OAuth2_Token_Class.Wynik = False
            _Sheets_OAuth2_Token_Class.Wynik_AccessToken = ""
            _Sheets_OAuth2_Token_Class.Wynik_AccessTokenResponse = OAuth2_1.AccessTokenResponse
            _Sheets_OAuth2_Token_Class.Wynik_Last_Return_Info = "OAuth2 failed to complete." & OAuth2_1.FailureInfo
            Return _Sheets_OAuth2_Token_Class
        End If

        If (OAuth2_1.AuthFlowState = 4) Then
            Form_Status_Dodaj_Opis("#CBłąd! (JK_Google.Sheets_OAuth2_Get_Token): OAuth2 authorization was denied." & OAuth2_1.AccessTokenResponse, False, "", False, False)
            _Sheets_OAuth2_Token_Class.Wynik = False
            _Sheets_OAuth2_Token_Class.Wynik_AccessToken = ""
            _Sheets_OAuth2_Token_Class.Wynik_AccessTokenResponse = OAuth2_1.AccessTokenResponse
            _Sheets_OAuth2_Token_Class.Wynik_Last_Return_Info = "OAuth2 authorization was denied." & OAuth2_1.AccessTokenResponse
            Return _Sheets_OAuth2_Token_Class
        End If

        ' Catches any state other than 3, 4 and 5 that is left after the timeout check.
        If (OAuth2_1.AuthFlowState <> 3) Then
            Form_Status_Dodaj_Opis("#CBłąd! (JK_Google.Sheets_OAuth2_Get_Token): Unexpected AuthFlowState:" & OAuth2_1.AuthFlowState, False, "", False, False)
            _Sheets_OAuth2_Token_Class.Wynik = False
            _Sheets_OAuth2_Token_Class.Wynik_AccessToken = ""
            _Sheets_OAuth2_Token_Class.Wynik_AccessTokenResponse = OAuth2_1.AccessTokenResponse
            _Sheets_OAuth2_Token_Class.Wynik_Last_Return_Info = "Unexpected AuthFlowState:" & OAuth2_1.AuthFlowState
            Return _Sheets_OAuth2_Token_Class
        End If

        ' The AuthFlowState property is equal to 3 when the access token is successfully obtained.

        Form_Status_Dodaj_Opis("#ZOAuth2 authorization granted!", False, "", False, False)

        _Sheets_OAuth2_Token_Class.Wynik = True
        _Sheets_OAuth2_Token_Class.Wynik_AccessToken = OAuth2_1.AccessToken
        _Sheets_OAuth2_Token_Class.Wynik_AccessTokenResponse = OAuth2_1.AccessTokenResponse
        _Sheets_OAuth2_Token_Class.Wynik_Last_Return_Info = "OAuth2 authorization granted!"

        Return _Sheets_OAuth2_Token_Class

    End Function

    ''' <summary>
    ''' Returns Nothing if there is no access token, if either GET fails, or if a header cell cannot
    ''' become a column. Otherwise it returns a table with one String column per header cell and one
    ''' row per data row.
    ''' </summary>
    Public Function Sheets_ReadaSingleRange(_Sheets_OAuth2_Token As Sheets_OAuth2_Token_Class) As DataTable


        '--------------------------------------------------------------------------------------------------------------------------------------------
        'Odczytywanie Nazw Kolumn
        '--------------------------------------------------------------------------------------------------------------------------------------------

        Dim json2 As New Chilkat.JsonObject
        ' This reads the full token response JSON, not the bare token, so it needs
        ' Wynik_AccessTokenResponse as filled by Sheets_OAuth2_Get_Token.
        json2.Load(_Sheets_OAuth2_Token.Wynik_AccessTokenResponse)

        If (json2.HasMember("access_token") = False) Then
            Debug.WriteLine("No access token found.")
            Return Nothing
        End If

        Dim http2 As New Chilkat.Http
        http2.AuthToken = json2.StringOf("access_token")


        'Ustaw zakres odczytywanych Kolumn
        http2.SetUrlVar("range", _Sheets_OAuth2_Token.Nazwa_Arkusza & "!" & _Sheets_OAuth2_Token.Zakres_NazwKolumn)

        '  Define the Google Spreadsheet ID:
        http2.SetUrlVar("spreadsheetId", _Sheets_OAuth2_Token._GOOGLE_Sheet_ID)

        Dim jsonStr2 As String = http2.QuickGetStr("https://sheets.googleapis.com/v4/spreadsheets/{$spreadsheetId}/values/{$range}")

        If (http2.LastMethodSuccess <> True) Then
            Debug.WriteLine(http2.LastErrorText)
            Return Nothing
        End If

        '  The JSON returned in this example is as shown below. 
        '  The values are retrieved using JSON Path.

        '  {
        '    "range": "Basic_Single_Value!C4",
        '    "majorDimension": "ROWS",
        '    "values": [
        '      [
        '        "$120"
        '      ]
        '    ]
        '  }
        Debug.WriteLine(jsonStr2)


        '--------------------------------------------------------------------------------------------------------------------------------------------
        'Odczytywanie Kolumn do utworzenia Table
        '--------------------------------------------------------------------------------------------------------------------------------------------

        Dim json_Kolumny As New Chilkat.JsonObject
        json_Kolumny.Load(jsonStr2)

        Dim DataTable_Wczytane As New DataTable

        ' Only row 0 of the header response is used, so the header range should be a single row.
        ' If the header row is empty or missing, no columns are created.
        json_Kolumny.I = 0
        Dim numHeaders As Integer = json_Kolumny.SizeOfArray("values[i]")

        For i As Integer = 0 To numHeaders - 1

            json_Kolumny.J = i

            ' The column name is the cell text. A repeated header name makes Columns.Add throw,
            ' which is handled below.
            Dim _DataColumn As New DataColumn With {.ColumnName = json_Kolumny.StringOf("values[i][j]"),
                                                 .DataType = GetType(String)}
            Try
                DataTable_Wczytane.Columns.Add(_DataColumn)
            Catch ex As Exception
                JK_Komunikat(_Tlo.Zielone_Tlo_Biale_Obramowanie, _Ikona.Alert_Ikona, "",
                       "|Błąd odczytu kolumny " & json_Kolumny.StringOf("values[i][j]") & " z arkusza!||Możliwe, że kolumna jest powielona w arkuszu!||" & ex.Message, "", _Button_Ikona.Zamknij, "", Nothing, True, -1,
                       System.Windows.Forms.DialogResult.OK, -1, "", Nothing, Nothing)
                ' A duplicate header aborts the whole import rather than skipping the column.
                Return Nothing
            End Try

        Next

        DataTable_Wczytane.AcceptChanges()

        '--------------------------------------------------------------------------------------------------------------------------------------------
        'Odczytywanie Zawartosci Danych
        '--------------------------------------------------------------------------------------------------------------------------------------------

        Dim http As New Chilkat.Http

        http.AuthToken = json2.StringOf("access_token")

        'Tutaj upewnij sie prawidlowoscie wprowadzonej zawartosci
        http.SetUrlVar("range", _Sheets_OAuth2_Token.Nazwa_Arkusza & "!" & _Sheets_OAuth2_Token.Zakres_Danych)

        '  Define the Google Spreadsheet ID:
        http.SetUrlVar("spreadsheetId", _Sheets_OAuth2_Token._GOOGLE_Sheet_ID)

        Dim jsonStr As String = http.QuickGetStr("https://sheets.googleapis.com/v4/spreadsheets/{$spreadsheetId}/values/{$range}")

        If (http.LastMethodSuccess <> True) Then
            Debug.WriteLine(http.LastErrorText)
            Return Nothing
        End If

        '  The JSON returned in this example is as shown below. 
        '  The values are retrieved using JSON Path.

        '  {
        '    "range": "Basic_Single_Value!C4",
        '    "majorDimension": "ROWS",
        '    "values": [
        '      [
        '        "$120"
        '      ]
        '    ]
        '  }
        Debug.WriteLine(jsonStr)

        Dim json_Dane As New Chilkat.JsonObject
        json_Dane.Load(jsonStr)

        '--------------------------------------------------------------------------------------------------------------------------------------------
        'Odczytywanie 
        '--------------------------------------------------------------------------------------------------------------------------------------------


        Dim row As Integer = 0
        Dim numRows As Integer = json_Dane.SizeOfArray("values")

        ' Suspends notifications, index maintenance and constraints while rows are added.
        ' EndLoadData restores them.
        DataTable_Wczytane.BeginLoadData()

        While row < numRows
            json_Dane.I = row  'Ustaw na wiersz

            Dim col As Integer = 0
            ' The service omits trailing empty cells, so a row can be shorter than the header. The
            ' cells it does not return stay DBNull. A row wider than the header columns makes the
            ' assignment below throw.
            Dim numCols As Integer = json_Dane.SizeOfArray("values[i]")

            Dim _DataRow As DataRow = DataTable_Wczytane.NewRow

            While col < numCols

                json_Dane.J = col

                ' The cell index is positional, so data column j lands in header column j. The
                ' header and data ranges must start in the same sheet column.
                _DataRow(col) = json_Dane.StringOf("values[i][j]")

                col = col + 1
            End While

            DataTable_Wczytane.Rows.Add(_DataRow)

            row = row + 1
        End While

        DataTable_Wczytane.EndLoadData()
        Return DataTable_Wczytane

    End Function

    ''' <summary>
    ''' Reads the data range, overwrites two cells with fixed test values and PUTs the whole range
    ''' back.
    ''' </summary>
    Public Sub Update(_Sheets_OAuth2_Token As Sheets_OAuth2_Token_Class)

        Dim json As New Chilkat.JsonObject
        json.Load(_Sheets_OAuth2_Token.Wynik_AccessTokenResponse)

        If (json.HasMember("access_token") = False) Then
            Debug.WriteLine("No access token found.")
            Exit Sub
        End If

        Dim http As New Chilkat.Http
        http.AuthToken = json.StringOf("access_token")

        'Używanie RangeName:
        http.SetUrlVar("range", _Sheets_OAuth2_Token.Nazwa_Arkusza & "!" & _Sheets_OAuth2_Token.Zakres_Danych)

        '  Define the Google Spreadsheet ID:
        http.SetUrlVar("spreadsheetId", _Sheets_OAuth2_Token._GOOGLE_Sheet_ID)

        Dim jsonStr As String = http.QuickGetStr("https://sheets.googleapis.com/v4/spreadsheets/{$spreadsheetId}/values/{$range}")

        If (http.LastMethodSuccess <> True) Then
            Debug.WriteLine(http.LastErrorText)
            Exit Sub
        End If

        '  The JSON returned in this example is as shown below. 
        '  The values are retrieved using JSON Path.

        '  {
        '    "range": "Basic_Single_Value!C4",
        '    "majorDimension": "ROWS",
        '    "values": [
        '      [
        '        "$120"
        '      ]
        '    ]
        '  }
        Debug.WriteLine(jsonStr)
        '        $x.y. ---> x:ROW,  .y COLLUM

        'UPDATE THIS:
        Dim json_update As New Chilkat.JsonObject
        json_update.EmitCompact = False
        json_update.Load(jsonStr)

        ' The indexes are relative to the start of the range, not the sheet. For range A1:D10,
        ' values[3][1] is cell B4.
        json_update.I = 3
        json_update.J = 1
        json_update.UpdateString("values[i][j]", "$120")

        ' J is still 1 from above, so this is the second column of the fifth row of the range (B5
        ' for A1:D10).
        json_update.I = 4
        json_update.UpdateString("values[i][j]", "$155.50")

        'THIS:
        Debug.WriteLine(json_update.Emit())

        'want to UPDATE with this JSON.
        json_update.EmitCompact = True

        'Poniższy URL stworzony na bazie:
        'Range names: https://developers.google.com/sheets/api/guides/values  -->PUT -->valueInputOption=USER_ENTERED
        '
        '  Send the request with the HTTP PUT
        Dim URL_API_PUT_To_GOOGLE_Sheet As String
        ' USER_ENTERED makes the service parse the strings as if typed, so "$155.50" can be stored
        ' as a number with currency format rather than as text.
        URL_API_PUT_To_GOOGLE_Sheet = "https://sheets.googleapis.com/v4/spreadsheets/{$spreadsheetId}/values/{$range}?valueInputOption=USER_ENTERED"

        http.QuickGetStr(URL_API_PUT_To_GOOGLE_Sheet)

        ' The body is the fetched JSON edited in place, so its "range" and "majorDimension" stay
        ' consistent with the range in the URL.
        Dim resp As HttpResponse = http.PText("PUT", URL_API_PUT_To_GOOGLE_Sheet, json_update.Emit(), "utf-8", "application/json", False, False)
        If (http.LastMethodSuccess <> True) Then
            Debug.WriteLine(http.LastErrorText)
            Exit Sub
        End If

        ' A non-success status is only logged. The sub returns normally either way.
        Debug.WriteLine("response status code = " & resp.StatusCode)
        Debug.WriteLine("response body:")
        Debug.WriteLine(resp.BodyStr)

    End Sub

End Module

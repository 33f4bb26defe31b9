' Stand-in server for Google's sign-in and Sheets API values (get and update), written for this project to test against.
' Usage: mono Google.exe [port=8089] [data folder=./data] [client_id] [client_secret]
' Spreadsheets are files <data folder>/<spreadsheetId>.json: {"Sheet name": [["A1","B1",...], ["A2",...], ...]}.
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Module Program

    Private folder, clientId, clientSecret As String
    Private ReadOnly codes As New Dictionary(Of String, String())   ' code -> client_id, redirect_uri, code_challenge, scope
    Private ReadOnly tokens As New HashSet(Of String)
    Private ReadOnly settings As New JsonSerializerSettings With {.DateParseHandling = DateParseHandling.None}
    Private Const Big As Integer = 10000000

    Function Main(args As String()) As Integer
        Dim port = If(args.Length > 0, CInt(args(0)), 8089)
        folder = If(args.Length > 1, args(1), "data")
        clientId = If(args.Length > 2, args(2), "jk-import-ro-test.apps.local")
        clientSecret = If(args.Length > 3, args(3), "sekret-testowy")
        If Not Directory.Exists(folder) Then
            Console.Error.WriteLine("Data folder not found: " & Path.GetFullPath(folder))
            Return 2
        End If
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Console.WriteLine("Google stand-in on http://127.0.0.1:" & port & " data " & Path.GetFullPath(folder) & " client " & clientId)
        While True
            Dim ctx = listener.GetContext()
            Dim reply As (Status As Integer, Body As String, Location As String)
            Try
                reply = Handle(ctx.Request)
            Catch ex As Exception
                reply = (500, ApiError(500, ex.Message, "INTERNAL"), Nothing)
            End Try
            Console.WriteLine(DateTime.Now.ToString("HH:mm:ss") & " " & ctx.Request.HttpMethod & " " & ctx.Request.RawUrl & " -> " & reply.Status)
            ctx.Response.StatusCode = reply.Status
            If reply.Location IsNot Nothing Then ctx.Response.RedirectLocation = reply.Location
            ctx.Response.ContentType = "application/json; charset=UTF-8"
            Dim bytes = Encoding.UTF8.GetBytes(If(reply.Body, ""))
            ctx.Response.ContentLength64 = bytes.Length
            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
            ctx.Response.Close()
        End While
        Return 0
    End Function

    Function Handle(req As HttpListenerRequest) As (Integer, String, String)
        Dim raw = req.RawUrl, qpos = raw.IndexOf("?"c)
        Dim p = If(qpos < 0, raw, raw.Substring(0, qpos))
        If req.HttpMethod = "GET" AndAlso p = "/o/oauth2/v2/auth" Then Return Auth(ParseForm(raw.Substring(qpos + 1)))
        If req.HttpMethod = "POST" AndAlso p = "/oauth2/v4/token" Then Return Token(ParseForm(ReadBody(req)))
        Dim m = Regex.Match(p, "^/v4/spreadsheets/([^/]+)/values/([^/]+)$")
        If m.Success AndAlso (req.HttpMethod = "GET" OrElse req.HttpMethod = "PUT") Then
            Return Values(req, Uri.UnescapeDataString(m.Groups(1).Value), Uri.UnescapeDataString(m.Groups(2).Value))
        End If
        Return (404, ApiError(404, "Not found: " & req.HttpMethod & " " & p, "NOT_FOUND"), Nothing)
    End Function

    ' Sign-in without a consent page: the configured client is let in, any other is denied.
    Function Auth(q As Dictionary(Of String, String)) As (Integer, String, String)
        Dim redirect = Arg(q, "redirect_uri")
        If Not Regex.IsMatch(redirect, "^http://(localhost|127\.0\.0\.1)(:\d+)?(/|$)") Then
            Return (400, OAuthError("redirect_uri_mismatch", "redirect_uri must be a loopback address"), Nothing)
        End If
        Dim answer As String
        If Arg(q, "client_id") = clientId AndAlso Arg(q, "response_type") = "code" Then
            Dim code = "4/" & RandomText(24)
            codes(code) = {clientId, redirect, Arg(q, "code_challenge"), Arg(q, "scope")}
            answer = "code=" & Uri.EscapeDataString(code)
        Else
            ' An unknown client_id, or a response_type other than code, is sent back to the
            ' redirect as access_denied, whereas Google shows its own error page for an unknown
            ' client and does not redirect.
            answer = "error=access_denied"
        End If
        Return (302, "", redirect & If(redirect.Contains("?"), "&", "?") & answer & "&state=" & Uri.EscapeDataString(Arg(q, "state")))
    End Function

    Function Token(f As Dictionary(Of String, String)) As (Integer, String, String)
        If Arg(f, "client_id") <> clientId OrElse Arg(f, "client_secret") <> clientSecret Then
            Return (401, OAuthError("invalid_client", "Unauthorized"), Nothing)
        End If
        ' Only the authorization_code grant is handled, so a refresh_token grant, which Google's
        ' endpoint accepts, gets unsupported_grant_type.
        If Arg(f, "grant_type") <> "authorization_code" Then Return (400, OAuthError("unsupported_grant_type", "Invalid grant_type"), Nothing)
        Dim c As String() = Nothing
        If Not codes.TryGetValue(Arg(f, "code"), c) Then Return (400, OAuthError("invalid_grant", "Malformed auth code."), Nothing)
        codes.Remove(Arg(f, "code"))
        ' The verifier is always hashed as S256, whatever code_challenge_method the sign-in sent,
        ' so a plain challenge, which Google accepts, never matches.
        Dim challenge = Base64Url(SHA256.Create().ComputeHash(Encoding.ASCII.GetBytes(Arg(f, "code_verifier"))))
        If c(0) <> Arg(f, "client_id") OrElse c(1) <> Arg(f, "redirect_uri") OrElse (c(2) <> "" AndAlso c(2) <> challenge) Then
            Return (400, OAuthError("invalid_grant", "Bad Request"), Nothing)
        End If
        ' Unlike Google, no refresh_token is returned, even for offline access. The token also
        ' stays valid until the server stops, although expires_in says 3599 seconds, whereas
        ' Google's tokens expire after that time.
        Dim tok = "ya29.standin-" & RandomText(24)
        tokens.Add(tok)
        Dim res As New JObject From {{"access_token", tok}, {"expires_in", 3599}, {"scope", c(3)}, {"token_type", "Bearer"}}
        Return (200, res.ToString(), Nothing)
    End Function

    Function Values(req As HttpListenerRequest, id As String, range As String) As (Integer, String, String)
        Dim auth = If(req.Headers("Authorization"), "")
        If Not auth.StartsWith("Bearer ") OrElse Not tokens.Contains(auth.Substring(7)) Then
            Return (401, ApiError(401, "Request is missing valid authentication credential.", "UNAUTHENTICATED"), Nothing)
        End If
        Dim file = Path.Combine(folder, id & ".json")
        If Not Regex.IsMatch(id, "^[A-Za-z0-9_-]+$") OrElse Not IO.File.Exists(file) Then
            Return (404, ApiError(404, "Requested entity was not found.", "NOT_FOUND"), Nothing)
        End If
        Dim book = JsonConvert.DeserializeObject(Of JObject)(IO.File.ReadAllText(file), settings)

        ' A1 notation: sheet!range, the sheet name unquoted, as the program sends it.
        Dim bang = range.LastIndexOf("!"c)
        ' A quoted sheet name, or a range with no sheet name, both of which Google resolves, is
        ' taken literally here and ends in 400. The quotes stay in the name, and a bare range
        ' looks for a sheet named "".
        Dim sheet = range.Substring(0, Math.Max(bang, 0)), a1 = range.Substring(bang + 1).ToUpperInvariant()
        Dim rows = TryCast(book(sheet), JArray)
        Dim m = Regex.Match(a1, "^([A-Z]*)(\d*)(?::([A-Z]*)(\d*))?$")
        If rows Is Nothing OrElse Not m.Success OrElse m.Groups(1).Value & m.Groups(2).Value = "" Then
            Return (400, ApiError(400, "Unable to parse range: " & range, "INVALID_ARGUMENT"), Nothing)
        End If
        Dim grid = rows.Select(Function(r) r.Select(Function(c) Text(c)).ToList()).ToList()
        Dim e = If(m.Groups(3).Success, 3, 1)   ' a single cell is its own end
        Dim c0 = ColIndex(m.Groups(1).Value, 0), r0 = RowIndex(m.Groups(2).Value, 0)
        Dim c1 = ColIndex(m.Groups(e).Value, Big), r1 = RowIndex(m.Groups(e + 1).Value, Big)
        Dim sheetRef = If(Regex.IsMatch(sheet, "^[A-Za-z_][A-Za-z0-9_]*$"), sheet, "'" & sheet.Replace("'", "''") & "'")

        ' The query string is not read, so GET ignores majorDimension and valueRenderOption, which
        ' Google honours. Values always come back by rows as text.
        If req.HttpMethod = "GET" Then
            Dim outRows As New JArray
            For r = r0 To Math.Min(r1, grid.Count - 1)
                Dim cells As New JArray
                For c = c0 To Math.Min(c1, grid(r).Count - 1)
                    cells.Add(grid(r)(c))
                Next
                While cells.Count > 0 AndAlso cells.Last.ToString() = "" : cells.RemoveAt(cells.Count - 1) : End While
                outRows.Add(cells)
            Next
            While outRows.Count > 0 AndAlso CType(outRows.Last, JArray).Count = 0 : outRows.RemoveAt(outRows.Count - 1) : End While
            Dim res As New JObject From {{"range", sheetRef & "!" & a1}, {"majorDimension", "ROWS"}}
            If outRows.Count > 0 Then res("values") = outRows
            Return (200, res.ToString(), Nothing)
        End If

        ' PUT: write the body's values from the range's top-left cell; null cells are left as they are.
        Dim body = JsonConvert.DeserializeObject(Of JObject)(ReadBody(req), settings)
        ' valueInputOption, which Google requires on an update, is not checked. Each value is
        ' stored as its text, with no formula or number parsing, and COLUMNS is refused although
        ' Google accepts it.
        If If(body("majorDimension")?.ToString(), "ROWS") <> "ROWS" Then Return (400, ApiError(400, "Only majorDimension ROWS is supported.", "INVALID_ARGUMENT"), Nothing)
        Dim vals = If(TryCast(body("values"), JArray), New JArray())
        Dim cellsDone = 0, lastRow = -1, lastCol = -1
        For i = 0 To vals.Count - 1
            Dim row = TryCast(vals(i), JArray)
            If row Is Nothing Then Continue For
            If r0 + i > r1 OrElse c0 + row.Count - 1 > c1 Then
                Return (400, ApiError(400, "Requested writing within range [" & range & "], but tried writing beyond it.", "INVALID_ARGUMENT"), Nothing)
            End If
            For j = 0 To row.Count - 1
                If row(j).Type = JTokenType.Null Then Continue For
                While grid.Count <= r0 + i : grid.Add(New List(Of String)) : End While
                While grid(r0 + i).Count <= c0 + j : grid(r0 + i).Add("") : End While
                grid(r0 + i)(c0 + j) = Text(row(j))
                cellsDone += 1 : lastRow = i : lastCol = Math.Max(lastCol, j)
            Next
        Next
        book(sheet) = JArray.FromObject(grid)
        Save(file, book)
        Dim updated As New JObject From {{"spreadsheetId", id}, {"updatedRange", sheetRef & "!" & ColName(c0) & (r0 + 1) & ":" & ColName(c0 + lastCol) & (r0 + lastRow + 1)},
            {"updatedRows", vals.Take(lastRow + 1).Count(Function(r) If(TryCast(r, JArray)?.Any(Function(c) c.Type <> JTokenType.Null), False))},
            {"updatedColumns", lastCol + 1}, {"updatedCells", cellsDone}}
        If cellsDone = 0 Then updated.Remove("updatedRange")
        Return (200, updated.ToString(), Nothing)
    End Function

    ' Writes the book one row a line, trailing empty cells and rows left out.
    Sub Save(file As String, book As JObject)
        Dim sb As New StringBuilder("{")
        For Each sheet In book.Properties()
            Dim rows = sheet.Value.Select(Function(r) New JArray(r.Reverse().SkipWhile(Function(c) Text(c) = "").Reverse())).ToList()
            While rows.Count > 0 AndAlso rows.Last.Count = 0 : rows.RemoveAt(rows.Count - 1) : End While
            sb.Append(If(sb.Length > 1, ",", "")).Append(vbLf & "  " & JsonConvert.ToString(sheet.Name) & ": [")
            sb.Append(String.Join(",", rows.Select(Function(r) vbLf & "    " & r.ToString(Formatting.None))))
            sb.Append(vbLf & "  ]")
        Next
        IO.File.WriteAllText(file & ".tmp", sb.Append(vbLf & "}" & vbLf).ToString())
        IO.File.Delete(file)
        IO.File.Move(file & ".tmp", file)
    End Sub

    Function Text(t As JToken) As String
        If t.Type = JTokenType.String Then Return t.ToString()
        If t.Type = JTokenType.Null Then Return ""
        Return t.ToString(Formatting.None)
    End Function

    Function ColIndex(s As String, ifEmpty As Integer) As Integer
        If s = "" Then Return ifEmpty
        Dim n = 0
        For Each ch In s : n = n * 26 + (AscW(ch) - AscW("A"c) + 1) : Next
        Return n - 1
    End Function

    Function RowIndex(s As String, ifEmpty As Integer) As Integer
        Return If(s = "", ifEmpty, Math.Max(1, CInt(s)) - 1)
    End Function

    Function ColName(c As Integer) As String
        Dim s = ""
        c += 1
        While c > 0
            s = ChrW(AscW("A"c) + (c - 1) Mod 26) & s
            c = (c - 1) \ 26
        End While
        Return s
    End Function

    Function ParseForm(s As String) As Dictionary(Of String, String)
        Dim d As New Dictionary(Of String, String)
        For Each pair In s.Split({"&"c}, StringSplitOptions.RemoveEmptyEntries)
            Dim kv = pair.Split({"="c}, 2)
            d(Uri.UnescapeDataString(kv(0).Replace("+", " "))) = Uri.UnescapeDataString(If(kv.Length > 1, kv(1), "").Replace("+", " "))
        Next
        Return d
    End Function

    Function Arg(d As Dictionary(Of String, String), key As String) As String
        Dim v As String = Nothing
        Return If(d.TryGetValue(key, v), v, "")
    End Function

    Function ReadBody(req As HttpListenerRequest) As String
        Using r As New StreamReader(req.InputStream, Encoding.UTF8)
            Return r.ReadToEnd()
        End Using
    End Function

    Function ApiError(code As Integer, message As String, status As String) As String
        Return New JObject From {{"error", New JObject From {{"code", code}, {"message", message}, {"status", status}}}}.ToString()
    End Function

    Function OAuthError([error] As String, description As String) As String
        Return New JObject From {{"error", [error]}, {"error_description", description}}.ToString()
    End Function

    Function Base64Url(b As Byte()) As String
        Return Convert.ToBase64String(b).TrimEnd("="c).Replace("+"c, "-"c).Replace("/"c, "_"c)
    End Function

    Function RandomText(n As Integer) As String
        Dim b(n - 1) As Byte
        Using rng = RandomNumberGenerator.Create()
            rng.GetBytes(b)
        End Using
        Return Base64Url(b)
    End Function

End Module

' Stand-in for the Chilkat OAuth2 class, written for this project from its callers.
' Authorization-code flow with PKCE (S256) and a one-shot listener on 127.0.0.1:ListenPort.
' AuthFlowState: 0 idle, 1 waiting for the redirect, 2 exchanging the code, 3 token obtained,
' 4 access denied, 5 failed.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading
Imports Newtonsoft.Json.Linq

Public Class OAuth2

    Public Property ListenPort As Integer
    Public Property AuthorizationEndpoint As String
    Public Property TokenEndpoint As String
    Public Property ClientId As String
    Public Property ClientSecret As String
    Public Property CodeChallenge As Boolean
    Public Property CodeChallengeMethod As String = "S256"
    Public Property Scope As String
    Public Property AuthFlowState As Integer
    Public Property AccessToken As String = ""
    Public Property AccessTokenResponse As String = ""
    Public Property FailureInfo As String = ""
    Public Property LastMethodSuccess As Boolean
    Public Property LastErrorText As String = ""

    Private listener As TcpListener
    Private verifier, state, redirectUri As String

    ' Starts listening and returns the URL to open in the browser (Nothing on failure).
    Public Function StartAuth() As String
        Cancel()
        AuthFlowState = 0 : AccessToken = "" : AccessTokenResponse = "" : FailureInfo = ""
        verifier = RandomText(32)
        state = RandomText(16)
        redirectUri = "http://localhost:" & ListenPort & "/"
        Try
            listener = New TcpListener(IPAddress.Loopback, ListenPort)
            listener.Start()
        Catch ex As Exception
            listener = Nothing
            LastMethodSuccess = False
            LastErrorText = "Cannot listen on port " & ListenPort & ": " & ex.Message
            Return Nothing
        End Try
        Dim url = AuthorizationEndpoint & "?response_type=code&client_id=" & Enc(ClientId) &
                  "&redirect_uri=" & Enc(redirectUri) & "&scope=" & Enc(Scope) & "&state=" & Enc(state)
        If CodeChallenge Then
            Dim hash = SHA256.Create().ComputeHash(Encoding.ASCII.GetBytes(verifier))
            ' The challenge is always S256 and CodeChallengeMethod is never read, whereas Chilkat
            ' also accepts plain there.
            url &= "&code_challenge=" & Base64Url(hash) & "&code_challenge_method=S256"
        End If
        AuthFlowState = 1
        Dim t As New Thread(AddressOf Listen) With {.IsBackground = True}
        t.Start(listener)
        LastMethodSuccess = True
        LastErrorText = ""
        Return Rewrite(url)
    End Function

    Public Sub SleepMs(ms As Integer)
        Thread.Sleep(ms)
    End Sub

    ' Stops listening, so the port is free again.
    Public Sub Cancel()
        Dim l = listener
        listener = Nothing
        If l IsNot Nothing Then l.Stop()
    End Sub

    ' Waits for the one redirect that carries code or error, answers the browser, then finishes the flow.
    Private Sub Listen(l As Object)
        Dim q As Dictionary(Of String, String) = Nothing
        Try
            While q Is Nothing
                Using c = CType(l, TcpListener).AcceptTcpClient()
                    Try
                        q = ReadRedirect(c)
                    Catch ex As Exception   ' an idle or broken connection: wait for the next one
                    End Try
                End Using
            End While
        Catch ex As Exception
            Return ' cancelled
        Finally
            CType(l, TcpListener).Stop()
        End Try
        If q.ContainsKey("error") Then
            AccessTokenResponse = JObject.FromObject(q).ToString(Newtonsoft.Json.Formatting.None)
            AuthFlowState = 4
        ElseIf Not q.ContainsKey("code") OrElse Not q.ContainsKey("state") OrElse q("state") <> state Then
            Fail("The redirect's state does not match the state sent.")
        Else
            AuthFlowState = 2
            Exchange(q("code"))
        End If
    End Sub

    ' Reads one GET; answers and returns its query if it holds code or error, else Nothing.
    Private Function ReadRedirect(c As TcpClient) As Dictionary(Of String, String)
        Dim s = c.GetStream()
        s.ReadTimeout = 5000
        Dim r As New StreamReader(s, Encoding.ASCII)
        Dim line = r.ReadLine()
        Dim h = line
        While Not String.IsNullOrEmpty(h)
            h = r.ReadLine()
        End While
        Dim target = If(line, "").Split(" "c)
        Dim q As New Dictionary(Of String, String)
        Dim qpos = If(target.Length > 1, target(1).IndexOf("?"c), -1)
        If qpos >= 0 Then
            For Each pair In target(1).Substring(qpos + 1).Split("&"c)
                Dim kv = pair.Split({"="c}, 2)
                q(Uri.UnescapeDataString(kv(0).Replace("+", " "))) = Uri.UnescapeDataString(If(kv.Length > 1, kv(1), "").Replace("+", " "))
            Next
        End If
        Dim ok = q.ContainsKey("code") OrElse q.ContainsKey("error")
        ' The browser gets these fixed pages, whereas Chilkat takes them from its
        ' RedirectAllowHtml and RedirectDenyHtml properties.
        Dim html = If(ok, If(q.ContainsKey("error"), "Authorization was denied.", "Authorization received. You can close this window."), "Not found")
        html = "<html><body><p>" & html & "</p></body></html>"
        Dim bytes = Encoding.UTF8.GetBytes(If(ok, "HTTP/1.1 200 OK", "HTTP/1.1 404 Not Found") & vbCrLf &
            "Content-Type: text/html; charset=utf-8" & vbCrLf & "Content-Length: " & Encoding.UTF8.GetByteCount(html) & vbCrLf &
            "Connection: close" & vbCrLf & vbCrLf & html)
        s.Write(bytes, 0, bytes.Length)
        Return If(ok, q, Nothing)
    End Function

    ' POSTs the code to the token endpoint.
    Private Sub Exchange(code As String)
        Dim form = "grant_type=authorization_code&code=" & Enc(code) & "&redirect_uri=" & Enc(redirectUri) &
                   "&client_id=" & Enc(ClientId) & "&client_secret=" & Enc(ClientSecret)
        If CodeChallenge Then form &= "&code_verifier=" & Enc(verifier)
        Try
            Dim resp = Send("POST", TokenEndpoint, Encoding.ASCII.GetBytes(form), "application/x-www-form-urlencoded", Nothing)
            AccessTokenResponse = resp.BodyStr
            If resp.StatusCode < 200 OrElse resp.StatusCode > 299 Then
                Fail(resp.BodyStr)
                Return
            End If
            Dim json As New JsonObject
            Dim token = If(json.Load(resp.BodyStr), json.StringOf("access_token"), Nothing)
            If String.IsNullOrEmpty(token) Then
                Fail("The token endpoint's answer holds no access_token: " & resp.BodyStr)
                Return
            End If
            AccessToken = token
            AuthFlowState = 3
        Catch ex As Exception
            Fail("Token request failed: " & ex.Message)
        End Try
    End Sub

    Private Sub Fail(info As String)
        FailureInfo = info
        AuthFlowState = 5
    End Sub

End Class

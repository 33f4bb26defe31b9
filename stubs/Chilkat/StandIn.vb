' Shared helpers of the Chilkat stand-in, written for this project: the GOOGLE_STANDIN_URL rewrite,
' URL encoding, PKCE helpers and the one place where HTTP requests are sent.
Imports System.IO
Imports System.Net
Imports System.Text

Friend Module StandIn

    ' When GOOGLE_STANDIN_URL is set (e.g. http://127.0.0.1:8089), https URLs of Google's hosts go
    ' to that base instead, keeping path and query.
    Function Rewrite(url As String) As String
        Dim base As String = Environment.GetEnvironmentVariable("GOOGLE_STANDIN_URL")
        If String.IsNullOrEmpty(base) OrElse url Is Nothing Then Return url
        For Each host In {"accounts.google.com", "www.googleapis.com", "sheets.googleapis.com"}
            Dim prefix As String = "https://" & host
            If url.StartsWith(prefix, StringComparison.OrdinalIgnoreCase) AndAlso
               (url.Length = prefix.Length OrElse "/?".Contains(url(prefix.Length))) Then
                Return base.TrimEnd("/"c) & url.Substring(prefix.Length)
            End If
        Next
        Return url
    End Function

    Function Enc(s As String) As String
        Return Uri.EscapeDataString(If(s, ""))
    End Function

    Function Base64Url(b As Byte()) As String
        Return Convert.ToBase64String(b).TrimEnd("="c).Replace("+"c, "-"c).Replace("/"c, "_"c)
    End Function

    Function RandomText(n As Integer) As String
        Dim b(n - 1) As Byte
        Using rng = System.Security.Cryptography.RandomNumberGenerator.Create()
            rng.GetBytes(b)
        End Using
        Return Base64Url(b)
    End Function

    ' Sends one request (after the rewrite). Any HTTP answer is returned, whatever its status;
    ' a request that gets no answer throws.
    Function Send(verb As String, url As String, body As Byte(), contentType As String, bearer As String) As HttpResponse
        Dim req = CType(WebRequest.Create(Rewrite(url)), HttpWebRequest)
        req.Method = verb
        req.AllowAutoRedirect = False
        req.Timeout = 30000
        If Not String.IsNullOrEmpty(bearer) Then req.Headers("Authorization") = "Bearer " & bearer
        If body IsNot Nothing Then
            req.ContentType = contentType
            req.ContentLength = body.Length
            Using s = req.GetRequestStream()
                s.Write(body, 0, body.Length)
            End Using
        End If
        Dim resp As HttpWebResponse
        Try
            resp = CType(req.GetResponse(), HttpWebResponse)
        Catch ex As WebException When ex.Response IsNot Nothing
            resp = CType(ex.Response, HttpWebResponse)
        End Try
        Using resp
            Using r As New StreamReader(resp.GetResponseStream(), Encoding.UTF8)
                Return New HttpResponse With {.StatusCode = CInt(resp.StatusCode), .BodyStr = r.ReadToEnd()}
            End Using
        End Using
    End Function

End Module

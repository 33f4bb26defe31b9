' Stand-in for the Chilkat Http and HttpResponse classes, written for this project from its callers.
Imports System.Text

Public Class HttpResponse
    Public Property StatusCode As Integer
    Public Property BodyStr As String
End Class

Public Class Http

    Public Property AuthToken As String
    Public Property LastMethodSuccess As Boolean
    Public Property LastErrorText As String = ""

    Private ReadOnly vars As New Dictionary(Of String, String)

    ' {$name} in later URLs is replaced by the URL-encoded value.
    Public Function SetUrlVar(name As String, value As String) As Boolean
        vars(name) = value
        Return True
    End Function

    Private Function Expand(url As String) As String
        For Each kv In vars
            url = url.Replace("{$" & kv.Key & "}", Enc(kv.Value))
        Next
        Return url
    End Function

    ' GET; returns the body of a 2xx answer, otherwise Nothing with LastMethodSuccess False.
    Public Function QuickGetStr(url As String) As String
        Dim resp = PText("GET", url, Nothing, "utf-8", Nothing, False, False)
        If resp Is Nothing Then Return Nothing
        If resp.StatusCode < 200 OrElse resp.StatusCode > 299 Then
            LastMethodSuccess = False
            LastErrorText = "HTTP status " & resp.StatusCode & ": " & resp.BodyStr
            Return Nothing
        End If
        Return resp.BodyStr
    End Function

    ' Sends bodyText with the given verb; any HTTP answer counts as success (check StatusCode).
    ' md5 and gzip are accepted and ignored.
    Public Function PText(verb As String, url As String, bodyText As String, charset As String, contentType As String,
                          md5 As Boolean, gzip As Boolean) As HttpResponse
        Try
            Dim body As Byte() = Nothing
            If bodyText IsNot Nothing Then
                body = Encoding.GetEncoding(If(String.IsNullOrEmpty(charset), "utf-8", charset)).GetBytes(bodyText)
                If Not String.IsNullOrEmpty(charset) Then contentType &= "; charset=" & charset
            End If
            Dim resp = Send(verb, Expand(url), body, contentType, AuthToken)
            LastMethodSuccess = True
            LastErrorText = ""
            Return resp
        Catch ex As Exception
            LastMethodSuccess = False
            LastErrorText = ex.Message
            Return Nothing
        End Try
    End Function

End Class

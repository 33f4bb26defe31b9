' Stand-in for the Chilkat JsonObject class, written for this project from its callers (uses Newtonsoft.Json).
' Paths are member names and array indexes, e.g. "values[i][j]", "values", "access_token";
' "[i]" and "[j]" stand for the I and J properties.
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public Class JsonObject

    Public Property I As Integer
    Public Property J As Integer
    Public Property EmitCompact As Boolean = True

    Private root As JObject = New JObject()

    Public Function Load(json As String) As Boolean
        root = New JObject()
        Try
            Dim t = JsonConvert.DeserializeObject(Of JToken)(json, New JsonSerializerSettings With {.DateParseHandling = DateParseHandling.None})
            If TypeOf t IsNot JObject Then Return False
            root = CType(t, JObject)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function HasMember(path As String) As Boolean
        Return Find(path, False) IsNot Nothing
    End Function

    ' Nothing when the path is absent.
    Public Function StringOf(path As String) As String
        Dim t = Find(path, False)
        If t Is Nothing Then Return Nothing
        If t.Type = JTokenType.String Then Return t.ToString()
        Return t.ToString(Formatting.None)
    End Function

    ' -1 when the path is absent or not an array.
    Public Function SizeOfArray(path As String) As Integer
        Dim t = TryCast(Find(path, False), JArray)
        Return If(t Is Nothing, -1, t.Count)
    End Function

    ' Sets the value at path, creating members and array cells ("" fillers) that are missing.
    Public Function UpdateString(path As String, value As String) As Boolean
        Dim t = Find(path, True)
        If t Is Nothing Then Return False
        t.Replace(New JValue(value))
        Return True
    End Function

    Public Function Emit() As String
        Return root.ToString(If(EmitCompact, Formatting.None, Formatting.Indented))
    End Function

    ' Walks the path; with create, makes missing parts (the last one as an empty string).
    Private Function Find(path As String, create As Boolean) As JToken
        If String.IsNullOrEmpty(path) Then Return Nothing
        path = path.Replace("[i]", "[" & I & "]").Replace("[j]", "[" & J & "]")
        Dim parts = Regex.Matches(path, "\[(\d+)\]|([^.\[\]]+)")
        Dim cur As JToken = root
        For k = 0 To parts.Count - 1
            Dim m = parts(k)
            Dim isIndex = m.Groups(1).Success
            Dim nxt As JToken = Nothing
            If isIndex AndAlso TypeOf cur Is JArray Then
                Dim arr = CType(cur, JArray), idx = CInt(m.Groups(1).Value)
                While create AndAlso arr.Count <= idx
                    arr.Add(Filler(parts, k))
                End While
                If idx < arr.Count Then nxt = arr(idx)
            ElseIf Not isIndex AndAlso TypeOf cur Is JObject Then
                Dim obj = CType(cur, JObject), name = m.Groups(2).Value
                If create AndAlso obj(name) Is Nothing Then obj(name) = Filler(parts, k)
                nxt = obj(name)
            End If
            If nxt Is Nothing Then Return Nothing
            cur = nxt
        Next
        Return cur
    End Function

    ' What a missing part k becomes: "" if it is the last one, else an array or an object.
    Private Function Filler(parts As MatchCollection, k As Integer) As JToken
        If k = parts.Count - 1 Then Return New JValue("")
        If parts(k + 1).Groups(1).Success Then Return New JArray()
        Return New JObject()
    End Function

End Class

Imports System.Net
Imports System.Text.RegularExpressions

''' <summary>
''' HTTP calls against the served site (scripts/serve.sh start): plain GETs without following redirects,
''' and Web Forms postbacks that carry the page's hidden fields and cookies.
''' </summary>
Public Class Http
    Public Shared ReadOnly BaseUrl As String = "http://127.0.0.1:8080"

    ''' <summary>
    ''' Url holds the address actually requested, not a redirect target, because Send never follows
    ''' redirects; PostBack and PostFile post back to it.
    ''' </summary>
    Public Class Answer
        Public Status As Integer
        Public Body As String = ""
        Public Headers As WebHeaderCollection
        Public Url As String
    End Class

    ''' <summary>
    ''' One container serves every request made through this instance, so cookies set by one answer,
    ''' such as a session, go out with the later GETs and postbacks.
    ''' </summary>
    Public Cookies As New CookieContainer()
    ''' <summary>
    ''' When set, each request's Host header is replaced by this value while the connection still
    ''' goes to the URL's own address, so a site can be reached by a domain name through 127.0.0.1.
    ''' </summary>
    Public Host As String = Nothing

    Public Function [Get](ByVal path As String, Optional ByVal headers As Dictionary(Of String, String) = Nothing) As Answer
        Return Send("GET", path, Nothing, headers)
    End Function

    ''' <summary>
    ''' Posts the form of the last page back with its hidden fields, the given fields and __EVENTTARGET.
    ''' </summary>
    Public Function PostBack(ByVal page As Answer, ByVal eventTarget As String, Optional ByVal fields As Dictionary(Of String, String) = Nothing) As Answer
        ' Keys are unique, so the last write for a name wins: hidden fields first, then
        ' __EVENTTARGET, then the caller's fields, which can override either.
        Dim form As New Dictionary(Of String, String)
        ' Hidden inputs are taken from the whole body, across every form on the page. Only
        ' double-quoted attributes are read, a missing value posts as "", and values are
        ' HTML-decoded, so "&amp;" is sent as "&".
        For Each m As Match In Regex.Matches(page.Body, "<input[^>]*type=""hidden""[^>]*>", RegexOptions.IgnoreCase)
            Dim name As Match = Regex.Match(m.Value, "name=""([^""]*)""")
            Dim value As Match = Regex.Match(m.Value, "value=""([^""]*)""")
            If name.Success Then form(name.Groups(1).Value) = WebUtility.HtmlDecode(If(value.Success, value.Groups(1).Value, ""))
        Next
        form("__EVENTTARGET") = eventTarget
        If fields IsNot Nothing Then
            For Each kv In fields
                form(kv.Key) = kv.Value
            Next
        End If
        ' Builds an urlencoded body; EscapeDataString encodes a space as %20 and "&" as %26, so
        ' values cannot split into extra pairs.
        Dim body As String = String.Join("&", form.Select(Function(kv) Uri.EscapeDataString(kv.Key) & "=" & Uri.EscapeDataString(kv.Value)))
        Dim action As Match = Regex.Match(page.Body, "<form[^>]*action=""([^""]*)""", RegexOptions.IgnoreCase)
        Dim target As String = page.Url
        If action.Success AndAlso action.Groups(1).Value <> "" Then
            target = New Uri(New Uri(page.Url), WebUtility.HtmlDecode(action.Groups(1).Value)).ToString()
        End If
        Return Send("POST", target, body, Nothing)
    End Function

    ''' <summary>Posts the page's hidden fields, the given fields and one file of text content as multipart/form-data.</summary>
    Public Function PostFile(ByVal page As Answer, ByVal fields As Dictionary(Of String, String), ByVal fileField As String, ByVal fileName As String, ByVal content As String) As Answer
        ' The boundary is "alravia" followed by the current tick count, which varies from call to
        ' call.
        Dim b As String = "alravia" & DateTime.Now.Ticks.ToString(), body As New Text.StringBuilder()
        ' Hidden fields are added to the caller's own dictionary, which therefore must not be
        ' Nothing and is changed by the call. Caller keys win. This pattern only matches inputs
        ' whose name comes before their value.
        For Each m As Match In Regex.Matches(page.Body, "<input[^>]*type=""hidden""[^>]*name=""([^""]*)""[^>]*value=""([^""]*)""", RegexOptions.IgnoreCase)
            If Not fields.ContainsKey(m.Groups(1).Value) Then fields(m.Groups(1).Value) = WebUtility.HtmlDecode(m.Groups(2).Value)
        Next
        For Each kv In fields
            ' Each part holds the boundary line, its disposition, a blank line and the raw value;
            ' names and values are written unescaped.
            body.Append("--" & b & vbCrLf & "Content-Disposition: form-data; name=""" & kv.Key & """" & vbCrLf & vbCrLf & kv.Value & vbCrLf)
        Next
        ' The file part carries no Content-Type line, and the closing boundary ends with "--".
        body.Append("--" & b & vbCrLf & "Content-Disposition: form-data; name=""" & fileField & """; filename=""" & fileName & """" & vbCrLf & vbCrLf & content & vbCrLf & "--" & b & "--" & vbCrLf)
        ' Posts to page.Url, not to the form's action, unlike PostBack.
        Return Send("POST", page.Url, body.ToString(), Nothing, "multipart/form-data; boundary=" & b)
    End Function

    Public Function Send(ByVal method As String, ByVal path As String, ByVal body As String, ByVal headers As Dictionary(Of String, String), Optional ByVal contentType As String = "application/x-www-form-urlencoded") As Answer
        Dim url As String = If(path.StartsWith("http"), path, BaseUrl & path)
        Dim req As HttpWebRequest = CType(WebRequest.Create(url), HttpWebRequest)
        req.Method = method
        ' With redirects off, a test sees the 3xx status and its Location header instead of the
        ' page it points to.
        req.AllowAutoRedirect = False
        req.CookieContainer = Cookies
        ' Timeout is in milliseconds, so 120 seconds.
        req.Timeout = 120000
        If Host IsNot Nothing Then req.Host = Host
        If headers IsNot Nothing Then
            For Each kv In headers
                req.Headers(kv.Key) = kv.Value
            Next
        End If
        ' A content type and length are sent only when there is a body. The length counts UTF-8
        ' bytes, not characters: "é" adds 2.
        If body IsNot Nothing Then
            req.ContentType = contentType
            Dim bytes As Byte() = Text.Encoding.UTF8.GetBytes(body)
            req.ContentLength = bytes.Length
            Using s = req.GetRequestStream()
                s.Write(bytes, 0, bytes.Length)
            End Using
        End If
        Dim resp As HttpWebResponse
        Try
            resp = CType(req.GetResponse(), HttpWebResponse)
        Catch ex As WebException When ex.Response IsNot Nothing
            resp = CType(ex.Response, HttpWebResponse)
        End Try
        ' Status is the numeric code, e.g. 302 for a redirect.
        Dim a As New Answer With {.Status = CInt(resp.StatusCode), .Headers = resp.Headers, .Url = url}
        Using r As New IO.StreamReader(resp.GetResponseStream())
            a.Body = r.ReadToEnd()
        End Using
        ' Closing the response releases its connection for later requests.
        resp.Close()
        Return a
    End Function
End Class

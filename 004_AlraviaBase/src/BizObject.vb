' A base class that derived business objects inherit for three stored date and user properties and
' a set of shared helpers. The helpers cover page-index arithmetic, quote and HTML text encoding,
' turning Nothing into default values, and growing an object array. Another group of members reads
' the ASP.NET cache, user, client address and server URL from HttpContext.Current, so they only
' work while a request is being handled on the calling thread. PurgeCacheItems builds on the Cache
' property to remove groups of cache entries by key prefix.
Imports System.Web
Imports System.Web.Caching
Imports System.Security.Principal

Public MustInherit Class BizObject
    Protected Const MAXROWS As Integer = Integer.MaxValue

    ' Properties
#Region "Properties"

    Private _created_date As DateTime
    Private _last_modified_date As DateTime
    Private _last_modified_by As String

    Public Property created_date() As DateTime
        Get
            Return _created_date
        End Get
        Set(ByVal Value As DateTime)
            _created_date = Value
        End Set
    End Property

    Public Property last_modified_date() As DateTime
        Get
            Return _last_modified_date
        End Get
        Set(ByVal Value As DateTime)
            _last_modified_date = Value
        End Set
    End Property

    Public Property last_modified_by() As String
        Get
            Return _last_modified_by
        End Get
        Set(ByVal Value As String)
            _last_modified_by = Value
        End Set
    End Property

#End Region

    ' Methods and Subs
#Region "Methods and Subs"
    ''' <summary>
    ''' The "/" operator divides as Double, so the quotient is floored and then narrowed to Integer.
    ''' For example, row 25 with 10 rows per page gives 2.5, floored to page 2. A limit of zero or
    ''' less returns page 0 instead of dividing, which would give an infinite or NaN quotient that
    ''' cannot become an Integer.
    ''' </summary>
    Protected Shared Function GetPageIndex(ByVal StartRowIndex As Integer, ByVal MaximumRows As Integer) As Integer
        If MaximumRows <= 0 Then Return 0
        Return Math.Floor(StartRowIndex / MaximumRows)
    End Function
    ''' <summary>
    ''' Doubles every single quote, so O'Brien becomes O''Brien. A Nothing value throws.
    ''' </summary>
    Protected Shared Function SqlEncode(ByVal Value As String) As String
        Return Value.Replace("'", "''")
    End Function
    Protected Shared Function EncodeText(ByVal Value As String) As String
        ' Each pair of spaces becomes two &nbsp;, and only CRLF pairs become <br />, so a lone LF
        ' is kept. A Nothing value throws.
        Return Value.Replace("  ", "&nbsp;&nbsp;").Replace(vbCrLf, "<br />")
    End Function
    ''' <summary>
    ''' Both Nothing and "" give "". Any other string is trimmed at both ends, so "  ab " gives "ab"
    ''' and a string of only spaces also ends up as "".
    ''' </summary>
    Protected Shared Function ConvertNullToEmptyString(ByVal Value As String) As String
        If String.IsNullOrEmpty(Value) Then
            Return ""
        Else
            Return Trim(Value.ToString)
        End If
    End Function
    ''' <summary>
    ''' Only Nothing maps to 0. Any other value goes through CInt, so "12" becomes 12, and a value
    ''' CInt cannot convert throws. The result comes back boxed as Object.
    ''' </summary>
    Protected Shared Function ConvertNullToIntegerZero(ByVal Value As Object) As Object
        If Value Is Nothing Then
            Return 0
        Else
            Return CInt(Value)
        End If
    End Function
    ''' <summary>
    ''' A non-Nothing value is converted to Double by implicit late-bound conversion on return, so a
    ''' value that cannot convert throws.
    ''' </summary>
    Protected Shared Function ConvertNullToDoubleZero(ByVal Value As Object) As Double
        If Value Is Nothing Then
            Return 0
        Else
            Return Value
        End If
    End Function
    ''' <summary>
    ''' ByRef is required because ReDim Preserve allocates a new, longer array and copies the old
    ''' items into it. An empty array with UBound -1 grows to one slot, at index 0. A Nothing array
    ''' makes UBound throw.
    ''' </summary>
    Protected Sub AddObjectToArray(ByRef ObjectArray() As Object, ByVal NewObject As Object)
        ReDim Preserve ObjectArray(UBound(ObjectArray) + 1)
        ObjectArray(UBound(ObjectArray)) = NewObject
    End Sub
    ' Remove from cache
    Protected Shared Sub PurgeCacheItems(ByVal prefix As String)
        ' Both the prefix and each key are lowercased, so the match ignores case. For example,
        ' prefix "Articles_" removes a key "articles_list_5".
        prefix = prefix.ToLower
        Dim cacheEnum As IDictionaryEnumerator = Cache.GetEnumerator()
        Dim itemsToRemove As New List(Of String)
        While cacheEnum.MoveNext()
            If cacheEnum.Key.ToString.ToLower.StartsWith(prefix) Then
                itemsToRemove.Add(cacheEnum.Key.ToString)
            End If
        End While
        ' Keys are collected while enumerating and removed only afterwards, so the cache is not
        ' changed while its enumerator is still in use.
        Dim itemToRemove As String = ""
        For Each itemToRemove In itemsToRemove
            Cache.Remove(itemToRemove)
        Next
    End Sub
#End Region

    ' Properties
#Region "Properties Functions"
    ''' <summary>
    ''' HttpContext.Current is Nothing outside a request, so this property and the ones below throw
    ''' there.
    ''' </summary>
    Protected Shared ReadOnly Property Cache() As Caching.Cache
        Get
            Return HttpContext.Current.Cache
        End Get
    End Property

    Protected Shared ReadOnly Property CurrentUser() As IPrincipal
        Get
            Return HttpContext.Current.User
        End Get
    End Property
    ''' <summary>
    ''' Returns "" for an anonymous user instead of whatever name the identity carries.
    ''' </summary>
    Protected Shared ReadOnly Property CurrentUserName() As String
        Get
            Dim UserName As String = ""
            If HttpContext.Current.User.Identity.IsAuthenticated Then
                UserName = HttpContext.Current.User.Identity.Name
            End If
            Return UserName
        End Get
    End Property
    Protected Shared ReadOnly Property CurrentUserIP() As String
        Get
            Return HttpContext.Current.Request.UserHostAddress
        End Get
    End Property
    ''' <summary>
    ''' Builds host, then ":port" unless the port is exactly "80", then the application path unless
    ''' it is "/", then a trailing "/". No scheme is added. Port 8080 with application path "/shop"
    ''' gives "host:8080/shop/". Any port other than 80, including 443, is appended.
    ''' </summary>
    Protected Shared ReadOnly Property ServerName() As String
        Get
            Dim objContext As HttpContext = HttpContext.Current
            Dim _serverName As String = objContext.Request.Url.Host.ToString()
            Dim _serverPort As String = objContext.Request.ServerVariables("SERVER_PORT")
            If Not String.Equals(_serverPort, "80") Then _serverName += ":" + _serverPort

            Dim _virtualDir As String = objContext.Request.ApplicationPath
            If Not String.Equals(_virtualDir, "/") Then
                If Not _serverName.EndsWith(_virtualDir) And Not _serverName.EndsWith(_virtualDir + "/") Then
                    _serverName += _virtualDir
                End If
            End If
            If Not _serverName.EndsWith("/") Then _serverName += "/"
            Return _serverName
        End Get
    End Property
#End Region
End Class

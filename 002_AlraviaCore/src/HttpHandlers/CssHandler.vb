Imports System.IO
Imports System.IO.Compression
Imports System.Web
Imports System.Web.Caching

Namespace HttpHandlers

    ''' <summary>
    ''' The purpose of this handler is to compress the client-side assets that we can process (css, less, js, etc)
    ''' </summary>
    ''' <remarks>
    ''' Note that this handler will be requested by the client even though these resources are not actually 
    ''' sent via this handler by the component renderer. This is because the actual request for the 
    ''' static resources with the appropriate querystring parameters are sent directly to this handler
    ''' in the form of the "link href" attribute for CSS and the "load" method of ControlWriter.js
    ''' </remarks>
    Public Class CSSHandler : Implements IHttpHandler

        Private Const GZIP As String = "gzip"
        Private Const DEFLATE As String = "deflate"

        ''' <summary>
        ''' Uses the admin theme when the request path lies under its App_Themes folder, otherwise
        ''' the site's theme that "theme" names, else the current node's theme. With no theme,
        ''' nothing is written at all.
        ''' </summary>
        Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest

            Dim cache As Boolean = Alravia.Core.CoreSettings.Providers.ProviderItem("theme").EnableCaching
            Dim theme_name As String = CoreSettings.GetSetting("ADMIN_Theme")
            Dim theme As Alravia.Core.BLL.Theme = Nothing
            If (Not String.IsNullOrEmpty(theme_name) AndAlso context.Request.AppRelativeCurrentExecutionFilePath.Contains("~/App_Themes/" + theme_name)) Then
                theme = New BLL.Theme(0, 0, CoreSettings.GetSetting("ADMIN_Theme"), Nothing, Nothing, Nothing)
            ElseIf Not BLL.Theme.GetThemesDictionary(Alravia.Core.UI.Groove.site_root.root_id).TryGetValue(If(context.Request.QueryString("theme"), String.Empty), theme) Then
                theme = Alravia.Core.UI.Groove.site_current_node.theme
            End If

            Dim content As String = String.Empty
            If (theme IsNot Nothing) Then

                ' fabricate a key in the cache to store this particular style assets
                Dim css_cache_key As String = "theme_theme_csshandler_theme_" + theme.name

                ' When "cond" is present, "stylesheet" is ignored. A cond request yields content
                ' only when the manifest bundles; otherwise content stays empty and the
                ' empty-content status below is set.
                If Not String.IsNullOrEmpty(context.Request.QueryString("cond")) Then

                    Dim querystring_key As String = context.Request.QueryString("cond")
                    If theme.manifest.bundle Then
                        ' Example: theme "blue" with cond "ie7" gives the key
                        ' "theme_theme_csshandler_theme_blue_bundle__cond_ie7".
                        css_cache_key += "_bundle__cond_" + querystring_key

                        ' And evaluates both sides, so the cache is read even when caching is off,
                        ' but its value is used only when caching is on.
                        If (context.Cache(css_cache_key) IsNot Nothing) And cache Then
                            content = context.Cache(css_cache_key)
                        Else

                            ' the cached representation for this particular "cond"-based resource group
                            ' is not available or caching for theme asset resources is turned off,
                            ' so we need to grab the contents now and cache them for next time
                            content = theme.manifest.GetConditionStylesheetGroupContentsByQueryStringGroupKey(querystring_key)

                            ' here we should look for a <removewhitespace /> element...
                            If (theme.manifest.removewhitespace) Then
                                content = StripWhitespace(content)
                            End If

                            ' This branch inserts whether or not caching is on. The entry is
                            ' dropped when the manifest file changes.
                            context.Cache.Insert(css_cache_key, content, New CacheDependency(theme.manifest.path))

                        End If

                    End If

                ElseIf Not String.IsNullOrEmpty(context.Request.QueryString("stylesheet")) Then

                    Dim css_file_name As String = context.Request.QueryString("stylesheet")
                    ' Slashes and dots are removed from the key part, e.g. "css/site.css" becomes
                    ' "_cssfile_csssitecss".
                    css_cache_key = css_cache_key + "_cssfile_" + css_file_name.Replace("/", String.Empty).Replace(".", String.Empty)

                    If (context.Cache(css_cache_key) IsNot Nothing) And cache Then
                        content = context.Cache(css_cache_key)
                    Else

                        ' the cached representation for this particular style sheet file
                        ' is not available, so read it now and cache it only if caching is turned on
                        content = GetLocalStyleSheetContents(css_file_name)

                        If (theme.manifest.removewhitespace) Then
                            content = StripWhitespace(content)
                        End If

                        If cache Then
                            ' The entry depends on the manifest file only, so editing the
                            ' stylesheet itself does not evict it.
                            context.Cache.Insert(css_cache_key, content, New CacheDependency(theme.manifest.path))
                        End If

                    End If

                End If

                If Not String.IsNullOrEmpty(content) Then

                    ' set appropriate client-side caching headers for the generated content
                    SetHeaders(content.GetHashCode, context)

                    context.Response.Write(content)
                    If (theme.manifest.compress) Then
                        Compress(context)
                    End If

                Else
                    context.Response.Status = "404 Bad Request"
                End If

            End If

        End Sub

        ''' <summary>
        ''' Only files that resolve under ~/App_Themes are read. Any other path returns an empty
        ''' string, which the caller treats as no content.
        ''' </summary>
        Private Shared Function GetLocalStyleSheetContents(ByVal csshref As String) As String
            ' GetFullPath collapses ".." segments before the prefix test below.
            Dim file_path As String = Path.GetFullPath(HttpContext.Current.Server.MapPath(csshref))
            Dim themes_path As String = Path.GetFullPath(HttpContext.Current.Server.MapPath("~/App_Themes"))
            ' The trailing separator keeps a sibling folder such as "App_ThemesX" from passing the
            ' prefix check.
            If Not themes_path.EndsWith(Path.DirectorySeparatorChar.ToString) Then
                themes_path &= Path.DirectorySeparatorChar
            End If
            If Not file_path.StartsWith(themes_path, StringComparison.OrdinalIgnoreCase) Then
                Return String.Empty
            End If
            Return Alravia.Core.UI.Groove.GetTextFileContents(file_path)
        End Function

        Private Shared Function GetCachedCss(ByVal key As String) As String
            Dim css As String = String.Empty
            Dim context As HttpContext = HttpContext.Current
            If (context.Cache(key) IsNot Nothing) Then
                css = context.Cache(key)
            End If
            Return css
        End Function

        ''' <summary>
        ''' Order matters, e.g. "a {  color: red; }" becomes "a { color: red; }", then "a{ color: red;
        ''' }", "a{ color:red; }", "a{ color:red;}" and finally "a{ color:red}".
        ''' </summary>
        Private Shared Function StripWhitespace(ByVal body As String) As String
            body = body.Replace("  ", " ")
            body = body.Replace(Environment.NewLine, String.Empty)
            body = body.Replace(vbTab, String.Empty)
            body = body.Replace(" {", "{")
            body = body.Replace(" :", ":")
            body = body.Replace(": ", ":")
            body = body.Replace(", ", ",")
            body = body.Replace("; ", ";")
            body = body.Replace(";}", "}")

            body = System.Text.RegularExpressions.Regex.Replace(body, _
                "(?<=[>])\s{2,}(?=[<])|(?<=[>])\s{2,}(?=&nbsp;)|(?<=&ndsp;)\s{2,}(?=[<])", String.Empty)

            body = System.Text.RegularExpressions.Regex.Replace(body, _
                "/\*[\d\D]*?\*/", String.Empty)

            Return body

        End Function

        ''' <summary>
        ''' Marks the response cacheable for seven days, varying by Accept-Encoding, and answers 304
        ''' with no body when the client's ETag matches.
        ''' </summary>
        Private Shared Sub SetHeaders(ByVal hash As Integer, ByVal context As System.Web.HttpContext)
            With context.Response

                .ContentType = "text/css"

                .Cache.VaryByHeaders("Accept-Encoding") = True
                .Cache.SetExpires(DateTime.Now.ToUniversalTime().AddDays(7))
                .Cache.SetMaxAge(New System.TimeSpan(7, 0, 0, 0))
                .Cache.SetRevalidation(HttpCacheRevalidation.AllCaches)

                ' Example: a hash of 12345 gives the quoted ETag "12345".
                Dim etag As String = String.Format("""{0}""", hash.ToString)
                Dim incomingEtag As String = context.Request.Headers("If-None-Match")

                .Cache.SetETag(etag)

                ' Only an exact match counts; a missing header or a list of several tags never
                ' matches.
                If (String.Compare(incomingEtag, etag) = 0) Then
                    .Clear()
                    .StatusCode = 304
                    .SuppressContent = True
                End If

            End With
        End Sub

        Private Shared Sub Compress(ByVal context As HttpContext)

            ' MSIE 6 user agents always get uncompressed output.
            If (context.Request.UserAgent IsNot Nothing) AndAlso _
                (context.Request.UserAgent.Contains("MSIE 6")) Then
                Return
            End If

            ' gzip wins when both encodings appear. Both checks are substring tests on the
            ' Accept-Encoding header.
            If IsEncodingAccepted(GZIP) Then
                context.Response.Filter = New GZipStream(context.Response.Filter, CompressionMode.Compress)
                SetEncoding(GZIP)
            ElseIf IsEncodingAccepted(DEFLATE) Then
                context.Response.Filter = New DeflateStream(context.Response.Filter, CompressionMode.Compress)
                SetEncoding(DEFLATE)
            End If

        End Sub

        Private Shared Function IsEncodingAccepted(ByVal encoding As String) As Boolean
            Return HttpContext.Current.Request.Headers("Accept-encoding") IsNot Nothing AndAlso HttpContext.Current.Request.Headers("Accept-encoding").Contains(encoding)
        End Function

        Private Shared Sub SetEncoding(ByVal encoding As String)
            HttpContext.Current.Response.AppendHeader("Content-encoding", encoding)
        End Sub

        Public ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
            Get
                Return False
            End Get
        End Property

    End Class

End Namespace

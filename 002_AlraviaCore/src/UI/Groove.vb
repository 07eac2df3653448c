' Shared helpers used by the page classes. The datasource properties call the BLL afresh on every
' read, and the admin paths are rebuilt from the ADMIN_Directory setting each time. The other
' helpers cover header controls, files, XML, HTML text, image resizing, trackbacks and downloads.
' Several helpers catch exceptions and return Nothing, False or an empty string instead. Most
' members use HttpContext.Current, so they only work inside a request.
Imports Alravia
Imports Alravia.Base.Configuration
Imports System.Text.RegularExpressions
Imports System.Web

Namespace UI
    ''' <summary>
    ''' Clubhouse helper class
    ''' </summary>
    Public Class Groove
        Private Shared ReadOnly urls_regex As New Regex("http://([\w+?\.\w+])+([a-zA-Z0-9\~\!\@\#\$\%\^\&\*\(\)_\-\=\+\\\/\?\.\:\;\'\,]*)?", RegexOptions.IgnoreCase)

#Region "methods - utils"

#Region "general"

        Public Shared Function GetEventTargetClicked(ByVal page As System.Web.UI.Page) As String
            Dim e As String = String.Empty
            Try
                ' A missing __EVENTTARGET gives Nothing, and Replace then throws, which ends in
                ' the empty string. Example: "ctl00$Main$btnSave" becomes "ctl00_Main_btnSave",
                ' matching the ClientID form.
                e = page.Request.Params.Get("__EVENTTARGET").Replace("$", "_")
            Catch ex As Exception
                e = String.Empty
            End Try
            Return e
        End Function

        Public Shared Sub RefreshPage()
            ' The redirect goes to the same path and query, so a postback becomes a fresh GET.
            Web.HttpContext.Current.Response.Redirect(Web.HttpContext.Current.Request.Url.PathAndQuery)
        End Sub

        ''' <summary>
        ''' rel and href are always written, while type and title are added only when non-empty.
        ''' </summary>
        Public Shared Sub AddGenericLink(ByVal page As System.Web.UI.Page, ByVal relation As String, ByVal href As String, Optional ByVal type As String = "", Optional ByVal title As String = "")
            Dim ctl As New Web.UI.HtmlControls.HtmlLink
            If String.IsNullOrEmpty(type) = False Then
                ctl.Attributes("type") = type
            End If
            ctl.Attributes("rel") = relation
            If String.IsNullOrEmpty(title) = False Then
                ctl.Attributes("title") = title
            End If
            ctl.Attributes("href") = href
            AddControlToHeader(page, ctl)
        End Sub

        ''' <summary>
        ''' ctl is passed late-bound to Controls.Add, so it must be a Control at run time. The
        ''' fallback Page.Header exists only when the page has a runat="server" head.
        ''' </summary>
        Public Shared Sub AddControlToHeader(ByVal page As System.Web.UI.Page, ByVal ctl As Object)
            Dim ph As Web.UI.WebControls.ContentPlaceHolder = Nothing
            If page.Master IsNot Nothing Then
                Dim cph As Dictionary(Of String, Web.UI.WebControls.ContentPlaceHolder) = Base.Reflection.ContentPlaceHolderDictionary(page.Master)
                If cph.ContainsKey("Head") Then
                    ph = cph.Item("Head")
                    'any other head place holder checks need to be added for site frameworks that use different ids for the head
                ElseIf cph.ContainsKey("head") Then
                    ph = cph.Item("head")
                End If
            End If
            If ph IsNot Nothing Then
                ph.Controls.Add(ctl)
            Else : page.Header.Controls.Add(ctl)
            End If
        End Sub

#End Region

#Region "directory & file querying and cataloguing"

        ''' <summary>
        ''' An empty pattern lists every file. The listing covers only the top folder, and IO
        ''' exceptions reach the caller.
        ''' </summary>
        Public Shared Function GetDirectoryFiles(ByVal dir As String, Optional ByVal pattern As String = "") As String()
            If String.IsNullOrEmpty(pattern) = False Then
                Return System.IO.Directory.GetFiles(dir, pattern)
            Else
                Return System.IO.Directory.GetFiles(dir)
            End If
        End Function

        ''' <summary>
        ''' A missing file or a parse error gives Nothing. Setting XmlResolver to Nothing stops
        ''' external DTDs and entities from being fetched.
        ''' </summary>
        Public Shared Function XmlDocumentLoad(ByVal path As String) As Xml.XmlDocument
            Dim xd As Xml.XmlDocument = Nothing
            If System.IO.File.Exists(path) Then
                Try
                    xd = New Xml.XmlDocument
                    xd.XmlResolver = Nothing
                    xd.Load(path)
                Catch ex As Exception
                    xd = Nothing
                End Try
            End If
            Return xd
        End Function

        ''' <summary>
        ''' Malformed or Nothing input ends in the Catch and returns Nothing, never a partly loaded
        ''' document.
        ''' </summary>
        Public Shared Function XmlDocumentLoadXml(ByVal xml As String) As System.Xml.XmlDocument
            Dim xdoc As New System.Xml.XmlDocument
            xdoc.XmlResolver = Nothing
            Try
                xdoc.LoadXml(xml)
            Catch ex As Exception
                xdoc = Nothing
            End Try
            Return xdoc
        End Function

        ''' <summary>
        ''' Unlike the XML loaders, this has no Catch, so a missing file throws to the caller.
        ''' </summary>
        Public Shared Function GetTextFileContents(ByVal path As String) As String
            Using sr As New System.IO.StreamReader(path)
                Return sr.ReadToEnd()
            End Using
        End Function

        Public Shared Function WriteTextFileContents(ByVal path As String, ByVal contents As String) As Boolean
            Try
                ' False means overwrite rather than append. Encoding.UTF8 makes the writer emit a
                ' byte order mark.
                Using sw As New System.IO.StreamWriter(path, False, System.Text.Encoding.UTF8)
                    sw.Write(contents)
                End Using
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Returns list of recursive directories 
        ''' </summary>
        Public Shared Function GetFullDirectoryTree(ByVal path As String) As String()
            ' The order is post-order: each subdirectory's tree comes before its parent, and the
            ' starting path is always last. For A containing B containing C the result is A\B\C,
            ' A\B, A. Hidden directories and names starting with "_vti" are
            ' skipped together with everything below them.
            Dim list As New List(Of String)
            If System.IO.Directory.GetDirectories(path).Count > 0 Then
                Dim subdir As String = String.Empty
                For Each subdir In System.IO.Directory.GetDirectories(path)
                    Dim di As New System.IO.DirectoryInfo(subdir)
                    ' Hidden is tested as one bit, so a directory that is also ReadOnly or System
                    ' is still excluded.
                    If (di.Attributes And System.IO.FileAttributes.Hidden) <> System.IO.FileAttributes.Hidden And Not (di.Name.StartsWith("_vti")) Then
                        list.AddRange(GetFullDirectoryTree(subdir))
                    End If
                Next
            End If
            list.Add(path)
            Return list.ToArray
        End Function

        ''' <summary>
        ''' The app root from MapPath("~/") is removed and backslashes become slashes. Example: with
        ''' root C:\site\, C:\site\img\a gives "/img/a/". The result holds no application virtual
        ''' directory.
        ''' </summary>
        Public Shared Function RewriteServerPathAsVirtualPath(ByVal path As String, Optional ByVal assert_final_slash As Boolean = True) As String
            Dim res As String = String.Format("/{0}", path.Replace(Web.HttpContext.Current.Server.MapPath("~/"), String.Empty).Replace("\", "/"))
            If res.EndsWith("/") = False And assert_final_slash = True Then
                res &= "/"
            End If
            Return res
        End Function

#End Region

#Region "html encode/decode/manipulation"

        ''' <summary>
        ''' The non-greedy pattern removes each &lt;...&gt; pair, line breaks included. Leftover
        ''' &lt; and &gt; are escaped only when at least one tag was found. Example:
        ''' "&lt;b&gt;x&lt;/b&gt; a&lt;b" gives "x a&amp;lt;b", but "a&lt;b" alone comes back
        ''' unchanged.
        ''' </summary>
        Public Shared Function RemoveHTMLTags(ByVal HTML As String) As String
            Dim rextags As Regex = New Regex("<(.|\n)+?>", RegexOptions.IgnoreCase)
            Dim res As String = String.Empty
            res = HTML
            Dim m As System.Text.RegularExpressions.Match = rextags.Match(HTML)
            If m.Success Then
                res = rextags.Replace(HTML, "")
                res = res.Replace("<", "&lt;").Replace(">", "&gt;")
            End If
            Return res
        End Function

        ''' <summary>
        ''' Text between matches is copied as it stands, and each match is replaced by an anchor.
        ''' next_reader marks the end of the last match.
        ''' </summary>
        Public Shared Function InsertHyperlinks(ByVal content As String) As String
            If String.IsNullOrEmpty(content) = False Then
                Dim res As String = String.Empty
                Dim next_reader As Integer = 0
                Dim next_writer As Integer = 1
                Dim rex As New Regex("\b(www|http|\S+@)\S+\b", RegexOptions.IgnoreCase Or RegexOptions.Compiled)
                Dim m As System.Text.RegularExpressions.Match = Nothing
                For Each m In rex.Matches(content)
                    next_writer = m.Index
                    res &= content.Substring(next_reader, next_writer - next_reader)

                    ' The match is decoded before it is encoded, so an input "&amp;" stays "&amp;"
                    ' rather than turning into "&amp;amp;".
                    Dim link_text As String = Web.HttpUtility.HtmlDecode(m.Value)
                    Dim link_href As String = Web.HttpUtility.HtmlAttributeEncode(link_text)
                    link_text = Web.HttpUtility.HtmlEncode(link_text)
                    If m.Value.Contains("@") Then
                        res &= String.Format("<a href=""mailto:{0}"" rel=""nofollow"">{1}</a>", link_href, link_text)
                    ElseIf m.Value.Contains("://") Then
                        res &= String.Format("<a href=""{0}"" rel=""nofollow"">{1}</a>", link_href, link_text)
                    Else : res &= String.Format("<a href=""http://{0}"" rel=""nofollow"">{1}</a>", link_href, link_text)
                    End If
                    next_reader = next_writer + m.Length
                Next
                content = res & content.Substring(next_reader)
            End If
            Return content
        End Function

        ''' <summary>
        ''' Every match that parses as an absolute Uri is kept in order, duplicates included.
        ''' </summary>
        Public Shared Function GetUrlsFromContent(ByVal content As String) As List(Of Uri)
            Dim uris As New List(Of Uri)
            Dim m As System.Text.RegularExpressions.Match = Nothing
            For Each m In urls_regex.Matches(content)
                Dim val As String = m.Value.Trim
                Dim link As Uri = Nothing
                If Uri.TryCreate(val, UriKind.Absolute, link) Then
                    uris.Add(link)
                End If
            Next
            Return uris
        End Function

#End Region

#Region "encoding"

        ''' <summary>
        ''' The text is HTML-encoded first, so the markup added after it is not escaped. Each pair
        ''' of spaces becomes non-breaking-space entity text. Only CRLF pairs become &lt;br /&gt;,
        ''' and a lone LF is kept.
        ''' </summary>
        Public Shared Function EncodeText(ByVal Value As String) As String
            Value = Web.HttpUtility.HtmlEncode(Value)
            Return Value.Replace("  ", "&nbsp;&nbsp").Replace(vbCrLf, "<br />")
        End Function

        ''' <summary>
        ''' Only backslashes change, for example C:\a becomes C:\\a. Every other character is copied
        ''' unchanged, and Nothing input throws.
        ''' </summary>
        Public Shared Function EncodeJsString(ByVal value As String) As String
            Dim output As New System.Text.StringBuilder()
            Dim cursor As Char = Chr(0)
            For Each cursor In value
                Select Case cursor
                    Case "\"
                        output.Append("\\")
                    Case Else
                        output.Append(cursor)
                End Select
            Next
            Return output.ToString()
        End Function

#End Region

#Region "resize images"
        ''' <summary>
        ''' The ratios are Integer, so the Double quotients are rounded up. For example, 1200x600
        ''' with a 300x300 maximum gives wRatio 4 and hRatio 2, so the image is scaled to 300x150,
        ''' and 420x100 gives wRatio 2, so it is scaled to 210x50. An image within the maximum keeps
        ''' its size. When a maximum is 0, the ratio conversion overflows and Nothing is returned.
        ''' </summary>
        Public Shared Function ResizeAndSaveImage(ByVal ImageRelativePath As String, ByVal MaxWidth As Integer, ByVal MaxHeight As Integer, ByVal NewImageName As String, _
                                                  ByVal SaveLocationRelativePath As String, ByVal ImgFormat As System.Drawing.Imaging.ImageFormat) As String
            Try
                Dim myCallback As New System.Drawing.Image.GetThumbnailImageAbort(AddressOf ThumbnailCallback)
                Dim ImgToResize As System.Drawing.Image = System.Drawing.Image.FromFile(HttpContext.Current.Server.MapPath(ImageRelativePath))
                ' A Double quotient goes through Math.Ceiling and is stored as Integer. A maximum
                ' of 0 gives Infinity, and the conversion then throws, which leads to the Catch.
                Dim hRatio As Integer = Math.Ceiling(ImgToResize.Height / MaxHeight)
                Dim wRatio As Integer = Math.Ceiling(ImgToResize.Width / MaxWidth)
                Dim ResizedImage As System.Drawing.Image = Nothing
                If wRatio > hRatio Then
                    ' The dimension quotients are converted to Integer with VB rounding. Example:
                    ' 1000x500 with wRatio 3 gives 333x167.
                    ResizedImage = ImgToResize.GetThumbnailImage(ImgToResize.Width / wRatio, ImgToResize.Height / wRatio, myCallback, IntPtr.Zero)
                Else
                    ResizedImage = ImgToResize.GetThumbnailImage(ImgToResize.Width / hRatio, ImgToResize.Height / hRatio, myCallback, IntPtr.Zero)
                End If
                ' The folder path is joined to the name with no separator, so
                ' SaveLocationRelativePath must end with "/", as in "~/img/" + "a.jpg".
                ResizedImage.Save(HttpContext.Current.Server.MapPath(SaveLocationRelativePath) & NewImageName, ImgFormat)
                ImgToResize.Dispose()
                ResizedImage.Dispose()
                Return (SaveLocationRelativePath & NewImageName)
            Catch
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' The same scaling rules apply as in the file overload. The result is a new MemoryStream
        ''' rewound to position 0. The input stream is neither rewound nor closed here. A failure
        ''' returns Nothing.
        ''' </summary>
        Public Shared Function ResizeAndSaveImage(ByVal ImageStream As IO.Stream, ByVal MaxWidth As Integer, ByVal MaxHeight As Integer, ByVal ImgFormat As System.Drawing.Imaging.ImageFormat) As IO.Stream
            Dim LocalStream As IO.Stream = Nothing
            Try
                Dim myCallback As New System.Drawing.Image.GetThumbnailImageAbort(AddressOf ThumbnailCallback)
                ' The image is read from the stream's current position.
                Dim ImgToResize As System.Drawing.Image = System.Drawing.Image.FromStream(ImageStream)
                Dim hRatio As Integer = Math.Ceiling(ImgToResize.Height / MaxHeight)
                Dim wRatio As Integer = Math.Ceiling(ImgToResize.Width / MaxWidth)
                Dim ResizedImage As System.Drawing.Image = Nothing
                If wRatio > hRatio Then
                    ResizedImage = ImgToResize.GetThumbnailImage(ImgToResize.Width / wRatio, ImgToResize.Height / wRatio, myCallback, IntPtr.Zero)
                Else
                    ResizedImage = ImgToResize.GetThumbnailImage(ImgToResize.Width / hRatio, ImgToResize.Height / hRatio, myCallback, IntPtr.Zero)
                End If
                LocalStream = New IO.MemoryStream()
                ResizedImage.Save(LocalStream, ImgFormat)
                LocalStream.Position = 0
                ImgToResize.Dispose()
                ResizedImage.Dispose()
                Return LocalStream
            Catch
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' GetThumbnailImage requires this abort delegate, and returning False means never abort.
        ''' </summary>
        Private Shared Function ThumbnailCallback() As Boolean
            Return False
        End Function
#End Region

#Region "trackback handler link"

        Public Shared Function GetTrackbackHandlerLink(ByVal permaid As Guid) As String
            ' The Guid is written in its default hyphenated form after the translated URL of the
            ' "trackback" API entry.
            Return String.Format("{0}?permid={1}", ConfigurationBase.GetTranslatedConfigurationUrl(ConfigurationBase.APIs.APIItem("trackback").Value), permaid.ToString)
        End Function

        Private Shared ReadOnly trackbackLinkRegex As New System.Text.RegularExpressions.Regex("trackback:ping=""([^""]+)""", Text.RegularExpressions.RegexOptions.IgnoreCase Or Text.RegularExpressions.RegexOptions.Compiled)

        ''' <summary>
        ''' Extracts trackback url from page input, and returns null if this is not possible (url specification fails, trackback attribute url not found, etc)
        ''' </summary>
        ''' <param name="input">html content of weblog page</param>
        Public Shared Function GetTrackbackUrlFromPage(ByVal input As String) As Uri

            ' A failed match leaves Groups(1) empty, which TryCreate rejects, so Nothing is
            ' returned without an exception.
            Dim trackback_url As String = trackbackLinkRegex.Match(input).Groups.Item(1).ToString.Trim
            Dim trackback As Uri = Nothing
            If Uri.TryCreate(trackback_url, UriKind.Absolute, trackback) Then
                Return trackback
            Else : Return Nothing
            End If
        End Function

#End Region

#Region "server request downloading"
        Public Shared Function DownloadWebPage(ByVal url As Uri) As String
            Try
                ' A non-HTTP Uri fails the cast to HttpWebRequest, and HTTP error statuses throw
                ' from GetResponse. Both end in the Catch and return Nothing.
                Dim req As System.Net.HttpWebRequest = System.Net.WebRequest.Create(url)
                req.Headers("Accept-Encoding") = "gzip"
                req.Headers("Accept-Language") = "en-us"
                req.UseDefaultCredentials = False
                req.AutomaticDecompression = System.Net.DecompressionMethods.GZip
                req.UserAgent = "Mozilla/5.0 (Windows; U; Windows NT 5.1; en-US;rv:1.8.1." & _
                    "3) Gecko/20070309 Firefox/2.0.0.3"
                Using resp As System.Net.WebResponse = req.GetResponse()
                    ' The body is read with the StreamReader's default UTF-8 handling, so the
                    ' response's charset header is not applied.
                    Using sr As New System.IO.StreamReader(resp.GetResponseStream)
                        Return sr.ReadToEnd()
                    End Using
                End Using
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
#End Region

#End Region

#Region "properties - admin constants"

        Public Shared ReadOnly Property extensions As List(Of BLL.Component)
            Get
                ' In this context the admin_root is both the ROOT node
                'as well as the ROOT root
                Dim components As List(Of BLL.Component) = BLL.Component.GetComponents(Groove.admin_root.root_id)
                ' With one component or none, the result is empty even if that single component is
                ' not core. Otherwise every component except any named "core" (trimmed, any case)
                ' is kept.
                If components.Count > 1 Then
                    Dim component As BLL.Component = Nothing
                    Dim res As New List(Of BLL.Component)
                    For Each component In components
                        If String.Equals(component.name.ToLower.Trim, "core") = False Then
                            res.Add(component)
                        End If
                    Next
                    Return res
                Else : Return New List(Of BLL.Component)
                End If
            End Get
        End Property

        Public Shared ReadOnly Property server_name As String
            Get
                ' Uri.Host carries no port, so site hosts are told apart by name only.
                Return Web.HttpContext.Current.Request.Url.Host
            End Get
        End Property

        Public Shared ReadOnly Property path_code_templates As String
            Get
                Return "~/App_Data/CodeTemplates/"
            End Get
        End Property

        Public Shared ReadOnly Property path_admin As String
            Get
                Dim val As String = CoreSettings.GetSetting("ADMIN_Directory")
                ' Example: ADMIN_Directory "/Admin" with VirtualPath "/site/" gives
                ' "/site/Admin/", while "~/Admin" becomes "~/Admin/". The prefix step drops
                ' VirtualPath's last character, which assumes it ends with "/".
                If (val.EndsWith("/") = False) Then
                    val = String.Concat(val, "/")
                End If
                If (val.StartsWith("/")) And (String.Equals(ConfigurationBase.VirtualPath, "/") = False) Then
                    val = ConfigurationBase.VirtualPath.Substring(0, ConfigurationBase.VirtualPath.Length - 1) & val
                End If
                Return val
            End Get
        End Property

        Public Shared ReadOnly Property path_admin_masters As String
            Get
                ' This and the other admin folder paths call path_admin again on each read, so a
                ' settings change is picked up at once.
                Return String.Format("{0}Masters/", Groove.path_admin)
            End Get
        End Property

        Public Shared ReadOnly Property path_admin_controls As String
            Get
                Return String.Format("{0}Controls/", Groove.path_admin)
            End Get
        End Property

        Public Shared ReadOnly Property path_admin_host As String
            Get
                Return String.Format("{0}Host/", Groove.path_admin)
            End Get
        End Property

        Public Shared ReadOnly Property path_admin_site As String
            Get
                Return String.Format("{0}Site/", Groove.path_admin)
            End Get
        End Property

        Public Shared ReadOnly Property path_admin_membership As String
            Get
                Return String.Format("{0}Membership/", Groove.path_admin)
            End Get
        End Property

#End Region

#Region "properties - datasource related"

        Public Shared ReadOnly Property admin_root As BLL.Root
            Get
                ' No value is kept in Groove; every read calls the BLL again, and the same holds
                ' for the properties below.
                Return BLL.Root.GetAdminSiteRoot
            End Get
        End Property

        Public Shared ReadOnly Property site_root As BLL.Root
            Get
                Return BLL.Root.GetCurrentRoot
            End Get
        End Property

        Public Shared ReadOnly Property publish_admin_working As BLL.Publish
            Get
                Return BLL.Publish.GetWorkingPublish(Groove.admin_root.root_id)
            End Get
        End Property

        Public Shared ReadOnly Property publish_admin_pending As List(Of BLL.Publish)
            Get
                ' Pending publishes are those returned for status code "p" under the admin root.
                Return BLL.Publish.GetPublishes(Groove.admin_root.root_id, "p")
            End Get
        End Property

        Public Shared ReadOnly Property publish_admin_current As BLL.Publish
            Get
                Return BLL.Publish.GetCurrentPublish(Groove.admin_root.root_id)
            End Get
        End Property

        Public Shared ReadOnly Property publish_site_working As BLL.Publish
            Get
                ' The site publish properties use the host's root, so they throw when site_root is
                ' Nothing.
                Return BLL.Publish.GetWorkingPublish(Groove.site_root.root_id)
            End Get
        End Property

        Public Shared ReadOnly Property publish_site_current As BLL.Publish
            Get
                Return BLL.Publish.GetCurrentPublish(Groove.site_root.root_id)
            End Get
        End Property

        Public Shared ReadOnly Property admin_current_node As BLL.Node
            Get
                ' Unlike site_current_node, this has no fallback to a default node.
                Return BLL.Node.GetCurrentNode
            End Get
        End Property

        Public Shared ReadOnly Property site_current_node As BLL.Node
            Get
                ' When no node is given, the site root's default node is used. With no site root
                ' or no default node, the result is Nothing, which BasePage answers with 404.
                Dim node As BLL.Node = BLL.Node.GetCurrentNode
                If node Is Nothing AndAlso Groove.site_root IsNot Nothing Then
                    If Groove.site_root.default_node IsNot Nothing Then
                        node = Groove.site_root.default_node
                    Else : node = Nothing
                    End If
                End If
                Return node
            End Get
        End Property

#End Region

#Region "admin constants"

        Public Shared ReadOnly Property QueryString As Specialized.NameValueCollection
            Get
                ' The result is a new collection, so changing it does not touch
                ' Request.QueryString. node and permid keys are left out in any letter case. A key
                ' with several values is copied as its comma-joined string.
                Dim valueCollection As Specialized.NameValueCollection = Web.HttpContext.Current.Request.QueryString
                Dim resultCollection As New Specialized.NameValueCollection
                Dim keyItem As String = String.Empty
                For Each keyItem In valueCollection.Keys
                    If String.Equals("node", keyItem, StringComparison.OrdinalIgnoreCase) = False And String.Equals("permid", keyItem, StringComparison.OrdinalIgnoreCase) = False Then
                        resultCollection.Add(keyItem, valueCollection.Item(keyItem))
                    End If
                Next
                Return resultCollection
            End Get
        End Property

#End Region
    End Class
End Namespace

' Keeps an XML manifest that sorts a theme's .css files into named groups, and turns those groups
' into the stylesheet link tags for a page header. Either constructor sets the theme first, fills
' the groups (from the manifest file, through the cache, or from the caller), and then calls
' Validate. Validate adds any .css file in the theme folder that no group lists to the "none"
' group, and rewrites the manifest when _state is changed. Groups are keyed by their raw "test"
' text. GetQueryStringGroupKey turns that text into the cond value used in css.axd links, and
' GetConditionByQueryStringGroupKey maps the value back to a group. File locations are mapped
' through the current HttpContext, so construction needs a live request.
Imports System.Configuration
Imports System.IO
Imports System.Web
Imports System.Xml
Imports Alravia.Base.BizObject
Imports Alravia.Core.UI

Namespace BLL
    Public Class ThemeCSSManifest

        Inherits ThemeBase

        Implements ICSSManifest

#Region " Variables and other things... "

        '  this object automatically reads the themes directory and checks to see 
        '  if any .css files are are contained in the xml manifest
        '  if not, it adds them to the manifest file

#End Region


#Region " Public Properties "

        ''' <summary>
        ''' The theme name feeds path, path_theme and the manifest cache key, so both constructors
        ''' assign it before anything reads those.
        ''' </summary>
        Public Property theme() As String Implements ICSSManifest.theme
            Get
                Return _theme
            End Get
            Set(ByVal value As String)
                _theme = value
            End Set
        End Property
        Private _theme As String = String.Empty
        Public Property bundle() As Boolean Implements ICSSManifest.bundle
            Get
                Return _bundle
            End Get
            Set(ByVal value As Boolean)
                _bundle = value
            End Set
        End Property
        Private _bundle As Boolean = False
        ''' <summary>
        ''' When compress or removewhitespace is True, GetHeaderHtml sends individual sheets through
        ''' css.axd instead of linking their href directly.
        ''' </summary>
        Public Property compress() As Boolean Implements ICSSManifest.compress
            Get
                Return _compress
            End Get
            Set(ByVal value As Boolean)
                _compress = value
            End Set
        End Property
        Private _compress As Boolean = False
        Public Property removewhitespace() As Boolean Implements ICSSManifest.removewhitespace
            Get
                Return _removewhitespace
            End Get
            Set(ByVal value As Boolean)
                _removewhitespace = value
            End Set
        End Property
        Private _removewhitespace As Boolean = False
        ''' <summary>
        ''' Keys are the raw group "test" values, such as "none", "nodisplay" or a condition like
        ''' "[if IE 6]". The lists are the live ones the manifest edits and saves, so changes made
        ''' through this property persist on the next save.
        ''' </summary>
        Public ReadOnly Property stylesheets() As Dictionary(Of String, List(Of ThemeCSSStyleSheet)) Implements ICSSManifest.stylesheets
            Get
                Return _stylesheets
            End Get
        End Property
        Private _stylesheets As New Dictionary(Of String, List(Of ThemeCSSStyleSheet))
        ''' <summary>
        ''' Set True only at the end of Validate, which both constructors call.
        ''' </summary>
        Public ReadOnly Property validated() As Boolean Implements ICSSManifest.validated
            Get
                Return _validated
            End Get
        End Property
        Private _validated As Boolean = False
        ''' <summary>
        ''' Physical manifest file for the theme. For example, theme "blue" maps path_manifest
        ''' followed by "blue_theme.manifest".
        ''' </summary>
        Public ReadOnly Property path() As String Implements ICSSManifest.path
            Get
                Return context.Server.MapPath(String.Format( _
                                               "{0}{1}_theme.manifest", _
                                               path_manifest, _
                                               theme))
            End Get
        End Property
        ''' <summary>
        ''' Application-relative theme folder, e.g. "~/App_Themes/blue/" for theme "blue". Hrefs
        ''' added by Validate start with it.
        ''' </summary>
        Public ReadOnly Property path_theme() As String Implements ICSSManifest.path_theme
            Get
                Return String.Format( _
                            "~/App_Themes/{0}/", _
                            theme)
            End Get
        End Property
        ''' <summary>
        ''' Returns the THEME_ManifestDirectory setting passed through String.Format with no
        ''' arguments. The setting must therefore contain no {n} placeholders, or String.Format
        ''' throws a FormatException. It is expected to end with a separator, because path appends
        ''' the file name directly.
        ''' </summary>
        Public ReadOnly Property path_manifest() As String Implements ICSSManifest.path_manifest
            Get
                Return String.Format( _
                        CoreSettings.Settings.SettingsItem("THEME_ManifestDirectory").Value, _
                        New Object() {})
            End Get
        End Property

        ''' <summary>
        ''' HttpContext.Current is Nothing outside a request, so path, the theme-folder scan and
        ''' GetVirtualPath then fail.
        ''' </summary>
        Private ReadOnly Property context() As HttpContext
            Get
                Return HttpContext.Current
            End Get
        End Property

#End Region


#Region " Private Properties "

        ''' <summary>
        ''' Tracks whether the groups match the file on disk. Only changed makes Validate or
        ''' UpdateStyleSheetMedia write the manifest.
        ''' </summary>
        Private Enum content_state
            empty   '  content is empty
            loaded  '  if the content is read from the xml document
            changed '  if the group is renamed or is changed
        End Enum

        Private _state As content_state = content_state.empty
#End Region


#Region " inits "

        ''' <summary>
        ''' Loads the groups from the manifest when GetManifestXml finds it. If the file is missing
        ''' or unreadable, the state becomes changed, so Validate writes a fresh manifest.
        ''' </summary>
        Public Sub New( _
            ByVal theme As String)
            Me.theme() = theme
            Dim doc As XmlDocument = GetManifestXml()
            If doc IsNot Nothing Then
                Try
                    Dim docNode As XmlElement = doc.DocumentElement
                    '  handle all the properties.....
                    Me.bundle = CBool(docNode.GetAttribute("bundle"))
                    Me.removewhitespace = CBool(docNode.GetAttribute("removewhitespace"))
                    Me.compress = CBool(docNode.GetAttribute("compress"))
                    '  grab the group stuff....
                    Dim groups As XmlNodeList = docNode.SelectNodes("group")
                    Dim group As XmlElement = Nothing
                    For Each group In groups
                        Dim stylesheets As XmlNodeList = _
                            group.SelectNodes("stylesheet")
                        Dim stylesheet As XmlNode = Nothing
                        For Each stylesheet In stylesheets
                            Dim s As ThemeCSSStyleSheet = Nothing
                            ' SelectNodes("stylesheet") only matches elements, so the cast to
                            ' XmlElement holds.
                            Dim stylenode As XmlElement = CType(stylesheet, XmlElement)
                            ' The two-argument constructor is used only when a media value is
                            ' present, so sheets without one keep a Nothing media.
                            If Not String.IsNullOrEmpty(stylenode.GetAttribute("media")) Then
                                s = New ThemeCSSStyleSheet( _
                                    stylenode.GetAttribute("href"), _
                                    stylenode.GetAttribute("media"))
                            Else
                                s = New ThemeCSSStyleSheet( _
                                    stylenode.GetAttribute("href"))
                            End If
                            ' Several <group> elements with the same test text are merged into one
                            ' list, in document order.
                            Dim key As String = group.GetAttribute("test")
                            If Not Me.stylesheets.ContainsKey(key) Then
                                Me.stylesheets.Add(key, New List(Of ThemeCSSStyleSheet))
                            End If
                            Me.stylesheets(key).Add(s)
                        Next
                    Next
                    ' if everything loaded OK, toggle the state to loaded..
                    _state = content_state.loaded
                    docNode = Nothing
                Catch ex As Exception
                    _state = content_state.changed
                End Try
            Else
                _state = content_state.changed
            End If
            ' Runs even after a failed load, so the manifest is rebuilt from whatever was read
            ' plus the folder contents.
            Validate()
        End Sub
        ''' <summary>
        ''' Builds a manifest from values supplied by the caller. Because the state is set to
        ''' changed, Validate always saves these values over the existing manifest file.
        ''' </summary>
        Public Sub New( _
            ByVal theme As String, _
            ByVal bundle As Boolean, _
            ByVal compress As Boolean, _
            ByVal removewhitespace As Boolean, _
            ByVal stylesheets As Dictionary(Of String, List(Of ThemeCSSStyleSheet)))
            Me.theme() = theme
            Me.bundle() = bundle
            Me.compress() = compress
            Me.removewhitespace() = removewhitespace
            ' Keeps the caller's dictionary object itself. Validate's "none" group and later moves
            ' therefore show up in the caller's dictionary too.
            Me._stylesheets = stylesheets
            _state = content_state.changed
            Validate()
        End Sub
#End Region

#Region " Public Methods "

        '  provides a static versoin of the constructor
        '  for those folks who hate to use the "NEW" event for building an 
        '  object.....
        Public Shared Function GetThemeCSSManifest( _
            ByVal theme_name As String) As ThemeCSSManifest
            Return New ThemeCSSManifest(theme_name)
        End Function
        ''' <summary>
        ''' Flattens all groups into one new list, in dictionary enumeration order. The list is new,
        ''' but the stylesheet objects in it are shared with the manifest.
        ''' </summary>
        Public Function GetStyleSheetCollection() As List(Of ThemeCSSStyleSheet)
            Dim tmp As New List(Of ThemeCSSStyleSheet)
            Dim i As KeyValuePair(Of String, List(Of ThemeCSSStyleSheet)) = Nothing
            For Each i In stylesheets
                tmp.AddRange(i.Value)
            Next
            Return tmp
        End Function

#End Region

#Region " Private Methods "

        ''' <summary>
        ''' Ensures a "none" group exists, then adds each top-level .css file of the theme folder
        ''' that no group lists. It saves only when the state is changed. Because the checks compare
        ''' physical paths, a sheet listed under a different spelling of its path counts as missing
        ''' and is added again.
        ''' </summary>
        Private Sub Validate()
            '  must check to see if there are any files in the 
            '  theme directory that are not listed 
            '  in the manifets...
            ' presumes that the bare minimum are in the manifest..
            If Not stylesheets.ContainsKey("none") Then
                stylesheets.Add("none", New List(Of ThemeCSSStyleSheet))
            End If
            ' Directory.GetFiles returns full physical paths, which Contains compares against each
            ' sheet's mapped path, not its href.
            Dim files() As String = GetCssFileNamesFromThemesDirectory()
            Dim s As String = String.Empty
            For Each s In files
                If Not Contains(s) Then
                    ' The href is rebuilt as path_theme plus the bare file name. For example,
                    ' "C:\site\App_Themes\blue\grid.css" becomes "~/App_Themes/blue/grid.css" for
                    ' theme "blue".
                    stylesheets("none").Add(New ThemeCSSStyleSheet( _
                                                String.Format( _
                                                "{0}{1}", _
                                                path_theme, _
                                                System.IO.Path.GetFileName(s))))
                    _state = content_state.changed
                End If
            Next
            '  we only wrtie the manifest if it hasn't been created or if
            ' it needs to be changed....
            If _state = content_state.changed Then
                SaveManifest()
            End If
            _validated = True
        End Sub

        ''' <summary>
        ''' Creates an empty group and marks the state changed, but does not save. SaveManifest also
        ''' skips empty groups, so the group reaches the file only once it holds a sheet.
        ''' </summary>
        Private Sub AddGroup(ByVal group_key As String)
            If Not stylesheets.ContainsKey(group_key) Then
                stylesheets.Add(group_key, New List(Of ThemeCSSStyleSheet))
                _state = content_state.changed
            End If
        End Sub
        Private Function GetCssFileNamesFromThemesDirectory() As String()
            Return Directory.GetFiles(context.Server.MapPath(path_theme), "*.css")
        End Function
        ''' <summary>
        ''' Takes a physical file path, since ContainerContainsCssFile compares against each sheet's
        ''' mapped path. It stops at the first group holding a match.
        ''' </summary>
        Public Function Contains(ByVal csspath As String) As Boolean Implements ICSSManifest.Contains

            Dim contains_item As Boolean = False
            Dim keyvalue As KeyValuePair(Of String, List(Of ThemeCSSStyleSheet)) = Nothing
            '  loops through the different groups and checks if the there
            '  is a reference to the file in any of them. If there is, it
            '  is the caller's responsibility to move it to a new group
            For Each keyvalue In stylesheets
                contains_item = ContainerContainsCssFile(keyvalue, csspath)
                If contains_item Then
                    Exit For
                End If
            Next
            Return contains_item
        End Function
        ''' <summary>
        ''' Linear, exact and case-sensitive comparison of each sheet's physical path with csspath.
        ''' The loop ends on the first match or at the end of the list.
        ''' </summary>
        Private Function ContainerContainsCssFile(ByVal keyvalue As KeyValuePair(Of String, List(Of ThemeCSSStyleSheet)), ByVal csspath As String) As Boolean
            Dim contains_item As Boolean = False
            Dim i As Integer = 0
            Do While i < keyvalue.Value.Count And Not contains_item
                If String.Equals(keyvalue.Value(i).path, csspath) Then
                    contains_item = True
                Else
                    i += 1
                End If
            Loop
            Return contains_item
        End Function
        ''' <summary>
        ''' Returns the first sheet, in dictionary order, whose physical path equals csspath, or
        ''' Nothing when no group lists it.
        ''' </summary>
        Private Function GetCSSStyleSheetByCssFileName( _
            ByVal csspath As String) As ThemeCSSStyleSheet

            '  check if it's already in a container.....
            Dim container As List(Of ThemeCSSStyleSheet) = Nothing
            Dim item As ThemeCSSStyleSheet = Nothing
            For Each container In stylesheets.Values

                '  look for a stylesheet that has that path
                ' if you find it, test if it's contained in the selected container..
                Dim stylesheet As ThemeCSSStyleSheet = Nothing
                For Each stylesheet In container
                    If stylesheet.path = csspath Then
                        item = stylesheet
                        Exit For
                    End If
                Next
                If item IsNot Nothing Then
                    Exit For
                End If
            Next
            Return item
        End Function
        ''' <summary>
        ''' Returning Nothing yields a default KeyValuePair whose Key and Value are both Nothing.
        ''' Callers test Key for Nothing, as SetStyleSheetGroup does.
        ''' </summary>
        Public Function GetContainerByCssFileName( _
            ByVal csspath As String) As KeyValuePair(Of String, List(Of ThemeCSSStyleSheet))

            '  simply returns the style group
            '  that contains the css file, otherwise an empty pair
            Dim contains_item As Boolean = False
            Dim g As KeyValuePair(Of String, List(Of ThemeCSSStyleSheet)) = Nothing
            For Each g In stylesheets
                contains_item = ContainerContainsCssFile(g, csspath)
                If contains_item Then
                    Exit For
                End If
            Next
            If contains_item Then
                Return g
            Else
                Return Nothing
            End If
        End Function
        ''' <summary>
        ''' Returns True only if a sheet with this physical path exists. The manifest is saved
        ''' whenever the state is changed, which can include changes made earlier that were not yet
        ''' written.
        ''' </summary>
        Public Function UpdateStyleSheetMedia( _
            ByVal csspath As String, _
            ByVal media As String) As Boolean

            Dim result As Boolean = False
            Dim stylesheet As ThemeCSSStyleSheet = GetCSSStyleSheetByCssFileName(csspath)
            If stylesheet IsNot Nothing Then
                result = True
                stylesheet.media = media
                _state = content_state.changed
            End If
            If _state = content_state.changed Then
                SaveManifest()
            End If
            Return result
        End Function
        ''' <summary>
        ''' Moves the sheet with this physical path into group_key, creating that group if needed,
        ''' and saves. It returns True whenever the sheet was found, including when it already sits
        ''' in group_key and nothing moves. It returns False when no group lists the sheet.
        ''' </summary>
        Public Function SetStyleSheetGroup( _
            ByVal csspath As String, _
            ByVal group_key As String) As Boolean

            Dim container As KeyValuePair(Of String, List(Of ThemeCSSStyleSheet)) = GetContainerByCssFileName(csspath)
            If container.Key IsNot Nothing Then
                '  we have the container and it's not the same one we're trying
                ' to move too
                If Not String.Equals(container.Key, group_key) Then
                    '  it contains a css file by the same name, so move it...
                    ' first we pop it out and change the state
                    Dim stylesheet As ThemeCSSStyleSheet = Nothing
                    For Each stylesheet In container.Value
                        If stylesheet.path = csspath Then
                            ' Exit For directly after Remove stops the For Each before it advances
                            ' over the modified list, which would otherwise throw.
                            container.Value.Remove(stylesheet)
                            _state = content_state.changed
                            Exit For
                        End If
                    Next
                    '  now put it in a new container and change the state.....
                    If _state = content_state.changed Then
                        If Not stylesheets.ContainsKey(group_key) Then
                            stylesheets.Add(group_key, New List(Of ThemeCSSStyleSheet))
                        End If
                        stylesheets(group_key).Add(stylesheet)
                        SaveManifest()
                    End If
                End If
                Return True
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Builds the header markup group by group, in dictionary order. "nodisplay" is left out
        ''' entirely, "none" is emitted bare, and every other group is wrapped as &lt;!--key&gt; ...
        ''' &lt;![endif]--&gt;, the HTML conditional-comment form for a key such as "[if IE 6]".
        ''' </summary>
        Public Function GetHeaderHtml() As String Implements ICSSManifest.GetHeaderHtml
            Dim group As KeyValuePair(Of String, List(Of ThemeCSSStyleSheet)) = Nothing
            Dim sb As New Text.StringBuilder
            sb.Append(String.Format("{0}", vbCrLf))
            For Each group In stylesheets
                If Not String.Equals(group.Key, "nodisplay") Then
                    If Not String.Equals(group.Key, "none") Then
                        sb.Append(String.Format( _
                        "<!--{0}>{1}", _
                            group.Key, _
                            vbCrLf))
                    End If

                    If bundle Then

                        ' In bundle mode one css.axd link with cond=normalized key stands for the
                        ' group. It is emitted when the group has two or more sheets, or exactly
                        ' one sheet without media. Sheets that have media still get their own
                        ' links below, because the bundled output only includes media-less sheets.
                        If (group.Value.Count > 1) Or _
                        ((group.Value.Count = 1) AndAlso String.IsNullOrEmpty(group.Value(0).media)) Then
                            '  if the group is an empty media tag and
                            ' there is more than one item or
                            ' the group is not empty media and it contains a collection
                            ' we build a "ditto item" call to the handler....

                            sb.Append(GetHtmlLinkTag( _
                            String.Format( _
                            "{0}css.axd?theme={1}&amp;cond={2}", _
                            path_theme, _
                            theme, _
                            GetQueryStringGroupKey(group.Key))) & vbCrLf)
                        End If
                        Dim stylesheet As ThemeCSSStyleSheet = Nothing
                        For Each stylesheet In group.Value
                            '  we DONT add the empty media link if there is a 
                            ' ditto item already created...
                            If Not String.IsNullOrEmpty(stylesheet.media) Then
                                ' The href is URL-encoded into the stylesheet query value so that
                                ' its slashes and tildes survive as a single parameter.
                                If removewhitespace Or compress Then
                                    sb.Append(GetHtmlLinkTag( _
                                     String.Format( _
                                     "{0}css.axd?theme={1}&amp;stylesheet={2}", _
                                     path_theme, _
                                     theme, _
                                     HttpUtility.UrlEncode(stylesheet.href)), stylesheet.media) + vbCrLf)
                                Else
                                    sb.Append(GetHtmlLinkTag(stylesheet.href, stylesheet.media) + vbCrLf)
                                End If
                            End If
                        Next
                    Else
                        ' Without bundling, each sheet gets its own link, through css.axd when
                        ' compress or removewhitespace is set, otherwise straight to its href.
                        Dim stylesheet As ThemeCSSStyleSheet = Nothing
                        For Each stylesheet In group.Value
                            If removewhitespace Or compress Then
                                sb.Append(GetHtmlLinkTag( _
                            String.Format( _
                            "{0}css.axd?theme={1}&amp;stylesheet={2}", _
                            path_theme, _
                            theme, _
                            HttpUtility.UrlEncode( _
                            stylesheet.href)), stylesheet.media) + vbCrLf)
                            Else
                                sb.Append(GetHtmlLinkTag(stylesheet.href, stylesheet.media) + vbCrLf)
                            End If
                        Next
                    End If
                    If Not String.Equals(group.Key, "none") Then
                        sb.Append(String.Format( _
                              "{0}{1}", _
                              "<![endif]-->", _
                              vbCrLf))
                    End If
                End If
            Next
            sb.Append(String.Format("{0}", vbCrLf))
            Return sb.ToString
        End Function
        ''' <summary>
        ''' Writes the link tag with no media attribute, after turning "~" into the application
        ''' path.
        ''' </summary>
        Private Function GetHtmlLinkTag(ByVal href As String) As String
            Return String.Format( _
            "<link rel=""stylesheet"" type=""text/css"" href=""{0}"" />", _
            GetVirtualPath(href))
        End Function
        ''' <summary>
        ''' Leaves out the media attribute when media is Nothing or empty, rather than writing
        ''' media="".
        ''' </summary>
        Private Function GetHtmlLinkTag( _
            ByVal href As String, _
            ByVal media As String) As String
            If Not String.IsNullOrEmpty(media) Then
                Return String.Format( _
                "<link rel=""stylesheet"" type=""text/css"" href=""{0}"" media=""{1}"" />", _
                GetVirtualPath(href), _
                media)
            Else
                Return GetHtmlLinkTag(href)
            End If
        End Function
        ''' <summary>
        ''' Replaces "~" with the application root. "~/App_Themes/blue/a.css" becomes
        ''' "/App_Themes/blue/a.css" at the site root, and "/shop/App_Themes/blue/a.css" under
        ''' application "/shop". Root "/" is blanked so the path does not start with "//".
        ''' </summary>
        Private Function GetVirtualPath(ByVal href As String) As String
            Dim app As String = context.Request.ApplicationPath
            If app = "/" Then
                app = String.Empty
            End If
            Return href.Replace("~", app)
        End Function
        ''' <summary>
        ''' Concatenates the text of the group's media-less sheets, each preceded by a CSS comment
        ''' naming its href. Sheets with media are skipped because GetHeaderHtml links them
        ''' separately. An unknown key gives "".
        ''' </summary>
        Public Function GetConditionStylesheetGroupContentsByQueryStringGroupKey( _
            ByVal qs_key As String) As String Implements ICSSManifest.GetConditionStylesheetGroupContentsByQueryStringGroupKey
            Dim sheets As List(Of ThemeCSSStyleSheet) = _
                GetConditionByQueryStringGroupKey(qs_key)

            Dim sb As New Text.StringBuilder
            Dim file As ThemeCSSStyleSheet = Nothing
            For Each file In sheets
                If String.IsNullOrEmpty(file.media) Then
                    sb.Append("/*" + vbCrLf)
                    sb.Append("CSS for : " + file.href)
                    sb.Append("*/" + vbCrLf)
                    sb.Append(file.contents)
                    sb.Append(vbCrLf)
                End If
            Next

            Return sb.ToString

        End Function
        ''' <summary>
        ''' Finds the first group whose normalized key equals the given value. It returns that
        ''' group's live list, or a new empty list when none matches, so callers never get Nothing.
        ''' </summary>
        Public Function GetConditionByQueryStringGroupKey( _
                ByVal key As String) As List(Of ThemeCSSStyleSheet) _
            Implements ICSSManifest.GetConditionByQueryStringGroupKey
            Dim result As List(Of ThemeCSSStyleSheet) = Nothing
            Dim group As KeyValuePair(Of String, List(Of ThemeCSSStyleSheet)) = Nothing
            For Each group In stylesheets
                If String.Equals( _
                    GetQueryStringGroupKey(group.Key), _
                    key) Then
                    result = group.Value
                    Exit For
                End If
            Next
            If result Is Nothing Then
                result = New List(Of ThemeCSSStyleSheet)
            End If
            Return result
        End Function
        ''' <summary>
        ''' Returns Nothing when the manifest file does not exist. A fresh load is cached even when
        ''' caching is off, but the cached copy is read back only when
        ''' ProviderSettings.EnableCaching is True.
        ''' </summary>
        Private Function GetManifestXml() As XmlDocument
            Dim key As String = "theme_theme_manifestxml_" + theme
            Dim result As XmlDocument = Nothing
            If (Cache(key) IsNot Nothing) And _
                ProviderSettings.EnableCaching Then
                result = CType(Cache(key), XmlDocument)
            Else
                If File.Exists(path) Then
                    result = New XmlDocument
                    ' With no resolver, external DTDs and entities referenced by the manifest are
                    ' not fetched.
                    result.XmlResolver = Nothing
                    result.Load(path)
                    ' The dependency on the manifest file drops the cached document as soon as the
                    ' file changes, including when SaveManifest rewrites it.
                    Cache.Insert(key, result, New Caching.CacheDependency(path))
                End If
            End If
            Return result
        End Function
        ''' <summary>
        ''' Rewrites the whole manifest from the in-memory groups. Booleans are written with
        ''' ToString, giving "True" or "False", which the loading constructor's CBool reads back.
        ''' Any exception is swallowed and reported only as False.
        ''' </summary>
        Public Function SaveManifest() As Boolean
            Try
                '  currently this works by replacing the xml document in physical 
                '  object, always, 
                Dim sb As New Text.StringBuilder
                Using writer As Xml.XmlWriter = Xml.XmlWriter.Create(sb)
                    writer.WriteStartDocument()
                    writer.WriteStartElement("stylesheets")
                    writer.WriteAttributeString("theme", theme)
                    writer.WriteAttributeString("bundle", bundle.ToString)
                    writer.WriteAttributeString("compress", compress.ToString)
                    writer.WriteAttributeString("removewhitespace", removewhitespace.ToString)
                    Dim group As KeyValuePair(Of String, List(Of ThemeCSSStyleSheet)) = Nothing

                    For Each group In stylesheets
                        '  don't write anything if there are no stylesheets
                        ' in the grouping
                        If group.Value.Count > 0 Then
                            writer.WriteStartElement("group")
                            writer.WriteAttributeString("test", group.Key)
                            ' The key attribute is informational. Loading reads only "test" and
                            ' recomputes the key with GetQueryStringGroupKey.
                            writer.WriteAttributeString( _
                                        "key", _
                                        GetQueryStringGroupKey(group.Key))
                            Dim stylesheet As ThemeCSSStyleSheet = Nothing
                            For Each stylesheet In group.Value
                                writer.WriteStartElement("stylesheet")
                                writer.WriteAttributeString("href", stylesheet.href)
                                If Not String.IsNullOrEmpty(stylesheet.media) Then
                                    writer.WriteAttributeString( _
                                        "media", _
                                        context().Server.HtmlEncode(stylesheet.media))
                                End If
                                writer.WriteEndElement()
                            Next
                            writer.WriteEndElement()
                        End If
                    Next
                    writer.WriteEndElement()
                    writer.WriteEndDocument()
                End Using
                ' The markup is parsed into an XmlDocument before saving, so Save writes a
                ' well-formed document to path, replacing the old file.
                Dim cssdocxml As New XmlDocument
                cssdocxml.LoadXml(sb.ToString)
                cssdocxml.Save(path)
                Return True
            Catch ex As Exception
                ' error occured on save manifest...return false
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Strips brackets and spaces and lower-cases the text. For example, "[if lt IE 7]" becomes
        ''' "ifltie7", and "none" stays "none". Two keys that differ only in these characters map to
        ''' the same value, and lookups then use the first match.
        ''' </summary>
        Private Function GetQueryStringGroupKey(ByVal group_key As String) As String
            Return group_key.Replace("[", _
                                     String.Empty).Replace( _
                                    "]", _
                                    String.Empty).Replace( _
                                    " ", _
                                    String.Empty).ToLower
        End Function
#End Region


    End Class
End Namespace

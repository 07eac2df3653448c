' Represents one theme stylesheet by its application-relative href and optional media, and
' supplies its text on demand. The contents getter fills once from the cache or the mapped file.
' The setter marks the sheet changed, and Save writes back only in that state, first purging the
' cached copy under the same cache_key.
Imports System.Web
Imports System.Web.HttpContext
Imports Alravia.Base.BizObject
Imports Alravia.Core.UI


Namespace BLL
    Public Class ThemeCSSStyleSheet

        Inherits ThemeBase

        Implements ICSSStyleSheet

        Private Enum content_state
            empty   '  empty...
            loaded  '  if the content is read from the hard drive
            changed '  if you use the .contents for writing the file...

        End Enum
        ''' <summary>
        ''' Empty until contents is first read. It becomes loaded after a read and changed after a
        ''' write, and it never returns to empty.
        ''' </summary>
        Private _state As content_state = content_state.empty

#Region " Init "

        Public Sub New( _
            ByVal href As String)
            Me.href = href
        End Sub

        Public Sub New( _
            ByVal href As String, _
            ByVal media As String)
            Me.href = href
            Me.media() = media
        End Sub

#End Region


#Region " Public Methods "
        ''' <summary>
        ''' Builds the stylesheet element by string formatting. The href is inserted unescaped,
        ''' while media is HTML-encoded, and media is left out when empty.
        ''' </summary>
        Public Function ToXmlString() As String
            If String.IsNullOrEmpty(media) Then
                Return String.Format( _
                            "<stylesheet href=""{0}"" />", _
                            href)
            Else
                Return String.Format( _
                    "<stylesheet href=""{0}"" media=""{1}"" />", _
                    href, _
                    context.Server.HtmlEncode(media))
            End If
        End Function
        ''' <summary>
        ''' Writes the file only after contents has been assigned, and drops the cached copy.
        ''' Otherwise it returns True without touching the disk.
        ''' </summary>
        Public Function Save() As Boolean
            If _state = content_state.changed Then
                ' The cached copy is purged before writing so that the next read of contents by
                ' another instance loads from disk again.
                PurgeCacheItems(cache_key)
                Return Groove.WriteTextFileContents(path, contents())
            Else
                Return True
            End If
        End Function
#End Region


#Region " Public Properties "

        Private ReadOnly Property context() As HttpContext
            Get
                Return HttpContext.Current
            End Get
        End Property
        Public Property contents() As String Implements ICSSStyleSheet.contents
            Get
                ' Loads only on the first read of an empty, untouched sheet. A file that reads as
                ' "" is therefore not read again, because the state is now loaded.
                If String.IsNullOrEmpty(_contents) And _state = content_state.empty Then
                    If ProviderSettings.EnableCaching And (Cache(cache_key) IsNot Nothing) Then
                        _contents = CType(Cache(cache_key), String)
                    Else
                        _contents = Groove.GetTextFileContents(path)
                        CacheData(cache_key, _contents)
                    End If
                    _state = content_state.loaded
                End If
                Return _contents
            End Get
            Set(ByVal value As String)
                _contents = value
                _state = content_state.changed
            End Set
        End Property

        Private _contents As String = String.Empty

        ''' <summary>
        ''' The cache key of the contents, shared by the getter and Save.
        ''' </summary>
        Private ReadOnly Property cache_key() As String
            Get
                ' Removes "~" and "/" from the href. For example, "~/App_Themes/blue/site.css"
                ' gives "alravia_manifest_theme_file_App_Themesbluesite.css".
                Return "alravia_manifest_theme_file_" + href.Replace("~", String.Empty).Replace("/", String.Empty)
            End Get
        End Property

        Public Property href() As String Implements ICSSStyleSheet.href
            Get
                Return _href
            End Get
            Set(ByVal value As String)
                _href = value
            End Set
        End Property
        Private _href As String = String.Empty
        Public Property media() As String Implements ICSSStyleSheet.media
            Get
                Return _media
            End Get
            Set(ByVal value As String)
                _media = value
            End Set
        End Property
        Private _media As String
        ''' <summary>
        ''' Maps href to a physical path through the current request. This is the value
        ''' ThemeCSSManifest compares files against.
        ''' </summary>
        Public ReadOnly Property path() As String Implements ICSSStyleSheet.path
            Get
                Return context.Server.MapPath(href)
            End Get
        End Property
        Public ReadOnly Property filename() As String Implements ICSSStyleSheet.filename
            Get
                ' Text after the last "/". An href without "/" makes LastIndexOf return -1, so the
                ' whole href is returned.
                Return href.Substring(href.LastIndexOf("/") + 1)
            End Get
        End Property

#End Region


    End Class
End Namespace

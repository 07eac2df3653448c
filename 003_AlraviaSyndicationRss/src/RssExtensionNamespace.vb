''' <summary>
''' Pairs a namespace prefix with its URI and gathers the distinct namespaces a channel uses, so
''' RssFeed can declare them on the rss element. Prefixes are keys in a dictionary, so the first
''' namespace seen for a prefix wins.
''' </summary>
Public Class RssExtensionNamespace
    Inherits RssBase
    Public Sub New(ByVal abbr As String, ByVal namespace_uri As Uri)
        ' Escaped once here; the abbr setter stores values unescaped.
        Me.abbr = GetSafeXml(abbr)
        Me.namespace_uri = namespace_uri
    End Sub

    ''' <summary>
    ''' Scans the channel's own extensions first, then each item's in list order. If two namespaces
    ''' share a prefix but have different URIs, only the one met first is returned and declared.
    ''' </summary>
    Public Shared Function GetExtensionNamespaces(ByVal channel As RssChannel) As List(Of RssExtensionNamespace)
        Dim nameSpaceDict As Dictionary(Of String, RssExtensionNamespace) = New Dictionary(Of String, RssExtensionNamespace)()
        GetUniqueExtensionNamespaceDictionary(channel.extensions, nameSpaceDict)

        Dim itm As RssItem = Nothing

        If channel.items IsNot Nothing Then
            For Each itm In channel.items
                GetUniqueExtensionNamespaceDictionary(itm.extensions, nameSpaceDict)
            Next itm
        End If

        Dim ns_list As List(Of RssExtensionNamespace) = New List(Of RssExtensionNamespace)()
        Dim kvp As KeyValuePair(Of String, RssExtensionNamespace) = New KeyValuePair(Of String, RssExtensionNamespace)()

        For Each kvp In nameSpaceDict
            ns_list.Add(kvp.Value)
        Next kvp

        Return ns_list
    End Function

    ''' <summary>
    ''' Fills the shared dictionary in place. A Nothing list is ignored, and an extension with no
    ''' namespace throws on the abbr lookup.
    ''' </summary>
    Private Shared Sub GetUniqueExtensionNamespaceDictionary(ByVal extensions As List(Of RssExtension), ByVal dict As Dictionary(Of String, RssExtensionNamespace))
        Dim ext As RssExtension = Nothing

        If extensions IsNot Nothing Then
            For Each ext In extensions
                If Not dict.ContainsKey(ext.extension_namespace.abbr) Then
                    dict.Add(ext.extension_namespace.abbr, ext.extension_namespace)
                End If
            Next ext
        End If
    End Sub
    Public Property abbr() As String
        Get
            Return m_abbr
        End Get
        Set(ByVal value As String)
            m_abbr = value
        End Set
    End Property
    Private m_abbr As String
    Public Property namespace_uri() As Uri
        Get
            Return m_namespace_uri
        End Get
        Set(ByVal value As Uri)
            m_namespace_uri = value
        End Set
    End Property
    Private m_namespace_uri As Uri
End Class

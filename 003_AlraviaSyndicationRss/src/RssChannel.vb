' Models an RSS 2.0 channel and converts it in both directions: GetRssChannel reads a channel
' element and its item children from a parsed XmlNode, and ToXmlString writes the channel back out
' as a markup string. Items, categories, the cloud and extensions are held as separate objects,
' and each one renders its own fragment, which ToXmlString joins in a fixed order.
' RssExtensionNamespace also reads the items and extensions lists to find which prefixes the
' enclosing rss element must declare. Those prefixes are declared only when the channel is written
' through RssFeed.ToXmlString.
Imports System.Text
Imports System.Xml
Imports System.Xml.Linq

Public Class RssChannel
    Inherits RssBase
    ''' <summary>
    ''' Starts with an empty items list, so later loops can run at once; categories and extensions
    ''' stay Nothing until AddCategory or AddExtension creates them.
    ''' </summary>
    Public Sub New(ByVal title As String, ByVal link As Uri, ByVal description As String)
        Me.title = title
        Me.link = link
        Me.description = description
        items = New List(Of RssItem)
    End Sub

    ''' <summary>
    ''' Keeps the caller's list object itself, so items the caller adds to it later also appear in
    ''' this channel's output. A Nothing list is allowed, and ToXmlString then writes no items.
    ''' </summary>
    Public Sub New(ByVal title As String, ByVal link As Uri, ByVal description As String, ByVal items As List(Of RssItem))
        Me.title = title
        Me.link = link
        Me.description = description
        Me.items = items
    End Sub

    ''' <summary>
    ''' GetRssChannel uses this with every value read from the feed. Language and docs replace their
    ''' field defaults only when non-empty; every other argument, including Nothing, is stored as
    ''' given.
    ''' </summary>
    Public Sub New(ByVal title As String, ByVal link As Uri, ByVal description As String, ByVal language As String, ByVal copyright As String, ByVal managingEditor As String, ByVal webMaster As String, ByVal pubDate As Date, ByVal lastBuildDate As Date, ByVal category As List(Of RssCategory), ByVal docs As String, ByVal cloud As RssCloud, ByVal ttl As Integer, ByVal image As String, ByVal rating As String, ByVal items As List(Of RssItem))
        Me.title = title
        Me.link = link
        Me.description = description

        ' An empty or missing language keeps the "en-us" default instead of blanking it.
        If Not String.IsNullOrEmpty(language) Then
            Me.language = language
        End If

        Me.copyright = copyright
        Me.managingEditor = managingEditor
        Me.webMaster = webMaster
        Me.pubDate = pubDate
        Me.lastBuildDate = lastBuildDate
        Me.category = category

        ' Same rule as language: the default docs value survives a feed that has no docs element.
        If Not String.IsNullOrEmpty(docs) Then
            Me.docs = docs
        End If

        Me.cloud = cloud
        Me.ttl = ttl
        Me.image = image
        Me.rating = rating
        Me.items = items
    End Sub
    ''' <summary>
    ''' Creates the list on first use, since no constructor does. The namespace of every added
    ''' extension is later collected by RssExtensionNamespace.GetExtensionNamespaces.
    ''' </summary>
    Public Sub AddExtension(ByVal extension As RssExtension)
        If extensions Is Nothing Then
            extensions = New List(Of RssExtension)
        End If

        extensions.Add(extension)
    End Sub

    ''' <summary>
    ''' Creates the list lazily. Duplicates are not checked, so adding the same category twice
    ''' writes it twice.
    ''' </summary>
    Public Sub AddCategory(ByVal cat As RssCategory)
        If category Is Nothing Then
            category = New List(Of RssCategory)
        End If
        category.Add(cat)
    End Sub

    ''' <summary>
    ''' Expects the node that contains the channel element (RssFeed passes the document element),
    ''' and both XPath queries are relative to it. A max_items of zero or less means no limit. The
    ''' counter advances for every item element visited, kept or not: with max_items 3 and five
    ''' items where the second has no link, only two items come back.
    ''' </summary>
    Public Shared Function GetRssChannel(ByVal item As XmlNode, Optional ByVal max_items As Integer = 0) As RssChannel
        Dim items As List(Of RssItem) = New List(Of RssItem)()

        Dim itm_nodes As XmlNodeList = item.SelectNodes("channel/item")

        If itm_nodes.Count > 0 Then
            Dim node As XmlNode = Nothing
            Dim idx As Integer = 0
            For Each node In itm_nodes
                Dim itm As RssItem = RssItem.GetRssItem(node)

                ' Items whose link came back as Nothing are left out of the result.
                If itm.link IsNot Nothing Then
                    items.Add(itm)
                End If
                If max_items > 0 Then
                    idx += 1
                End If
                If idx = max_items And max_items > 0 Then
                    Exit For
                End If
            Next node
        End If

        ' Channel values come from the first channel element, and the item list built above is
        ' passed in last. Each child lookup goes through a GetChildItemInnerText helper typed for
        ' string, Uri, date or integer.
        Dim rootNode As XmlNode = item.SelectSingleNode("channel")
        Return New RssChannel(GetChildItemInnerText(rootNode, "title"), GetChildItemInnerTextUri(rootNode, "link"), GetChildItemInnerText(rootNode, "description"), GetChildItemInnerText(rootNode, "language"), GetChildItemInnerText(rootNode, "copyright"), GetChildItemInnerText(rootNode, "managingEditor"), GetChildItemInnerText(rootNode, "webMaster"), GetChildItemInnerTextDateTime(rootNode, "pubDate"), GetChildItemInnerTextDateTime(rootNode, "lastBuildDate"), RssCategory.GetRssCategories(rootNode), GetChildItemInnerText(rootNode, "docs"), RssCloud.GetRssCloud(rootNode), GetChildItemInnerTextInteger(rootNode, "ttl"), GetChildItemInnerText(rootNode, "image"), GetChildItemInnerText(rootNode, "rating"), items)
    End Function

    ''' <summary>
    ''' Writes the required title, link and description first, then the optional metadata,
    ''' categories, generator, docs, cloud, ttl, image, rating, extensions and, last, the items. The
    ''' link must be set, since its ToString is called unconditionally.
    ''' </summary>
    Public Function ToXmlString() As String
        Dim sb As StringBuilder = New StringBuilder()

        sb.Append("<channel>")
        sb.Append(MakeItem("title", title))
        sb.Append(MakeItem("link", link.ToString()))
        sb.Append(MakeItem("description", description))
        sb.Append(MakeItem("language", language))
        sb.Append(MakeItem("copyright", copyright))
        sb.Append(MakeItem("managingEditor", managingEditor))
        sb.Append(MakeItem("webMaster", webMaster))
        ' The "r" format writes the RFC 1123 pattern and labels it GMT without converting the
        ' value; an unset date prints as Mon, 01 Jan 0001 00:00:00 GMT.
        sb.Append(MakeItem("pubDate", pubDate.ToString("r")))
        sb.Append(MakeItem("lastBuildDate", lastBuildDate.ToString("r")))

        If Not (category Is Nothing) Then
            Dim cat As RssCategory = Nothing

            For Each cat In category
                sb.Append(cat.ToXmlString())
            Next cat
        End If

        ' Comes from the read-only property, so neither callers nor a parsed feed can change it.
        sb.Append(MakeItem("generator", generator))
        sb.Append(MakeItem("docs", docs))

        If cloud IsNot Nothing Then
            sb.Append(cloud.ToXmlString())
        End If

        ' A ttl of zero or less leaves the element out. A ttl of 60 writes the element, while the
        ' unset default of 0 writes nothing.
        If ttl > 0 Then
            sb.Append(MakeItem("ttl", ttl.ToString()))
        End If
        sb.Append(MakeItem("image", image))
        sb.Append(MakeItem("rating", rating))

        ' Extension elements carry a namespace prefix; RssFeed adds its declaration on the rss
        ' element, not here.
        If Not (extensions Is Nothing) Then
            Dim ext As RssExtension = Nothing

            For Each ext In extensions
                sb.Append(ext.ToXmlString())
            Next ext
        End If

        If Not (items Is Nothing) Then
            Dim itm As RssItem = Nothing

            For Each itm In items
                sb.Append(itm.ToXmlString())
            Next itm
        End If

        sb.Append("</channel>")

        Return sb.ToString()
    End Function
    Public Property title() As String
        Get
            Return m_title
        End Get
        Set(ByVal value As String)
            m_title = value
        End Set
    End Property
    Private m_title As String
    Public Property link() As Uri
        Get
            Return m_link
        End Get
        Set(ByVal value As Uri)
            m_link = value
        End Set
    End Property
    Private m_link As Uri
    Public Property description() As String
        Get
            Return m_description
        End Get
        Set(ByVal value As String)
            m_description = value
        End Set
    End Property
    Private m_description As String
    Public Property language() As String
        Get
            Return m_language
        End Get
        Set(ByVal value As String)
            m_language = value
        End Set
    End Property
    ''' <summary>
    ''' Used whenever no language is supplied, including when the full constructor is given an empty
    ''' string.
    ''' </summary>
    Private m_language As String = "en-us"
    Public Property copyright() As String
        Get
            Return m_copyright
        End Get
        Set(ByVal value As String)
            m_copyright = value
        End Set
    End Property
    Private m_copyright As String
    Public Property managingEditor() As String
        Get
            Return m_managingEditor
        End Get
        Set(ByVal value As String)
            m_managingEditor = value
        End Set
    End Property
    Private m_managingEditor As String
    Public Property webMaster() As String
        Get
            Return m_webMaster
        End Get
        Set(ByVal value As String)
            m_webMaster = value
        End Set
    End Property
    Private m_webMaster As String
    Public Property pubDate() As Date
        Get
            Return m_pubDate
        End Get
        Set(ByVal value As Date)
            m_pubDate = value
        End Set
    End Property
    Private m_pubDate As Date
    Public Property lastBuildDate() As Date
        Get
            Return m_lastBuildDate
        End Get
        Set(ByVal value As Date)
            m_lastBuildDate = value
        End Set
    End Property
    Private m_lastBuildDate As Date
    Public Property category() As List(Of RssCategory)
        Get
            Return m_category
        End Get
        Set(ByVal value As List(Of RssCategory))
            m_category = value
        End Set
    End Property
    Private m_category As List(Of RssCategory)
    ''' <summary>
    ''' Read-only, and only the field initializer sets the field, so every written channel carries
    ''' the same generator text.
    ''' </summary>
    Public ReadOnly Property generator() As String
        Get
            Return m_generator
        End Get
    End Property
    Private m_generator As String = "Obnodex Web Studio's Alravia 1.0.0.0 (http://www.obnodex.com)"
    Public Property docs() As String
        Get
            Return m_docs
        End Get
        Set(ByVal value As String)
            m_docs = value
        End Set
    End Property
    ''' <summary>
    ''' Kept when a parsed feed has no docs element, because the full constructor skips empty
    ''' values.
    ''' </summary>
    Private m_docs As String = "http://www.rssboard.org/rss-specification"
    Public Property cloud() As RssCloud
        Get
            Return m_cloud
        End Get
        Set(ByVal value As RssCloud)
            m_cloud = value
        End Set
    End Property
    Private m_cloud As RssCloud
    Public Property ttl() As Integer
        Get
            Return m_ttl
        End Get
        Set(ByVal value As Integer)
            m_ttl = value
        End Set
    End Property
    ''' <summary>
    ''' Zero means unset, and ToXmlString writes ttl only when it is positive.
    ''' </summary>
    Private m_ttl As Integer
    Public Property image() As String
        Get
            Return m_image
        End Get
        Set(ByVal value As String)
            m_image = value
        End Set
    End Property
    Private m_image As String
    Public Property rating() As String
        Get
            Return m_rating
        End Get
        Set(ByVal value As String)
            m_rating = value
        End Set
    End Property
    Private m_rating As String

    Public Property items() As List(Of RssItem)
        Get
            Return m_items
        End Get
        Set(ByVal value As List(Of RssItem))
            m_items = value
        End Set
    End Property
    ''' <summary>
    ''' Can be Nothing when a constructor receives a Nothing list; every loop here checks for that
    ''' first.
    ''' </summary>
    Private m_items As List(Of RssItem)
    Public Property extensions() As List(Of RssExtension)
        Get
            Return m_extensions
        End Get
        Set(ByVal value As List(Of RssExtension))
            m_extensions = value
        End Set
    End Property
    Private m_extensions As List(Of RssExtension)
End Class

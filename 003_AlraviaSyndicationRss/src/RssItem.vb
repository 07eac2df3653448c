Imports System.Xml
Imports System.Text

''' <summary>
''' One item element of a channel.
''' </summary>
Public Class RssItem
    Inherits RssBase
    ''' <summary>
    ''' The guid is set to the link text, so link must not be Nothing here. pubDate defaults to
    ''' the Date default value, and the category list starts empty.
    ''' </summary>
    Public Sub New(ByVal title As String, ByVal link As Uri, ByVal description As String, Optional ByVal author As String = "", Optional ByVal pubDate As Date = #12:00:00 AM#)
        ' Assignments go through the public properties, so the backing fields are set exactly as a
        ' caller's setter would set them. comments, enclosure, source and extensions are left
        ' Nothing, and ToXmlString skips enclosure, source and extensions in that state.
        Me.title = title
        Me.link = link
        Me.description = description
        Me.author = author
        ' The guid text matches what ToXmlString later writes for link, since both come from
        ' link.ToString().
        Me.guid = Me.link.ToString()
        Me.pubDate = pubDate
        Me.category = New List(Of RssCategory)()
    End Sub

    ''' <summary>
    ''' Every value is stored as given. Nothing is derived, so guid stays empty if none is
    ''' passed.
    ''' </summary>
    Public Sub New(ByVal title As String, ByVal link As Uri, ByVal description As String, ByVal author As String, ByVal categories As List(Of RssCategory), ByVal comments As String, ByVal enclosure As RssItemEnclosure, ByVal guid As String, ByVal pubDate As Date, ByVal source As RssItemSource)
        Me.title = title
        Me.link = link
        Me.description = description
        Me.author = author
        ' The caller's list object itself is kept, so AddCategory appends to that same list and
        ' the caller's later changes show up in the output. Passing Nothing is allowed, and
        ' ToXmlString then writes no category elements.
        Me.category = categories
        Me.comments = comments
        Me.enclosure = enclosure
        Me.guid = guid
        Me.pubDate = pubDate
        Me.source = source
    End Sub
    ''' <summary>
    ''' Parses an item node. A source element is built only when both title and url are
    ''' non-empty.
    ''' </summary>
    Public Shared Function GetRssItem(ByVal item As XmlNode, Optional ByVal title As String = "", Optional ByVal url As String = "") As RssItem
        Dim source As RssItemSource = Nothing

        ' Both tests are evaluated. With title "News" and an empty url the condition is False,
        ' source stays Nothing and ToXmlString writes no source element. These two arguments come
        ' from the caller, not from the item node.
        If Not String.IsNullOrEmpty(title) And Not String.IsNullOrEmpty(url) Then
            source = New RssItemSource(title, url)
        End If

        ' link is Nothing when the item has none; GetRssChannel drops such items.
        Return New RssItem(GetChildItemInnerText(item, "title"), GetChildItemInnerTextUri(item, "link"), GetChildItemInnerText(item, "description"), GetChildItemInnerText(item, "author"), RssCategory.GetRssCategories(item), GetChildItemInnerText(item, "comments"), RssItemEnclosure.GetRssItemEnclosure(item), GetChildItemInnerText(item, "guid"), GetChildItemInnerTextDateTime(item, "pubDate"), source)
    End Function

    Public Sub AddExtension(ByVal extension As RssExtension)
        ' Neither constructor creates this list, so the first call makes it. Extensions are
        ' written last in ToXmlString, in the order they were added.
        If extensions Is Nothing Then
            extensions = New List(Of RssExtension)
        End If

        extensions.Add(extension)
    End Sub

    Public Sub AddCategory(ByVal cat As RssCategory)
        ' category is Nothing only when the second constructor or the setter was given Nothing,
        ' because the first constructor starts with a list.
        If category Is Nothing Then
            category = New List(Of RssCategory)
        End If
        category.Add(cat)
    End Sub

    ''' <summary>
    ''' Writes the item element in a fixed order. link must be set, because link.ToString() is
    ''' called unconditionally.
    ''' </summary>
    Public Function ToXmlString() As String
        Dim sb As StringBuilder = New StringBuilder()

        ' The output order is title, link, description, author, categories, comments, enclosure,
        ' guid, pubDate, source, extensions. Title through author always go through MakeItem,
        ' whatever their value.
        sb.Append("<item>")
        sb.Append(MakeItem("title", title))
        sb.Append(MakeItem("link", link.ToString()))
        sb.Append(MakeItem("description", description))
        sb.Append(MakeItem("author", author))

        If category IsNot Nothing Then
            Dim cat As RssCategory = Nothing

            ' Each category writes its own element through its ToXmlString, in list order.
            For Each cat In category
                sb.Append(cat.ToXmlString())
            Next cat
        End If

        sb.Append(MakeItem("comments", comments))

        If enclosure IsNot Nothing Then
            sb.Append(enclosure.ToXmlString())
        End If

        ' The guid is written as plain text with no isPermaLink attribute.
        sb.Append(MakeItem("guid", guid))
        ' The "r" pattern formats the stored value as RFC 1123 text labelled GMT without
        ' converting it to UTC. The first constructor's default pubDate prints as Mon, 01 Jan 0001
        ' 00:00:00 GMT.
        sb.Append(MakeItem("pubDate", pubDate.ToString("r")))

        If source IsNot Nothing Then
            sb.Append(source.ToXmlString())
        End If

        ' Extensions follow every standard element, so any custom element comes after source.
        If Not (extensions Is Nothing) Then
            Dim ext As RssExtension = Nothing

            For Each ext In extensions
                sb.Append(ext.ToXmlString())
            Next ext
        End If

        sb.Append("</item>")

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
    Public Property author() As String
        Get
            Return m_author
        End Get
        Set(ByVal value As String)
            m_author = value
        End Set
    End Property
    Private m_author As String
    Public Property category() As List(Of RssCategory)
        Get
            Return m_category
        End Get
        Set(ByVal value As List(Of RssCategory))
            m_category = value
        End Set
    End Property
    Private m_category As List(Of RssCategory)
    Public Property comments() As String
        Get
            Return m_comments
        End Get
        Set(ByVal value As String)
            m_comments = value
        End Set
    End Property
    Private m_comments As String
    Public Property enclosure() As RssItemEnclosure
        Get
            Return m_enclosure
        End Get
        Set(ByVal value As RssItemEnclosure)
            m_enclosure = value
        End Set
    End Property
    Private m_enclosure As RssItemEnclosure
    Public Property guid() As String
        Get
            Return m_guid
        End Get
        Set(ByVal value As String)
            m_guid = value
        End Set
    End Property
    Private m_guid As String
    ''' <summary>
    ''' Date is a value type, so pubDate is never Nothing and ToXmlString always writes it. A date
    ''' omitted in the first constructor still produces an element.
    ''' </summary>
    Public Property pubDate() As Date
        Get
            Return m_pubDate
        End Get
        Set(ByVal value As Date)
            m_pubDate = value
        End Set
    End Property
    Private m_pubDate As Date
    Public Property source() As RssItemSource
        Get
            Return m_source
        End Get
        Set(ByVal value As RssItemSource)
            m_source = value
        End Set
    End Property
    Private m_source As RssItemSource

    Public Property extensions() As List(Of RssExtension)
        Get
            Return m_extensions
        End Get
        Set(ByVal value As List(Of RssExtension))
            m_extensions = value
        End Set
    End Property
    ''' <summary>
    ''' The list stays Nothing until AddExtension or the setter assigns it, and ToXmlString checks
    ''' for that before looping.
    ''' </summary>
    Private m_extensions As List(Of RssExtension)
End Class

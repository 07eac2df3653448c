''' <summary>
''' Holds an RSS category name with an optional domain, writes it back out as a category element
''' using RssBase's encoding helper, and builds a list of categories from an item node's category
''' children.
''' </summary>
Public Class RssCategory
    Inherits RssBase

    Public Sub New(ByVal name As String)
        Me.name = name
    End Sub

    Public Sub New(ByVal name As String, ByVal domain As String)
        Me.name = name
        Me.domain = domain
    End Sub

    Private _name As String
    Public Property name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property

    Private _domain As String
    Public Property domain() As String
        Get
            Return _domain
        End Get
        Set(ByVal value As String)
            _domain = value
        End Set
    End Property

    Public Function ToXmlString() As String
        ' The domain attribute is written only when it is non-empty, so a category read without
        ' one is written back as a plain element.
        If Not String.IsNullOrEmpty(domain) Then
            Return String.Format("<category domain=""{0}"">{1}</category>", RssBase.GetSafeXml(domain), RssBase.GetSafeXml(name))
        End If
        Return String.Format("<category>{0}</category>", RssBase.GetSafeXml(name))

    End Function

    Public Shared Function GetRssCategories(ByVal item As Xml.XmlNode) As List(Of RssCategory)
        ' Only the item's direct category children are matched, and an item without any gives an
        ' empty list.
        Dim category_nodes As System.Xml.XmlNodeList = item.SelectNodes("category")
        Dim category_node As Xml.XmlNode = Nothing
        Dim result As New List(Of RssCategory)
        Dim domain_string As String
        For Each category_node In category_nodes
            Dim element As System.Xml.XmlElement = CType(category_node, System.Xml.XmlElement)
            domain_string = String.Empty
            ' GetAttribute returns an empty string when the attribute is absent, so the domain
            ' stays empty and ToXmlString later omits it.
            If Not String.IsNullOrEmpty(element.GetAttribute("domain")) Then
                domain_string = element.GetAttribute("domain")
            End If
            result.Add(New RssCategory(element.InnerText, domain_string))
            element = Nothing
        Next
        Return result
    End Function


End Class

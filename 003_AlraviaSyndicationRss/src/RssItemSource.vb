''' <summary>
''' Represents an item's source element, naming the channel an item came from, and writes it with
''' the URL as an attribute and the title as element text.
''' </summary>
Public Class RssItemSource
    Inherits RssBase

    Public Sub New(ByVal title As String, ByVal url As String)
        Me.title = title
        Me.url = url
    End Sub
    Public Function ToXmlString() As String
        ' Both values pass through GetSafeXml; this class has no parser, so sources are only
        ' written, never read back.
        Return String.Format("<source url=""{0}"">{1}</source>", GetSafeXml(url), GetSafeXml(title))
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
    Public Property url() As String
        Get
            Return m_url
        End Get
        Set(ByVal value As String)
            m_url = value
        End Set
    End Property
    Private m_url As String
End Class

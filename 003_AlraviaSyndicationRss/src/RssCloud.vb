''' <summary>
''' Holds the attributes of an RSS cloud element, the endpoint for registering to receive update
''' notifications. GetRssCloud builds one from a channel node, and ToXmlString writes it back as a
''' self-closing element.
''' </summary>
Public Class RssCloud
    Inherits RssBase
    Public Sub New(ByVal domain As String, ByVal port As Integer, ByVal path As String, ByVal registerProcedure As String, ByVal protocol As String)
        Me.domain = domain
        Me.port = port
        Me.path = path
        Me.registerProcedure = registerProcedure
        Me.protocol = protocol
    End Sub
    Public Function ToXmlString() As String
        ' Each value, including the port converted with CStr, passes through GetSafeXml before it
        ' goes into its quoted attribute.
        Return String.Format("<cloud domain=""{0}"" port=""{1}"" path=""{2}"" registerProcedure=""{3}"" protocol=""{4}"" />", GetSafeXml(domain), GetSafeXml(CStr(port)), GetSafeXml(path), GetSafeXml(registerProcedure), GetSafeXml(protocol))
    End Function

    ''' <summary>
    ''' Returns Nothing when the node has no cloud child. A missing or non-numeric port attribute
    ''' makes CInt throw, because GetAttribute then yields an empty or non-numeric string. That
    ''' exception reaches the caller, and RssFeed.Load catches it and returns no feed.
    ''' </summary>
    Public Shared Function GetRssCloud(ByVal item As Xml.XmlNode) As RssCloud
        Dim cloud As RssCloud = Nothing

        If item.SelectSingleNode("cloud") IsNot Nothing Then
            Dim el As Xml.XmlElement = CType(item.SelectSingleNode("cloud"), Xml.XmlElement)
            cloud = New RssCloud(el.GetAttribute("domain"), CInt(el.GetAttribute("port")), el.GetAttribute("path"), el.GetAttribute("registerProcedure"), el.GetAttribute("protocol"))
            el = Nothing
        End If

        Return cloud
    End Function
    Public Property domain() As String
        Get
            Return m_domain
        End Get
        Set(ByVal value As String)
            m_domain = value
        End Set
    End Property
    Private m_domain As String
    Public Property port() As Integer
        Get
            Return m_port
        End Get
        Set(ByVal value As Integer)
            m_port = value
        End Set
    End Property
    Private m_port As Integer = 80
    Public Property path() As String
        Get
            Return m_path
        End Get
        Set(ByVal value As String)
            m_path = value
        End Set
    End Property
    Private m_path As String
    Public Property registerProcedure() As String
        Get
            Return m_registerProcedure
        End Get
        Set(ByVal value As String)
            m_registerProcedure = value
        End Set
    End Property
    Private m_registerProcedure As String
    Public Property protocol() As String
        Get
            Return m_protocol
        End Get
        Set(ByVal value As String)
            m_protocol = value
        End Set
    End Property
    Private m_protocol As String = "xml-rpc"
End Class

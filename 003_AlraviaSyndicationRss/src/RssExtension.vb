''' <summary>
''' Represents one namespaced element added to a channel or item, written as prefix:name, with the
''' prefix taken from its RssExtensionNamespace.
''' </summary>
Public Class RssExtension
    Inherits RssBase
    Public Sub New(ByVal name As String, ByVal value As String, ByVal extension_namespace As RssExtensionNamespace)
        Me.name = name
        Me.value = value
        Me.extension_namespace = extension_namespace
    End Sub
    Public Function ToXmlString() As String
        ' The prefix is not escaped here because the RssExtensionNamespace constructor already
        ' escaped it. extension_namespace must be set, or reading abbr throws.
        Return String.Format("<{0}:{1}>{2}</{0}:{1}>", extension_namespace.abbr, GetSafeXml(name), GetSafeXml(value))
    End Function
    Public Property extension_namespace() As RssExtensionNamespace
        Get
            Return m_ExtensionNamespace
        End Get
        Set(ByVal value As RssExtensionNamespace)
            m_ExtensionNamespace = value
        End Set
    End Property
    Private m_ExtensionNamespace As RssExtensionNamespace
    Public Property name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property
    Private m_Name As String
    Public Property value() As String
        Get
            Return m_Value
        End Get
        Set(ByVal value As String)
            m_Value = value
        End Set
    End Property
    Private m_Value As String
End Class

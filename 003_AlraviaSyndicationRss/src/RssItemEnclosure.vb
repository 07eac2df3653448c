' Represents an item's enclosure, a linked media file with its byte length and MIME type.
' GetRssItemEnclosure reads it from an item node, and ToXmlString writes it back as a self-closing
' element with each attribute passed through GetSafeXml.
Imports System.Xml

Public Class RssItemEnclosure
    Inherits RssBase

    Public Sub New(ByVal url As String, ByVal length As Integer, ByVal type As String)
        Me.url = url
        Me.length = length
        Me.type = type
    End Sub

    ''' <summary>
    ''' Returns Nothing when the item has no enclosure element. It also returns Nothing when the
    ''' length attribute is missing or not an integer, because the Try turns the CInt failure into
    ''' Nothing instead of letting it reach the caller, as GetRssCloud does.
    ''' </summary>
    Public Shared Function GetRssItemEnclosure(ByVal item As XmlNode) As RssItemEnclosure
        Dim returnvalue As RssItemEnclosure = Nothing

        If item.SelectSingleNode("enclosure") IsNot Nothing Then
            Dim el As XmlElement = CType(item.SelectSingleNode("enclosure"), XmlElement)

            Try
                returnvalue = New RssItemEnclosure(el.GetAttribute("url"), CInt(el.GetAttribute("length")), el.GetAttribute("type"))
            Catch ex As Exception
                returnvalue = Nothing
            End Try

            el = Nothing
        End If

        Return returnvalue
    End Function

    Public Function ToXmlString() As String
        ' The length is turned into text before escaping, so an enclosure built with length 0
        ' writes length="0".
        Return String.Format("<enclosure url=""{0}"" length=""{1}"" type=""{2}"" />", GetSafeXml(url), GetSafeXml(length.ToString()), GetSafeXml(type))
    End Function
    Public Property url() As String
        Get
            Return m_url
        End Get
        Set(ByVal value As String)
            m_url = value
        End Set
    End Property
    Private m_url As String
    Public Property length() As Integer
        Get
            Return m_length
        End Get
        Set(ByVal value As Integer)
            m_length = value
        End Set
    End Property
    Private m_length As Integer
    Public Property type() As String
        Get
            Return m_type
        End Get
        Set(ByVal value As String)
            m_type = value
        End Set
    End Property
    Private m_type As String
End Class

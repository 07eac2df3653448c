' Represents a whole RSS document. It builds a feed from a parsed XmlDocument or from scratch,
' fetches and parses remote feeds with optional caching, and writes the full document as a string.
' ToXmlString wraps RssChannel's output in an rss element whose xmlns declarations come from
' RssExtensionNamespace. Extension prefixes used anywhere in the channel are therefore declared
' once, at the root.
Imports System.Text
Imports System.Xml
Imports Alravia.Base

Public Class RssFeed
    Inherits RssBase
    Public Sub New()

    End Sub
    ''' <summary>
    ''' A Nothing document leaves channel unset, and ToXmlString then throws until a channel is
    ''' assigned.
    ''' </summary>
    Public Sub New(ByVal feedDoc As XmlDocument, Optional ByVal max_items As Integer = 0)
        If feedDoc IsNot Nothing Then
            channel = RssChannel.GetRssChannel(feedDoc.DocumentElement, max_items)
        End If
    End Sub

    Public Sub New(ByVal title As String, ByVal link As Uri, ByVal description As String)
        channel = New RssChannel(title, link, description)
    End Sub
    Public Function ToXmlString() As String
        ' Throws rather than writing an rss element with no channel.
        If channel Is Nothing Then
            Throw New ArgumentNullException("channel")
        End If

        Dim sb As StringBuilder = New StringBuilder()

        sb.Append("<?xml version=""1.0"" encoding=""utf-8""?>")
        sb.Append("<rss version=""2.0""")

        ' Collected before the opening tag is closed, so each namespace becomes an attribute; a
        ' prefix dc yields xmlns:dc with its URI text.
        Dim nameSpaces As List(Of RssExtensionNamespace) = RssExtensionNamespace.GetExtensionNamespaces(channel)

        If nameSpaces.Count > 0 Then
            Dim ns As RssExtensionNamespace = Nothing

            For Each ns In nameSpaces
                sb.Append(String.Format(" xmlns:{0}=""{1}""", ns.abbr, ns.namespace_uri.ToString()))
            Next ns
        End If

        sb.Append(">")
        sb.Append(channel.ToXmlString())
        sb.Append("</rss>")

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Returns Nothing when source is Nothing, no response comes back, the body yields no document,
    ''' or building the feed throws. Only a successfully built feed is cached, under a key made from
    ''' the source URI. With cacheData False the cache is neither used nor filled, though the cache
    ''' lookup still runs because And evaluates both sides.
    ''' </summary>
    Public Shared Function Load(ByVal source As Uri, Optional ByVal max_items As Integer = 0, Optional ByVal cacheData As Boolean = True, Optional ByVal cacheDuration As Integer = 30, Optional ByVal useragent As String = "") As RssFeed
        Dim key As String = String.Format("RssFeed_{0}", source)
        Dim xml As String = String.Empty
        Dim feed As RssFeed = Nothing

        If BizObject.Cache(key) IsNot Nothing And cacheData Then
            feed = CType(BizObject.Cache(key), RssFeed)
        Else
            If source IsNot Nothing Then
                Dim resp As System.Net.HttpWebResponse = SyndicationEncodingUtility.CreateHttpWebResponse(source, useragent)

                If resp IsNot Nothing Then
                    ' StreamReader decodes the body in the charset that the response header
                    ' names, else as UTF-8, unless a byte order mark says otherwise.
                    Dim body_encoding As Encoding = Encoding.UTF8
                    If resp.ContentType.ToLowerInvariant().Contains("charset=") Then body_encoding = Encoding.GetEncoding(resp.CharacterSet)
                    Using reader As System.IO.StreamReader = New System.IO.StreamReader(resp.GetResponseStream(), body_encoding, True)
                        xml = reader.ReadToEnd()
                    End Using

                    Dim xmlDoc As XmlDocument = Nothing
                    xmlDoc = SyndicationEncodingUtility.CreateSafeDocument(xml)

                    If xmlDoc IsNot Nothing Then
                        ' Any exception while mapping the document, such as an unreadable cloud
                        ' port, leaves feed as Nothing, so nothing is cached for this source.
                        Try
                            feed = New RssFeed(xmlDoc, max_items)

                            If cacheData Then
                                RssBase.CacheData(key, feed, cacheDuration)
                            End If
                        Catch ex As Exception

                        End Try
                    End If
                End If

            End If
        End If

        Return feed
    End Function
    Public Property channel() As RssChannel
        Get
            Return m_channel
        End Get
        Set(ByVal value As RssChannel)
            m_channel = value
        End Set
    End Property
    Private m_channel As RssChannel

End Class

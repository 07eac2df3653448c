Imports System.Net
Imports System.Xml

''' <summary>
''' Fetching and parsing helpers for RssFeed.Load.
''' </summary>
Public Class SyndicationEncodingUtility

    ''' <summary>
    ''' GETs the feed with the given user agent. Nothing when the request fails.
    ''' </summary>
    Public Shared Function CreateHttpWebResponse(ByVal source As Uri, ByVal useragent As String) As HttpWebResponse
        Try
            Dim req As HttpWebRequest = CType(WebRequest.Create(source), HttpWebRequest)
            req.Method = "GET"
            If Not String.IsNullOrEmpty(useragent) Then
                req.UserAgent = useragent
            End If
            Return CType(req.GetResponse(), HttpWebResponse)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Parses the text without DTD processing or external resolution. Nothing when it does not parse.
    ''' </summary>
    Public Shared Function CreateSafeDocument(ByVal xml As String) As XmlDocument
        Dim settings As New XmlReaderSettings()
        settings.DtdProcessing = DtdProcessing.Ignore
        settings.XmlResolver = Nothing
        Try
            Dim doc As New XmlDocument()
            doc.XmlResolver = Nothing
            Using reader As XmlReader = XmlReader.Create(New IO.StringReader(xml), settings)
                doc.Load(reader)
            End Using
            Return doc
        Catch ex As XmlException
            Return Nothing
        End Try
    End Function

End Class

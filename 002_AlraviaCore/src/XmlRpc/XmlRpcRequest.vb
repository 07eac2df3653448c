Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Xml

Namespace Global.Alravia.Syndication.XmlRpc
    ''' <summary>
    ''' An XML-RPC method call, sent as an HTTP POST of text/xml.
    ''' </summary>
    Public Class XmlRpcRequest
        Public Property methodName As String
        Public Property params As New List(Of XmlRpcValue)

        ''' <summary>
        ''' The &lt;methodCall&gt; document, UTF-8 encoded.
        ''' </summary>
        Friend Function ToXml() As Byte()
            Dim settings As New XmlWriterSettings()
            settings.Encoding = New UTF8Encoding(False)
            Using ms As New MemoryStream()
                Using writer As XmlWriter = XmlWriter.Create(ms, settings)
                    writer.WriteStartDocument()
                    writer.WriteStartElement("methodCall")
                    writer.WriteElementString("methodName", methodName)
                    writer.WriteStartElement("params")
                    For Each param As XmlRpcValue In params
                        writer.WriteStartElement("param")
                        param.WriteTo(writer)
                        writer.WriteEndElement()
                    Next
                    writer.WriteEndElement()
                    writer.WriteEndElement()
                    writer.WriteEndDocument()
                End Using
                Return ms.ToArray()
            End Using
        End Function

        ''' <summary>
        ''' Posts the call to uri and reads the &lt;methodResponse&gt;. An HTTP error throws a
        ''' WebException; an XML-RPC fault comes back as a response with is_fault set.
        ''' </summary>
        Public Function Send(ByVal uri As Uri) As XmlRpcResponse
            Dim body As Byte() = ToXml()
            Dim request As HttpWebRequest = DirectCast(WebRequest.Create(uri), HttpWebRequest)
            request.Method = WebRequestMethods.Http.Post
            request.ContentType = "text/xml"
            request.ContentLength = body.Length
            Using stream As Stream = request.GetRequestStream()
                stream.Write(body, 0, body.Length)
            End Using

            Using response As WebResponse = request.GetResponse()
                Using stream As Stream = response.GetResponseStream()
                    Return XmlRpcResponse.Parse(stream)
                End Using
            End Using
        End Function
    End Class
End Namespace

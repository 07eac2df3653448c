' Writes a small RSD XML document straight into the response stream, giving the engine name with
' its version number, an engine link and a home page link built from the host the request arrived
' on.
Imports System.Web
Imports System.Xml


Namespace HttpHandlers

    ''' <summary>
    ''' Serves up an RSD file for LiveWriter and other AtomPub apps to interop with this instance of Alravia
    ''' </summary>
    Public Class RSDHandler : Implements IHttpHandler

        Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest

            ' Leaving the Using block disposes the writer, which flushes the buffered XML into the
            ' output stream before the content type is set.
            Using writer As XmlWriter = XmlWriter.Create(context.Response.OutputStream)

                writer.WriteStartElement("rsd")
                writer.WriteAttributeString("version", "1.0")

                Dim server_name As String = context.Request.ServerVariables("SERVER_NAME")
                Dim rt As BLL.Root = BLL.Root.GetRootByDomainName(server_name)

                writer.WriteStartElement("service")
                writer.WriteElementString("engineName", String.Format("Alravia v{0}", Base.Globals.Settings.Version))
                writer.WriteElementString("engineLink", "http://www.vendor.example")
                ' The home page link is the http scheme plus the request's server name.
                writer.WriteElementString("homePageLink", String.Format("http://{0}", server_name))
                ' The apis element is opened and closed at once, so it lists no API entries.
                writer.WriteStartElement("apis")
                writer.WriteEndElement() '</apis>
                writer.WriteEndElement() '</service>

                writer.WriteEndElement() '</rsd>

            End Using

            context.Response.ContentType = "text/xml"

        End Sub

        Public ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
            Get
                Return False
            End Get
        End Property

    End Class

End Namespace

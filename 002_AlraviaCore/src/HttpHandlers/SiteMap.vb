' Builds an XML sitemap for the site root that matches the request's host name. Every node of that
' root is loaded, filtered down to listable web pages, and each one becomes a url element with its
' location, last-modified day, change frequency and priority. The writer goes straight to the
' response output stream and is disposed in a Finally block, so whatever was written is flushed
' even when a step throws.
Imports System.Globalization
Imports Alravia.Base
Imports Alravia.Core.BLL
Imports System.Web
Imports System.Xml

Namespace HttpHandlers

    ''' <summary>
    ''' Serves up an XML sitemap based on the provided root
    ''' </summary>
    Public Class SiteMap : Implements IHttpHandler

        Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest

            Dim writer As XmlWriter = XmlWriter.Create(context.Response.OutputStream)
            Try

                writer.WriteStartDocument()
                writer.WriteStartElement("urlset", "http://www.google.com/schemas/sitemap/0.84")

                Dim server_name As String = context.Request.ServerVariables("SERVER_NAME")
                ' A host with no matching root leaves site_root as Nothing, so reading root_id on
                ' the next line throws, and the Finally block still disposes the writer.
                Dim site_root As Root = Root.GetRootByDomainName(server_name)
                Dim nodes As List(Of BLL.Node) = Node.GetNodes(site_root.root_id)
                Dim changefreq As String = String.Empty
                Dim sitemap_change_frequency As String = String.Empty

                Dim priority As String = String.Empty
                Dim current_node As BLL.Node = Nothing

                For Each current_node In nodes

                    ' And evaluates every condition. Only web page nodes that are displayed, already
                    ' published, not archived, not layouts and with a priority above zero are
                    ' listed.
                    If (current_node.node_type_id = NodeType.WebPage) And _
                    current_node.display And _
                    (current_node.publish_date <= DateTime.Now()) And _
                    (Not current_node.archived) And _
                    Not current_node.layout And _
                    current_node.sitemap_url_priority > 0 Then

                        writer.WriteStartElement("url")
                        writer.WriteElementString("loc", current_node.GetURI(server_name, "").ToString)
                        ' Invariant culture keeps the date digits and separators the same on any
                        ' server culture.
                        writer.WriteElementString("lastmod", current_node.last_modified_date.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture))

                        ' Reset on each pass so a node whose code matches no frequency does not
                        ' inherit the previous node's value.
                        changefreq = String.Empty

                        sitemap_change_frequency = current_node.sitemap_change_frequency

                        ' The node stores only a one-letter code, compared here to the first
                        ' letter of each enum member name: "d" gives daily and "h" gives hourly.
                        ' The comparison is case-sensitive, and all seven first letters differ, so
                        ' at most one branch can match.
                        If (sitemap_change_frequency = SitemapChangeFrequency.daily.ToString.Substring(0, 1)) Then
                            changefreq = "daily"
                        ElseIf (sitemap_change_frequency = SitemapChangeFrequency.hourly.ToString.Substring(0, 1)) Then
                            changefreq = "hourly"
                        ElseIf (sitemap_change_frequency = SitemapChangeFrequency.weekly.ToString.Substring(0, 1)) Then
                            changefreq = "weekly"
                        ElseIf (sitemap_change_frequency = SitemapChangeFrequency.monthly.ToString.Substring(0, 1)) Then
                            changefreq = "monthly"
                        ElseIf (sitemap_change_frequency = SitemapChangeFrequency.never.ToString.Substring(0, 1)) Then
                            changefreq = "never"
                        ElseIf (sitemap_change_frequency = SitemapChangeFrequency.yearly.ToString.Substring(0, 1)) Then
                            changefreq = "yearly"
                        ElseIf (sitemap_change_frequency = SitemapChangeFrequency.always.ToString.Substring(0, 1)) Then
                            changefreq = "always"
                        End If

                        ' Written even when no code matched, which leaves an empty changefreq
                        ' element.
                        writer.WriteElementString("changefreq", changefreq)

                        ' Any priority of 1 or more is written as "1.0". Lower values use the
                        ' invariant culture text, padded on the left with "0" only when it is
                        ' shorter than three characters, so 0.75 stays "0.75". Values of zero or
                        ' less never get here because of the filter above.
                        priority = "1.0"
                        If current_node.sitemap_url_priority < 1 Then
                            priority = current_node.sitemap_url_priority.ToString(System.Globalization.CultureInfo.InvariantCulture).PadLeft(3, "0")
                        End If
                        writer.WriteElementString("priority", priority)
                        writer.WriteEndElement()

                    End If

                Next
                writer.WriteEndElement()

                writer.WriteEndDocument()

            Finally
                If writer IsNot Nothing Then
                    writer.Dispose()
                End If
            End Try

            ' Set only after the writer has been disposed and its output flushed.
            context.Response.ContentType = "text/xml"

        End Sub

        Public ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
            Get
                Return False
            End Get
        End Property

    End Class


End Namespace

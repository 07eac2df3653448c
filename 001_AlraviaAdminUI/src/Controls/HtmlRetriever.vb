' Renders a fragment of help HTML chosen by page_group and html_for from an XML help-text file.
' Render looks up the first include element whose for attribute matches html_for under an element
' named after page_group. It writes that element's inner text unescaped and hides the control when
' nothing is found. The XML document is loaded once and kept in the ASP.NET cache with a file
' dependency, so edits to the file evict it and the next request reloads it.
Option Explicit On
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Xml
Imports Alravia.Core

Namespace Controls
	Public Class HtmlRetriever
        Inherits Control
        Implements INamingContainer

#Region " Properties "
#Region " Public "
		Private _html_for As String = String.Empty
		Public Property html_for() As String
			Get
				Return _html_for
			End Get
			Set(ByVal value As String)
				_html_for = value
			End Set
		End Property


        ''' <summary>
        ''' Defaults to "site", which selects the element the include lookup runs under.
        ''' </summary>
        Private _page_group As String = "site"
        Public Property page_group() As String
            Get
                Return _page_group
            End Get
            Set(ByVal value As String)
                _page_group = value
            End Set
        End Property

#End Region

#End Region

#Region " Rendering "

        Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
            MyBase.Render(writer)

            Dim html_str As String = GetHelpTextFromDoc()
            If String.IsNullOrEmpty(html_str) Then
                Visible = False
            Else
                Visible = True
                writer.Write(html_str)
            End If

        End Sub

        Private Function GetHelpTextFromDoc() As String
            Dim html_str As String = String.Empty
            ' Any exception, such as a missing file or a malformed path expression, is swallowed
            ' and leaves the empty string, which hides the control.
            Try
                ' Example: page_group "site" and html_for "menu" give //site/include[@for='menu'];
                ' only the first match is used.
                Dim html_include_nodes As XmlNodeList = html_include_doc.DocumentElement.SelectNodes(String.Format("//{0}/include[@for='{1}']", page_group, html_for))
                If html_include_nodes.Count <> 0 Then html_str = html_include_nodes(0).InnerText

            Catch ex As Exception


            End Try

            Return html_str
        End Function
#End Region

#Region " Caching "

        Private ReadOnly Property html_include_doc() As XmlDocument
            Get
                Dim html_include_doc_key As String = "alravia_admin_helptext_config"
                Dim context As HttpContext = HttpContext.Current
                Dim doc As XmlDocument = Nothing
                If context.Cache(html_include_doc_key) IsNot Nothing Then
                    doc = DirectCast(context.Cache(html_include_doc_key), XmlDocument)
                Else
                    doc = New XmlDocument()
                    ' With no resolver, loading does not fetch external DTDs or entities.
                    doc.XmlResolver = Nothing
                    ' The folder comes from the ADMIN_HelpText setting mapped to a physical path;
                    ' the file name is fixed.
                    Dim requestedFilename As String = String.Format("{0}/alravia_admin_helptext.config", context.Server.MapPath(CoreSettings.GetSetting("ADMIN_HelpText")))
                    doc.Load(requestedFilename)
                    context.Cache.Insert(html_include_doc_key, doc, New Caching.CacheDependency(requestedFilename))
                End If

                Return doc
            End Get
        End Property

#End Region
	End Class
End Namespace

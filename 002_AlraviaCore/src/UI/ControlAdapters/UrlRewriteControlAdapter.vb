' Swaps in a writer during control rendering that sets a request's first form action attribute to
' the raw requested URL; a flag in HttpContext.Items limits this to once per request, so later
' action attributes keep their values.
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.Adapters
Imports System.Web.UI.HtmlControls

Namespace UI.ControlAdapters
    Public Class UrlRewriteControlAdapter
        Inherits ControlAdapter

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            MyBase.Render(New UrlRewriteFormHtmlTextWriter(writer))
        End Sub

    End Class

    Public Class UrlRewriteFormHtmlTextWriter
        Inherits HtmlTextWriter

        Public Sub New(ByVal writer As HtmlTextWriter)
            MyBase.New(writer)
            ' Points output at the wrapped writer's underlying text writer, so rewritten markup
            ' lands in the same stream.
            MyBase.InnerWriter = writer.InnerWriter
        End Sub

        Public Sub New(ByVal writer As TextWriter)
            MyBase.New(writer)
            MyBase.InnerWriter = writer
        End Sub

        Public Overrides Sub BeginRender()
            MyBase.BeginRender()
        End Sub

        Public Overrides Sub WriteAttribute(ByVal name As String, ByVal value As String, ByVal fEncode As Boolean)
            If name = "action" Then
                Dim context As HttpContext = HttpContext.Current
                If context.Items("FormActionAlreadyWritten") Is Nothing Then
                    ' For example, a request for /blog/post?id=5 gets action="/blog/post?id=5"
                    ' whatever value the control supplied.
                    value = context.Request.RawUrl
                    context.Items("FormActionAlreadyWritten") = True
                End If
            End If
            MyBase.WriteAttribute(name, value, fEncode)
        End Sub

    End Class

End Namespace

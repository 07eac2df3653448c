' Base page that rewrites app-relative stylesheet links, moves the view-state field to the end of
' the form at render time, and can strip theme stylesheets from the header.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web
Imports System.Web.HttpContext
Namespace UI
Public MustInherit Class BasePage
    Inherits System.Web.UI.Page

#Region "Method Overrides"
    Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
        For Each ctrl As Control In Me.Page.Header.Controls
            If TypeOf (ctrl) Is System.Web.UI.HtmlControls.HtmlLink Then
                Dim link As HtmlControls.HtmlLink = CType(ctrl, HtmlControls.HtmlLink)
                ' "~/css/a.css" becomes "/css/a.css" at the site root, or "/app/css/a.css" when
                ' the application path is "/app".
                If link IsNot Nothing And link.Href.StartsWith("~/") Then
                    If Request.ApplicationPath = "/" Then
                        link.Href = link.Href.Substring(1)
                    Else
                        link.Href = Request.ApplicationPath & "/" & link.Href.Substring("~/".Length)
                    End If
                End If
            End If
        Next
        ' The page renders into a string first, so the markup can be edited before reaching the
        ' real writer.
        Dim sw As New System.IO.StringWriter()
        Dim htmlwr As New HtmlTextWriter(sw, String.Empty)
        MyBase.Render(htmlwr)
        Dim html As String = sw.ToString()
        ' A missing field (-1) or one at position 0 leaves the markup untouched; otherwise the
        ' whole tag, through its "/>", is cut out.
        Dim id_of_viewstate As Integer = html.IndexOf("<input type=""hidden"" name=""__VIEWSTATE""")
        If (id_of_viewstate > 0) Then
            Dim close_of_viewstate As Integer = html.IndexOf("/>", id_of_viewstate) + 2
            Dim viewstate As String = html.Substring(id_of_viewstate, close_of_viewstate - id_of_viewstate)
            html = html.Remove(id_of_viewstate, close_of_viewstate - id_of_viewstate)
            Dim id_of_close_form_tag As Integer = html.LastIndexOf("</form>")
            If (id_of_close_form_tag > 0) Then
                ' The tag goes back just before the last closing form tag, after a line break.
                html = html.Insert(id_of_close_form_tag, vbCrLf & viewstate)
            End If
        End If
        writer.Write(html)
    End Sub
    Protected Overrides Sub OnPreLoad(ByVal e As System.EventArgs)
        MyBase.OnPreLoad(e)
    End Sub
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
    End Sub
    Protected Overrides Sub OnError(ByVal e As System.EventArgs)
        MyBase.OnError(e)
    End Sub
#End Region

#Region "Protected Methods"
    ''' <summary>
    ''' The index moves on only when nothing was removed, because removal shifts later controls
    ''' down; rel matches in any case, such as "StyleSheet".
    ''' </summary>
    Protected Sub RemoveAppThemeGeneratedHtmlLinks()
        Dim index As Integer = 0
        While index < Page.Header.Controls.Count
            Dim ctrl As Control = Page.Header.Controls(index)
            If TypeOf (ctrl) Is HtmlLink Then
                Dim link As HtmlLink = CType(ctrl, HtmlLink)
                If LCase(link.Attributes("rel")) = "stylesheet" And link.Href.Contains("/App_Themes/") Then
                    Page.Header.Controls.Remove(ctrl)
                Else
                    index += 1
                End If
            Else
                index += 1
            End If
        End While
    End Sub
#End Region

End Class
End Namespace

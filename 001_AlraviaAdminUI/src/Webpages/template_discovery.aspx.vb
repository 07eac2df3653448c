' Reports the content placeholder ids of a master template as a small XML-style response.
' OnPreInit chooses the master page from the "master" query-string id, which has to happen before
' the master is applied. Page_Load then writes either the placeholder list or an error element and
' ends the response.
Namespace Webpages
Public Class template_discovery
    Inherits System.Web.UI.Page
    Protected Overrides Sub OnPreInit(ByVal e As System.EventArgs)
        MyBase.OnPreInit(e)
        ' A missing "master" value converts to 0, and an id may match no template; either way no
        ' master is set and the error element is written.
        Dim master_template_id As Integer = CType(Request.QueryString("master"), Integer)
        Dim master_template As Alravia.Core.BLL.MasterTemplate = Nothing
        If master_template_id > 0 Then master_template = Alravia.Core.BLL.MasterTemplate.GetMasterTemplate(master_template_id)
        If master_template IsNot Nothing Then
            ' ASP.NET accepts a MasterPageFile change only up to PreInit, which is why this is
            ' done here rather than in Page_Load.
            Me.MasterPageFile = master_template.master_virtual_path
        End If
    End Sub
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Master IsNot Nothing Then
            Dim Placeholders As List(Of System.Web.UI.WebControls.ContentPlaceHolder) = Alravia.Base.Reflection.ContentPlaceHolderList(Master)
            Dim i As Integer = 0
            Response.Write(String.Format("<ContentPlaceHolderList MasterPageFile=""{0}"">", Me.MasterPageFile))

            For i = 0 To Placeholders.Count - 1
                Response.Write(String.Format("<ContentPlaceHolder id=""{0}""/>", Placeholders(i).ID))
            Next
            Response.Write("</ContentPlaceHolderList>")
        Else
            Response.Write("<Error Message=""MasterTemplate could not be found."" />")
        End If
        ' Ending the response stops the page's own output, so the client receives only the
        ' elements written above.
        Response.End()
    End Sub
End Class
End Namespace

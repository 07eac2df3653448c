' Opens a master template's file in a text editor and writes edits back to that file. Page_Load
' sends the user to MasterPages.aspx when the root has no templates. Otherwise it binds the
' template list, preselects the template named in the "master" query value and loads that file.
' Changing the selection reloads the text. Saving writes the file and then redirects with the
' template's id, so the same template is reselected.
Imports Microsoft.VisualBasic
Imports Alravia.Core.UI.Groove
Imports Alravia.Core.BLL
Namespace Webpages
Public Class MasterPageEditor
    Inherits Core.UI.BaseAdminPage


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Page.IsPostBack Then
            If admin_root.master_templates.Count = 0 Then
                Response.Redirect(String.Format("{0}MasterPages.aspx", path_admin_host))
                ' Stops this request so the list is never bound while empty.
                Response.End()
            End If
            ddl_site_masters.DataSource = admin_root.master_templates
            ddl_site_masters.DataValueField = "master_template_id"
            ddl_site_masters.DataTextField = "name"
            ddl_site_masters.DataBind()
            ' This is how the redirect after saving brings the user back to the template they
            ' edited.
            If Not String.IsNullOrEmpty(Request.QueryString("master")) Then ddl_site_masters.SelectedValue = Request.QueryString("master")
            BindPage()
        End If
    End Sub

    Private Sub BindPage()
        ' If no template is found, the editor keeps whatever text it already had.
        Dim master_template As MasterTemplate = MasterTemplate.GetMasterTemplate(CInt(ddl_site_masters.SelectedValue))
        If master_template IsNot Nothing Then
            txt_source_editor.Text = GetTextFileContents(master_template.path)
        End If
    End Sub

    Protected Sub ddl_site_masters_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddl_site_masters.SelectedIndexChanged
        BindPage()
    End Sub

    Protected Sub cwiz_save_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cwiz_save.Click
        Dim master_template As MasterTemplate = MasterTemplate.GetMasterTemplate(CInt(ddl_site_masters.SelectedValue))
        If master_template IsNot Nothing Then
            ' The file is written only when the template exists; otherwise the click does nothing
            ' and there is no redirect.
            WriteTextFileContents(master_template.path, txt_source_editor.Text)
            Response.Redirect(String.Format("{0}MasterPageEditor.aspx?master={1}", path_admin_host, master_template.master_template_id.ToString()))
        End If
    End Sub
End Class
End Namespace

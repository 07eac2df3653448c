' Admin page for listing .master files in a folder chosen under the configured masters directory,
' registering them as master templates, renaming registered templates and deleting unused ones.
' Page_Load fills the folder list once, and BindPage, rerun after each change, fills two
' repeaters: files in the folder that are not keys of the template dictionary, and every template
' of admin_root. The item-bound handlers stamp each row with what the click handlers later read
' back: a row index for adding, a template id for renaming and deleting. Adding and renaming
' rebind in place, while deleting reloads the page by redirect.
Imports System.Collections.Generic
Imports System.IO
Imports System.Web.UI.WebControls
Imports Alravia.Admin.UI.Controls
Imports Alravia.Core
Imports Alravia.Core.BLL
Imports Alravia.Core.UI
Imports Alravia.Core.UI.Groove

Namespace Webpages
Partial Public Class DesignFiles
    Inherits BaseAdminPage


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Page.IsPostBack Then
            'populate the ddl.

            Dim dirs() As String = GetFullDirectoryTree(Server.MapPath(CoreSettings.GetSetting("SITE_MastersDirectory")))
            Dim dir As String = String.Empty


            ' Each directory found is listed as a virtual path; with no explicit selection the
            ' first entry is the one BindPage reads through SelectedValue.
            For Each dir In dirs
                ddl_dir.Items.Add(New ListItem(RewriteServerPathAsVirtualPath(dir, True)))
            Next

            ' bind the rpt_files
            Me.BindPage()
        End If
    End Sub

    Private Sub BindPage()

        Me.rpt_files.Visible = True
        Me.rpt_mastertemplates.Visible = True

        ' Server.MapPath turns the selected virtual folder back into a physical one, so a_files
        ' holds full physical paths; only that folder is searched, not its subfolders.
        Dim a_files As String() = Directory.GetFiles(Server.MapPath(ddl_dir.SelectedValue), "*.master")
        Dim al_files_notadded As New ArrayList

        Dim d_mt As Dictionary(Of String, MasterTemplate) = MasterTemplate.GetMasterTemplatesDictionary(admin_root.root_id)
        Dim s As String = String.Empty

        For Each s In a_files
            ' A file is offered for adding only when its full path is not a key of this root's
            ' template dictionary.
            If Not d_mt.ContainsKey(s) Then
                ' s is not currently in the system, neither in a masterTemplate file
                ' nor in the database.
                al_files_notadded.Add(s)
            End If
        Next s


        Me.rpt_files.DataSource = al_files_notadded
        Me.rpt_files.DataBind()
        ' Items.Count after DataBind tells whether anything was listed; an empty list hides the
        ' repeater and shows the lit_nofiles message instead.
        If Me.rpt_files.Items.Count = 0 Then
            Me.rpt_files.Visible = False
            Me.lit_nofiles.Visible = True
        Else
            Me.lit_nofiles.Visible = False
        End If

        ' Every template of the root is bound here, whatever folder is selected in ddl_dir.
        Me.rpt_mastertemplates.DataSource = admin_root.master_templates
        Me.rpt_mastertemplates.DataBind()
        If Me.rpt_mastertemplates.Items.Count = 0 Then
            Me.rpt_mastertemplates.Visible = False
            Me.lit_nomasterpages.Visible = True
        Else
            Me.lit_nomasterpages.Visible = False
        End If
    End Sub


    Protected Sub ddl_dir_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddl_dir.SelectedIndexChanged
        'bind the files from the dir
        Me.BindPage()

    End Sub

    Protected Sub rpt_files_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles rpt_files.ItemDataBound
        Dim path As String = CType(e.Item.DataItem, String)
        If path Is Nothing Then Return
        '
        ' ~/admin.custom/masterpages/foofile.master
        '
        Dim fi As New FileInfo(path)


        Dim lit As Literal = CType(e.Item.FindControl("lit_filename"), Literal)
        lit.Text = fi.Name
        Dim tb As TextBox = CType(e.Item.FindControl("txt_alias"), TextBox)
        tb.Text = fi.Name
        Dim rfv As RequiredFieldValidator = CType(e.Item.FindControl("rfv_alias"), RequiredFieldValidator)
        ' Using the file name as the validation group ties rfv_alias to this row's lb_add only, so
        ' an empty alias in one row does not block adding another file.
        rfv.ValidationGroup = fi.Name
        Dim lb As LinkButton = CType(e.Item.FindControl("lb_add"), LinkButton)
        lb.ValidationGroup = fi.Name
        lb.CommandArgument = e.Item.ItemIndex.ToString
        ' the lb_add brings in the item's index (0,1,2,etc.)
    End Sub

    Protected Sub rpt_mastertemplates_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles rpt_mastertemplates.ItemDataBound
        Dim mt As MasterTemplate = CType(e.Item.DataItem, MasterTemplate)
        If mt Is Nothing Then Return
        ' A per-row group such as editalias0 or editalias1 keeps each rename validated apart from
        ' the others.
        Dim vg As String = [String].Format("editalias{0}", e.Item.ItemIndex)
        Dim lht As LabelHiddenTextbox = CType(e.Item.FindControl("lht_alias"), LabelHiddenTextbox)
        lht.label = mt.name
        lht.Text = mt.name
        lht.CommandArgument = (mt.master_template_id).ToString()
        lht.ValidationGroup = vg
        Dim lit As Literal = CType(e.Item.FindControl("lit_master_virtual_path"), Literal)
        lit.Text = mt.master_virtual_path

        Dim dwiz As CommitWizard = CType(e.Item.FindControl("dwiz"), CommitWizard)
        dwiz.CommandArgument = mt.master_template_id.ToString()

        ' Templates still linked to nodes get no delete control, so only unused templates can be
        ' removed here.
        If mt.nodes.Count > 0 Then
            dwiz.Visible = False
        End If

    End Sub

    Protected Sub lb_add_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If Page.IsValid Then
            Dim lb As LinkButton = CType(sender, LinkButton)
            ' The index points into rpt_files.Items as restored on this postback, so the row is
            ' read before BindPage rebinds the repeater.
            Dim item_index As Integer = CType(lb.CommandArgument, Integer)

            Dim master_virtual_path As String = String.Empty
            Dim [alias] As String = String.Empty

            Dim item As RepeaterItem = Me.rpt_files.Items(item_index)
            ' No separator is inserted, so a selected value of /admin.custom/masterpages/ and file
            ' foofile.master give ~/admin.custom/masterpages/foofile.master.
            master_virtual_path = [String].Format("~{0}{1}", Me.ddl_dir.SelectedValue, CType(item.FindControl("lit_filename"), Literal).Text)
            [alias] = CType(item.FindControl("txt_alias"), TextBox).Text
            item = Nothing

            MasterTemplate.InsertMasterTemplate([alias], master_virtual_path, admin_root.root_id)
        End If

        ' This check runs even when validation failed; exactly one template, such as the first one
        ' just added, triggers RefreshPage instead of a rebind.
        If admin_root.master_templates.Count = 1 Then
            ' add a softReboot to let the new master_template be added.
            RefreshPage()
        Else
            Me.BindPage()
        End If
    End Sub

    Protected Sub lht_alias_Click(ByVal sender As Object, ByVal e As EventArgs)
        If Page.IsValid Then
            Dim lht As LabelHiddenTextbox = CType(sender, LabelHiddenTextbox)
            Dim master_template_id As Integer = CType(lht.CommandArgument, Integer)
            ' The template is reloaded by the id stored at bind time, then given the text typed in
            ' the row.
            Dim mt As MasterTemplate = MasterTemplate.GetMasterTemplate(master_template_id)
            mt.name = lht.Text
            mt.Update()
            Me.BindPage()
        End If
    End Sub

    Protected Sub dwiz_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim dwiz As CommitWizard = CType(sender, CommitWizard)
        Dim master_template_id As Integer = CType(dwiz.CommandArgument, Integer)
        MasterTemplate.DeleteMasterTemplate(master_template_id)
        ' Redirecting to the same URL makes the next request a first load, so the folder list and
        ' both repeaters are rebuilt from scratch.
        Response.Redirect(Request.Url.AbsoluteUri)
    End Sub
End Class
End Namespace

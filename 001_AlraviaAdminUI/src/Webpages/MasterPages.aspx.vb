' Code-behind for an admin page that manages master page files and the master templates recorded
' against the admin root. On first load a dropdown is filled with the folder tree under the
' configured masters directory, and BindPage then renders that folder's state. Every later action
' (create folder, create file, associate, rename, delete) reads the dropdown's selected virtual
' folder, maps it with "~" to a physical path, changes disk or templates, then rebinds, refreshes
' or redirects. HideAllPanels and lb_show_Click keep the two entry panels mutually exclusive.
Imports System.IO
Imports System.Collections.Generic
Imports System.Web.UI.WebControls
Imports Alravia.Core
Imports Alravia.Core.UI
Imports Alravia.Admin.UI.Controls

Namespace Webpages
Partial Class MasterPages
    Inherits Core.UI.BaseAdminPage

#Region " Page Events/Load "
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Runs only on the first request; postbacks keep the dropdown's existing items, and the
        ' subdirectory handler appends new folders itself.
        If Not Page.IsPostBack Then

            'Fill DropDownList with master page folders
            pnl_subdir.Visible = False
            pnl_addmaster.Visible = False
            hyp_cancelshow.Visible = False

            ' Each physical folder is rewritten as a virtual path, which later handlers prefix
            ' with "~" and pass to Server.MapPath.
            Dim arr_directories() As String = Groove.GetFullDirectoryTree(Server.MapPath(CoreSettings.GetSetting("SITE_MastersDirectory")))
            Dim dirpath As String = String.Empty
            For Each dirpath In arr_directories
                ddl_dir.Items.Add(New ListItem(Groove.RewriteServerPathAsVirtualPath(dirpath, True)))
            Next

            BindPage()
        End If
    End Sub
#End Region

#Region " Helper "
    ''' <summary>
    ''' Rebuilds every list for the folder currently selected in ddl_dir, so it must run after any
    ''' change to the selection, the disk or the templates.
    ''' </summary>
    Private Sub BindPage()
        rpt_files.Visible = True
        rpt_mastertemplates.Visible = True

        'GetDirectories AND GetFiles to determine if the DropDownList selecteditemdirectory has subdirectories or files:
        Dim subdir_count As Integer = Directory.GetDirectories(Server.MapPath("~" & ddl_dir.SelectedValue)).Count
        Dim file_count As Integer = Directory.GetFiles(Server.MapPath("~" & ddl_dir.SelectedValue)).Count

        'If there are subdiretories or files then don't show the delete directory wizard.
        If subdir_count = 0 And file_count = 0 Then
            dwiz_dir.Visible = True
            lbl_nodeletedir.Visible = False
        Else
            dwiz_dir.Visible = False
            lbl_nodeletedir.Visible = True
        End If


        'Bind the repeater of MasterPage files that are not already in the list:

        'Get master pages in the folder specified by DDL:
        Dim arr_filenames() As String = Directory.GetFiles(Server.MapPath("~" & ddl_dir.SelectedValue), "*.master")
        Dim arlist As New ArrayList

        'Get all MasterPage templates recorded with the admin _root, remove files already existing in the templates
        Dim mterdict As Dictionary(Of String, Alravia.Core.BLL.MasterTemplate) = Core.BLL.MasterTemplate.GetMasterTemplatesDictionary(Groove.admin_root.root_id)

        Dim filepath As String = String.Empty

        ' A .master file is listed only when its full physical path is not already a key of the
        ' template dictionary, so associated files drop out of the list.
        For Each filepath In arr_filenames
            If Not mterdict.ContainsKey(filepath) Then arlist.Add(filepath)
        Next

        rpt_files.DataSource = arlist
        rpt_files.DataBind()

        ' Items.Count is read after DataBind, so an empty folder hides the repeater and shows the
        ' placeholder text.
        If rpt_files.Items.Count = 0 Then
            rpt_files.Visible = False
            lit_nofiles.Visible = True
        Else
            lit_nofiles.Visible = False
        End If

        ' The second repeater shows all templates of the admin root, whatever folder is selected.
        rpt_mastertemplates.DataSource = Groove.admin_root.master_templates
        rpt_mastertemplates.DataBind()

        If rpt_mastertemplates.Items.Count = 0 Then
            rpt_mastertemplates.Visible = False
            lit_nomasterpages.Visible = True
        Else
            lit_nomasterpages.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Returns the entry panels, their link buttons, both text boxes and the cancel link to the
    ''' state set on first load.
    ''' </summary>
    Private Sub HideAllPanels()
        pnl_addmaster.Visible = False
        pnl_subdir.Visible = False
        txt_subdir.Text = String.Empty
        lb_showaddmaster.Visible = True
        lb_showsubdir.Visible = True
        txt_newmasterpage.Text = String.Empty
        hyp_cancelshow.Visible = False
    End Sub
#End Region

#Region " Click Events "
    ''' <summary>
    ''' Shared by both show links; the CommandArgument ("subdir" or "addmaster") picks the panel,
    ''' and the other panel is closed and its text box cleared. The cancel link points at the
    ''' current URL, so following it issues a plain request that is not a postback and resets the
    ''' page.
    ''' </summary>
    Protected Sub lb_show_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lb_showsubdir.Click, lb_showaddmaster.Click
        hyp_cancelshow.Visible = True
        hyp_cancelshow.NavigateUrl = Request.Url.PathAndQuery

        Dim lb As LinkButton = CType(sender, LinkButton)

        'Show Panels based on LinkButton Command:
        If lb.CommandArgument.ToLower() = "subdir" Then
            hyp_cancelshow.Text = "Cancel adding a subdirectory"
            pnl_subdir.Visible = True
            lb_showsubdir.Visible = False
            lb_showaddmaster.Visible = True
            pnl_addmaster.Visible = False
            txt_newmasterpage.Text = String.Empty
        ElseIf lb.CommandArgument.ToLower() = "addmaster" Then
            hyp_cancelshow.Text = "Cancel adding a new MasterPage"
            pnl_subdir.Visible = False
            lb_showsubdir.Visible = True
            pnl_addmaster.Visible = True
            lb_showaddmaster.Visible = False
            txt_subdir.Text = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' Associates one listed file with a new template under the name typed in its row.
    ''' </summary>
    Protected Sub lb_associate_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If Page.IsValid() Then
            ' The row index comes from CommandArgument set in rpt_files_ItemDataBound, so it is
            ' valid only while the repeater's rows match those rendered. With selected value
            ' "/masters/" and file "site.master" the stored path becomes "~/masters/site.master".
            Dim item_index As Integer = CInt(CType(sender, LinkButton).CommandArgument)
            Dim strpath As String = String.Empty
            Dim name As String = String.Empty

            With rpt_files.Items(item_index)
                strpath = String.Format("~{0}{1}", ddl_dir.SelectedValue, CType(.FindControl("lit_filename"), Literal).Text)
                name = CType(.FindControl("txt_alias"), TextBox).Text
            End With

            Core.BLL.MasterTemplate.InsertMasterTemplate(name, strpath, Groove.admin_root.root_id)
        End If

        ' Runs whether or not validation passed.
        Groove.RefreshPage()
    End Sub

    ''' <summary>
    ''' Changing folders discards any half-filled entry panel before the lists are rebound for the
    ''' new folder.
    ''' </summary>
    Protected Sub ddl_dir_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddl_dir.SelectedIndexChanged
        HideAllPanels()
        BindPage()
    End Sub

    ''' <summary>
    ''' Data items are full physical paths; FileInfo.Name keeps only the file name for display and
    ''' as the default alias.
    ''' </summary>
    Protected Sub rpt_files_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles rpt_files.ItemDataBound
        Dim strpath As String = CStr(e.Item.DataItem)

        If Not strpath Is Nothing Then
            Dim finfo As New FileInfo(strpath)

            Dim lit_filename As Literal

            lit_filename = CType(e.Item.FindControl("lit_filename"), Literal)
            lit_filename.Text = finfo.Name

            Dim txt_alias As TextBox = CType(e.Item.FindControl("txt_alias"), TextBox)
            txt_alias.Text = finfo.Name

            Dim rfv_alias As RequiredFieldValidator = CType(e.Item.FindControl("rfv_alias"), RequiredFieldValidator)
            ' Using the file name as the validation group means an empty alias in one row does not
            ' block associating another row.
            rfv_alias.ValidationGroup = finfo.Name

            Dim lb_associate As LinkButton = CType(e.Item.FindControl("lb_associate"), LinkButton)
            lb_associate.ValidationGroup = finfo.Name
            ' The item index, not the path, is carried back, and lb_associate_Click resolves it
            ' against the repeater.
            lb_associate.CommandArgument = CStr(e.Item.ItemIndex)
        End If
    End Sub

    Protected Sub rpt_mastertemplates_ItemDataBound(sender As Object, e As RepeaterItemEventArgs) Handles rpt_mastertemplates.ItemDataBound
        Dim mter As Core.BLL.MasterTemplate = CType(e.Item.DataItem, Core.BLL.MasterTemplate)

        If Not mter Is Nothing Then
            ' A group per row index keeps each row's alias edit validated on its own.
            Dim validationgroup As String = String.Format("editalias{0}", e.Item.ItemIndex)

            Dim lht_alias As LabelHiddenTextbox
            lht_alias = CType(e.Item.FindControl("lht_alias"), LabelHiddenTextbox)
            lht_alias.label = mter.name
            lht_alias.Text = mter.name
            lht_alias.CommandArgument = CStr(mter.master_template_id)
            lht_alias.ValidationGroup = validationgroup

            Dim hyp_master_virtual_path As HyperLink
            hyp_master_virtual_path = CType(e.Item.FindControl("hyp_master_virtual_path"), HyperLink)
            ' Links to the editor page, which receives the template id in the "master" query
            ' value.
            hyp_master_virtual_path.NavigateUrl = String.Format("{0}MasterPageEditor.aspx?master={1}", Groove.path_admin_host, mter.master_template_id.ToString())
            hyp_master_virtual_path.Text = mter.master_virtual_path

            Dim dwiz As CommitWizard
            dwiz = CType(e.Item.FindControl("dwiz"), CommitWizard)
            dwiz.CommandArgument = CStr(mter.master_template_id)

            ' Templates still used by any node cannot be deleted, so their delete wizard is
            ' hidden.
            If mter.nodes.Count > 0 Then
                dwiz.Visible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles both commit wizards; CommandArgument "subdir" creates a folder and "masterpage"
    ''' creates a .master file.
    ''' </summary>
    Protected Sub cwiz_Click(sender As Object, e As EventArgs) Handles cwiz_createdirectory.Click, cwiz_newmasterpage.Click
        If Page.IsValid() Then
            Dim cwiz As Controls.CommitWizard = CType(sender, CommitWizard)
            Dim targetpath As String
            Dim directoryname As String
            Dim virtualpath As String
            Dim filename As String
            Dim newcontent As String

            If Not cwiz Is Nothing Then
                'HandleCommandArgument
                If cwiz.CommandArgument.ToLower() = "subdir" Then
                    'txt_subdir:
                    directoryname = Alravia.Core.BLL.Node.UrlRewriteVirtualPathEncoder(txt_subdir.Text).Replace("-", String.Empty)
                    ' Appending the name directly relies on the selected virtual path ending with
                    ' "/", as the new entry built two lines below does.
                    targetpath = Server.MapPath("~" & ddl_dir.SelectedValue) & directoryname
                    Directory.CreateDirectory(targetpath)
                    virtualpath = ddl_dir.SelectedValue & directoryname & "/"
                    ddl_dir.Items.Add(New ListItem(virtualpath))
                    ' Selecting the new folder makes the BindPage call below show it, which is
                    ' empty and so offers the delete wizard.
                    ddl_dir.SelectedValue = virtualpath
                ElseIf cwiz.CommandArgument.ToLower() = "masterpage" Then
                    'txt_newmasterpage:

                    'Add a new file to the dir_tar, contains code from CodeTemplates subdirectory:
                    targetpath = Server.MapPath("~" & ddl_dir.SelectedValue)

                    'Make sure .master has a file extension
                    filename = Alravia.Core.BLL.Node.UrlRewriteVirtualPathEncoder(txt_newmasterpage.Text)
                    ' An existing extension is stripped so it is not doubled: "home.master" gives
                    ' LastIndexOf("master") = 5, Substring(0, 4) = "home", then ".master" is
                    ' appended back.
                    If filename.ToLower().EndsWith(".master") Then
                        filename = filename.Substring(0, filename.ToLower().LastIndexOf("master") - 1)
                    End If
                    filename &= ".master"
                    ' The starting content is read from "masterpage.config" in the code templates
                    ' folder, named after the wizard's command argument.
                    newcontent = Groove.GetTextFileContents(String.Format("{0}/{1}.config", Server.MapPath(Groove.path_code_templates), cwiz.CommandArgument.ToLower()))
                    Groove.WriteTextFileContents(targetpath & filename, newcontent)

                End If
            End If

            HideAllPanels()
            BindPage()
        End If
    End Sub

    Protected Sub dwiz_dir_Click(sender As Object, e As EventArgs) Handles dwiz_dir.Click
        If Page.IsValid() Then
            Dim dirpath As String = Server.MapPath("~" & ddl_dir.SelectedValue)

            ' Emptiness is checked again at click time, since the folder may have gained content
            ' after the page was rendered.
            If Directory.GetDirectories(dirpath).Count = 0 And Directory.GetFiles(dirpath).Count = 0 Then
                'Delete directory...
                Directory.Delete(dirpath)
            End If

            Groove.RefreshPage()
        End If
    End Sub

    ''' <summary>
    ''' Renames a template from its inline editor; the id travels in CommandArgument set during
    ''' binding, and BindPage redraws the list with the new name.
    ''' </summary>
    Protected Sub lht_alias_Click(sender As Object, e As EventArgs)
        If Page.IsValid() Then
            Dim lht_alias As LabelHiddenTextbox = CType(sender, LabelHiddenTextbox)
            Dim master_template_id As Integer = CInt(lht_alias.CommandArgument)
            Dim mter As Core.BLL.MasterTemplate = Core.BLL.MasterTemplate.GetMasterTemplate(master_template_id)
            mter.name = lht_alias.Text
            mter.Update()

            BindPage()
        End If
    End Sub

    ''' <summary>
    ''' Deletes the template whose id was bound into the wizard, then redirects to the same URL so
    ''' the page reloads from scratch.
    ''' </summary>
    Protected Sub dwiz_Click(sender As Object, e As EventArgs)
        Dim cwiz As Controls.CommitWizard = CType(sender, CommitWizard)
        Dim mter_id As Integer = CInt(cwiz.CommandArgument)
        Core.BLL.MasterTemplate.DeleteMasterTemplate(mter_id)
        Response.Redirect(Request.Url.AbsoluteUri)
    End Sub
#End Region

End Class
End Namespace

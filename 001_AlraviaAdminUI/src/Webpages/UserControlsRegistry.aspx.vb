' Runs an admin page for registering .ascx user controls, optionally each with a matching editor
' control, against the current admin root. Dropdowns list control directories and the
' still-unregistered .ascx files in them. BindPage rebuilds those file lists and both grids, and
' it only appends to the lists, so every handler that rebinds clears the affected list first. Grid
' rows carry the control id in CommandArgument, which the share, remove-share and delete handlers
' read back to load, update or delete that control before rebinding.
Option Strict Off
Imports Alravia.Core
Imports Alravia.Core.UI
Imports Alravia.Core.BLL
Imports Alravia.Admin.UI.Controls
Imports System.IO
Imports System.Web.UI.WebControls

Namespace Webpages
    Partial Class UserControlsRegistry : Inherits BaseAdminPage
        ''' <summary>
        ''' Only the first request fills the directory lists and binds, and it starts with the
        ''' editor panel hidden. Later postbacks leave that work to the event handlers.
        ''' </summary>
        Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
            If Not Page.IsPostBack Then
                chk_has_editor.Checked = False
                pnl_editor.Visible = False

                ' Each directory under the configured controls folder is added, rewritten as a
                ' virtual path, to both the control and editor directory dropdowns, so both start
                ' on the same entry.
                Dim allDirectories() As String = Groove.GetFullDirectoryTree(Server.MapPath(CoreSettings.GetSetting("SITE_ControlsDirectory")))
                Dim mydir As String = String.Empty
                For Each mydir In allDirectories
                    Dim addval As String = Groove.RewriteServerPathAsVirtualPath(mydir, True)
                    ddl_dir.Items.Add(New ListItem(addval))
                    ddl_dir_editor.Items.Add(New ListItem(addval))
                Next
                BindPage()
            End If
        End Sub

        ''' <summary>
        ''' Files are read from the editor directory only, so the control list can be filled from
        ''' that listing only when both dropdowns point at the same directory.
        ''' </summary>
        Private Sub BindPage()
            pnl_specifichost.Visible = True
            Dim allFiles As String() = Directory.GetFiles(Server.MapPath("~" & ddl_dir_editor.SelectedValue), "*.ascx")

            'get all files that have already been registered.
            Dim registeredFiles As New ArrayList
            Dim control As RegisteredControl = Nothing
            For Each control In Groove.admin_root.registered_controls
                ' Registered sources are mapped to physical paths so they can be matched against
                ' the full paths returned by Directory.GetFiles. The match is an exact string
                ' comparison.
                registeredFiles.Add(Server.MapPath(control.ascx_source))
                If Not String.IsNullOrEmpty(control.ascx_source_editor) Then registeredFiles.Add(Server.MapPath(control.ascx_source_editor))
            Next

            Dim thisfile As String = String.Empty
            For Each thisfile In allFiles
                'if this file has not already been mapped...
                If Not registeredFiles.Contains(thisfile) Then
                    'add an item to the dropdownlist that represents the file.
                    Dim thisf As New FileInfo(thisfile)
                    ' For example, with the control directory "/a/" and the editor directory
                    ' "/a/b/", only the editor list is refilled and the control list keeps its
                    ' current items.
                    If ddl_dir.SelectedValue = ddl_dir_editor.SelectedValue Then ddl_ascx.Items.Add(New ListItem(thisf.Name))
                    ddl_ascx_editor.Items.Add(New ListItem(thisf.Name))
                End If
            Next

            If ddl_ascx_editor.Items.Count = 0 Then
                ddl_ascx_editor.Visible = False
                lit_no_ascx_editor.Visible = True
            Else
                ddl_ascx_editor.Visible = True
                lit_no_ascx_editor.Visible = False
            End If

            If ddl_ascx.Items.Count = 0 Then
                ddl_ascx.Visible = False
                ' With no file to pick, the add button is disabled, so a registration always has a
                ' source file.
                lb_add.Enabled = False
                lit_no_ascx.Visible = True
            Else
                lb_add.Enabled = True
                ddl_ascx.Visible = True
                lit_no_ascx.Visible = False
            End If

            If ddl_ascx_editor.Items.Count > 0 And ddl_ascx.Items.Count > 0 Then
                ' This pre-selects the matching editor by naming convention. For example,
                ' "Gallery.ascx" selects "GalleryEditor.ascx" if that file is listed.
                If ddl_ascx_editor.Items.Contains(New ListItem(ddl_ascx.SelectedValue.Replace(".ascx", "Editor.ascx"))) Then
                    ddl_ascx_editor.SelectedValue = ddl_ascx.SelectedValue.Replace(".ascx", "Editor.ascx")
                End If
            End If

            gvw_hostspecific.DataSource = RegisteredControl.GetRootSpecificControls(Groove.admin_root.root_id)
            gvw_hostspecific.DataBind()

            gvw_shared.DataSource = RegisteredControl.GetSharedControls()
            gvw_shared.DataBind()
        End Sub

        Protected Sub lb_Add_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lb_add.Click
            If Me.Page.IsValid Then
                ' No separator is inserted here, so the directory value must already end with a
                ' slash. For example, "/controls/" and "Gallery.ascx" give
                ' "~/controls/Gallery.ascx".
                Dim ascx_source As String = String.Format("~{0}{1}", ddl_dir.SelectedValue, ddl_ascx.SelectedValue)
                ' pnl_editor.Visible follows the checkbox, so an editor source is stored only
                ' while the editor option is checked.
                If pnl_editor.Visible Then
                    Dim ascx_source_editor As String = String.Format("~{0}{1}", ddl_dir_editor.SelectedValue, ddl_ascx_editor.SelectedValue)
                    RegisteredControl.InsertControl(0, Groove.admin_root.root_id, txt_name.Text, ascx_source, ascx_source_editor, True)
                Else
                    RegisteredControl.InsertControl(0, Groove.admin_root.root_id, txt_name.Text, ascx_source, String.Empty, False)
                End If
            End If

            ' This runs whether or not validation passed.
            Groove.RefreshPage()
        End Sub

        Protected Sub gvw_hostspecific_RowDataBound(ByVal sender As Object, ByVal e As GridViewRowEventArgs) Handles gvw_hostspecific.RowDataBound
            Dim rc As RegisteredControl = CType(e.Row.DataItem, RegisteredControl)
            If Not rc Is Nothing Then
                Dim dwiz As CommitWizard = DirectCast(e.Row.FindControl("dwiz"), Controls.CommitWizard)
                Dim lit_used As Literal = DirectCast(e.Row.FindControl("lit_used"), Literal)
                ' dwiz_Click reads this id back to delete the control.
                dwiz.CommandArgument = rc.control_id
                ' A control that is in use cannot be deleted. Its delete wizard is hidden and the
                ' in-use text is shown in its place.
                If rc.use_count > 0 Then
                    dwiz.Visible = False
                    lit_used.Visible = True
                Else
                    lit_used.Visible = False
                End If

                Dim lb_share As LinkButton = DirectCast(e.Row.FindControl("lb_share"), LinkButton)
                lb_share.CommandArgument = rc.control_id
                ' lb_sharing_Click reads both the command name and the id from the button that
                ' raised it.
                lb_share.CommandName = "share"
            End If
        End Sub

        Protected Sub gvw_shared_RowDataBound(ByVal sender As Object, ByVal e As GridViewRowEventArgs) Handles gvw_shared.RowDataBound
            Dim rc As RegisteredControl = CType(e.Row.DataItem, RegisteredControl)
            If Not rc Is Nothing Then
                Dim lb_remove_share As LinkButton = DirectCast(e.Row.FindControl("lb_removeshare"), LinkButton)
                lb_remove_share.CommandName = "removeshare"
                lb_remove_share.CommandArgument = rc.control_id

                ' Removing a share is hidden as soon as any node using the control belongs to
                ' another root. The loop stops at the first such node.
                If rc.use_count > 0 Then
                    Dim nc As NodeControl = Nothing
                    For Each nc In rc.node_controls
                        If nc.node.root_id <> Groove.admin_root.root_id Then
                            lb_remove_share.Visible = False
                            Exit For
                        End If
                    Next

                End If
            End If
        End Sub

        Protected Sub lb_sharing_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim btn As LinkButton = DirectCast(sender, LinkButton)
            Dim rc_id As Integer = CInt(DirectCast(sender, LinkButton).CommandArgument)

            Dim rc As RegisteredControl = BLL.RegisteredControl.GetRegisteredControl(rc_id)
            If btn.CommandName = "share" Then
                ' Sharing sets the root id to 0. Removing a share sets it back to the current
                ' admin root.
                rc.root_id = 0
            ElseIf btn.CommandName = "removeshare" Then
                rc.root_id = Groove.admin_root.root_id
            End If
            rc.Update()

            ' The lists are cleared before rebinding because BindPage appends. The control list is
            ' cleared only when BindPage will refill it, that is, when both directories match.
            ddl_ascx_editor.Items.Clear()
            If ddl_dir.SelectedValue = ddl_dir_editor.SelectedValue Then ddl_ascx.Items.Clear()
            BindPage()
        End Sub

        Protected Sub dwiz_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim dwiz As CommitWizard = DirectCast(sender, CommitWizard)
            Dim control_id As Integer = CInt(dwiz.CommandArgument)
            ' Deletion is only offered for rows with no uses, because the row binding hides the
            ' wizard for controls in use.
            RegisteredControl.DeleteControl(control_id)
            ddl_ascx_editor.Items.Clear()
            If ddl_dir.SelectedValue = ddl_dir_editor.SelectedValue Then ddl_ascx.Items.Clear()
            BindPage()
        End Sub

        Protected Sub chk_has_editor_CheckChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chk_has_editor.CheckedChanged
            pnl_editor.Visible = chk_has_editor.Checked
        End Sub

        Protected Sub ddl_dir_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddl_dir.SelectedIndexChanged
            ' Moving the editor directory to the same value makes BindPage refill both file lists
            ' from that one directory.
            ddl_dir_editor.SelectedValue = ddl_dir.SelectedValue
            ddl_ascx.Items.Clear()
            ddl_ascx_editor.Items.Clear()
            BindPage()
        End Sub

        Protected Sub ddl_dir_editor_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddl_dir_editor.SelectedIndexChanged
            ddl_ascx_editor.Items.Clear()
            ' The control list is rebuilt only when the two directories coincide. Otherwise it
            ' keeps the files of its own directory.
            If ddl_dir_editor.SelectedValue = ddl_dir.SelectedValue Then
                ddl_ascx.Items.Clear()
            End If
            BindPage()
        End Sub

    End Class
End Namespace

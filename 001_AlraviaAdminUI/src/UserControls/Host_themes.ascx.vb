' Lists the non-hidden subfolders of App_Themes as checkboxes and ticks the ones already
' registered as themes for the current root. Ticking a folder registers it at once. Unticking one
' instead opens a confirmation panel, and its delete link removes the theme and reloads the page.
' A drop-down applies one theme to every node in the root, and BindControl rebuilds the ticks and
' the drop-down after each change. The control hides itself when no theme folders exist.
Imports System.Web.UI.WebControls
Imports Alravia.Core
Imports Alravia.Core.UI

Namespace UserControls
Partial Public Class Host_themes
    Inherits CoreControlBase

    Protected Sub Page_Load(
                    ByVal sender As Object, ByVal e As System.EventArgs) _
                    Handles Me.Load
        ' Folders are read only on the first request, so postbacks work with the list's existing
        ' items.
        If Not Page.IsPostBack Then
            lit_success.Visible = False

            Dim dirs() As String = _
                System.IO.Directory.GetDirectories( _
                    Server.MapPath("~/App_Themes/"))
            Dim path As String = String.Empty
            For Each path In dirs
                Dim di As New System.IO.DirectoryInfo(path)
                ' The Hidden bit is masked out, so a folder whose attributes include Hidden is
                ' left out of the list.
                If (di.Attributes And System.IO.FileAttributes.Hidden) <> _
                        System.IO.FileAttributes.Hidden Then
                    ' The item text is the folder name relative to App_Themes, which is the key
                    ' looked up in the themes dictionary.
                    chkl_themes.Items.Add(New ListItem(path.Replace( _
                        Server.MapPath("~/App_Themes/"), "")))
                End If
            Next

            If chkl_themes.Items.Count = 0 Then
                Me.Visible = False
            Else
                BindControl()
            End If
        End If
    End Sub

    Protected Sub BindControl()
        ' The delete confirmation is reset on every bind, so it only stays visible after an
        ' untick.
        pnl_delete.Visible = False

        Dim dict_themes As Dictionary(Of String, BLL.Theme) = BLL.Theme.GetThemesDictionary(Groove.admin_root.root_id)
        Dim li As ListItem = Nothing

        For Each li In chkl_themes.Items
            If dict_themes.ContainsKey(li.Text) Then li.Selected = True
        Next

        With lhddl_globaltheme
            .dropdownlist.DataSource = Groove.admin_root.themes
            .dropdownlist.DataTextField = "name"
            .dropdownlist.DataValueField = "theme_id"
            .dropdownlist.DataBind()

            ' Value 0 stands for no theme, but the click handler still passes it on because it
            ' only skips negative values.
            .dropdownlist.Items.Insert(0, New ListItem("ASP.NET Themes not used", 0))

            Dim themes As List(Of BLL.Theme) = BLL.Theme.GetCurrentNodeThemes(Groove.admin_root.root_id)

            ' Only the first current theme is tested: if every node in the root uses it, it is
            ' selected, otherwise the mixed entry is shown.
            If themes.Count >= 1 Then
                If BLL.Theme.AllNodesInRootHaveTheme(Groove.admin_root.root_id, themes(0).theme_id) Then
                    .dropdownlist.SelectedValue = themes(0).theme_id.ToString
                    .label = String.Format("All pages within this host are currently using the '{0}' ASP.NET Theme", themes(0).name)

                Else
                    ' The -1 entry is added after binding so that choosing it does nothing in
                    ' lhddl_globaltheme_Click.
                    .dropdownlist.Items.Add(New ListItem("Mixed ASP.NET Themes", -1))
                    .dropdownlist.SelectedValue = -1
                    .label = "This host uses more than one ASP.NET Theme"
                End If
            Else
                .label = "(Click to globally set the theme for this host)"
            End If
        End With
    End Sub

    Protected Sub chkl_themes_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkl_themes.SelectedIndexChanged
        Dim chkl As CheckBoxList = sender
        Dim dict_themes As Dictionary(Of String, BLL.Theme) = BLL.Theme.GetThemesDictionary(Groove.admin_root.root_id)
        Dim li As ListItem = Nothing

        For Each li In chkl.Items
            Dim updated As Boolean = False
            ' The loop exits after the first difference, so only one tick or untick is handled per
            ' postback.
            If Not dict_themes.ContainsKey(li.Text) And li.Selected Then
                BLL.Theme.InsertTheme(li.Text, Groove.admin_root.root_id)
                updated = True
                lit_success.Visible = True
                BindControl()

            ElseIf dict_themes.ContainsKey(li.Text) And Not li.Selected Then
                pnl_delete.Visible = True
                ' The theme id travels in the link's CommandArgument to lb_delete_Click, and the
                ' cancel link reloads the same URL to discard the untick.
                lb_delete.CommandArgument = dict_themes(li.Text).theme_id
                hyp_cancel.NavigateUrl = Request.Url.AbsoluteUri
                chkl_themes.Visible = False
                updated = True
            End If

            If updated Then Exit For
        Next

    End Sub

    Protected Sub lb_delete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lb_delete.Click
        Dim lb As LinkButton = sender
        Dim theme_id As Integer = lb.CommandArgument
        BLL.Theme.DeleteTheme(theme_id)
        ' The redirect makes Page_Load rebuild the checkbox list from the folders and the
        ' registry.
        Response.Redirect(Request.Url.AbsoluteUri)
    End Sub

    Protected Sub lhddl_globaltheme_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lhddl_globaltheme.Click
        With lhddl_globaltheme.dropdownlist
            If CInt(.SelectedValue) >= 0 Then Groove.admin_root.UpdateAllRootNodesTheme(CInt(.SelectedValue))
        End With
        BindControl()
    End Sub
End Class
End Namespace

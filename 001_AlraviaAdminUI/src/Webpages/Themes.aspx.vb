' Admin page for ASP.NET themes: it lists the non-hidden folders under ~/App_Themes and registers
' or deletes them as themes of the current root, applies one theme to every node of that root, and
' edits a chosen theme's CSS manifest. Page_Load fills the folder checklist and the config
' dropdown on the first request only, and BindControl then redraws everything that depends on
' stored data. Handlers that change data finish with BindControl or Groove.RefreshPage. The
' manifest handlers all reload the theme named by ddl_theme_config's current value, so that
' dropdown is the shared state telling them which theme to edit.
Imports Alravia.Core.BLL
Imports Alravia.Core.UI
Imports System.IO
Imports System.Collections.Generic
Imports System.Web.UI.WebControls
Imports Alravia.Core

Namespace Webpages
Partial Public Class Themes
    Inherits Alravia.Core.UI.BaseAdminPage

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        If Not Page.IsPostBack Then
            lit_success.Visible = False

            Dim directories() As String = Directory.GetDirectories(Server.MapPath("~/App_Themes/"))
            For Each str As String In directories
                Dim dirinf As New DirectoryInfo(str)
                ' Folders with the Hidden attribute bit set are skipped, so they never show up as
                ' themes.
                If ((dirinf.Attributes And FileAttributes.Hidden) <> FileAttributes.Hidden) Then
                    ' GetDirectories returns full paths, so the mapped prefix is stripped to leave
                    ' the folder name, e.g. "C:\site\App_Themes\Blue" becomes "Blue"; that text is
                    ' later matched exactly against stored theme names.
                    chkl_themes.Items.Add(New ListItem(str.Replace(Server.MapPath("~/App_Themes/"), "")))
                End If
            Next

            Dim themes As List(Of Theme) = Groove.admin_root.themes
            ' With no stored themes the config panel is hidden; BindControl checks that visibility
            ' before it reads ddl_theme_config.SelectedValue, which would be empty here.
            If themes.Count = 0 Then
                up_themeconfig.Visible = False
            Else
                up_themeconfig.Visible = True

                ddl_theme_config.DataSource = themes
                ddl_theme_config.DataValueField = "theme_id"
                ddl_theme_config.DataTextField = "name"
                ddl_theme_config.DataBind()
            End If

            If chkl_themes.Items.Count = 0 Then
                ' Without any theme folders there is nothing to manage, so the whole page is
                ' hidden and BindControl is skipped.
                Me.Visible = False
                Exit Sub
            End If

            BindControl()
        End If
    End Sub

    ''' <summary>
    ''' Checks folders that are already registered, rebuilds the global theme dropdown with a status
    ''' label, and shows the manifest of the theme picked in ddl_theme_config.
    ''' </summary>
    Protected Sub BindControl()
        pnl_delete.Visible = False

        Dim kvps As Dictionary(Of String, Theme) = BLL.Theme.GetThemesDictionary(Groove.admin_root.root_id)
        Dim li As ListItem = Nothing
        For Each li In chkl_themes.Items
            'remove control would be an exact match to a theme name
            If kvps.ContainsKey(li.Text) Then
                ' Matching items are only checked here, never unchecked.
                li.Selected = True
            End If
        Next

        With lhddl_globaltheme
            .dropdownlist.DataSource = Groove.admin_root.themes
            .dropdownlist.DataTextField = "name"
            .dropdownlist.DataValueField = "theme_id"
            .dropdownlist.DataBind()
            ' Item 0 carries value 0; lhddl_globaltheme_Click accepts any value of 0 or more, so
            ' choosing it calls UpdateAllRootNodesTheme(0).
            .dropdownlist.Items.Insert(0, New ListItem("ASP.NET Themes not used", 0))

            Dim rootthemes As List(Of Theme) = BLL.Theme.GetCurrentNodeThemes(Groove.admin_root.root_id)
            If rootthemes.Count >= 1 Then

                ' Only the first theme returned for the root is tested; if every node in the root
                ' uses it, the dropdown shows it as the host-wide theme.
                Dim allnodeshavetheme As Boolean = BLL.Theme.AllNodesInRootHaveTheme(Groove.admin_root.root_id, rootthemes(0).theme_id)
                If allnodeshavetheme Then
                    Try
                        ' Setting SelectedValue to a value that no item holds throws, which is why
                        ' this is wrapped in Try.
                        .dropdownlist.SelectedValue = rootthemes(0).theme_id.ToString
                    Catch ex As Exception
                        .label = "(Click to globally set the theme for this host)"
                    End Try

                    .label = String.Format("All pages within this host are currently using the '{0}' ASP.NET Theme", rootthemes(0).name)
                Else
                    ' Sentinel item -1 lets the dropdown show a mixed state; the click handler
                    ' ignores negative values, so it can never be applied.
                    .dropdownlist.Items.Add(New ListItem("Mixed ASP.NET Themes", -1))

                    .dropdownlist.SelectedValue = -1
                    .label = "This host uses more than one ASP.NET Theme"
                End If
            Else
                .label = "(Click to globally set the theme for this host)"
            End If
        End With

        If up_themeconfig.Visible Then
            ' Safe to parse here because up_themeconfig is visible only when ddl_theme_config was
            ' bound to at least one theme.
            Dim ss_theme As Theme = BLL.Theme.GetTheme(CInt(ddl_theme_config.SelectedValue))
            ' For example, theme 5 gives "<path_admin_host>StyleSheetEditor.aspx?theme=5".
            hyp_stylesheeteditor.NavigateUrl = String.Format("{0}StyleSheetEditor.aspx?theme={1}", Groove.path_admin_host, ss_theme.theme_id.ToString)
            Dim t_manifest As ThemeCSSManifest = ss_theme.manifest

            If Not t_manifest Is Nothing Then
                chk_manifest_bundle.Checked = t_manifest.bundle
                chk_manifest_compress.Checked = t_manifest.compress
                chk_manifest_removewhitespace.Checked = t_manifest.removewhitespace

                ' Each stylesheets entry binds as a condition key paired with its list of
                ' stylesheets (see rpt_theme_conditions_ItemDataBound).
                rpt_theme_conditions.DataSource = t_manifest.stylesheets
                rpt_theme_conditions.DataBind()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Acts on the first item whose checked state differs from the stored themes, then stops. A
    ''' newly checked folder is inserted and the page refreshed. A newly unchecked registered theme
    ''' opens the delete confirmation instead of deleting at once.
    ''' </summary>
    Protected Sub chkl_themes_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkl_themes.SelectedIndexChanged

        Dim chkl As CheckBoxList = DirectCast(sender, CheckBoxList)
        Dim kvps As Dictionary(Of String, Theme) = BLL.Theme.GetThemesDictionary(Groove.admin_root.root_id)

        Dim li As ListItem = Nothing
        For Each li In chkl.Items
            Dim success As Boolean = False
            'insert control would not be an exact match to a theme name
            If Not kvps.ContainsKey(li.Text) And li.Selected Then
                BLL.Theme.InsertTheme(li.Text, Groove.admin_root.root_id)
                success = True
                lit_success.Visible = True
                Groove.RefreshPage()
            ElseIf kvps.ContainsKey(li.Text) And li.Selected = False Then
                pnl_delete.Visible = True
                ' The id travels in the link's CommandArgument to lb_delete_Click on the
                ' confirming postback.
                lb_delete.CommandArgument = kvps(li.Text).theme_id
                ' Cancel links to the current URL, so following it reloads the page and drops the
                ' pending delete.
                hyp_cancel.NavigateUrl = Me.Request.Url.AbsoluteUri
                chkl_themes.Visible = False
                success = True
            End If

            If success Then
                Exit For
            End If
        Next

    End Sub

    Protected Sub lb_delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lb_delete.Click
        Dim lb As LinkButton = DirectCast(sender, LinkButton)
        Dim theme_id As Integer = CInt(lb.CommandArgument)

        BLL.Theme.DeleteTheme(theme_id)
        Groove.RefreshPage()
    End Sub

    Protected Sub lhddl_globaltheme_Click(sender As Object, e As EventArgs) Handles lhddl_globaltheme.Click

        With lhddl_globaltheme.dropdownlist
            ' -1 is the mixed sentinel from BindControl; 0 ("not used") still passes this test.
            If CInt(.SelectedValue) >= 0 Then 'remember, mixed is -1
                Groove.admin_root.UpdateAllRootNodesTheme(CInt(.SelectedValue))
            End If
        End With

        ' Rebinding shows the new host-wide state in the label and the selection.
        BindControl()
    End Sub

    Protected Sub ddl_theme_config_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddl_theme_config.SelectedIndexChanged
        BindControl()
    End Sub

    Protected Sub rpt_theme_conditions_ItemDataBound(sender As Object, e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles rpt_theme_conditions.ItemDataBound
        ' Each outer item is one condition group: the key is the condition text and the value is
        ' its stylesheets, bound to the nested repeater.
        Dim kvp As KeyValuePair(Of String, List(Of ThemeCSSStyleSheet)) = e.Item.DataItem

        If Not kvp.Key Is Nothing Then
            Dim lbl As Label = e.Item.FindControl("lbl_condition")
            lbl.Text = kvp.Key

            Dim rpt As Repeater = DirectCast(e.Item.FindControl("rpt_stylesheets"), Repeater)
            If Not rpt Is Nothing Then
                rpt.DataSource = kvp.Value
                rpt.DataBind()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills one stylesheet row: its file name, a dropdown for moving it to another conditional
    ''' group, and its media setting.
    ''' </summary>
    Protected Sub rpt_stylesheets_ItemDataBound(sender As Object, e As System.Web.UI.WebControls.RepeaterItemEventArgs)
        Dim css As ThemeCSSStyleSheet = DirectCast(e.Item.DataItem, ThemeCSSStyleSheet)

        If Not css Is Nothing Then
            Dim lbl_css As Label = e.Item.FindControl("lbl_css")
            lbl_css.Text = css.filename

            Dim lhddl_moveto_group As Controls.LabelHiddenDropDownBox = e.Item.FindControl("lhddl_moveto_group")
            ' The stylesheet path is kept in CommandArgument so the click handler knows which
            ' stylesheet to change.
            lhddl_moveto_group.CommandArgument = css.path
            If Not lhddl_moveto_group Is Nothing Then

                With lhddl_moveto_group.dropdownlist.Items
                    .Clear()
                    ' Option values equal their text except "Don't display", whose value
                    ' "nodisplay" is what SetStyleSheetGroup receives.
                    .Add(New ListItem("none"))
                    .Add(New ListItem("[if IE]"))
                    .Add(New ListItem("[if lt IE 8]"))
                    .Add(New ListItem("[if lt IE 7]"))
                    .Add(New ListItem("[if gt IE 8]"))
                    .Add(New ListItem("[if gt IE 7]"))
                    .Add(New ListItem("[if gt IE 6]"))
                    .Add(New ListItem("Don't display", "nodisplay"))

                End With
            End If

            Dim lht_media As Controls.LabelHiddenTextbox = e.Item.FindControl("lht_media")
            ' The label and text are set only when media has a value; otherwise the control keeps
            ' its markup defaults.
            If Not String.IsNullOrEmpty(css.media) Then
                lht_media.label = String.Format("Media setting is: {0}", css.media)
                lht_media.Text = css.media
            End If
            lht_media.CommandArgument = css.path

        End If
    End Sub

    Protected Sub lht_media_Click(sender As Object, e As System.EventArgs)
        Dim lht As Controls.LabelHiddenTextbox = sender
        If Not lht Is Nothing Then
            Dim css_path As String = lht.CommandArgument
            ' Reloads the theme from the dropdown's current value, assuming it still names the
            ' theme whose manifest was rendered.
            Dim current_theme As Theme = BLL.Theme.GetTheme(CInt(ddl_theme_config.SelectedValue))
            current_theme.manifest.UpdateStyleSheetMedia(css_path, lht.Text)
            BindControl()
        End If
    End Sub

    Protected Sub lhddl_moveto_group_Click(sender As Object, e As System.EventArgs)
        Dim lhddl As Controls.LabelHiddenDropDownBox = sender
        If Not lhddl Is Nothing Then
            Dim css_path As String = lhddl.CommandArgument
            Dim current_theme As Theme = BLL.Theme.GetTheme(CInt(ddl_theme_config.SelectedValue))
            current_theme.manifest.SetStyleSheetGroup(css_path, lhddl.dropdownlist.SelectedValue)
            BindControl()
        End If
    End Sub

    ''' <summary>
    ''' Shared by all three checkboxes: every change writes all three flags from their current
    ''' states and saves. If several boxes change in one postback, it runs once for each of them and
    ''' saves the same values each time.
    ''' </summary>
    Protected Sub chk_manifest_CheckChanged(sender As Object, e As System.EventArgs) Handles chk_manifest_compress.CheckedChanged, chk_manifest_removewhitespace.CheckedChanged, chk_manifest_bundle.CheckedChanged
        Dim t_manifest As ThemeCSSManifest = BLL.Theme.GetTheme(CInt(ddl_theme_config.SelectedValue)).manifest

        If Not t_manifest Is Nothing Then
            t_manifest.bundle = chk_manifest_bundle.Checked
            t_manifest.compress = chk_manifest_compress.Checked
            t_manifest.removewhitespace = chk_manifest_removewhitespace.Checked
            t_manifest.SaveManifest()
            BindControl()
        End If
    End Sub
End Class
End Namespace

' Admin page that manages tag bundles and tag groups for the current admin root. BindPage is the
' central rebinding routine, and the handlers call it after making their changes. It puts a
' synthetic "Unbundled tags" bundle with id 0 ahead of the stored bundles, renders each bundle's
' tags as a size-graded cloud, shows the move panel and binds the groups list. Tags clicked in the
' cloud are queued in session state; choosing a destination in the dropdown reassigns every queued
' tag's bundle_id and empties the queue. Groups are edited inline per repeater row, and each row
' has its own validation group.
Imports Alravia.Core.BLL
Imports Alravia.Core.UI
Imports Alravia.Admin.UI.Controls
Imports Alravia.Core
Imports System.Web.UI.WebControls

Namespace Webpages

Partial Public Class TagsGroups
    Inherits Core.UI.BaseAdminPage

    ''' <summary>
    ''' Set by BindPage from whether any stored bundle exists, and read while tag links are bound to
    ''' decide whether they can be clicked.
    ''' </summary>
    Private _enable_mover As Boolean = False
    ''' <summary>
    ''' Session key holding the List(Of Tag) queued for moving; the list survives postbacks until a
    ''' move, a clear or a fresh page load.
    ''' </summary>
    Private Const session_movers_key As String = "ALRAVIA_TAG_MOVERS"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A fresh request drops any queue left from an earlier visit, so the cancel link, which
        ' reloads the same URL, also empties it.
        If Not Page.IsPostBack Then
            ClearTagMovers()
            BindPage()
        End If

    End Sub

    Private Sub BindPage()
        Dim bundles As New List(Of TagBundle)
        ' Synthetic bundle with id 0 stands for tags that have no bundle;
        ' rpt_bundles_ItemDataBound recognises it by that id.
        bundles.Add(New TagBundle(0, Groove.admin_root.root_id, "Unbundled tags", DateTime.MinValue, DateTime.MinValue, Nothing))
        Dim bundle_result As List(Of TagBundle) = TagBundle.GetTagBundles(Groove.admin_root.root_id)
        ' Must be set before rpt_bundles binds, because the nested tag binding reads it; with only
        ' the synthetic bundle there is nowhere to move tags to.
        enable_mover = bundle_result.Count > 0
        bundles.AddRange(bundle_result)

        rpt_bundles.DataSource = bundles
        rpt_bundles.DataBind()

        rpt_movers.DataSource = GetTagMovers()
        rpt_movers.DataBind()

        ' The move panel needs both a destination bundle and at least one queued tag.
        If enable_mover And rpt_movers.Items.Count > 0 Then
            pnl_movers.Visible = True
            ddl_movebundle.DataSource = bundle_result
            ddl_movebundle.DataTextField = "name"
            ddl_movebundle.DataValueField = "bundle_id"
            ddl_movebundle.DataBind()
            ' Each Insert at index 0 pushes earlier items down, so the final order is the -1
            ' prompt, then Unbundled (0), then the stored bundles.
            ddl_movebundle.Items.Insert(0, New ListItem("Unbundled tags", 0))
            ddl_movebundle.Items.Insert(0, New ListItem("Select destination bundle", "-1"))
        Else
            pnl_movers.Visible = False
        End If

        rpt_groups.DataSource = Group.GetGroups(Groove.admin_root.root_id)
        rpt_groups.DataBind()

        If rpt_groups.Items.Count = 0 Then
            lbl_nogroups.Visible = True
        Else
            lbl_nogroups.Visible = False
        End If

    End Sub

    Public Property enable_mover() As Boolean
        Get
            Return _enable_mover
        End Get
        Set(ByVal value As Boolean)
            _enable_mover = value

        End Set
    End Property

    Protected Sub rpt_bundles_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles rpt_bundles.ItemDataBound
        Dim bundle As TagBundle = e.Item.DataItem
        If Not bundle Is Nothing Then
            Dim dwiz As CommitWizard = e.Item.FindControl("dwiz_bundle")

            CType(e.Item.FindControl("lit_name"), Literal).Text = bundle.name
            Dim rpt As Repeater = e.Item.FindControl("rpt_tag")
            ' Id 0 lists the tags without a bundle and hides its delete wizard because no stored
            ' bundle exists; real bundles hand their id to the wizard for dwiz_bundle_Click.
            If bundle.bundle_id = 0 Then
                rpt.DataSource = Tag.GetBundableTags(Groove.admin_root.root_id)
                dwiz.Visible = False
            Else
                rpt.DataSource = Tag.GetBundledTags(bundle.bundle_id)
                dwiz.CommandArgument = bundle.bundle_id
            End If
            rpt.DataBind()

        End If

    End Sub

    Protected Sub rpt_tag_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs)
        Dim t As Tag = e.Item.DataItem
        If Not t Is Nothing Then
            Dim lb As LinkButton = e.Item.FindControl("lb")
            lb.Attributes.Add("rel", "tag")
            ' The tag_id travels in CommandArgument so lb_addtomover_Click can reload the tag.
            lb.CommandArgument = t.tag_id
            lb.Text = t.name

            ' Links are disabled when there is no destination bundle or when the tag is already
            ' queued, so a rendered link cannot queue the same tag twice.
            If Not enable_mover Or TagMoversContains(t) Then
                lb.Enabled = False
            Else

                lb.Enabled = True
            End If

            'Determine font size using standdard deviation 
            Select Case True
                ' Bands are multiples of the deviation d. With d = 3, counts up to 3 are smallest,
                ' up to 6 small, up to 9 big, up to 12 bigger and above 12 biggest; a count of 5
                ' falls in (3, 6] and gets "small".
                Case t.count <= tag_standard_deviation * 2 And t.count > tag_standard_deviation
                    lb.CssClass = "small"
                Case t.count <= tag_standard_deviation * 3 And t.count > tag_standard_deviation * 2
                    lb.CssClass = "big"
                Case t.count <= tag_standard_deviation * 4 And t.count > tag_standard_deviation * 3
                    lb.CssClass = "bigger"
                Case t.count > tag_standard_deviation * 4
                    lb.CssClass = "biggest"
                Case Else
                    lb.CssClass = "smallest"
            End Select


        End If
    End Sub

    Protected Sub dwiz_bundle_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim dwiz As CommitWizard = CType(sender, CommitWizard)
        ' CommandArgument holds the bundle id set in rpt_bundles_ItemDataBound.
        If Not dwiz Is Nothing Then TagBundle.DeleteTagBundle(CInt(dwiz.CommandArgument))

        BindPage()

    End Sub

    Protected Sub lb_save_bundle_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lb_save_bundle.Click
        If Page.IsValid Then
            ' Runs only when the page validators pass; the textbox is emptied so the same name is
            ' not posted again, and the page is rebound only on success.
            TagBundle.InsertTagBundle(Groove.admin_root.root_id, txt_bundle.Text)
            txt_bundle.Text = String.Empty
            BindPage()
        End If
    End Sub

    Protected Sub rpt_movers_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles rpt_movers.ItemDataBound
        Dim t As Tag = e.Item.DataItem
        If Not t Is Nothing Then
            Dim lit As Literal = e.Item.FindControl("lit")
            lit.Text = t.name
        End If
    End Sub

    Protected Sub ddl_movebundle_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddl_movebundle.SelectedIndexChanged
        Dim t As Tag = Nothing
        Dim lst As List(Of Tag) = GetTagMovers()
        ' Dropdown values are strings converted implicitly here: -1 is the prompt and 0 means
        ' unbundled.
        Dim selectedbundleid As Integer = ddl_movebundle.SelectedValue

        ' Selecting the prompt (-1) moves nothing, yet the queue is still cleared below.
        If selectedbundleid >= 0 Then

            For Each t In lst
                t.bundle_id = selectedbundleid
                ' Each tag is saved on its own, so an exception part-way leaves the earlier tags
                ' moved and skips clearing the queue.
                t.Update()
            Next
        End If

        ClearTagMovers()
        BindPage()
    End Sub

    Protected Sub lb_clearmovers_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lb_clearmovers.Click
        ClearTagMovers()
        BindPage()
    End Sub

    ''' <summary>
    ''' Matches by tag_id rather than by reference, so a freshly loaded tag matches its queued copy
    ''' even when they are different instances.
    ''' </summary>
    Private Function TagMoversContains(ByVal t As Tag) As Boolean
        Dim lst As List(Of Tag) = GetTagMovers()
        Dim contains As Boolean = False

        Dim toCheck As Tag = Nothing
        For Each toCheck In lst
            If toCheck.tag_id = t.tag_id Then
                contains = True
                Exit For
            End If
        Next
        Return contains
    End Function

    Private Function GetTagMovers() As List(Of Tag)
        ' When nothing is queued, a new empty list is returned but not stored; callers must pass
        ' it to SaveTagMovers to keep any additions.
        If Session(session_movers_key) IsNot Nothing Then Return Session(session_movers_key)
        Return New List(Of Tag)
    End Function

    Private Sub SaveTagMovers(ByVal tags As List(Of Tag))
        Session(session_movers_key) = tags
    End Sub

    Private Sub ClearTagMovers()
        ' Setting the key to Nothing makes GetTagMovers fall back to an empty list.
        Session(session_movers_key) = Nothing
    End Sub

    Protected Sub lb_addtomover_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim lb As LinkButton = sender
        If Not lb Is Nothing Then
            Dim t As Tag = Tag.GetTag(lb.CommandArgument)
            If Not t Is Nothing Then
                ' Duplicate guard that keeps each tag_id in the queue at most once.
                If Not TagMoversContains(t) Then
                    Dim collection As List(Of Tag) = GetTagMovers()
                    collection.Add(t)
                    SaveTagMovers(collection)
                End If
            End If

        End If
        ' Rebinding disables the newly queued tag's link and may reveal the move panel.
        BindPage()
    End Sub

    Protected Sub rpt_groups_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles rpt_groups.ItemDataBound
        Dim g As Group = e.Item.DataItem
        If Not g Is Nothing Then

            CType(e.Item.FindControl("lbl_txt_group_name"), Label).Text = g.name
            CType(e.Item.FindControl("txt_group_name"), TextBox).Text = g.name
            Dim rfv As RequiredFieldValidator = e.Item.FindControl("rfv_txt_group_name")
            ' A validation group per row means an empty name in one row does not block saving
            ' another row.
            rfv.ValidationGroup = "groupname" & g.group_id.ToString

            CType(e.Item.FindControl("lbl_txt_group_description"), Label).Text = g.description
            CType(e.Item.FindControl("txt_group_description"), TextBox).Text = g.description


            ' Cancel reloads the current URL as a plain request, which discards the inline edits.
            CType(e.Item.FindControl("hyp_cancel"), HyperLink).NavigateUrl = Request.Url.PathAndQuery


            Dim lb_save As LinkButton = e.Item.FindControl("lb_save")
            Dim dwiz As CommitWizard = e.Item.FindControl("dwiz_group")
            lb_save.CommandName = "savegroup"
            ' Packs the row index and the group id as "index|id"; lb_group_Click splits it to find
            ' the row's textboxes and the group to update.
            lb_save.CommandArgument = String.Format("{0}|{1}", e.Item.ItemIndex, g.group_id)
            lb_save.ValidationGroup = "groupname" & g.group_id.ToString
            dwiz.CommandArgument = g.group_id

        End If
    End Sub

    Protected Sub lb_group_add_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lb_group_add.Click
        If Page.IsValid Then
            Group.InsertGroup(Groove.admin_root.root_id, txt_group_name.Text, txt_group_description.Text)
            txt_group_name.Text = String.Empty
            txt_group_description.Text = String.Empty
        End If
        ' Rebinds even when validation fails, unlike lb_save_bundle_Click.
        BindPage()
    End Sub

    Protected Sub lb_group_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim lb As LinkButton = sender
        If Not lb Is Nothing Then
            Dim args() As String = lb.CommandArgument.Split("|")
            If args.Length Then
                ' args(0) is the row index. The row's textboxes still hold the posted edits at
                ' this point, so they are read before BindPage replaces them.
                Dim itm As RepeaterItem = rpt_groups.Items(args(0))
                Dim group_name As String = Nothing
                Dim group_description As String = Nothing

                Dim group_id As Integer = args(1)
                ' Only "savegroup" is acted on; any other command name just leads to the rebind.
                Select Case lb.CommandName.ToLower
                    Case "savegroup"
                        group_name = CType(itm.FindControl("txt_group_name"), TextBox).Text
                        group_description = CType(itm.FindControl("txt_group_description"), TextBox).Text
                        Group.UpdateGroup(group_id, Groove.admin_root.root_id, group_name, group_description)
                End Select
            End If
        End If
        BindPage()


    End Sub

    Protected Sub dwiz_group_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim dwiz As CommitWizard = CType(sender, CommitWizard)
        If Not dwiz Is Nothing Then
            ' CommandArgument holds the group id set in rpt_groups_ItemDataBound.
            Dim group_id As Integer = CInt(dwiz.CommandArgument)
            Group.DeleteGroup(group_id)
        End If
        BindPage()
    End Sub

    Private ReadOnly Property tag_averagecount() As Double
        Get
            ' Mean count over all tags of the admin root, using floating-point division: a total
            ' of 10 over 4 tags gives 2.5.
            Return tag_totalsum / Groove.admin_root.tags.Count
        End Get
    End Property

    ''' <summary>
    ''' Recomputed from Groove.admin_root.tags on every access, including each comparison in
    ''' rpt_tag_ItemDataBound.
    ''' </summary>
    Private ReadOnly Property tag_standard_deviation() As Double
        Get

            Dim sumOfSquaredError As Double = 0
            Dim individualTag As Tag = Nothing
            For Each individualTag In Groove.admin_root.tags
                ' Population variance, with squared differences from the mean divided by the tag
                ' count rather than count - 1. Counts 1, 2 and 6 give a mean of 3 and squared
                ' errors of 4, 1 and 9, so the result is sqrt(14/3) ≈ 2.16.
                sumOfSquaredError = sumOfSquaredError + (individualTag.count - tag_averagecount) ^ 2
            Next
            Dim result As Double = Math.Sqrt(sumOfSquaredError / Groove.admin_root.tags.Count)
            ' The deviation never drops below tags_min_occurrence, so the bands cannot get narrower
            ' than that. If the minimum is 3 and the computed value is 1.63, 3 is used.
            If result < Groove.admin_root.tags_min_occurrence Then
                Return Groove.admin_root.tags_min_occurrence
            Else
                Return result
            End If

        End Get
    End Property

    Private ReadOnly Property tag_totalsum() As Integer
        Get
            ' Integer sum of all tag counts, used as the numerator of tag_averagecount.
            Dim result As Integer = 0
            Dim t As Tag = Nothing
            For Each t In Groove.admin_root.tags
                result = result + t.count
            Next
            Return result
        End Get
    End Property


End Class
End Namespace

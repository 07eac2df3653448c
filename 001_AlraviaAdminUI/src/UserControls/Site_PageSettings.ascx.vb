' Renders and saves the settings of the node being administered: visibility flags, images, publish
' date, meta text, sitemap values, child layout, sort and component, and its group and tag
' memberships. Page_Load fills the fixed and data-bound dropdowns on the first request only, then
' calls BindControl, which copies every node value into the controls. Each event handler writes
' one change onto admin_current_node, persists it with Update or a Group, Tag or NodeControl call,
' and then calls BindControl so the page shows the stored state. The CommandArgument of
' lht_change_image is the only view state the handlers share; it chooses whether the main image or
' the thumbnail is shown and edited.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Imports Alravia.Core.BLL
Imports Alravia.Core.UI
Imports Alravia.Core.UI.Groove

Namespace UserControls
Partial Public Class Site_PageSettings
    Inherits Core.UI.CoreControlBase

#Region "Properties"
#End Region

#Region "Page Events"

    ''' <summary>
    ''' Lists are built only on the first GET. On postbacks the controls keep the items they were
    ''' given then, and the handlers rebind only the node values. Nothing runs when there is no
    ''' current node.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If admin_current_node IsNot Nothing AndAlso Not Page.IsPostBack Then
            ' Starts on the main image; BindControl and lht_change_image_Click read this value,
            ' and lb_view_image_Click flips it.
            lht_change_image.CommandArgument = "main_photo"

            'Layout dropdown
            lhddl_child_layout.dropdownlist.DataSource = admin_root.layouts
            lhddl_child_layout.dropdownlist.DataTextField = "menu_item_text"
            lhddl_child_layout.dropdownlist.DataValueField = "node_id"
            lhddl_child_layout.dropdownlist.DataBind()

            'child sort dropdown
            lhddl_child_sort.dropdownlist.DataSource = ChildNodeSort.GetChildNodeSortOrders()
            lhddl_child_sort.dropdownlist.DataTextField = "name"
            lhddl_child_sort.dropdownlist.DataValueField = "child_sort_type_id"
            lhddl_child_sort.dropdownlist.DataBind()

            'XML sitemap priority
            With lhddl_sitemap_url_priority.dropdownlist
                ' Item text doubles as the value, so BindControl must format the stored priority
                ' the same way, with one decimal and a point, for the selection to match.
                .Items.Add("1.0")
                .Items.Add("0.9")
                .Items.Add("0.8")
                .Items.Add("0.7")
                .Items.Add("0.6")
                .Items.Add("0.5")
                .Items.Add("0.4")
                .Items.Add("0.3")
                .Items.Add("0.2")
                .Items.Add("0.1")
                .Items.Add("0.0")
            End With

            'XLM sitemap frequency
            With lhddl_sitemap_change_frequency.dropdownlist
                ' Items use the full enum names, but the node stores only the first letter; A, H,
                ' D, W, M and Y are all distinct, so one letter is enough to find the item again.
                .Items.Add(SitemapChangeFrequency.Always.ToString)
                .Items.Add(SitemapChangeFrequency.Hourly.ToString)
                .Items.Add(SitemapChangeFrequency.Daily.ToString)
                .Items.Add(SitemapChangeFrequency.Weekly.ToString)
                .Items.Add(SitemapChangeFrequency.Monthly.ToString)
                .Items.Add(SitemapChangeFrequency.Yearly.ToString)
            End With

            'Child component
            Dim components As List(Of Core.BLL.Component) = Core.BLL.Component.GetComponentsManageNode(admin_root.root_id)
            ' With zero or one component there is nothing to choose, so the dropdown is hidden,
            ' and BindControl skips selecting a value in it.
            If components.Count <= 1 Then
                lhddl_child_component.Visible = False
            Else
                lhddl_child_component.Visible = True
                lhddl_child_component.dropdownlist.DataSource = components
                lhddl_child_component.dropdownlist.DataTextField = "name"
                lhddl_child_component.dropdownlist.DataValueField = "component_id"
                lhddl_child_component.dropdownlist.DataBind()
            End If

            ' Links to the tags and groups page of the current node, built from the admin host
            ' path.
            hyp_tagsgroups.NavigateUrl = String.Format("{0}TagsGroups.aspx?node={1}", path_admin_host, admin_current_node.node_id.ToString)

            ' Must follow the DataBind calls above, because BindControl selects values in those
            ' lists by SelectedValue.
            BindControl()
        End If
    End Sub
#End Region

#Region "Methods"

    ''' <summary>
    ''' Rewrites every status text, label, textbox, checkbox and list from admin_current_node. All
    ''' handlers call it after saving, so the display always reflects the stored node.
    ''' </summary>
    Private Sub BindControl()
        Dim n As Node = admin_current_node

        '+++++++++++++++
        '++++ Status +++
        If n.display Then
            lbl_display.Text = "Display"
            lb_display_toggle.Text = "Don't Display This Page"
            lbl_display.CssClass = "displayStatus"
        Else
            lbl_display.Text = "Not Display"
            lb_display_toggle.Text = "Display This Page"
            lbl_display.CssClass = "displayStatus no"
        End If
        ' The default node can't be hidden, so its toggle is removed; the handlers also force
        ' display to True for it.
        If n.is_default_node Then
            lb_display_toggle.Visible = False
        End If
        '--------------------
        '++++++++++++++++++++++
        '++++ Change image +++++
        If lht_change_image.CommandArgument = "main_photo" Then
            'Main Photo
            If Not String.IsNullOrEmpty(n.main_photo) Then
                ' The placeholder images only fill img.Src; the edit box below still gets the
                ' stored value, which is empty when no image is set.
                img.Alt = "Main Image"
                img.Src = n.main_photo
            Else
                img.Alt = "The Main Image has not been set for this page"
                img.Src = "nomainimage.jpg"
            End If
            ' The link offers the other image type; clicking it flips CommandArgument and rebinds
            ' without saving.
            lb_view_image.Text = "View Thumbnail"
            lbl_imagetype.Text = "Main Image"
            lht_change_image.Text = n.main_photo
        Else
            'Thumbnail
            If Not String.IsNullOrEmpty(n.thumbnail) Then
                img.Alt = "Thumbnail"
                img.Src = n.thumbnail
            Else
                img.Src = "nothumbnail.jpg"
                img.Alt = "A Thumbnail has not been set for this page"
            End If
            lbl_imagetype.Text = "Thumbnail"
            lb_view_image.Text = "View Main Image"
            lht_change_image.Text = n.thumbnail
        End If
        ' Short date text follows the server culture, and lb_save_pd_Click parses the textbox back
        ' with the same culture.
        lbl_publish_date.Text = String.Format("<em>Set the publish date</em> <span>{0}</span>", n.publish_date.ToShortDateString)
        txt_publish_date.Text = n.publish_date.ToShortDateString
        '--------------------

        hyp_cancel.NavigateUrl = Request.Url.PathAndQuery


        '++++++++++++++++++++
        '+++ Page Meta Data +++
        If Not String.IsNullOrEmpty(n.page_title) Then
            ' Labels hold HTML, so the stored text is HTML-encoded before going inside the span. A
            ' label is only rewritten when a value exists, while the edit text is always set, even
            ' to an empty value.
            lht_page_title.label = String.Format("<strong class='settingsSubTitle'>This is the page title:</strong> <span>{0}</span>", HttpUtility.HtmlEncode(n.page_title))
        End If
        lht_page_title.Text = n.page_title

        If Not String.IsNullOrEmpty(n.meta_keywords) Then
            lht_meta_keywords.label = String.Format("<strong class='settingsSubTitle'>These are the Keywords:</strong> <span>{0}</span>", HttpUtility.HtmlEncode(n.meta_keywords))
        End If
        lht_meta_keywords.Text = n.meta_keywords

        If Not String.IsNullOrEmpty(n.meta_description) Then
            lht_meta_description.label = String.Format("<strong class='settingsSubTitle'>Here is the description:</strong> <span>{0}</span>", HttpUtility.HtmlEncode(n.meta_description))
        End If
        lht_meta_description.Text = n.meta_description

        If Not String.IsNullOrEmpty(n.meta_abstract) Then
            lht_meta_abstract.label = String.Format("<strong class='settingsSubTitle'>Here is the Meta Abstract:</strong> <span>{0}</span>", HttpUtility.HtmlEncode(n.meta_abstract))
        End If
        lht_meta_abstract.Text = n.meta_abstract

        If Not String.IsNullOrEmpty(n.meta_author) Then
            lht_meta_author.label = String.Format("<strong class='settingsSubTitle'>This is the author:</strong> <span>{0}</span>", HttpUtility.HtmlEncode(n.meta_author))
        End If
        lht_meta_author.Text = n.meta_author

        If Not String.IsNullOrEmpty(n.meta_robots) Then
            lht_meta_robots.label = String.Format("<strong class='settingsSubTitle'>Here is how You Want Search Engines (Robots) to Respond:</strong> <span>{0}</span>", HttpUtility.HtmlEncode(n.meta_robots))
        End If
        lht_meta_robots.Text = n.meta_robots

        If Not String.IsNullOrEmpty(n.meta_copyright) Then
            lht_meta_copyright.label = String.Format("<strong class='settingsSubTitle'>Here is the Copyright Information:</strong> <span>{0}</span>", HttpUtility.HtmlEncode(n.meta_copyright))
        End If
        lht_meta_copyright.Text = n.meta_copyright

        ' Written with one decimal and a point, as the items are: 1 gives "1.0", 0 gives "0.0" and
        ' 0.5 gives "0.5", whatever the server's culture.
        Dim priority As String = n.sitemap_url_priority.ToString("0.0", Globalization.CultureInfo.InvariantCulture)
        ' The formatted number needs no encoding; the same string selects the matching item.
        lhddl_sitemap_url_priority.label = String.Format("<strong class='settingsSubTitle'>The XML Sitemap priority is set to:</strong> <span>{0}</span>", priority)
        lhddl_sitemap_url_priority.dropdownlist.SelectedValue = priority

        ' The stored value is a single letter and is compared with the first letter of each enum
        ' name, for example W selects Weekly. An unknown letter changes nothing, and the label
        ' then shows whatever item is already selected.
        Select Case n.sitemap_change_frequency
            Case SitemapChangeFrequency.Hourly.ToString.Substring(0, 1)
                lhddl_sitemap_change_frequency.dropdownlist.SelectedValue = SitemapChangeFrequency.Hourly.ToString
            Case SitemapChangeFrequency.Always.ToString.Substring(0, 1)
                lhddl_sitemap_change_frequency.dropdownlist.SelectedValue = SitemapChangeFrequency.Always.ToString
            Case SitemapChangeFrequency.Daily.ToString.Substring(0, 1)
                lhddl_sitemap_change_frequency.dropdownlist.SelectedValue = SitemapChangeFrequency.Daily.ToString
            Case SitemapChangeFrequency.Weekly.ToString.Substring(0, 1)
                lhddl_sitemap_change_frequency.dropdownlist.SelectedValue = SitemapChangeFrequency.Weekly.ToString
            Case SitemapChangeFrequency.Monthly.ToString.Substring(0, 1)
                lhddl_sitemap_change_frequency.dropdownlist.SelectedValue = SitemapChangeFrequency.Monthly.ToString
            Case SitemapChangeFrequency.Yearly.ToString.Substring(0, 1)
                lhddl_sitemap_change_frequency.dropdownlist.SelectedValue = SitemapChangeFrequency.Yearly.ToString
        End Select
        ' The label is taken from the selection just made, not from the stored letter.
        lhddl_sitemap_change_frequency.label = String.Format("<strong class='settingsSubTitle'>This Page is Modified This Often:</strong> <span>{0}</span>", lhddl_sitemap_change_frequency.dropdownlist.SelectedValue)

        ' The stored layout id must be one of admin_root.layouts, because assigning a
        ' SelectedValue that isn't in the list makes the DropDownList throw.
        lhddl_child_layout.dropdownlist.SelectedValue = n.child_layout_node_id.ToString
        ' The label shows the display text of the selected layout, not its id.
        lhddl_child_layout.label = String.Format("<strong class='settingsSubTitle'>Here is the layout for sub-pages of this page:</strong> <span>{0}</span>", HttpUtility.HtmlEncode(lhddl_child_layout.dropdownlist.SelectedItem.Text))

        lhddl_child_sort.dropdownlist.SelectedValue = n.child_sort_type_id.ToString
        lhddl_child_sort.label = String.Format("<strong class='settingsSubTitle'>Change the criteria in which the subpages of this page will be sorted:</strong> <span>{0}</span>", HttpUtility.HtmlEncode(lhddl_child_sort.dropdownlist.SelectedItem.Text))
        ' The component list is only bound when it is visible, so its selection and label are
        ' skipped otherwise.
        If lhddl_child_component.Visible Then
            lhddl_child_component.dropdownlist.SelectedValue = n.child_component_id.ToString
            lhddl_child_component.label = String.Format("<strong class='settingsSubTitle'>Which extension should control the sub page:</strong> <span>{0}</span>", HttpUtility.HtmlEncode(lhddl_child_component.dropdownlist.SelectedItem.Text))
        End If

        chk_display.Checked = n.display
        ' Same rule as the toggle: the default node's display checkbox is hidden because it must
        ' stay displayed.
        If n.is_default_node Then
            chk_display.Visible = False
        End If
        chk_display_in_menus.Checked = n.display_in_menus
        chk_display_in_lists.Checked = n.display_in_lists
        chk_managed_on_publish.Checked = n.managed_on_publish
        ' While any publish is pending, the managed-on-publish flag can't be changed here and its
        ' caption says why.
        If Groove.publish_admin_pending.Count > 0 Then
            chk_managed_on_publish.Enabled = False
            chk_managed_on_publish.Text = "Managed by publishing (publishes pending)"
        End If
        chk_archived.Checked = n.archived
        ' The archived value is still loaded but the checkbox is always hidden, so it can't raise
        ' a change from this page.
        chk_archived.Visible = False

        If Not String.IsNullOrEmpty(n.menu_item_css) Then
            lht_menu_item_css.label = String.Format("<strong class='settingsSubTitle'>This is the menu item CSS class:</strong> <span>{0}</span>", HttpUtility.HtmlEncode(n.menu_item_css))
        End If
        lht_menu_item_css.Text = n.menu_item_css
        If Not String.IsNullOrEmpty(n.page_link_css) Then
            lht_page_link_css.label = String.Format("<strong class='settingsSubTitle'>This is the page link CSS class:</strong> <span>{0}</span>", HttpUtility.HtmlEncode(n.page_link_css))
        End If
        lht_page_link_css.Text = n.page_link_css
        If Not String.IsNullOrEmpty(n.link_title) Then
            lht_link_title.label = String.Format("<strong class='settingsSubTitle'>This is the link 'title' attribute:</strong> <span>{0}</span>", HttpUtility.HtmlEncode(n.link_title))
        End If
        lht_link_title.Text = n.link_title
        If Not String.IsNullOrEmpty(n.link_rel) Then
            lht_link_rel.label = String.Format("<strong class='settingsSubTitle'>This is the link 'rel' attribute:</strong> <span>{0}</span>", HttpUtility.HtmlEncode(n.link_rel))
        End If
        lht_link_rel.Text = n.link_rel
        If Not String.IsNullOrEmpty(n.page_anchor) Then
            lht_anchor_name.label = String.Format("<strong class='settingsSubTitle'>This can be used to name an anchor to this page:</strong> <span>{0}</span>", HttpUtility.HtmlEncode(n.page_anchor))
        End If
        lht_anchor_name.Text = n.page_anchor

        '++++++++++++++++++++++++++++++++
        '+++ Hide things From Groups +++
        If n.node_type_id <> NodeType.WebPage Then
            chk_managed_on_publish.Visible = False
            div_meta.Visible = False
            If Not (n.node_type_id = NodeType.LocalFile Or n.node_type_id = NodeType.ExternalUrl) Then
                'hide anchors
                div_anchor.Visible = False
            End If
        End If

        '++++++++++++++++++++++++++
        '+++ Groups and Tags +++
        rpt_groups.DataSource = n.groups
        ' Each item gets its name and delete argument in rpt_groups_ItemDataBound.
        rpt_groups.DataBind()
        ' An empty repeater is hidden rather than rendered with no items.
        If rpt_groups.Items.Count = 0 Then
            rpt_groups.Visible = False
        Else
            rpt_groups.Visible = True
        End If
        ' Only groups available to this node in the current root are offered for adding.
        lhddl_groups.dropdownlist.DataSource = Group.GetGroupsAvailableToNodeID(admin_root.root_id, n.node_id)
        lhddl_groups.dropdownlist.DataTextField = "name"
        lhddl_groups.dropdownlist.DataValueField = "group_id"
        ' DataBind on the wrapper control also binds its child controls, which includes the inner
        ' dropdown.
        lhddl_groups.DataBind()
        ' With no group left to add, the add control is hidden.
        If lhddl_groups.dropdownlist.Items.Count = 0 Then
            lhddl_groups.Visible = False
        Else
            lhddl_groups.Visible = True
        End If
        ' Tags are shown the same way as groups, and the repeater is hidden when there are none.
        rpt_tags.DataSource = n.tags
        rpt_tags.DataBind()
        If rpt_tags.Items.Count = 0 Then
            rpt_tags.Visible = False
        Else
            rpt_tags.Visible = True
        End If

    End Sub

#End Region

#Region "Status Events"

    ''' <summary>
    ''' Inverts display and saves it, except that the default node is always set back to displayed.
    ''' </summary>
    Protected Sub lb_display_toggle_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lb_display_toggle.Click
        Dim n As Node = admin_current_node
        If Not n.is_default_node Then
            n.display = Not n.display
        Else
            n.display = True
        End If
        n.Update()
        BindControl()
    End Sub

    Protected Sub lb_save_pd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lb_save_pd.Click
        Dim n As Node = admin_current_node
        ' Text that isn't a date leaves the stored date unchanged; the rebind then puts the stored
        ' date back into the textbox.
        If IsDate(txt_publish_date.Text) Then
            n.publish_date = DateTime.Parse(txt_publish_date.Text)
            n.Update()
        End If
        BindControl()
    End Sub

    ''' <summary>
    ''' One handler for all the status checkboxes, dispatched by lower-cased control ID. Most cases
    ''' just copy the checked state, and the node is saved once after the Select.
    ''' </summary>
    Protected Sub chk_CheckChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chk_display.CheckedChanged, chk_display_in_menus.CheckedChanged, chk_display_in_lists.CheckedChanged, chk_managed_on_publish.CheckedChanged, chk_archived.CheckedChanged
        ' Becomes True only when the managed-on-publish association steps succeed, and that
        ' chooses a full page refresh over a rebind.
        Dim success As Boolean = False
        Dim chk As CheckBox = sender
        Dim n As Node = admin_current_node
        Select Case chk.ID.ToLower
            Case "chk_display"
                ' The default node's display can't be cleared; unchecking saves True and the
                ' rebind restores the tick.
                If Not n.is_default_node Then
                    n.display = chk_display.Checked
                Else
                    n.display = True
                End If
            Case "chk_display_in_lists"
                n.display_in_lists = chk_display_in_lists.Checked
            Case "chk_display_in_menus"
                n.display_in_menus = chk_display_in_menus.Checked
            Case "chk_archived"
                n.archived = chk_archived.Checked
            Case "chk_managed_on_publish"
                ' Acts only on a real change, so the control copies don't run twice for the same
                ' state.
                If n.managed_on_publish <> chk_managed_on_publish.Checked Then
                    n.managed_on_publish = chk_managed_on_publish.Checked
                    ' Copy the current publish's controls to the working publish since it it about to become the 
                    ' working publish.
                    success = False
                    ' When turning management on, the current publish association is cleared
                    ' first, and the controls are then copied into the working publish. When
                    ' turning it off, the working controls are deleted first, and the current
                    ' association is then restored.
                    If n.managed_on_publish Then
                        ' The node was just overridden.
                        ' Take the controls from the current publish association and copy them to the working publish.
                        ' Current publish
                        success = NodeControl.SetCurrentPublishAssociation(n.node_id, False)
                        If Not success Then
                            ' An exception here stops the handler before n.Update, so the managed
                            ' flag set above isn't saved.
                            Throw New System.Exception("There was an error copying the current nodes controls to the working publish")
                        Else
                            ' Working publish
                            success = NodeControl.CopyCurrentPublishNodeControlsToWorkingPublish(n.node_id)
                            If Not success Then
                                Throw New System.Exception("There was an error copying the control settings to the working publish controls")
                            End If
                        End If
                    Else
                        ' The node was just unmanaged
                        ' Delete all of the controls for this node from the working publish.
                        ' And take the current publish controls and set it up as the working publish
                        ' Working publish
                        success = NodeControl.DeleteWorkingPublishNodeControls(n.node_id)
                        If Not success Then
                            Throw New System.Exception("There was an error deleted the current nodes controls from the working publish")
                        Else
                            ' Current publish
                            success = NodeControl.SetCurrentPublishAssociation(n.node_id, True)

                        End If
                    End If
                End If
        End Select
        ' Saves the flag for every case, including managed_on_publish, but only after the
        ' NodeControl steps have finished.
        n.Update()
        If success Then
            ' The publish state changed, so the whole page is refreshed instead of only this
            ' control.
            Groove.RefreshPage()
        Else
            BindControl()
        End If
    End Sub

#End Region

#Region "Controls"

#Region "Node Text Methods"
    ''' <summary>
    ''' One handler for all text settings, mapping each control ID to one node property. Text is
    ''' stored as entered; encoding happens only when BindControl builds the labels.
    ''' </summary>
    Protected Sub lht_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lht_page_title.Click, lht_meta_keywords.Click, lht_meta_description.Click, lht_meta_abstract.Click, lht_meta_author.Click, lht_meta_robots.Click, lht_meta_copyright.Click, lht_menu_item_css.Click, lht_page_link_css.Click, lht_link_title.Click, lht_link_rel.Click, lht_anchor_name.Click
        Dim lht As Controls.LabelHiddenTextbox = sender
        Dim n As Node = admin_current_node
        Select Case lht.ID.ToLower
            Case "lht_page_title"
                n.page_title = lht_page_title.Text

            Case "lht_meta_keywords"
                n.meta_keywords = lht_meta_keywords.Text

            Case "lht_meta_description"
                n.meta_description = lht_meta_description.Text

            Case "lht_meta_abstract"
                n.meta_abstract = lht_meta_abstract.Text

            Case "lht_meta_author"
                n.meta_author = lht_meta_author.Text

            Case "lht_meta_robots"
                n.meta_robots = lht_meta_robots.Text

            Case "lht_meta_copyright"
                n.meta_copyright = lht_meta_copyright.Text

            Case "lht_menu_item_css"
                n.menu_item_css = lht_menu_item_css.Text

            Case "lht_page_link_css"
                n.page_link_css = lht_page_link_css.Text

            Case "lht_link_title"
                n.link_title = lht_link_title.Text

            Case "lht_link_rel"
                n.link_rel = lht_link_rel.Text

            Case "lht_anchor_name"
                n.page_anchor = lht_anchor_name.Text

        End Select
        n.Update()
        BindControl()
    End Sub

    ''' <summary>
    ''' One handler for the settings dropdowns. The string SelectedValue is assigned to the id
    ''' properties through the language's implicit conversion.
    ''' </summary>
    Protected Sub lhddl_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lhddl_child_component.Click, lhddl_child_layout.Click, lhddl_child_sort.Click, lhddl_sitemap_url_priority.Click, lhddl_sitemap_change_frequency.Click
        Dim lhddl As Controls.LabelHiddenDropDownBox = sender
        Dim n As Node = admin_current_node
        Select Case lhddl.ID.ToLower
            Case "lhddl_child_component"
                n.child_component_id = lhddl_child_component.dropdownlist.SelectedValue
            Case "lhddl_child_layout"
                n.child_layout_node_id = lhddl_child_layout.dropdownlist.SelectedValue
            Case "lhddl_child_sort"
                n.child_sort_type_id = lhddl_child_sort.dropdownlist.SelectedValue
            Case "lhddl_sitemap_url_priority"
                ' Parsed with the invariant culture so that an item such as 0.7 reads as seven
                ' tenths whatever the server's decimal separator.
                n.sitemap_url_priority = Double.Parse(lhddl.dropdownlist.SelectedValue, Globalization.CultureInfo.InvariantCulture)
            Case "lhddl_sitemap_change_frequency"
                ' Only the first letter is stored, so Weekly is saved as W, which the Select Case
                ' in BindControl maps back.
                n.sitemap_change_frequency = lhddl.dropdownlist.SelectedValue.Substring(0, 1)
        End Select
        n.Update()
        BindControl()
    End Sub
#End Region

#Region "Imagery"
    ''' <summary>
    ''' Saves the entered path to the main image or the thumbnail, whichever CommandArgument
    ''' currently selects.
    ''' </summary>
    Protected Sub lht_change_image_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lht_change_image.Click
        Dim lht As Controls.LabelHiddenTextbox = sender
        Dim n As Node = admin_current_node
        ' Removes the http prefix plus this server's name, so a full address on this site such as
        ' that prefix followed by /img/a.jpg is stored as /img/a.jpg. Other addresses are kept as
        ' typed.
        lht.Text = lht.Text.Replace(String.Format("http://{0}", Groove.server_name), String.Empty)
        If lht_change_image.CommandArgument = "main_photo" Then
            n.main_photo = lht.Text
        Else
            n.thumbnail = lht.Text
        End If
        n.Update()
        BindControl()
    End Sub

    ''' <summary>
    ''' Only switches which image is shown and edited; nothing is saved, and BindControl redraws for
    ''' the new choice.
    ''' </summary>
    Protected Sub lb_view_image_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lb_view_image.Click
        If lht_change_image.CommandArgument = "main_photo" Then
            lht_change_image.CommandArgument = "thumbnail"
        Else
            lht_change_image.CommandArgument = "main_photo"
        End If
        BindControl()
    End Sub
#End Region

#Region "Groups and Tags"
    ''' <summary>
    ''' Header and footer items have no DataItem, so only data rows are filled.
    ''' </summary>
    Protected Sub rpt_groups_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles rpt_groups.ItemDataBound
        Dim g As Group = e.Item.DataItem
        If g IsNot Nothing Then
            Dim lbl As Label = e.Item.FindControl("lbl_group")
            lbl.Text = HttpUtility.HtmlEncode(g.name)

            Dim lb As LinkButton = e.Item.FindControl("lb_delete_group")
            ' The group id travels in CommandArgument to lb_delete_group_Click.
            lb.CommandArgument = g.group_id
        End If
    End Sub

    ''' <summary>
    ''' Adds the node to the group picked in the dropdown, and the rebind then refreshes both the
    ''' member list and the dropdown.
    ''' </summary>
    Protected Sub lhddl_groups_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lhddl_groups.Click
        Dim l As Controls.LabelHiddenDropDownBox = sender
        If l IsNot Nothing Then
            Group.InsertNodeIntoGroup(admin_current_node.node_id, l.dropdownlist.SelectedValue)
        End If
        BindControl()
    End Sub


    ''' <summary>
    ''' Reads the group id that rpt_groups_ItemDataBound placed in CommandArgument and removes this
    ''' node from that group.
    ''' </summary>
    Protected Sub lb_delete_group_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim lb As LinkButton = sender
        Dim group_id As Integer = lb.CommandArgument
        Group.DeleteNodeFromGroup(admin_current_node.node_id, group_id)
        BindControl()
    End Sub

    Protected Sub rpt_tags_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles rpt_tags.ItemDataBound
        Dim t As Tag = e.Item.DataItem
        If t IsNot Nothing Then
            Dim lbl As Label = e.Item.FindControl("lbl_tag")
            lbl.Text = HttpUtility.HtmlEncode(t.name)

            Dim lb As LinkButton = e.Item.FindControl("lb_delete_tag")
            ' The tag id travels in CommandArgument to lb_delete_tag_Click.
            lb.CommandArgument = t.tag_id
        End If
    End Sub

    ''' <summary>
    ''' The whole entered string is passed with the node's entity key to the Tag method, which takes
    ''' a delineated string. An empty entry is ignored, and the box is cleared either way.
    ''' </summary>
    Protected Sub lht_add_tag_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lht_add_tag.Click
        If Not String.IsNullOrEmpty(lht_add_tag.Text) Then
            Tag.UpdateTaggedEntityByDelineatedString(admin_root.root_id, lht_add_tag.Text, admin_current_node.entity_key, "n")
        End If
        lht_add_tag.Text = String.Empty
        BindControl()
    End Sub

    ''' <summary>
    ''' Removes one tag from the node's entity key, using the id put in CommandArgument by
    ''' rpt_tags_ItemDataBound.
    ''' </summary>
    Protected Sub lb_delete_tag_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim lb As LinkButton = sender
        Dim tag_id As Integer = lb.CommandArgument
        Tag.DeleteEntityTag(admin_current_node.entity_key, tag_id)
        BindControl()
    End Sub
#End Region

#End Region

End Class
End Namespace

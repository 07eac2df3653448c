Imports System.Web
Imports System.Text.RegularExpressions
Imports Alravia.Base
Imports Alravia.Core.DAL

Namespace BLL

''' <summary>
''' One page of the site tree (a web page, folder, external link, local file or layout). Single-node
''' cache keys start with "node_node_" and lists with "node_nodes_", so every node write purges
''' them all, together with the "node_nodes_group" and "node_nodes_theme" keys of Group and Theme,
''' by purging "node_node".
''' </summary>
Public Class Node
    Inherits BLL.NodeBase

    ''' <summary>
    ''' Backing fields for the Object Properties below. The constructor fills each of them through
    ''' its property.
    ''' </summary>
    Private _node_id As Integer
    Private _parent_id As Integer
    Private _root_id As Integer
    Private _node_type_id As Integer
    Private _component_id As Integer
    Private _child_layout_node_id As Integer
    Private _child_component_id As Integer
    Private _child_sort_type_id As Integer
    Private _master_template_id As Integer
    Private _theme_id As Integer
    Private _page_link_text As String
    Private _page_link_css As String
    Private _menu_item_text As String
    Private _menu_item_css As String
    Private _link_rel As String
    Private _link_title As String
    Private _page_anchor As String
    Private _short_description As String
    Private _page_title As String
    Private _meta_keywords As String
    Private _meta_description As String
    Private _meta_abstract As String
    Private _meta_author As String
    Private _meta_robots As String
    Private _meta_copyright As String
    Private _thumbnail As String
    Private _main_photo As String
    Private _publish_date As DateTime
    Private _external_url As String
    Private _external_target As String
    Private _display As Boolean
    Private _display_in_menus As Boolean
    Private _display_in_lists As Boolean
    Private _ssl As Boolean
    Private _sort_order As Integer
    Private _viewcount_historical As Integer
    Private _viewcount_today As Integer
    Private _viewcount_dailymax As Integer
    Private _level_in_tree As Integer
    Private _layout As Boolean
    Private _archived As Boolean
    ''' <summary>
    ''' Set to Guid.Empty in the record InsertNode builds. After the insert it is the value
    ''' GetCurrentNode matches against "permid" and the key the tags property looks up.
    ''' </summary>
    Private _entity_key As Guid
    Private _managed_on_publish As Boolean
    Private _slug As String
    ''' <summary>
    ''' Holds an app-relative, lower-cased path without the application path. GetVirtualPath adds
    ''' the application path in front.
    ''' </summary>
    Private _virtual_path_rewritten As String
    Private _sitemap_url_priority As Double
    Private _sitemap_change_frequency As String

#Region "Constructor"

    ''' <summary>
    ''' The 50 arguments are positional and follow the NodeDetails constructor order.
    ''' </summary>
    Public Sub New(ByVal node_id As Integer, ByVal parent_id As Integer, ByVal root_id As Integer, ByVal node_type_id As Integer, _
        ByVal component_id As Integer, ByVal child_layout_node_id As Integer, ByVal child_component_id As Integer, _
        ByVal child_sort_type_id As Integer, ByVal master_template_id As Integer, ByVal theme_id As Integer, _
        ByVal page_link_text As String, ByVal page_link_css As String, ByVal menu_item_text As String, ByVal menu_item_css As String, _
        ByVal link_rel As String, ByVal link_title As String, ByVal page_anchor As String, ByVal short_description As String, _
        ByVal page_title As String, ByVal meta_keywords As String, ByVal meta_description As String, ByVal meta_abstract As String, _
        ByVal meta_author As String, ByVal meta_robots As String, ByVal meta_copyright As String, ByVal thumbnail As String, _
        ByVal main_photo As String, ByVal publish_date As DateTime, ByVal external_url As String, ByVal external_target As String, _
        ByVal display As Boolean, ByVal display_in_menus As Boolean, ByVal display_in_lists As Boolean, ByVal ssl As Boolean, _
        ByVal sort_order As Integer, ByVal viewcount_historical As Integer, ByVal viewcount_today As Integer, _
        ByVal viewcount_dailymax As Integer, ByVal level_in_tree As Integer, ByVal layout As Boolean, ByVal archived As Boolean, _
        ByVal entity_key As Guid, ByVal managed_on_publish As Boolean, ByVal slug As String, ByVal virtual_path_rewritten As String, _
        ByVal sitemap_url_priority As Double, ByVal sitemap_change_frequency As String, _
        ByVal created_date As DateTime, ByVal last_modified_date As DateTime, ByVal last_modified_by As String)

        ' Every assignment goes through a public property, and each setter stores straight into
        ' its backing field, so the order of these lines carries no dependency between fields.
        Me.node_id = node_id
        Me.parent_id = parent_id
        Me.root_id = root_id
        Me.node_type_id = node_type_id
        Me.component_id = component_id
        Me.child_layout_node_id = child_layout_node_id
        Me.child_component_id = child_component_id
        Me.child_sort_type_id = child_sort_type_id
        Me.master_template_id = master_template_id
        Me.theme_id = theme_id
        Me.page_link_text = page_link_text
        Me.page_link_css = page_link_css
        Me.menu_item_text = menu_item_text
        Me.menu_item_css = menu_item_css
        Me.link_rel = link_rel
        Me.link_title = link_title
        Me.page_anchor = page_anchor
        Me.short_description = short_description
        Me.page_title = page_title
        Me.meta_keywords = meta_keywords
        Me.meta_description = meta_description
        Me.meta_abstract = meta_abstract
        Me.meta_author = meta_author
        Me.meta_robots = meta_robots
        Me.meta_copyright = meta_copyright
        Me.thumbnail = thumbnail
        Me.main_photo = main_photo
        Me.publish_date = publish_date
        Me.external_url = external_url
        Me.external_target = external_target
        Me.display = display
        Me.display_in_menus = display_in_menus
        Me.display_in_lists = display_in_lists
        Me.ssl = ssl
        Me.sort_order = sort_order
        Me.viewcount_historical = viewcount_historical
        Me.viewcount_today = viewcount_today
        Me.viewcount_dailymax = viewcount_dailymax
        Me.level_in_tree = level_in_tree
        Me.layout = layout
        Me.archived = archived
        Me.entity_key = entity_key
        Me.managed_on_publish = managed_on_publish
        Me.slug = slug
        Me.virtual_path_rewritten = virtual_path_rewritten
        Me.sitemap_url_priority = sitemap_url_priority
        Me.sitemap_change_frequency = sitemap_change_frequency
        ' created_date, last_modified_date and last_modified_by are not declared in this class, so
        ' these three assignments set inherited members.
        Me.created_date = created_date
        Me.last_modified_date = last_modified_date
        Me.last_modified_by = last_modified_by

    End Sub

#End Region

#Region "SELECT Methods"

    ''' <summary>
    ''' Nothing when no node has the id. A Nothing result is never cached, so an unknown id goes
    ''' back to the provider on every call.
    ''' </summary>
    Public Shared Function GetNode(ByVal node_id As Integer) As Node
        ' There is one entry per id, e.g. node 42 is held under "node_node_42".
        Dim key As String = "node_node_" & node_id.ToString()
        Dim obj As Node = Nothing
        ' When caching is off the test fails, so every call reaches the provider, and the result
        ' is still handed to CacheData.
        If ProviderSettings.EnableCaching And Not BizObject.Cache(key) Is Nothing Then
            obj = DirectCast(BizObject.Cache(key), Node)
        Else
            ' GetNodeFromNodeDetails turns a Nothing record into Nothing, so an unknown id comes
            ' back as Nothing from here.
            obj = GetNodeFromNodeDetails(CoreProvider.Node().GetNode(node_id))
            CacheData(key, obj)
        End If
        Return obj
    End Function

    Private Shared Function GetNodeByEntityKey(ByVal entity_key As Guid) As Node
        ' This key space is separate from GetNode's, so the same node fetched by id and by entity
        ' key is held twice. Both keys start with "node_node", so a node write clears both.
        Dim key As String = "node_node_key_" & entity_key.ToString()
        Dim obj As Node = Nothing
        If ProviderSettings.EnableCaching And Not BizObject.Cache(key) Is Nothing Then
            obj = DirectCast(BizObject.Cache(key), Node)
        Else
            ' Being Private, this lookup is reached only through GetCurrentNode's "permid" branch.
            obj = GetNodeFromNodeDetails(CoreProvider.Node().GetNodeByEntityKey(entity_key))
            CacheData(key, obj)
        End If
        Return obj
    End Function

    ''' <summary>
    ''' The node named by the request: "node" (an id, as UrlRewrite and the admin pages pass it) is
    ''' tried first, then "permid" (the node's entity_key). A missing or malformed value gives
    ''' Nothing.
    ''' </summary>
    Public Shared Function GetCurrentNode() As Node
        ' This needs a live request. Outside one, HttpContext.Current is Nothing and this line
        ' throws.
        Dim query As Specialized.NameValueCollection = HttpContext.Current.Request.QueryString
        Dim node_id As Integer = 0
        ' A missing "node" key gives Nothing, which TryParse rejects just as it rejects "abc" or a
        ' value outside the Integer range, and then "permid" is tried. Any value that parses, even
        ' "node=0", returns at once without looking at "permid".
        If Integer.TryParse(query("node"), node_id) Then
            Return GetNode(node_id)
        End If
        Dim entity_key As Guid = Guid.Empty
        ' Only reached when "node" failed to parse. A "permid" that is not a GUID falls through to
        ' Nothing.
        If Guid.TryParse(query("permid"), entity_key) Then
            Return GetNodeByEntityKey(entity_key)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' UrlRewrite passes the app-relative path upper-cased ("/ABOUT.ASPX") while paths are stored
    ''' lower-cased ("/about.aspx"), so the provider's comparison must ignore case.
    ''' </summary>
    Public Shared Function GetNodeByVirtualPathRewritten(ByVal root_id As Integer, ByVal virtual_path_rewritten As String) As Node
        ' Lower-casing the key makes "/ABOUT.ASPX" and "/about.aspx" share one entry per root,
        ' e.g. "node_node_path_1_/about.aspx". A Nothing path throws here at ToLower.
        Dim key As String = "node_node_path_" & root_id.ToString() & "_" & virtual_path_rewritten.ToLower
        Dim obj As Node = Nothing
        If ProviderSettings.EnableCaching And Not BizObject.Cache(key) Is Nothing Then
            obj = DirectCast(BizObject.Cache(key), Node)
        Else
            ' The provider receives the path in the case the caller gave, not the lower-cased key
            ' form.
            obj = GetNodeFromNodeDetails(CoreProvider.Node().GetNodeByVirtualPathRewritten(root_id, virtual_path_rewritten))
            CacheData(key, obj)
        End If
        Return obj
    End Function

    Public Shared Function GetNodes(ByVal root_id As Integer, Optional ByVal include_layouts As Boolean = False) As List(Of Node)
        ' Boolean.ToString gives "True" or "False", e.g. "node_nodes_root_3_layouts_False", so the
        ' lists with and without layouts are cached apart.
        Dim key As String = "node_nodes_root_" & root_id.ToString() & "_layouts_" & include_layouts.ToString()
        Dim obj As List(Of Node) = Nothing
        If ProviderSettings.EnableCaching And Not BizObject.Cache(key) Is Nothing Then
            obj = DirectCast(BizObject.Cache(key), List(Of Node))
        Else
            obj = GetNodeCollectionFromNodeDetailsList(CoreProvider.Node().GetNodes(root_id, include_layouts))
            CacheData(key, obj)
        End If
        Return obj
    End Function

    Public Shared Function GetLayoutNodes(ByVal root_id As Integer) As List(Of Node)
        ' Kept under its own key, apart from both GetNodes entries for the same root.
        Dim key As String = "node_nodes_layouts_root_" & root_id.ToString()
        Dim obj As List(Of Node) = Nothing
        If ProviderSettings.EnableCaching And Not BizObject.Cache(key) Is Nothing Then
            obj = DirectCast(BizObject.Cache(key), List(Of Node))
        Else
            obj = GetNodeCollectionFromNodeDetailsList(CoreProvider.Node().GetNodeLayouts(root_id))
            CacheData(key, obj)
        End If
        Return obj
    End Function

    ''' <summary>
    ''' Children of a node in the order its stored child_sort_type_id gives; archived children are
    ''' left out.
    ''' </summary>
    Public Shared Function GetChildNodes(ByVal node_id As Integer) As List(Of Node)
        ' The sort type is not an argument here, so the key needs only the node id. The
        ' child_nodes property reads through this entry.
        Dim key As String = "node_nodes_children_" & node_id.ToString()
        Dim obj As List(Of Node) = Nothing
        If ProviderSettings.EnableCaching And Not BizObject.Cache(key) Is Nothing Then
            obj = DirectCast(BizObject.Cache(key), List(Of Node))
        Else
            obj = GetNodeCollectionFromNodeDetailsList(CoreProvider.Node().GetChildNodes(node_id))
            CacheData(key, obj)
        End If
        Return obj
    End Function

    ''' <summary>
    ''' node_id 0 lists the root's top level (no parent, no layouts).
    ''' </summary>
    Public Shared Function GetChildNodes(ByVal root_id As Integer, ByVal node_id As Integer, ByVal child_sort_type_id As Integer) As List(Of Node)
        ' All three arguments go into the key, so the same parent listed with two sort types is
        ' cached twice, e.g. "node_nodes_children_root_1_node_0_sort_2".
        Dim key As String = "node_nodes_children_root_" & root_id.ToString() & "_node_" & node_id.ToString() & "_sort_" & child_sort_type_id.ToString()
        Dim obj As List(Of Node) = Nothing
        If ProviderSettings.EnableCaching And Not BizObject.Cache(key) Is Nothing Then
            obj = DirectCast(BizObject.Cache(key), List(Of Node))
        Else
            obj = GetNodeCollectionFromNodeDetailsList(CoreProvider.Node().GetChildNodes(root_id, node_id, child_sort_type_id))
            CacheData(key, obj)
        End If
        Return obj
    End Function

    Public Shared Function GetNodesByLevelInTree(ByVal root_id As Integer, ByVal level_in_tree As Integer) As List(Of Node)
        ' One list per root and level, matched against the level_in_tree the insert procedure
        ' stored.
        Dim key As String = "node_nodes_level_root_" & root_id.ToString() & "_level_" & level_in_tree.ToString()
        Dim obj As List(Of Node) = Nothing
        If ProviderSettings.EnableCaching And Not BizObject.Cache(key) Is Nothing Then
            obj = DirectCast(BizObject.Cache(key), List(Of Node))
        Else
            obj = GetNodeCollectionFromNodeDetailsList(CoreProvider.Node().GetNodesByLevelInTree(root_id, level_in_tree))
            CacheData(key, obj)
        End If
        Return obj
    End Function

    ''' <summary>
    ''' The path from the top level down to the node itself, e.g. [About, Team, Jane] for Jane. An
    ''' unknown id gives an empty list.
    ''' </summary>
    Public Shared Function GetNodeBreadCrumb(ByVal node_id As Integer) As List(Of Node)
        ' Each step is one GetNode lookup, cached when caching is on. The walk ends when
        ' parent_node gives Nothing: at a top-level node, or at a parent id that no longer
        ' resolves.
        Dim crumbs As New List(Of Node)
        Dim n As Node = GetNode(node_id)
        While n IsNot Nothing
            ' Inserting at the front keeps the order top-down. For Jane: [Jane], then [Team,
            ' Jane], then [About, Team, Jane].
            crumbs.Insert(0, n)
            n = n.parent_node
        End While
        Return crumbs
    End Function

    Public Shared Function GetNodesByMasterTemplate(ByVal master_template_id As Integer) As List(Of Node)
        Dim key As String = "node_nodes_mastertemplate_" & master_template_id.ToString()
        Dim obj As List(Of Node) = Nothing
        If ProviderSettings.EnableCaching And Not BizObject.Cache(key) Is Nothing Then
            obj = DirectCast(BizObject.Cache(key), List(Of Node))
        Else
            obj = GetNodeCollectionFromNodeDetailsList(CoreProvider.Node().GetNodesByMasterTemplate(master_template_id))
            CacheData(key, obj)
        End If
        Return obj
    End Function

    Public Shared Function GetNodesManagedByPublish(ByVal root_id As Integer) As List(Of Node)
        ' Cached per root like the other lists. managed_on_publish travels in Update's record, and
        ' a successful or failed Update purges this entry with the rest.
        Dim key As String = "node_nodes_managed_root_" & root_id.ToString()
        Dim obj As List(Of Node) = Nothing
        If ProviderSettings.EnableCaching And Not BizObject.Cache(key) Is Nothing Then
            obj = DirectCast(BizObject.Cache(key), List(Of Node))
        Else
            obj = GetNodeCollectionFromNodeDetailsList(CoreProvider.Node().GetNodesManagedByPublish(root_id))
            CacheData(key, obj)
        End If
        Return obj
    End Function

    ''' <summary>
    ''' Not cached: which nodes a publish holds changes with node control writes, which purge only
    ''' the "nodecontrol_" keys.
    ''' </summary>
    Public Shared Function GetNodesByPendingPublish(ByVal publish_id As Integer) As List(Of Node)
        ' Each call goes to the provider.
        Return GetNodeCollectionFromNodeDetailsList(CoreProvider.Node().GetNodesByPendingPublish(publish_id))
    End Function

    Public Shared Function GetMostRecentlyUpdatedNodes(ByVal root_id As Integer, ByVal return_count As Integer) As List(Of Node)
        ' return_count is part of the key, so asking for 5 and for 10 caches two separate lists.
        Dim key As String = "node_nodes_recent_root_" & root_id.ToString() & "_count_" & return_count.ToString()
        Dim obj As List(Of Node) = Nothing
        If ProviderSettings.EnableCaching And Not BizObject.Cache(key) Is Nothing Then
            obj = DirectCast(BizObject.Cache(key), List(Of Node))
        Else
            obj = GetNodeCollectionFromNodeDetailsList(CoreProvider.Node().GetMostRecentlyUpdatedNodes(root_id, return_count))
            CacheData(key, obj)
        End If
        Return obj
    End Function

    Public Shared Function GetNodeCount(ByVal root_id As Integer) As Integer
        Dim key As String = "node_nodes_count_root_" & root_id.ToString()
        Dim obj As Integer = 0
        If ProviderSettings.EnableCaching And Not BizObject.Cache(key) Is Nothing Then
            ' The cached value is a boxed Integer that CInt unboxes. A stored count of 0 is still
            ' a non-Nothing entry, so it is served as a hit, unlike a Nothing node.
            obj = CInt(BizObject.Cache(key))
        Else
            obj = CoreProvider.Node().GetNodeCount(root_id)
            CacheData(key, obj)
        End If
        Return obj
    End Function

    ''' <summary>
    ''' How many nodes name this layout as their child_layout_node_id.
    ''' </summary>
    Public Shared Function GetNodesUseLayoutCount(ByVal node_id As Integer) As Integer
        ' This is one entry per layout id. The can_be_deleted property does not read it; it asks
        ' the provider directly.
        Dim key As String = "node_nodes_uselayout_" & node_id.ToString()
        Dim obj As Integer = 0
        If ProviderSettings.EnableCaching And Not BizObject.Cache(key) Is Nothing Then
            obj = CInt(BizObject.Cache(key))
        Else
            obj = CoreProvider.Node().GetNodesUseLayoutCount(node_id)
            CacheData(key, obj)
        End If
        Return obj
    End Function

#End Region

#Region "INSERT, UPDATE, DELETE Methods"

    ''' <summary>
    ''' Returns the new node_id. The 38 arguments are positional and not in NodeDetails order:
    ''' master_template_id comes before child_layout_node_id, page_title follows page_anchor,
    ''' short_description follows external_target, and archived and slug follow layout. The insert
    ''' procedure sets sort_order (first under a parent sorted ManualNodesInsertedFirst, else last),
    ''' level_in_tree, entity_key and the view counts itself and does not store archived. Afterwards
    ''' the node gets its virtual_path_rewritten.
    ''' </summary>
    Public Shared Function InsertNode(ByVal parent_id As Integer, ByVal root_id As Integer, ByVal node_type_id As Integer, _
        ByVal component_id As Integer, ByVal master_template_id As Integer, ByVal child_layout_node_id As Integer, _
        ByVal child_component_id As Integer, ByVal child_sort_type_id As Integer, ByVal theme_id As Integer, _
        ByVal page_link_text As String, ByVal page_link_css As String, ByVal menu_item_text As String, ByVal menu_item_css As String, _
        ByVal link_rel As String, ByVal link_title As String, ByVal page_anchor As String, ByVal page_title As String, _
        ByVal meta_keywords As String, ByVal meta_description As String, ByVal meta_abstract As String, ByVal meta_author As String, _
        ByVal meta_robots As String, ByVal meta_copyright As String, ByVal thumbnail As String, ByVal main_photo As String, _
        ByVal publish_date As DateTime, ByVal external_url As String, ByVal external_target As String, ByVal short_description As String, _
        ByVal display As Boolean, ByVal display_in_menus As Boolean, ByVal display_in_lists As Boolean, ByVal ssl As Boolean, _
        ByVal layout As Boolean, ByVal archived As Boolean, ByVal slug As String, _
        ByVal sitemap_url_priority As Double, ByVal sitemap_change_frequency As String) As Integer

        ' The id is 0 because the procedure assigns one. sort_order, the three view counts and
        ' level_in_tree are 0, entity_key is Guid.Empty, managed_on_publish is False and the path
        ' is empty, since the procedure or the path step after it supplies these. The two Nothing
        ' dates are DateTime's default. ConvertNullToEmptyString makes Nothing strings reach the
        ' provider as empty strings.
        Dim record As New NodeDetails(0, parent_id, root_id, node_type_id, component_id, child_layout_node_id, _
            child_component_id, child_sort_type_id, master_template_id, theme_id, _
            BizObject.ConvertNullToEmptyString(page_link_text), BizObject.ConvertNullToEmptyString(page_link_css), _
            BizObject.ConvertNullToEmptyString(menu_item_text), BizObject.ConvertNullToEmptyString(menu_item_css), _
            BizObject.ConvertNullToEmptyString(link_rel), BizObject.ConvertNullToEmptyString(link_title), _
            BizObject.ConvertNullToEmptyString(page_anchor), BizObject.ConvertNullToEmptyString(short_description), _
            BizObject.ConvertNullToEmptyString(page_title), BizObject.ConvertNullToEmptyString(meta_keywords), _
            BizObject.ConvertNullToEmptyString(meta_description), BizObject.ConvertNullToEmptyString(meta_abstract), _
            BizObject.ConvertNullToEmptyString(meta_author), BizObject.ConvertNullToEmptyString(meta_robots), _
            BizObject.ConvertNullToEmptyString(meta_copyright), BizObject.ConvertNullToEmptyString(thumbnail), _
            BizObject.ConvertNullToEmptyString(main_photo), publish_date, _
            BizObject.ConvertNullToEmptyString(external_url), BizObject.ConvertNullToEmptyString(external_target), _
            display, display_in_menus, display_in_lists, ssl, 0, 0, 0, 0, 0, layout, archived, Guid.Empty, False, _
            BizObject.ConvertNullToEmptyString(slug), String.Empty, sitemap_url_priority, _
            BizObject.ConvertNullToEmptyString(sitemap_change_frequency), Nothing, Nothing, BizObject.CurrentUserName)

        ' Any value above 0 is treated as the new id. The path step below runs only in that case.
        Dim node_id As Integer = CoreProvider.Node().InsertNode(record)
        ' Purged straight after the insert whatever its result, so cached child lists, counts and
        ' level lists include the new node on their next read.
        BizObject.PurgeCacheItems("node_node")

        If node_id > 0 Then
            ' Reloads the node so the values the procedure filled in are present. If no node comes
            ' back, the path stays empty until GetVirtualPath builds one on first use.
            Dim n As Node = GetNode(node_id)
            ' The path walks the stored parents through GetNode, so it can only be built once the
            ' row exists. True writes the path and purges the node caches a second time.
            If n IsNot Nothing Then n.ConstructVirtualPathRewritten(True)
        End If

        Return node_id
    End Function

    ''' <summary>
    ''' Adds a top-level page built from the root's child layout. Returns 0 when the root has no
    ''' such layout.
    ''' </summary>
    Public Shared Function InsertRootLevelNode(ByVal root_id As Integer, ByVal menu_item_text As String) As Integer
        ' An unknown root returns 0 before any layout is read.
        Dim r As Root = BLL.Root.GetRoot(root_id)
        If r Is Nothing Then Return 0
        ' parent_id 0 makes the page top-level. component 0 lets SpawnNode take the layout's
        ' component, and a Nothing page_link_text becomes the menu text.
        Return SpawnNode(root_id, 0, r.child_layout_node_id, 0, menu_item_text, Nothing)
    End Function

    ''' <summary>
    ''' Adds a page under this node, built from this node's child layout and component. An empty
    ''' page_link_text takes the menu text. Returns the new node_id, or 0 when the layout is missing.
    ''' </summary>
    Public Function SpawnChildNode(ByVal menu_item_text As String, ByVal page_link_text As String) As Integer
        ' The new page goes into this node's root. When child_component_id is 0, SpawnNode falls
        ' back to the layout's component.
        Return SpawnNode(root_id, node_id, child_layout_node_id, child_component_id, menu_item_text, page_link_text)
    End Function

    ''' <summary>
    ''' The layout supplies the master template, theme and the new page's own child settings; a
    ''' layout without a child layout of its own becomes the child layout (as for the first "Home"
    ''' page). The layout's controls are then copied onto the page.
    ''' </summary>
    Private Shared Function SpawnNode(ByVal root_id As Integer, ByVal parent_id As Integer, ByVal layout_node_id As Integer, _
        ByVal component_id As Integer, ByVal menu_item_text As String, ByVal page_link_text As String) As Integer

        ' A layout id of 0, or one that no longer exists, returns 0 with no insert and no control
        ' copy.
        Dim layout_node As Node = GetNode(layout_node_id)
        If layout_node Is Nothing Then Return 0

        ' An explicit component wins. SpawnChildNode with child_component_id 7 keeps 7; with 0 it
        ' takes the layout's component.
        If component_id = 0 Then component_id = layout_node.component_id
        Dim child_layout_node_id As Integer = layout_node.child_layout_node_id
        ' Example: spawning from layout 12, whose child_layout_node_id is 0, gives the new page 12
        ' as its child layout. Its own children are then built from layout 12 again.
        If child_layout_node_id = 0 Then child_layout_node_id = layout_node.node_id
        If String.IsNullOrEmpty(page_link_text) Then page_link_text = menu_item_text

        ' By position, the new page is a WebPage shown in menus and lists, not SSL, not a layout
        ' and not archived. It is linked and titled by the menu text and published today, with
        ' sitemap priority 0.5 and frequency "m". Its slug is Nothing, so its path comes from the
        ' menu text: "Our Team" under "/about.aspx" gives "/about/our-team.aspx".
        Dim new_node_id As Integer = InsertNode(parent_id, root_id, NodeType.WebPage, component_id, layout_node.master_template_id, _
            child_layout_node_id, layout_node.child_component_id, layout_node.child_sort_type_id, layout_node.theme_id, _
            page_link_text, Nothing, menu_item_text, Nothing, Nothing, Nothing, Nothing, menu_item_text, _
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, _
            Date.Today, Nothing, Nothing, Nothing, True, True, True, False, False, False, Nothing, 0.5, "m")

        If new_node_id > 0 Then
            ' Controls are copied from the layout that was spawned from, not from the child layout
            ' handed to the new page. This runs only after a successful insert.
            NodeControl.CopyLayoutNodeControlsToNewlySpawnedNode(layout_node.node_id, new_node_id)
        End If

        Return new_node_id
    End Function

    ''' <summary>
    ''' Saves every field, including virtual_path_rewritten, which the update procedure does not
    ''' take and is written separately. The node caches are purged even when the update fails, so
    ''' an edited cached copy is not served afterwards.
    ''' </summary>
    Public Function Update() As Boolean
        ' The record sends this object's current values for every field, including those the
        ' insert procedure set. It stamps last_modified_date with DateTime.Now and the current
        ' user name; created_date passes through unchanged.
        Dim record As New NodeDetails(node_id, parent_id, root_id, node_type_id, component_id, child_layout_node_id, _
            child_component_id, child_sort_type_id, master_template_id, theme_id, _
            BizObject.ConvertNullToEmptyString(page_link_text), BizObject.ConvertNullToEmptyString(page_link_css), _
            BizObject.ConvertNullToEmptyString(menu_item_text), BizObject.ConvertNullToEmptyString(menu_item_css), _
            BizObject.ConvertNullToEmptyString(link_rel), BizObject.ConvertNullToEmptyString(link_title), _
            BizObject.ConvertNullToEmptyString(page_anchor), BizObject.ConvertNullToEmptyString(short_description), _
            BizObject.ConvertNullToEmptyString(page_title), BizObject.ConvertNullToEmptyString(meta_keywords), _
            BizObject.ConvertNullToEmptyString(meta_description), BizObject.ConvertNullToEmptyString(meta_abstract), _
            BizObject.ConvertNullToEmptyString(meta_author), BizObject.ConvertNullToEmptyString(meta_robots), _
            BizObject.ConvertNullToEmptyString(meta_copyright), BizObject.ConvertNullToEmptyString(thumbnail), _
            BizObject.ConvertNullToEmptyString(main_photo), publish_date, _
            BizObject.ConvertNullToEmptyString(external_url), BizObject.ConvertNullToEmptyString(external_target), _
            display, display_in_menus, display_in_lists, ssl, sort_order, viewcount_historical, viewcount_today, _
            viewcount_dailymax, level_in_tree, layout, archived, entity_key, managed_on_publish, _
            BizObject.ConvertNullToEmptyString(slug), BizObject.ConvertNullToEmptyString(virtual_path_rewritten), _
            sitemap_url_priority, BizObject.ConvertNullToEmptyString(sitemap_change_frequency), _
            created_date, DateTime.Now, BizObject.CurrentUserName)

        Dim success As Boolean = CoreProvider.Node().UpdateNode(record)
        If success Then
            ' This writes the path already held by the object. Call
            ' ConstructVirtualPathRewritten(False) before Update when slug, menu text, parent or
            ' layout changed, or the old path is written again. The paths of descendants, which
            ' contain this node's segment, are not rebuilt here.
            CoreProvider.Node().UpdateNodeVirtualPathRewritten(node_id, record.virtual_path_rewritten)
        End If

        BizObject.PurgeCacheItems("node_node")
        Return success
    End Function

    Public Function Delete() As Boolean
        ' DeleteNode does the purging. On success node_id is reset to 0, so this object no longer
        ' names the removed row.
        Dim success As Boolean = DeleteNode(node_id)
        If success Then node_id = 0
        Return success
    End Function

    ''' <summary>
    ''' Also purges the node control and group caches, since the node's controls and group
    ''' memberships go with it.
    ''' </summary>
    Public Shared Function DeleteNode(ByVal node_id As Integer) As Boolean
        Dim success As Boolean = CoreProvider.Node().DeleteNode(node_id)

        If success Then
            ' The event carries the entity name "Node" and the id. It is raised only after the
            ' provider reports success.
            Dim record As New RecordDeletedEvent("Node", node_id, Nothing)
            record.Raise()
        End If

        ' The three purges run whether or not the delete succeeded.
        BizObject.PurgeCacheItems("node_node")
        BizObject.PurgeCacheItems("nodecontrol_nodecontrol")
        BizObject.PurgeCacheItems("group_group")
        Return success
    End Function

    ''' <summary>
    ''' Sets theme_id on every node of the root, or only under parent_id when it is not 0.
    ''' </summary>
    Public Shared Function UpdateNodeThemes(ByVal root_id As Integer, ByVal theme_id As Integer, Optional ByVal parent_id As Integer = 0) As Boolean
        ' The provider changes the rows in one call with the current user as modifier, without a
        ' per-node Update. Cached nodes carry theme_id, hence the purge afterwards.
        Dim success As Boolean = CoreProvider.Node().UpdateNodeThemes(root_id, theme_id, BizObject.CurrentUserName, parent_id)
        BizObject.PurgeCacheItems("node_node")
        Return success
    End Function

    ''' <summary>
    ''' The two lists are index-aligned: nodes(i) gets sort_orders(i). Only nodes whose order
    ''' changes are saved. Returns False when any save fails.
    ''' </summary>
    Public Shared Function SyncListSortOrderToList(ByVal nodes As List(Of Node), ByVal sort_orders As List(Of Integer)) As Boolean
        Dim success As Boolean = True
        ' sort_orders needs at least nodes.Count items. Otherwise the List indexer throws
        ' ArgumentOutOfRangeException part way, after the earlier nodes have already been saved.
        For i As Integer = 0 To nodes.Count - 1
            ' Example: nodes with orders 1, 2, 3 and sort_orders 2, 1, 3 save only the first two
            ' nodes; the third is skipped.
            If nodes(i).sort_order <> sort_orders(i) Then
                nodes(i).sort_order = sort_orders(i)
                ' A failed save does not stop the loop, so every changed node is tried. Each
                ' Update purges the node caches on its own.
                If Not nodes(i).Update() Then success = False
            End If
        Next
        Return success
    End Function

    Public Function IncrementViewcount() As Boolean
        ' The provider receives the root id with the node id. This object's viewcount fields are
        ' not changed here, and no cache is purged.
        Return CoreProvider.Node().IncrementViewcount(root_id, node_id)
    End Function

#End Region

#Region "Virtual Path Methods"

    ''' <summary>
    ''' Makes a name safe for a URL or file name, in the steps of the provider's
    ''' SafeSEODirectoryName but keeping dots, so that file names keep their extensions: "&amp;"
    ''' becomes "And", apostrophes go, commas become hyphens, slashes spaces, and spaces hyphens.
    ''' "Rock &amp; Roll" gives "Rock-And-Roll". value must not be Nothing.
    ''' </summary>
    Public Shared Function UrlRewriteVirtualPathEncoder(ByVal value As String) As String
        ' Order matters: "&" becomes "And" before spaces turn into hyphens, and slashes become
        ' spaces first so they end as hyphens. "Tom's Shop, Main/North" gives
        ' "Toms-Shop--Main-North", keeping the double hyphen. The small-word replacements are
        ' case-sensitive and match only a word with a space on each side, e.g. "Out of Time" gives
        ' "Out-Of-Time".
        Return value.Replace("&", "And") _
            .Replace("'", "") _
            .Replace(",", "-") _
            .Replace("/", " ") _
            .Replace("\", " ") _
            .Replace(" of ", " Of ") _
            .Replace(" the ", " The ") _
            .Replace(" in ", " In ") _
            .Replace(" and ", " And ") _
            .Replace(" ", "-")
    End Function

    ''' <summary>
    ''' Builds the lower-cased path "/{ancestor}/.../{node}.aspx" from each node's slug, or its
    ''' menu text when the slug is empty, e.g. "/about-us/our-team.aspx". Characters other than
    ''' letters, digits, "_" and "-" are dropped. Layout nodes go under "/layouts/" so they never
    ''' take a page's path. With save, the path is written at once; otherwise Update writes it.
    ''' </summary>
    Public Sub ConstructVirtualPathRewritten(ByVal save As Boolean)
        ' Segments are gathered from this node upward and inserted at the front, so the list ends
        ' up ordered from the top level down.
        Dim segments As New List(Of String)
        Dim n As Node = Me
        While n IsNot Nothing
            ' This node contributes its current in-memory slug and menu text. Ancestors contribute
            ' the stored or cached copies GetNode returns.
            Dim name As String = n.slug
            If String.IsNullOrEmpty(name) Then name = n.menu_item_text
            name = UrlRewriteVirtualPathEncoder(BizObject.ConvertNullToEmptyString(name))
            ' Dots are removed here, after encoding. A slug "v2.0 notes" is encoded to
            ' "v2.0-notes" and ends as "v20-notes".
            segments.Insert(0, Regex.Replace(name, "[^\w\-]", String.Empty))
            ' The walk stops at a top-level node or at a parent id GetNode cannot resolve.
            If n.parent_id > 0 Then n = GetNode(n.parent_id) Else n = Nothing
        End While
        ' Only this node's own layout flag is checked. A layout "Standard Page" with no parent
        ' gives "/layouts/standard-page.aspx".
        If layout Then segments.Insert(0, "layouts")

        ' Example: segments ["About-Us", "Our-Team"] join to "/About-Us/Our-Team.aspx", then
        ' lower-case to "/about-us/our-team.aspx".
        virtual_path_rewritten = String.Format("/{0}.aspx", String.Join("/", segments)).ToLower

        If save Then
            ' Only the path column is written; the object's other fields stay unsaved. The purge
            ' stops GetNode and GetNodeByVirtualPathRewritten from serving the old path.
            CoreProvider.Node().UpdateNodeVirtualPathRewritten(node_id, virtual_path_rewritten)
            BizObject.PurgeCacheItems("node_node")
        End If
    End Sub

    ''' <summary>
    ''' The public path including the application path: "/" for the root's default node, otherwise
    ''' the rewritten path, e.g. "/cms/about.aspx" under "/cms". A node stored without a path gets
    ''' one built and saved here: BasePage redirects "?node=" requests to this path, so a
    ''' "default.aspx?node=" answer would redirect to itself.
    ''' </summary>
    Public Function GetVirtualPath() As String
        ' ApplicationPath is "/" at the site root and e.g. "/cms" in a virtual directory. Blanking
        ' "/" avoids producing "//about.aspx".
        Dim app_path As String = HttpContext.Current.Request.ApplicationPath
        If String.Equals(app_path, "/") Then app_path = String.Empty

        ' The default node always yields the application root, e.g. "/cms/", whatever path it has
        ' stored.
        If is_default_node Then Return app_path & "/"
        ' On this branch a read triggers a database write and a cache purge.
        If String.IsNullOrEmpty(virtual_path_rewritten) Then ConstructVirtualPathRewritten(True)
        Return app_path & virtual_path_rewritten
    End Function

    ''' <summary>
    ''' server_name is a host (with port if needed) and query is appended as given, e.g.
    ''' ("example.com", "") gives "http://example.com/about.aspx".
    ''' </summary>
    Public Function GetURI(ByVal server_name As String, ByVal query As String) As Uri
        Return New Uri(String.Format("http://{0}{1}{2}", server_name, GetVirtualPath(), query))
    End Function

    ''' <summary>
    ''' The absolute public URL. The root's primary domain is used when it differs from the host of
    ''' the current request; otherwise the request's host and port.
    ''' </summary>
    Public Function GetLink() As Uri
        Dim request_url As Uri = HttpContext.Current.Request.Url
        ' Authority includes the port when it is not the default one, e.g. "localhost:8080".
        Dim server_name As String = request_url.Authority
        Dim d As Domain = BLL.Domain.GetPrimaryDomain(root_id)
        ' The comparison uses Host, which has no port. A request to "example.com:8080" with
        ' primary domain "example.com" keeps "example.com:8080". A request to "localhost:8080"
        ' switches to "example.com" and drops the port.
        If d IsNot Nothing AndAlso Not String.IsNullOrEmpty(d.domain_name) _
            AndAlso Not String.Equals(d.domain_name, request_url.Host, StringComparison.OrdinalIgnoreCase) Then
            server_name = d.domain_name
        End If
        Return GetURI(server_name, String.Empty)
    End Function

#End Region

#Region "Helper Methods"

    Private Shared Function GetNodeCollectionFromNodeDetailsList(ByVal recordset As List(Of NodeDetails)) As List(Of Node)
        Dim rec As NodeDetails = Nothing
        Dim col As New List(Of Node)
        ' An empty list gives an empty list, and a Nothing recordset throws here. A Nothing
        ' element becomes a Nothing entry in the result.
        For Each rec In recordset
            col.Add(GetNodeFromNodeDetails(rec))
        Next
        Return col
    End Function

    Private Shared Function GetNodeFromNodeDetails(ByVal r As NodeDetails) As Node
        ' Single-row lookups rely on this to report an unknown id as Nothing.
        If r Is Nothing Then Return Nothing
        ' This is a positional copy in constructor order. A new field has to be added to
        ' NodeDetails, the constructor, this call, InsertNode and Update together.
        Return New Node(r.node_id, r.parent_id, r.root_id, r.node_type_id, r.component_id, r.child_layout_node_id, _
            r.child_component_id, r.child_sort_type_id, r.master_template_id, r.theme_id, r.page_link_text, _
            r.page_link_css, r.menu_item_text, r.menu_item_css, r.link_rel, r.link_title, r.page_anchor, r.short_description, _
            r.page_title, r.meta_keywords, r.meta_description, r.meta_abstract, r.meta_author, r.meta_robots, r.meta_copyright, _
            r.thumbnail, r.main_photo, r.publish_date, r.external_url, r.external_target, r.display, r.display_in_menus, _
            r.display_in_lists, r.ssl, r.sort_order, r.viewcount_historical, r.viewcount_today, r.viewcount_dailymax, _
            r.level_in_tree, r.layout, r.archived, r.entity_key, r.managed_on_publish, r.slug, r.virtual_path_rewritten, _
            r.sitemap_url_priority, r.sitemap_change_frequency, r.created_date, r.last_modified_date, r.last_modified_by)
    End Function

#End Region

#Region "Read Only Properties"

    Public ReadOnly Property node_type() As NodeType
        Get
            ' CType does not check the id against the enum. An unknown id gives an unnamed value
            ' that matches no member.
            Return CType(node_type_id, NodeType)
        End Get
    End Property

    Public ReadOnly Property child_sort_type() As ChildSortType
        Get
            ' Unchecked like node_type; an id outside ChildSortType gives an unnamed value.
            Return CType(child_sort_type_id, ChildSortType)
        End Get
    End Property

    Public ReadOnly Property is_default_node() As Boolean
        Get
            ' Each read does a root lookup; a missing root gives False. GetVirtualPath and
            ' can_be_deleted both read this.
            Dim r As Root = BLL.Root.GetRoot(root_id)
            Return r IsNot Nothing AndAlso r.default_node_id = node_id
        End Get
    End Property

    ''' <summary>
    ''' Never the default node. A layout asks the provider; any other node must have no children.
    ''' </summary>
    Public ReadOnly Property can_be_deleted() As Boolean
        Get
            If is_default_node Then Return False
            If layout Then Return CoreProvider.Node().GetLayoutCanBeDeleted(node_id)
            ' The count comes straight from the provider on every read, not from the cache.
            Return CoreProvider.Node().GetChildNodesCount(node_id) = 0
        End Get
    End Property

    Public ReadOnly Property has_children() As Boolean
        Get
            ' Like can_be_deleted, this asks the provider on every read rather than using the
            ' cached child list.
            Return CoreProvider.Node().GetChildNodesCount(node_id) > 0
        End Get
    End Property

    Public ReadOnly Property child_nodes() As List(Of Node)
        Get
            ' Reads the cached list from the single-argument GetChildNodes, ordered by this node's
            ' stored sort type.
            Return GetChildNodes(node_id)
        End Get
    End Property

    ''' <summary>
    ''' Nothing for a top-level node.
    ''' </summary>
    Public ReadOnly Property parent_node() As Node
        Get
            ' parent_id 0 marks the top level, which ends the walks in GetNodeBreadCrumb.
            If parent_id > 0 Then Return GetNode(parent_id)
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property root() As Root
        Get
            ' root_id is passed as is, with no zero check, unlike theme.
            Return BLL.Root.GetRoot(root_id)
        End Get
    End Property

    Public ReadOnly Property master_template() As MasterTemplate
        Get
            ' master_template_id is passed as is, with no zero check.
            Return BLL.MasterTemplate.GetMasterTemplate(master_template_id)
        End Get
    End Property

    ''' <summary>
    ''' Nothing when theme_id is 0.
    ''' </summary>
    Public ReadOnly Property theme() As Theme
        Get
            ' 0 means no theme, so no lookup is made.
            If theme_id > 0 Then Return BLL.Theme.GetTheme(theme_id)
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property groups() As List(Of Group)
        Get
            Return BLL.Group.GetGroupsByNodeID(node_id)
        End Get
    End Property

    ''' <summary>
    ''' The admin tags nodes by entity_key (entity type "n").
    ''' </summary>
    Public ReadOnly Property tags() As List(Of Tag)
        Get
            Return BLL.Tag.GetTagsByEntityKey(entity_key)
        End Get
    End Property

    ''' <summary>
    ''' The controls the public page shows: the live rows (publish 0) for an unmanaged node, the
    ''' root's current publish for a node managed on publish.
    ''' </summary>
    Public ReadOnly Property node_controls() As List(Of NodeControl)
        Get
            ' Publish id 0 selects the live rows.
            Dim publish_id As Integer = 0
            If managed_on_publish Then
                Dim p As Publish = BLL.Publish.GetCurrentPublish(root_id)
                ' A managed node whose root has no current publish keeps 0 and shows the live
                ' rows.
                If p IsNot Nothing Then publish_id = p.publish_id
            End If
            Return NodeControl.GetNodeControlsByNodeID(node_id, publish_id)
        End Get
    End Property

#End Region

#Region "Object Properties"

    Public Property node_id() As Integer
        Get
            Return _node_id
        End Get
        Set(ByVal value As Integer)
            _node_id = value
        End Set
    End Property

    ''' <summary>
    ''' 0 marks a top-level node. Changing it moves the node in the tree, but its path changes only
    ''' after ConstructVirtualPathRewritten.
    ''' </summary>
    Public Property parent_id() As Integer
        Get
            Return _parent_id
        End Get
        Set(ByVal value As Integer)
            _parent_id = value
        End Set
    End Property

    Public Property root_id() As Integer
        Get
            Return _root_id
        End Get
        Set(ByVal value As Integer)
            _root_id = value
        End Set
    End Property

    Public Property node_type_id() As Integer
        Get
            Return _node_type_id
        End Get
        Set(ByVal value As Integer)
            _node_type_id = value
        End Set
    End Property

    Public Property component_id() As Integer
        Get
            Return _component_id
        End Get
        Set(ByVal value As Integer)
            _component_id = value
        End Set
    End Property

    ''' <summary>
    ''' The layout SpawnChildNode builds children from. SpawnNode never leaves it 0 on a spawned
    ''' page.
    ''' </summary>
    Public Property child_layout_node_id() As Integer
        Get
            Return _child_layout_node_id
        End Get
        Set(ByVal value As Integer)
            _child_layout_node_id = value
        End Set
    End Property

    ''' <summary>
    ''' Component given to spawned children. 0 makes SpawnNode use the layout's component.
    ''' </summary>
    Public Property child_component_id() As Integer
        Get
            Return _child_component_id
        End Get
        Set(ByVal value As Integer)
            _child_component_id = value
        End Set
    End Property

    ''' <summary>
    ''' Read as child_sort_type. It decides the order of the single-argument GetChildNodes list.
    ''' </summary>
    Public Property child_sort_type_id() As Integer
        Get
            Return _child_sort_type_id
        End Get
        Set(ByVal value As Integer)
            _child_sort_type_id = value
        End Set
    End Property

    Public Property master_template_id() As Integer
        Get
            Return _master_template_id
        End Get
        Set(ByVal value As Integer)
            _master_template_id = value
        End Set
    End Property

    ''' <summary>
    ''' 0 means no theme. UpdateNodeThemes sets this field for many nodes at once.
    ''' </summary>
    Public Property theme_id() As Integer
        Get
            Return _theme_id
        End Get
        Set(ByVal value As Integer)
            _theme_id = value
        End Set
    End Property

    Public Property page_link_text() As String
        Get
            Return _page_link_text
        End Get
        Set(ByVal value As String)
            _page_link_text = value
        End Set
    End Property

    Public Property page_link_css() As String
        Get
            Return _page_link_css
        End Get
        Set(ByVal value As String)
            _page_link_css = value
        End Set
    End Property

    ''' <summary>
    ''' Stands in for an empty slug when the path is built. SpawnNode also copies it into
    ''' page_link_text (when that is empty) and page_title.
    ''' </summary>
    Public Property menu_item_text() As String
        Get
            Return _menu_item_text
        End Get
        Set(ByVal value As String)
            _menu_item_text = value
        End Set
    End Property

    Public Property menu_item_css() As String
        Get
            Return _menu_item_css
        End Get
        Set(ByVal value As String)
            _menu_item_css = value
        End Set
    End Property

    Public Property link_rel() As String
        Get
            Return _link_rel
        End Get
        Set(ByVal value As String)
            _link_rel = value
        End Set
    End Property

    Public Property link_title() As String
        Get
            Return _link_title
        End Get
        Set(ByVal value As String)
            _link_title = value
        End Set
    End Property

    Public Property page_anchor() As String
        Get
            Return _page_anchor
        End Get
        Set(ByVal value As String)
            _page_anchor = value
        End Set
    End Property

    Public Property short_description() As String
        Get
            Return _short_description
        End Get
        Set(ByVal value As String)
            _short_description = value
        End Set
    End Property

    Public Property page_title() As String
        Get
            Return _page_title
        End Get
        Set(ByVal value As String)
            _page_title = value
        End Set
    End Property

    Public Property meta_keywords() As String
        Get
            Return _meta_keywords
        End Get
        Set(ByVal value As String)
            _meta_keywords = value
        End Set
    End Property

    Public Property meta_description() As String
        Get
            Return _meta_description
        End Get
        Set(ByVal value As String)
            _meta_description = value
        End Set
    End Property

    Public Property meta_abstract() As String
        Get
            Return _meta_abstract
        End Get
        Set(ByVal value As String)
            _meta_abstract = value
        End Set
    End Property

    Public Property meta_author() As String
        Get
            Return _meta_author
        End Get
        Set(ByVal value As String)
            _meta_author = value
        End Set
    End Property

    Public Property meta_robots() As String
        Get
            Return _meta_robots
        End Get
        Set(ByVal value As String)
            _meta_robots = value
        End Set
    End Property

    Public Property meta_copyright() As String
        Get
            Return _meta_copyright
        End Get
        Set(ByVal value As String)
            _meta_copyright = value
        End Set
    End Property

    Public Property thumbnail() As String
        Get
            Return _thumbnail
        End Get
        Set(ByVal value As String)
            _thumbnail = value
        End Set
    End Property

    Public Property main_photo() As String
        Get
            Return _main_photo
        End Get
        Set(ByVal value As String)
            _main_photo = value
        End Set
    End Property

    Public Property publish_date() As DateTime
        Get
            Return _publish_date
        End Get
        Set(ByVal value As DateTime)
            _publish_date = value
        End Set
    End Property

    Public Property external_url() As String
        Get
            Return _external_url
        End Get
        Set(ByVal value As String)
            _external_url = value
        End Set
    End Property

    Public Property external_target() As String
        Get
            Return _external_target
        End Get
        Set(ByVal value As String)
            _external_target = value
        End Set
    End Property

    Public Property display() As Boolean
        Get
            Return _display
        End Get
        Set(ByVal value As Boolean)
            _display = value
        End Set
    End Property

    Public Property display_in_menus() As Boolean
        Get
            Return _display_in_menus
        End Get
        Set(ByVal value As Boolean)
            _display_in_menus = value
        End Set
    End Property

    Public Property display_in_lists() As Boolean
        Get
            Return _display_in_lists
        End Get
        Set(ByVal value As Boolean)
            _display_in_lists = value
        End Set
    End Property

    Public Property ssl() As Boolean
        Get
            Return _ssl
        End Get
        Set(ByVal value As Boolean)
            _ssl = value
        End Set
    End Property

    ''' <summary>
    ''' Position among siblings. SyncListSortOrderToList rewrites it, and Update sends it back as
    ''' held.
    ''' </summary>
    Public Property sort_order() As Integer
        Get
            Return _sort_order
        End Get
        Set(ByVal value As Integer)
            _sort_order = value
        End Set
    End Property

    ''' <summary>
    ''' The view counts come from the provider. IncrementViewcount does not refresh them on this
    ''' object.
    ''' </summary>
    Public Property viewcount_historical() As Integer
        Get
            Return _viewcount_historical
        End Get
        Set(ByVal value As Integer)
            _viewcount_historical = value
        End Set
    End Property

    Public Property viewcount_today() As Integer
        Get
            Return _viewcount_today
        End Get
        Set(ByVal value As Integer)
            _viewcount_today = value
        End Set
    End Property

    Public Property viewcount_dailymax() As Integer
        Get
            Return _viewcount_dailymax
        End Get
        Set(ByVal value As Integer)
            _viewcount_dailymax = value
        End Set
    End Property

    ''' <summary>
    ''' Set by the insert procedure and matched by GetNodesByLevelInTree. Update sends it back
    ''' unchanged.
    ''' </summary>
    Public Property level_in_tree() As Integer
        Get
            Return _level_in_tree
        End Get
        Set(ByVal value As Integer)
            _level_in_tree = value
        End Set
    End Property

    ''' <summary>
    ''' True puts the path under "/layouts/" and makes can_be_deleted ask the provider instead of
    ''' counting children.
    ''' </summary>
    Public Property layout() As Boolean
        Get
            Return _layout
        End Get
        Set(ByVal value As Boolean)
            _layout = value
        End Set
    End Property

    ''' <summary>
    ''' Archived nodes are left out of the single-argument GetChildNodes list.
    ''' </summary>
    Public Property archived() As Boolean
        Get
            Return _archived
        End Get
        Set(ByVal value As Boolean)
            _archived = value
        End Set
    End Property

    ''' <summary>
    ''' Looked up by the "permid" query value and by the tags property.
    ''' </summary>
    Public Property entity_key() As Guid
        Get
            Return _entity_key
        End Get
        Set(ByVal value As Guid)
            _entity_key = value
        End Set
    End Property

    ''' <summary>
    ''' Chooses which publish the node_controls property reads.
    ''' </summary>
    Public Property managed_on_publish() As Boolean
        Get
            Return _managed_on_publish
        End Get
        Set(ByVal value As Boolean)
            _managed_on_publish = value
        End Set
    End Property

    ''' <summary>
    ''' Preferred over menu_item_text for this node's path segment. Dots in it are lost there.
    ''' </summary>
    Public Property slug() As String
        Get
            Return _slug
        End Get
        Set(ByVal value As String)
            _slug = value
        End Set
    End Property

    Public Property virtual_path_rewritten() As String
        Get
            Return _virtual_path_rewritten
        End Get
        Set(ByVal value As String)
            _virtual_path_rewritten = value
        End Set
    End Property

    ''' <summary>
    ''' SpawnNode gives new pages 0.5.
    ''' </summary>
    Public Property sitemap_url_priority() As Double
        Get
            Return _sitemap_url_priority
        End Get
        Set(ByVal value As Double)
            _sitemap_url_priority = value
        End Set
    End Property

    ''' <summary>
    ''' One letter, the first of a SitemapChangeFrequency name, e.g. "m" for monthly.
    ''' </summary>
    Public Property sitemap_change_frequency() As String
        Get
            Return _sitemap_change_frequency
        End Get
        Set(ByVal value As String)
            _sitemap_change_frequency = value
        End Set
    End Property

#End Region

End Class

End Namespace

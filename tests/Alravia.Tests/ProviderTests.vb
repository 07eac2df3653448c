Imports Xunit
Imports Alravia.Core.DAL
Imports BLL = Alravia.Core.BLL

''' <summary>
''' The Sql providers through CoreProvider, on the MariaDB database that scripts/db.sh loads: each
''' area writes, reads back and deletes, and the results their callers rest on hold (rows-affected
''' checks, OUT ids, child order, paging, the tag filter, recent nodes, orphaned node controls).
''' Each test works in a root of its own and removes it.
''' </summary>
Public Class ProviderTests

    ' Audit values of a record; the providers never send them.
    Private Shared ReadOnly T As Date = Date.Now

    ''' <summary>
    ''' The name is "r" plus the first 8 hex digits of a new Guid, so roots created by tests running
    ''' alongside differ. website_key is passed as Guid.Empty; RootsAndDomains asserts the stored
    ''' root gets a non-empty key.
    ''' </summary>
    Private Shared Function NewRoot() As Integer
        Return CoreProvider.Root().InsertRoot(New RootDetails(0, "r" & Guid.NewGuid().ToString("N").Substring(0, 8), "", Guid.Empty, False, 0, 0, 0, False, T, T, "test"))
    End Function

    ''' <summary>
    ''' Deletes the root's nodes before the root itself. The Boolean results are ignored, so this
    ''' works as cleanup even after a test has already removed parts of the root.
    ''' </summary>
    Private Shared Sub DropRoot(ByVal root_id As Integer)
        CoreProvider.Node().DeleteNodesByRootID(root_id)
        CoreProvider.Root().DeleteRoot(root_id)
    End Sub

    ''' <summary>
    ''' Inserts a displayed page (menu text, link text and title all = text) and returns its id;
    ''' sort_order is written afterwards when given, since InsertNode does not send it.
    ''' </summary>
    Private Shared Function NewNode(ByVal root_id As Integer, ByVal parent_id As Integer, ByVal text As String, ByVal publish_date As Date, Optional ByVal sort_order As Integer = -1, Optional ByVal display As Boolean = True, Optional ByVal link As String = Nothing) As Integer
        ' Link text is link when given, otherwise text. sitemap priority is 0.5, which
        ' NodesWriteReadAndDelete reads back.
        Dim id As Integer = CoreProvider.Node().InsertNode(New NodeDetails(0, parent_id, root_id, 1, 1, 0, 0, 0, 0, 0, If(link, text), "", text, "", "", "", "", "", text, "", "", "", "", "", "", "", "", publish_date, "", "", display, True, True, False, 0, 0, 0, 0, 0, False, False, Guid.Empty, False, "", "", 0.5, "w", T, T, "test"))
        ' -1, the default, keeps whatever sort_order the insert left. Any other value is written
        ' by reading the node back and updating it, asserting the update reports success.
        If sort_order >= 0 Then
            Dim node As NodeDetails = CoreProvider.Node().GetNode(id)
            node.sort_order = sort_order
            Assert.True(CoreProvider.Node().UpdateNode(node))
        End If
        Return id
    End Function

    ''' <summary>
    ''' Keeps list order, so Assert.Equal on the result checks both membership and sequence.
    ''' </summary>
    Private Shared Function Ids(ByVal nodes As List(Of NodeDetails)) As Integer()
        Return nodes.Select(Function(n) n.node_id).ToArray()
    End Function

    ''' <summary>
    ''' Each Fact hands a Public Shared body to HostedApp.Run, so the body can also be called on its
    ''' own.
    ''' </summary>
    <Fact>
    Public Sub RootsAndDomains()
        HostedApp.Run(AddressOf RootsAndDomainsInApp)
    End Sub

    ''' <summary>
    ''' Works without Try/Finally: the root is deleted by the test's own closing asserts.
    ''' </summary>
    Public Shared Sub RootsAndDomainsInApp()
        Dim roots = CoreProvider.Root(), domains = CoreProvider.Domain()
        Dim root_id As Integer = NewRoot()
        Dim root As RootDetails = roots.GetRoot(root_id)
        ' Set even though NewRoot passed Guid.Empty.
        Assert.NotEqual(Guid.Empty, root.website_key)
        root.enforce_primary_domain = True
        Assert.True(roots.UpdateRoot(root))
        Assert.True(roots.GetRoot(root_id).enforce_primary_domain)
        ' Set again on the seeded initial root, so that tests running alongside keep theirs.
        Dim initial_id As Integer = roots.GetAdminInitialRoot().root_id
        Assert.True(roots.SetAdminInitialRoot(initial_id))
        Assert.Equal(initial_id, roots.GetAdminInitialRoot().root_id)
        Assert.Contains(roots.GetRoots(), Function(r) r.root_id = root_id)

        ' Putting the root id in the name keeps it distinct from other tests' domains, so
        ' GetRootByDomainName finds exactly this root.
        Dim name As String = "www.r" & root_id & ".test"
        Dim domain_id As Integer = domains.InsertDomain(New DomainDetails(0, root_id, name, True, T, T, ""))
        Assert.Equal(root_id, roots.GetRootByDomainName(name).root_id)
        Assert.Equal(domain_id, domains.GetPrimaryDomain(root_id).domain_id)
        Assert.Contains(domains.GetDomains(), Function(d) d.domain_id = domain_id)
        Dim domain As DomainDetails = Assert.Single(domains.GetDomains(root_id))
        domain.primary_domain = False
        Assert.True(domains.UpdateDomain(domain))
        ' With its one domain no longer primary, the root has no primary domain and the lookup
        ' returns Nothing.
        Assert.Null(domains.GetPrimaryDomain(root_id))
        Assert.True(domains.DeleteDomain(domain_id))
        ' A second delete affects no row and reports False, so the result follows rows affected.
        Assert.False(domains.DeleteDomain(domain_id))
        Assert.Null(domains.GetDomainByID(domain_id))
        ' Reports True although the root's only domain was deleted two lines earlier.
        Assert.True(domains.DeleteDomainByRootID(root_id))
        ' Through the business layer, a deleted primary domain leaves the cache too.
        PublicCallsTests.AsTester()
        ' The business layer returns the new id, which GetPrimaryDomain must then report because
        ' the domain is inserted as primary.
        domain_id = BLL.Domain.InsertDomain(root_id, name, True)
        Assert.Equal(domain_id, BLL.Domain.GetPrimaryDomain(root_id).domain_id)
        Assert.True(BLL.Domain.DeleteDomain(domain_id))
        Assert.Null(BLL.Domain.GetPrimaryDomain(root_id))

        ' The same rows-affected rule holds for roots: True once, then False, with GetRoot
        ' returning Nothing in between.
        Assert.True(roots.DeleteRoot(root_id))
        Assert.Null(roots.GetRoot(root_id))
        Assert.False(roots.DeleteRoot(root_id))
    End Sub

    <Fact>
    Public Sub NodesWriteReadAndDelete()
        HostedApp.Run(AddressOf NodesWriteReadAndDeleteInApp)
    End Sub

    Public Shared Sub NodesWriteReadAndDeleteInApp()
        Dim nodes = CoreProvider.Node()
        Dim root_id As Integer = NewRoot()
        Try
            ' parent_id 0 makes the node top level in the root.
            Dim parent_id As Integer = NewNode(root_id, 0, "Parent", Now.AddDays(-1))
            Dim node_id As Integer = NewNode(root_id, parent_id, "Child", Now.AddDays(-1))
            Dim node As NodeDetails = nodes.GetNode(node_id)
            Assert.Equal(parent_id, node.parent_id)
            Assert.Equal("Child", node.menu_item_text)
            ' level_in_tree is worked out by the provider from the parent, one deeper than it.
            Assert.Equal(nodes.GetNode(parent_id).level_in_tree + 1, node.level_in_tree)
            ' Compared to 2 decimal places, since the stored priority comes back as a floating
            ' value.
            Assert.Equal(0.5, node.sitemap_url_priority, 2)
            Assert.NotEqual(Guid.Empty, node.entity_key)
            Assert.Equal(node_id, nodes.GetNodeByEntityKey(node.entity_key).node_id)

            node.page_title = "Title"
            Assert.True(nodes.UpdateNode(node))
            Assert.Equal("Title", nodes.GetNode(node_id).page_title)
            ' Lookup by rewritten path is scoped to the root passed in.
            Assert.True(nodes.UpdateNodeVirtualPathRewritten(node_id, "/parent/child.aspx"))
            Assert.Equal(node_id, nodes.GetNodeByVirtualPathRewritten(root_id, "/parent/child.aspx").node_id)
            Dim key As Guid = Guid.NewGuid()
            ' After the key is replaced, lookup by the new key finds the same node.
            Assert.True(nodes.UpdateEntityKey(node_id, key, "test"))
            Assert.Equal(node_id, nodes.GetNodeByEntityKey(key).node_id)
            ' The node starts at 0 historical views, so one increment reads back as 1.
            Assert.True(nodes.IncrementViewcount(root_id, node_id))
            Assert.Equal(1, nodes.GetNode(node_id).viewcount_historical)

            Assert.Equal(2, nodes.GetNodeCount(root_id))
            Assert.Equal(1, nodes.GetChildNodesCount(parent_id))
            ' Parent and child only, so the deepest level is one below the parent's.
            Assert.Equal(1, nodes.GetMaxLevelInTree(root_id) - nodes.GetNode(parent_id).level_in_tree)
            Assert.Equal(2, nodes.GetNodes(root_id, False).Count)
            ' The nested XML puts the child inside its parent.
            Dim xml As New Xml.XmlDocument()
            xml.LoadXml(nodes.GetNodesXML(root_id))
            ' The XPath finds the Node element whose node_id is the child's, steps up to the
            ' enclosing Node and reads its node_id, which must be the parent's.
            Assert.Equal(parent_id.ToString(), xml.SelectSingleNode("//Node[node_id='" & node_id & "']/../node_id").InnerText)

            Assert.True(nodes.DeleteNode(node_id))
            Assert.Null(nodes.GetNode(node_id))
            Assert.False(nodes.DeleteNode(node_id))
        Finally
            DropRoot(root_id)
        End Try
    End Sub

    ''' <summary>
    ''' Children A, B, C: menu texts b, a, C; link texts C, b, a; published 3, 1, 2 days ago;
    ''' sort_order 2, 3, 1. Every child list (plain, flag-filtered, menu, page links and paged in
    ''' twos) comes in the order of each child sort type, 0 to 8.
    ''' </summary>
    <Fact>
    Public Sub ChildNodeOrderForEachSortType()
        HostedApp.Run(AddressOf ChildNodeOrderForEachSortTypeInApp)
    End Sub

    Public Shared Sub ChildNodeOrderForEachSortTypeInApp()
        Dim nodes = CoreProvider.Node()
        Dim root_id As Integer = NewRoot()
        Try
            Dim p As Integer = NewNode(root_id, 0, "Parent", Now.AddDays(-5))
            Dim byName As New Dictionary(Of Char, Integer) From {
                {"A"c, NewNode(root_id, p, "b", Now.AddDays(-3), 2, link:="C")},
                {"B"c, NewNode(root_id, p, "a", Now.AddDays(-1), 3, link:="b")},
                {"C"c, NewNode(root_id, p, "C", Now.AddDays(-2), 1, link:="a")}}
            For Each sort_type As Integer In Enumerable.Range(0, 9)
                ' Picks the expected order for this sort type and maps each letter to its id. Type
                ' 0, "CAB", agrees with sort_order 1, 2, 3 rising. Type 1, "BCA", agrees with
                ' publish dates newest first: 1, 2, 3 days ago. Type 5, "CBA", agrees with link
                ' texts a, b, C sorted without regard to case.
                Dim want As Integer() = {"CAB", "BCA", "ACB", "BAC", "CAB", "CBA", "ABC", "CAB", "CAB"}(sort_type).Select(Function(c) byName(c)).ToArray()
                Assert.Equal(want, Ids(nodes.GetChildNodes(p, sort_type)))
                Assert.Equal(want, Ids(nodes.GetChildNodes(root_id, p, sort_type)))
                ' All three children are displayed and published in the past, so the flags filter
                ' none out here.
                Assert.Equal(want, Ids(nodes.GetChildNodes(p, sort_type, True, True, True)))
                Assert.Equal(want, Ids(nodes.GetChildNodesForMenuItems(p, sort_type)))
                Assert.Equal(want, Ids(nodes.GetChildNodesPageLinks(p, sort_type)))
                ' Page 0 and page 1 at 2 per page must join into the full order, so paging is
                ' zero-based and the second page holds only the third child.
                Assert.Equal(want, Ids(nodes.GetChildNodes(p, sort_type, 0, 2)).Concat(Ids(nodes.GetChildNodes(p, sort_type, 1, 2))))
            Next
        Finally
            DropRoot(root_id)
        End Try
    End Sub

    <Fact>
    Public Sub ChildListsFilterHiddenFutureArchivedAndLayouts()
        HostedApp.Run(AddressOf ChildListsFilterHiddenFutureArchivedAndLayoutsInApp)
    End Sub

    Public Shared Sub ChildListsFilterHiddenFutureArchivedAndLayoutsInApp()
        Dim nodes = CoreProvider.Node()
        Dim root_id As Integer = NewRoot()
        Try
            ' Children get sort_order 1 to 4, so each expected list below is also in that order.
            Dim p As Integer = NewNode(root_id, 0, "Parent", Now.AddDays(-5), 1)
            Dim shown As Integer = NewNode(root_id, p, "Shown", Now.AddDays(-1), 1)
            Dim hidden As Integer = NewNode(root_id, p, "Hidden", Now.AddDays(-1), 2, display:=False)
            Dim future As Integer = NewNode(root_id, p, "Future", Now.AddDays(5), 3)
            Dim archived As Integer = NewNode(root_id, p, "Archived", Now.AddDays(-1), 4)
            Dim node As NodeDetails = nodes.GetNode(archived)
            node.archived = True
            Assert.True(nodes.UpdateNode(node))

            ' The plain list leaves out the archived child but keeps the hidden and future ones.
            Assert.Equal({shown, hidden, future}, Ids(nodes.GetChildNodes(p, 0)))
            Assert.Equal({shown}, Ids(nodes.GetChildNodes(p, 0, True, True, True)))
            ' With the first flag False only the hidden child comes back, so that flag selects the
            ' display value rather than just turning a filter off.
            Assert.Equal({hidden}, Ids(nodes.GetChildNodes(p, 0, False, True, True)))
            Assert.Equal({shown}, Ids(nodes.GetChildNodesForMenuItems(p, 0)))
            Assert.Equal({shown}, Ids(nodes.GetChildNodesPageLinks(p, 0)))
            ' The archived overload returns the archived child alone.
            Assert.Equal({archived}, Ids(nodes.GetChildNodesPageLinks(p, 0, True)))
            Assert.Equal(1, nodes.GetChildNodesForMenuItemsCount(p))
            Assert.Equal(1, nodes.GetChildNodesPageLinksCount(p))
            ' Top level of the root: the parent only, also paged.
            Assert.Equal({p}, Ids(nodes.GetChildNodes(root_id, 0, 0)))
            Assert.Equal({p}, Ids(nodes.GetRootNodesForMenuItems(root_id)))
            ' Parent 0 without a root spans every root, so other tests' top-level nodes may appear
            ' too; only membership is checked.
            Assert.Contains(p, Ids(nodes.GetChildNodes(0, 0, 0, 1000)))
            ' Page 5 at 2 per page lies past the 3 children and gives an empty list, not an error.
            Assert.Empty(nodes.GetChildNodes(p, 0, 5, 2))
        Finally
            DropRoot(root_id)
        End Try
    End Sub

    <Fact>
    Public Sub SetToFirstInSortOrderMovesTheNodeFirst()
        HostedApp.Run(AddressOf SetToFirstInSortOrderMovesTheNodeFirstInApp)
    End Sub

    Public Shared Sub SetToFirstInSortOrderMovesTheNodeFirstInApp()
        Dim nodes = CoreProvider.Node()
        Dim root_id As Integer = NewRoot()
        Try
            Dim p As Integer = NewNode(root_id, 0, "Parent", Now.AddDays(-5))
            Dim a As Integer = NewNode(root_id, p, "A", Now.AddDays(-1), 1)
            Dim b As Integer = NewNode(root_id, p, "B", Now.AddDays(-1), 2)
            ' a and b start with sort_order 1 and 2. After the move, b must come before a in sort
            ' type 0.
            Assert.True(nodes.SetToFirstInSortOrder(b))
            Assert.Equal({b, a}, Ids(nodes.GetChildNodes(p, 0)))
        Finally
            DropRoot(root_id)
        End Try
    End Sub

    <Fact>
    Public Sub TagsBundlesAndTheTagFilter()
        HostedApp.Run(AddressOf TagsBundlesAndTheTagFilterInApp)
    End Sub

    Public Shared Sub TagsBundlesAndTheTagFilterInApp()
        Dim tags = CoreProvider.Tag(), nodes = CoreProvider.Node()
        Dim root_id As Integer = NewRoot()
        Try
            Dim x As Integer = NewNode(root_id, 0, "X", Now.AddDays(-3))
            Dim y As Integer = NewNode(root_id, 0, "Y", Now.AddDays(-2))
            Dim z As Integer = NewNode(root_id, 0, "Z", Now.AddDays(-1))
            For Each pair In {Tuple.Create(x, "news"), Tuple.Create(y, "sport"), Tuple.Create(y, "local"), Tuple.Create(z, "sport")}
                Assert.True(tags.InsertTaggedEntity(New TagDetails(0, root_id, 0, pair.Item2, False, 0, T, T, "test"), nodes.GetNode(pair.Item1).entity_key, "n"))
            Next

            ' Newest publish_date first; "+" joins tags that must all be present.
            Assert.Equal({x}, Ids(nodes.GetNodesByTagFilter(root_id, "news", False)))
            ' z and y both carry "sport"; z, published 1 day ago, comes before y at 2 days.
            Assert.Equal({z, y}, Ids(nodes.GetNodesByTagFilter(root_id, "sport", False)))
            Assert.Equal({y}, Ids(nodes.GetNodesByTagFilter(root_id, "sport+local", False)))
            ' A space separates alternatives: x matches "news" and y matches "sport+local", so
            ' both are returned, y (2 days ago) before x (3 days).
            Assert.Equal({y, x}, Ids(nodes.GetNodesByTagFilter(root_id, "news sport+local", False)))
            ' A root id that no test creates gives nothing, since the filter is scoped to the
            ' root.
            Assert.Empty(nodes.GetNodesByTagFilter(root_id + 1000000, "sport", False))

            Dim all As List(Of TagDetails) = tags.GetTags(root_id)
            Assert.Equal(3, all.Count)
            Dim sport As TagDetails = all.Single(Function(t) t.Name = "sport")
            ' count is the number of entities carrying the tag: y and z.
            Assert.Equal(2, sport.count)
            Assert.Equal(2, tags.GetTagsByNodeID(y).Count)
            Dim ykey As Guid = nodes.GetNode(y).entity_key
            Assert.Equal(2, tags.GetTagsByEntityKey(ykey).Count)
            ' With a tag id only that tag leaves the entity; the overload without one, two lines
            ' on, removes all of its tags.
            Assert.True(tags.DeleteEntityTag(ykey, sport.tag_id))
            Assert.Equal("local", Assert.Single(tags.GetTagsByEntityKey(ykey)).Name)
            Assert.True(tags.DeleteEntityTag(ykey))
            Assert.Empty(tags.GetTagsByEntityKey(ykey))

            Dim bundle_id As Integer = tags.InsertTagBundle(New TagBundleDetails(0, root_id, "Topics", T, T, "test"))
            Assert.Equal(bundle_id, Assert.Single(tags.GetTagBundles(root_id)).bundle_id)
            Dim tag_id As Integer = tags.InsertTag(New TagDetails(0, root_id, bundle_id, "bundled", False, 0, T, T, "test"))
            Dim tag As TagDetails = Assert.Single(tags.GetBundledTags(bundle_id))
            Assert.Equal(tag_id, tag.tag_id)
            ' A tag in a bundle is kept out of the unbundled list until its bundle_id is set back
            ' to 0.
            Assert.DoesNotContain(tags.GetUnbundledTags(root_id), Function(t) t.tag_id = tag_id)
            tag.bundle_id = 0
            Assert.True(tags.UpdateTag(tag))
            Assert.Equal(tag_id, tags.GetTag(tag_id).tag_id)
            Assert.Contains(tags.GetUnbundledTags(root_id), Function(t) t.tag_id = tag_id)
            Assert.True(tags.DeleteTag(tag_id))
            Assert.Null(tags.GetTag(tag_id))
            ' The bundle is already empty, so deleting it succeeds once and reports False the
            ' second time.
            Assert.True(tags.DeleteTagBundle(bundle_id))
            Assert.False(tags.DeleteTagBundle(bundle_id))
        Finally
            DropRoot(root_id)
        End Try
    End Sub

    <Fact>
    Public Sub MostRecentlyUpdatedNodesComeFirstWithoutLayoutsOrArchived()
        HostedApp.Run(AddressOf MostRecentlyUpdatedNodesComeFirstWithoutLayoutsOrArchivedInApp)
    End Sub

    Public Shared Sub MostRecentlyUpdatedNodesComeFirstWithoutLayoutsOrArchivedInApp()
        Dim nodes = CoreProvider.Node()
        Dim root_id As Integer = NewRoot()
        Try
            Dim a As Integer = NewNode(root_id, 0, "A", Now.AddDays(-1))
            Dim b As Integer = NewNode(root_id, 0, "B", Now.AddDays(-1))
            Dim c As Integer = NewNode(root_id, 0, "C", Now.AddDays(-1))
            Dim archived As NodeDetails = nodes.GetNode(c)
            archived.archived = True
            Assert.True(nodes.UpdateNode(archived))
            ' A pause of more than a second puts a's later update in a later second than the
            ' inserts of b and c, so the newest-first order cannot tie.
            Threading.Thread.Sleep(1100)
            Dim touched As NodeDetails = nodes.GetNode(a)
            touched.page_title = "changed"
            Assert.True(nodes.UpdateNode(touched))
            ' c is archived and left out; a, touched last, comes first. With a limit of 1 only a
            ' remains.
            Assert.Equal({a, b}, Ids(nodes.GetMostRecentlyUpdatedNodes(root_id, 5)))
            Assert.Equal({a}, Ids(nodes.GetMostRecentlyUpdatedNodes(root_id, 1)))
        Finally
            DropRoot(root_id)
        End Try
    End Sub

    <Fact>
    Public Sub ControlsNodeControlsSettingsHtmlAndOrphans()
        HostedApp.Run(AddressOf ControlsNodeControlsSettingsHtmlAndOrphansInApp)
    End Sub

    Public Shared Sub ControlsNodeControlsSettingsHtmlAndOrphansInApp()
        Dim controls = CoreProvider.Control()
        Dim root_id As Integer = NewRoot()
        Try
            Dim node_id As Integer = NewNode(root_id, 0, "Page", Now.AddDays(-1))
            Dim control_id As Integer = controls.InsertControl(New ControlDetails(0, 1, root_id, "Html", "~/c/html.ascx", "", True, T, T, "test"))
            ' The root is new, so its own control is the only root-specific one.
            Dim control As ControlDetails = Assert.Single(controls.GetRootSpecificControls(root_id))
            Assert.Equal(control_id, control.control_id)
            control.Name = "Html2"
            Assert.True(controls.UpdateControl(control))
            Assert.Equal("Html2", controls.GetControl(control.control_id).Name)
            Assert.Contains(controls.GetControls(root_id), Function(c) c.control_id = control.control_id)
            Assert.Contains(controls.GetControls(), Function(c) c.control_id = control.control_id)

            ' Both node controls use the same control on the same node and start at sort_order 0;
            ' they differ only in placeholder.
            Dim main_id As Integer = controls.InsertNodeControl(New NodeControlDetails(0, node_id, control.control_id, 0, "m", "main", True, 0, Guid.Empty, T, T, "test"))
            Dim side_id As Integer = controls.InsertNodeControl(New NodeControlDetails(0, node_id, control.control_id, 0, "s", "side", True, 0, Guid.Empty, T, T, "test"))
            Dim nc As NodeControlDetails = controls.GetNodeControl(main_id)
            nc.sort_order = 5
            Assert.True(controls.UpdateNodeControl(nc))
            ' main now has sort_order 5 and side 0, so side is listed first.
            Assert.Equal({side_id, main_id}, controls.GetNodeControlsByNodeID(node_id, 0).Select(Function(n) n.node_control_id))
            Assert.NotEqual(Guid.Empty, controls.GetNodeControl(main_id).node_control_key)
            Assert.Equal(main_id, Assert.Single(controls.GetNodeControlsByContentPlaceHolder(node_id, 0, "main")).node_control_id)
            Assert.Equal(2, controls.GetNodeControlsByNodeIDAndControlID(node_id, control.control_id).Count)
            ' Orphans: node controls whose placeholder is not in the page's list.
            Assert.Equal({side_id}, controls.GetOrphanedNodeControlsByNodeID(node_id, 0, New List(Of String) From {"main"}).Select(Function(n) n.node_control_id))
            Assert.Empty(controls.GetOrphanedNodeControlsByNodeID(node_id, 0, New List(Of String) From {"main", "side"}))
            ' With no placeholders listed, every node control on the node counts as orphaned.
            Assert.Equal(2, controls.GetOrphanedNodeControlsByNodeID(node_id, 0, New List(Of String)).Count)
            nc = controls.GetNodeControl(side_id)
            nc.display = False
            Assert.True(controls.UpdateNodeControl(nc))
            ' Passing True filters on display: side is hidden, so only main is left. The
            ' business-layer call at 462 passes False and gets side alone.
            Assert.Equal({main_id}, controls.GetNodeControlsByNodeID(node_id, 0, True).Select(Function(n) n.node_control_id))

            ' Settings and html are upserts that count one row either way.
            Dim setting As New ControlSettingDetails(0, main_id, "Mode", "a", False, T, T, "test")
            ' The second call for the same name "Mode" changes the stored value instead of adding
            ' a row.
            Assert.True(controls.InsertUpdateControlSetting(setting))
            setting.Value = "b"
            Assert.True(controls.InsertUpdateControlSetting(setting))
            Dim saved As ControlSettingDetails = Assert.Single(controls.GetControlSettings(main_id))
            Assert.Equal("b", saved.Value)
            Dim other_id As Integer = controls.InsertControlSetting(New ControlSettingDetails(0, main_id, "Size", "1", True, T, T, "test"))
            Dim other As ControlSettingDetails = controls.GetControlSetting(other_id)
            other.Value = "2"
            Assert.True(controls.UpdateControlSetting(other))
            Assert.True(controls.DeleteControlSetting(other_id))
            ' The node is found through one of its node controls carrying setting Mode = "b", the
            ' value after the update.
            Assert.Equal({node_id}, Ids(CoreProvider.Node().GetNodesByNodeControlSetting(root_id, "Mode", "b")))
            Assert.True(controls.DeleteControlSetting(saved.node_control_setting_id))
            Assert.Empty(controls.GetControlSettings(main_id))
            Assert.True(controls.InsertUpdateNodeControlHtml(New NodeControlHtmlDetails(main_id, "<p>1</p>", T, T, "test")))
            Assert.True(controls.InsertUpdateNodeControlHtml(New NodeControlHtmlDetails(main_id, "<p>2</p>", T, T, "test")))
            ' GetControlHtml returns the text itself, GetNodeControlHtml a record with it; both
            ' show the second write.
            Assert.Equal("<p>2</p>", controls.GetControlHtml(main_id))
            Assert.Equal("<p>2</p>", controls.GetNodeControlHtml(main_id).content_html)
            Assert.True(controls.DeleteNodeControlHtml(main_id))

            ' Through the business layer: the display overload filters on display, a setting reads
            ' back its fraction, and Update keeps the replicate flag and refreshes the dictionary.
            PublicCallsTests.AsTester()
            Assert.Equal({side_id}, BLL.NodeControl.GetNodeControlsByNodeID(node_id, False).Select(Function(n) n.node_control_id))
            ' The business-layer insert returns the new setting id, which is read straight back.
            Dim width As BLL.ControlSetting = BLL.ControlSetting.GetControlSetting(BLL.ControlSetting.InsertControlSetting(main_id, "Width", "2.5", False))
            ' Reads the stored string "2.5" through the base class as the number 2.5.
            Assert.Equal(2.5, New SettingsProbe With {.node_control_id = main_id}.GetSettingAsDouble("Width"))
            width.value = "3"
            Assert.True(width.Update())
            ' Update keeps always_replicate_on_publish at the False it was inserted with.
            Assert.False(controls.GetControlSetting(width.node_control_setting_id).always_replicate_on_publish)
            Assert.Equal("3", BLL.ControlSetting.GetControlSettingsDictionary(main_id)("Width").value)
            Assert.Equal("3", BLL.ControlSetting.GetControlSetting(width.node_control_setting_id).value)
            ' An upsert on the existing name "Width" rewrites the same row, so the id kept from
            ' the insert now reads "4".
            Assert.True(BLL.ControlSetting.InsertUpdateControlSetting(main_id, "Width", "4", False))
            Assert.Equal("4", BLL.ControlSetting.GetControlSetting(width.node_control_setting_id).value)
            Assert.True(controls.DeleteControlSetting(width.node_control_setting_id))

            ' Node controls are removed before the control they use; side is deleted twice to
            ' check the False on a missing row.
            Assert.True(controls.DeleteNodeControl(side_id))
            Assert.False(controls.DeleteNodeControl(side_id))
            Assert.True(controls.DeleteNodeControl(main_id))
            Assert.True(controls.DeleteControl(control.control_id))
            Assert.Null(controls.GetControl(control.control_id))
        Finally
            DropRoot(root_id)
        End Try
    End Sub

    ''' <summary>
    ''' An empty subclass, only so the test can create an instance with a chosen node_control_id and
    ''' call the base class's setting readers.
    ''' </summary>
    Private Class SettingsProbe
        Inherits Alravia.Core.UI.NodeControlBase
    End Class

    <Fact>
    Public Sub ControlTypesInsertUpdateDelete()
        HostedApp.Run(AddressOf ControlTypesInsertUpdateDeleteInApp)
    End Sub

    ''' <summary>
    ''' Control types are not tied to a root, so nothing needs removing beyond the one row.
    ''' </summary>
    Public Shared Sub ControlTypesInsertUpdateDeleteInApp()
        Dim controls = CoreProvider.Control()
        Dim id As Integer = controls.InsertControlType(New ControlTypeDetails(0, "Type", "d", T, T, "test"))
        Assert.True(id > 0)
        ' An update may come from a fresh record that only carries the existing id.
        Assert.True(controls.UpdateControlType(New ControlTypeDetails(id, "Type2", "d", T, T, "test")))
        Assert.Equal("Type2", controls.GetControlType(id).Name)
        Assert.Contains(controls.GetControlTypes(), Function(c) c.control_type_id = id)
        Assert.True(controls.DeleteControlType(id))
        Assert.Null(controls.GetControlType(id))
    End Sub

    <Fact>
    Public Sub ThemesAndMasterTemplates()
        HostedApp.Run(AddressOf ThemesAndMasterTemplatesInApp)
    End Sub

    Public Shared Sub ThemesAndMasterTemplatesInApp()
        Dim themes = CoreProvider.Theme(), masters = CoreProvider.MasterTemplate()
        Dim root_id As Integer = NewRoot()
        Try
            NewNode(root_id, 0, "Page", Now.AddDays(-1))
            Dim theme_id As Integer = themes.InsertTheme(New ThemeDetails(0, root_id, "Blue", T, T, "test"))
            ' The root's one node has no theme yet. UpdateNodeThemes gives every node in the root
            ' this theme, after which the check holds.
            Assert.False(themes.AllNodesInRootHaveTheme(root_id, theme_id))
            Assert.True(CoreProvider.Node().UpdateNodeThemes(root_id, theme_id, "test"))
            Assert.True(themes.AllNodesInRootHaveTheme(root_id, theme_id))
            Assert.Equal(theme_id, Assert.Single(themes.GetCurrentNodeThemes(root_id)).theme_id)
            Dim theme As ThemeDetails = themes.GetTheme(theme_id)
            theme.name = "Red"
            Assert.True(themes.UpdateTheme(theme))
            Assert.Equal("Red", Assert.Single(themes.GetThemes(root_id)).name)
            Assert.Contains(themes.GetThemes(), Function(t) t.theme_id = theme_id)
            Assert.True(themes.DeleteTheme(theme_id))
            Assert.False(themes.DeleteTheme(theme_id))
            ' Reports True although the root's only theme was deleted two lines earlier.
            Assert.True(themes.DeleteThemeByRootID(root_id))

            ' A saved stylesheet is what the next reader gets, not the cached text.
            PublicCallsTests.AsTester()
            Dim href As String = "~/App_Themes/r" & root_id & "/site.css"
            ' MapPath uses the current HttpContext, so this part needs one. Each root writes under
            ' its own folder.
            IO.Directory.CreateDirectory(System.Web.HttpContext.Current.Server.MapPath("~/App_Themes/r" & root_id))
            IO.File.WriteAllText(System.Web.HttpContext.Current.Server.MapPath(href), "a{}")
            ' Each new ThemeCSSStyleSheet reads the file. After Save, a fresh instance must see
            ' "b{}", so no earlier read is served instead.
            Assert.Equal("a{}", New BLL.ThemeCSSStyleSheet(href).contents)
            Dim sheet As New BLL.ThemeCSSStyleSheet(href) With {.contents = "b{}"}
            Assert.True(sheet.Save())
            Assert.Equal("b{}", New BLL.ThemeCSSStyleSheet(href).contents)

            Dim master_id As Integer = masters.InsertMasterTemplate(New MasterTemplateDetails(0, root_id, "Main", "~/m.master", T, T, "test"))
            Dim master As MasterTemplateDetails = masters.GetMasterTemplate(master_id)
            master.master_virtual_path = "~/n.master"
            Assert.True(masters.UpdateMasterTemplate(master))
            Assert.Equal("~/n.master", Assert.Single(masters.GetMasterTemplates(root_id)).master_virtual_path)
            Assert.Contains(masters.GetMasterTemplates(), Function(m) m.master_template_id = master_id)
            Assert.True(masters.DeleteMasterTemplate(master_id))
            Assert.Null(masters.GetMasterTemplate(master_id))
            Assert.True(masters.DeleteMasterTemplateByRootID(root_id))
        Finally
            DropRoot(root_id)
        End Try
    End Sub

    <Fact>
    Public Sub GroupsAndTheirNodes()
        HostedApp.Run(AddressOf GroupsAndTheirNodesInApp)
    End Sub

    Public Shared Sub GroupsAndTheirNodesInApp()
        Dim groups = CoreProvider.Group()
        Dim root_id As Integer = NewRoot()
        Try
            Dim node_id As Integer = NewNode(root_id, 0, "Page", Now.AddDays(-1))
            Dim group_id As Integer = groups.InsertGroup(New GroupDetails(0, root_id, "Editors", "d", T, T, "test"))
            ' A group appears as available to a node only while the node is not in it; after the
            ' insert the list is empty.
            Assert.Equal(group_id, Assert.Single(groups.GetGroupsAvailableToNodeID(root_id, node_id)).group_id)
            Assert.True(groups.InsertNodeIntoGroup(node_id, group_id, "test"))
            Assert.Equal(group_id, Assert.Single(groups.GetGroupsByNodeID(node_id)).group_id)
            Assert.Empty(groups.GetGroupsAvailableToNodeID(root_id, node_id))
            Assert.Equal({node_id}, Ids(CoreProvider.Node().GetNodesByGroupID(group_id, True)))
            Assert.True(groups.DeleteNodeFromAllGroups(node_id))
            ' From two groups, then from none.
            Dim second_id As Integer = groups.InsertGroup(New GroupDetails(0, root_id, "Writers", "d", T, T, "test"))
            Assert.True(groups.InsertNodeIntoGroup(node_id, group_id, "test"))
            Assert.True(groups.InsertNodeIntoGroup(node_id, second_id, "test"))
            Assert.True(groups.DeleteNodeFromAllGroups(node_id))
            ' Removing a node from all groups reports True even when it belongs to none.
            Assert.True(groups.DeleteNodeFromAllGroups(node_id))
            Assert.True(groups.DeleteGroup(second_id))
            ' Its memberships were removed above, so deleting this one affects no row and reports
            ' False.
            Assert.False(groups.DeleteNodeFromGroup(node_id, group_id))
            Dim group As GroupDetails = groups.GetGroup(group_id)
            group.Description = "e"
            Assert.True(groups.UpdateGroup(group))
            Assert.Equal("e", Assert.Single(groups.GetGroups(root_id)).Description)
            Assert.True(groups.DeleteGroup(group_id))
            Assert.Null(groups.GetGroup(group_id))
        Finally
            DropRoot(root_id)
        End Try
    End Sub

    <Fact>
    Public Sub CommentsOnANode()
        HostedApp.Run(AddressOf CommentsOnANodeInApp)
    End Sub

    Public Shared Sub CommentsOnANodeInApp()
        Dim comments = CoreProvider.Comment()
        Dim root_id As Integer = NewRoot()
        Try
            Dim key As Guid = CoreProvider.Node().GetNode(NewNode(root_id, 0, "Page", Now.AddDays(-1))).entity_key
            ' Inserted as not approved and dated a minute ago, so it appears in the not-approved
            ' list and in the range from a day before now to a day after.
            Dim id As Integer = comments.InsertComment(New CommentDetails(0, key, "Ann", "", "", Now.AddMinutes(-1), "Hello", "127.0.0.1", False, False, False, Guid.Empty, T, T, "test"))
            Dim comment As CommentDetails = comments.GetComment(id)
            Assert.Equal("Hello", comment.body)
            Assert.NotEqual(Guid.Empty, comment.comment_key)
            Assert.Equal(id, comments.GetCommentByCommentKey(comment.comment_key).comment_id)
            Assert.Equal(id, Assert.Single(comments.GetComments(key)).comment_id)
            Assert.Equal(id, Assert.Single(comments.GetCommentsNotApproved(root_id)).comment_id)
            Assert.Equal(id, Assert.Single(comments.GetComments(root_id, 5)).comment_id)
            Assert.Single(comments.GetCommentsByDateRange(root_id, Now.AddDays(-1), Now.AddDays(1)))
            comment.approved = True
            Assert.True(comments.UpdateComment(comment))
            ' Once approved, the comment leaves the not-approved list.
            Assert.Empty(comments.GetCommentsNotApproved(root_id))
            Assert.True(comments.DeleteComment(id))
            Assert.Null(comments.GetComment(id))
        Finally
            DropRoot(root_id)
        End Try
    End Sub

    <Fact>
    Public Sub PublishesAndTasks()
        HostedApp.Run(AddressOf PublishesAndTasksInApp)
    End Sub

    Public Shared Sub PublishesAndTasksInApp()
        Dim publishes = CoreProvider.Publish()
        Dim root_id As Integer = NewRoot()
        Try
            ' A publish of type "w" is what makes a working publish exist for the root.
            Assert.False(publishes.WorkingPublishExists(root_id))
            Dim id As Integer = publishes.InsertPublish(New PublishDetails(0, root_id, Now, "w", "", T, T, "test"))
            Assert.True(publishes.WorkingPublishExists(root_id))
            Assert.Equal(id, Assert.Single(publishes.GetPublishes(root_id, "w")).publish_id)
            ' Through the business layer, each root has its own answer.
            Dim other_id As Integer = NewRoot()
            Assert.True(BLL.Publish.WorkingPublishExists(root_id))
            ' A second root with no publish must answer False, so the result is per root.
            Assert.False(BLL.Publish.WorkingPublishExists(other_id))
            DropRoot(other_id)
            Dim publish As PublishDetails = publishes.GetPublish(id)
            publish.publish_type = "c"
            Assert.True(publishes.UpdatePublish(publish))
            ' After the type is changed to "c", the same publish is the root's current one.
            Assert.Equal(id, publishes.GetCurrentPublish(root_id).publish_id)

            Dim task_id As Integer = publishes.InsertPublishTask(New PublishTaskDetails(0, id, "setmasterpage", "1,2", T, T, "test"))
            Dim second_id As Integer = publishes.InsertPublishTask(New PublishTaskDetails(0, id, "setnodetoarchived", "3", T, T, "test"))
            ' Tasks come back in insertion order.
            Assert.Equal({task_id, second_id}, publishes.GetPublishTasks(id).Select(Function(t) t.publish_task_id))
            Assert.Equal(second_id, Assert.Single(publishes.GetPublishTasksByTaskName(id, "setnodetoarchived")).publish_task_id)
            Dim task As PublishTaskDetails = publishes.GetPublishTask(task_id)
            task.parameter_list = "4"
            ' 13 letters plus 60 x's make a 73-character task name, which must read back in full.
            task.task = "setmasterpage" & New String("x"c, 60)
            Assert.True(publishes.UpdatePublishTask(task))
            Assert.Equal("4", publishes.GetPublishTask(task_id).parameter_list)
            Assert.Equal(task.task, publishes.GetPublishTask(task_id).task)
            Assert.True(publishes.DeletePublishTask(task_id))
            Assert.Null(publishes.GetPublishTask(task_id))

            Dim pending As Integer = publishes.InsertPublish(New PublishDetails(0, root_id, Now.AddDays(-1), "p", "", T, T, "test"))
            publishes.InsertPublish(New PublishDetails(0, root_id, Now.AddDays(1), "p", "", T, T, "test"))
            ' Of two pending publishes, only the one dated yesterday qualifies; the one dated
            ' tomorrow does not.
            Assert.Equal(pending, Assert.Single(publishes.GetPendingPublishesDateQualifiedToPublish(root_id)).publish_id)
            Assert.True(publishes.DeletePublish(id))
            Assert.Null(publishes.GetPublish(id))
            ' Removes every remaining "p" publish, including tomorrow's, whose id was not kept.
            For Each p As PublishDetails In publishes.GetPublishes(root_id, "p")
                Assert.True(publishes.DeletePublish(p.publish_id))
            Next
        Finally
            DropRoot(root_id)
        End Try
    End Sub

    <Fact>
    Public Sub PingServices()
        HostedApp.Run(AddressOf PingServicesInApp)
    End Sub

    Public Shared Sub PingServicesInApp()
        Dim pings = CoreProvider.PingService()
        Dim id As Integer = pings.InsertPingService(New PingServiceDetails(0, "http://127.0.0.1/ping", T, T, "test"))
        Dim ping As PingServiceDetails = pings.GetPingService(id)
        Assert.Equal("http://127.0.0.1/ping", ping.uri)
        ' The longer URI must read back unchanged for the Contains check to pass. Ping services
        ' are not tied to a root and are removed in this test.
        ping.uri = "http://127.0.0.1/rpc/" & New String("x"c, 60)
        Assert.True(pings.UpdatePingService(ping))
        Assert.Contains(pings.GetPingServices(), Function(p) p.uri = ping.uri)
        Assert.True(pings.DeletePingService(id))
        Assert.Null(pings.GetPingService(id))
        Assert.False(pings.DeletePingService(id))
    End Sub

    <Fact>
    Public Sub ComponentsAndLookupsFromTheSeed()
        HostedApp.Run(AddressOf ComponentsAndLookupsFromTheSeedInApp)
    End Sub

    Public Shared Sub ComponentsAndLookupsFromTheSeedInApp()
        Dim components = CoreProvider.Component(), nodes = CoreProvider.Node()
        Assert.Equal(1, components.GetComponent(1).component_id)
        Assert.Contains(components.GetComponents(), Function(c) c.component_id = 1)
        Assert.Contains(components.GetComponents(0), Function(c) c.component_id = 1)
        Assert.NotNull(components.GetComponentsManageNode(0))
        Assert.Equal(1, nodes.GetNodeType(1).node_type_id)
        Assert.NotEmpty(nodes.GetNodeTypes())
        ' The seeded data holds 8 child sort orders.
        Assert.Equal(8, nodes.GetChildNodeSortOrders().Count)

        ' A name is looked up among the components of the root asked for.
        Dim roots As Integer() = {NewRoot(), NewRoot()}
        Try
            For Each r As Integer In roots
                ' Raw SQL gives each root a component named "Twin" with id root id + 100000, so
                ' the expected ids are known: roots 41 and 42 would get 100041 and 100042.
                PublicSite.Sql("INSERT INTO alravia_component_tbl (component_id, root_id, name) VALUES (@i, @r, 'Twin')", "@i", r + 100000, "@r", r)
            Next
            Assert.Equal(roots(0) + 100000, BLL.Component.GetComponentByName("Twin", roots(0)).component_id)
            Assert.Equal(roots(1) + 100000, BLL.Component.GetComponentByName("Twin", roots(1)).component_id)
        Finally
            ' Components are deleted before the roots they belong to.
            For Each r As Integer In roots
                PublicSite.Sql("DELETE FROM alravia_component_tbl WHERE root_id = @r", "@r", r)
                DropRoot(r)
            Next
        End Try
    End Sub

End Class

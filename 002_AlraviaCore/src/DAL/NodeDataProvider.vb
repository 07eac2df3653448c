' Declares the abstract data layer for node records, which form a tree through parent_id and are
' grouped under a root_id, together with node types and child sort orders. A concrete subclass,
' named by the "node" provider entry of the "Core" component's settings, implements the queries.
' Instance creates it once by reflection, and the constructor copies that entry's connection and
' caching options. The shared helpers turn reader rows into detail objects, map a child sort type
' to a sort expression, turn text into a hyphenated directory name, and rebuild a flat
' parent/child result set as nested XML.
Imports System.IO
Imports System.Xml
Imports Alravia.Base
Imports Alravia.Base.Configuration
Imports Alravia.Base.DAL

Namespace DAL

    Public MustInherit Class NodeDataProvider
        Inherits DataAccess

#Region "Public Abstract Methods"

        Public MustOverride Function GetPublishedNode(node_id As Integer) As NodeDetails
        Public MustOverride Function GetNode(node_id As Integer) As NodeDetails
        Public MustOverride Function GetNodeByEntityKey(entity_key As Guid) As NodeDetails
        Public MustOverride Function GetNodeByVirtualPathRewritten(root_id As Integer, virtual_path_rewritten As String) As NodeDetails
        Public MustOverride Function GetNodes(root_id As Integer, include_layouts As Boolean) As List(Of NodeDetails)
        Public MustOverride Function GetDefaultNode(root_id As Integer) As NodeDetails
        ''' <summary>
        ''' When omitted, the three display flags default to True; how they filter is left to the
        ''' concrete provider.
        ''' </summary>
        Public MustOverride Function GetNodesByRootID(root_id As Integer, Optional display As Boolean = True, Optional display_in_menus As Boolean = True, Optional display_in_lists As Boolean = True) As List(Of NodeDetails)
        Public MustOverride Function GetNodesByGroupID(group_id As Integer, only_displayable As Boolean) As List(Of NodeDetails)
        Public MustOverride Function GetNodesByMasterTemplate(master_template_id As Integer) As List(Of NodeDetails)
        Public MustOverride Function GetNodesByPublishDateRange(root_id As Integer, start_date As DateTime, end_date As DateTime) As List(Of NodeDetails)
        Public MustOverride Function GetNodesManagedByPublish(root_id As Integer) As List(Of NodeDetails)
        Public MustOverride Function GetNodesByPendingPublish(publish_id As Integer) As List(Of NodeDetails)
        Public MustOverride Function GetMostRecentlyUpdatedNodes(root_id As Integer, return_count As Integer) As List(Of NodeDetails)
        Public MustOverride Function GetNodesByTagFilter(root_id As Integer, tag_filter As String, displayOnly As Boolean) As List(Of NodeDetails)
        Public MustOverride Function UpdateNodeThemes(root_id As Integer, theme_id As Integer, last_modified_by As String, Optional parent_id As Integer = 0) As Boolean
        Public MustOverride Function GetNodesByChildComponentID(root_id As Integer, child_component_id As Integer) As List(Of NodeDetails)
        Public MustOverride Function GetNodesByNodeControlSetting(root_id As Integer, property_name As String, value As String) As List(Of NodeDetails)
        ''' <summary>
        ''' Four GetChildNodes overloads are abstract. The one-argument overload further down is
        ''' concrete and calls GetChildSortTypeID and then the two-argument form.
        ''' </summary>
        Public MustOverride Function GetChildNodes(node_id As Integer, child_sort_type_id As Integer, display As Boolean, display_in_menus As Boolean, display_in_lists As Boolean) As List(Of NodeDetails)
        Public MustOverride Function GetChildNodes(node_id As Integer, child_sort_type_id As Integer) As List(Of NodeDetails)
        Public MustOverride Function GetChildNodes(root_id As Integer, node_id As Integer, child_sort_type_id As Integer) As List(Of NodeDetails)
        Public MustOverride Function GetChildNodes(node_id As Integer, child_sort_type_id As Integer, page_index As Integer, page_size As Integer) As List(Of NodeDetails)
        Public MustOverride Function GetChildNodesCount(node_id As Integer) As Integer
        Public MustOverride Function GetRootNodesForMenuItems(root_id As Integer) As List(Of NodeDetails)
        Public MustOverride Function GetChildNodesForMenuItems(node_id As Integer, child_sort_type_id As Integer) As List(Of NodeDetails)
        Public MustOverride Function GetChildNodesPageLinks(node_id As Integer, child_sort_type_id As Integer, Optional archiveList As Boolean = False) As List(Of NodeDetails)
        Public MustOverride Function GetChildNodesForMenuItemsCount(node_id As Integer) As Integer
        Public MustOverride Function GetChildNodesPageLinksCount(node_id As Integer) As Integer
        Public MustOverride Function GetNodeLayouts(root_id As Integer) As List(Of NodeDetails)
        Public MustOverride Function GetLayoutCanBeDeleted(node_id As Integer) As Boolean
        Public MustOverride Function GetNodesByNodeType(root_id As Integer, node_type_id As Integer) As List(Of NodeDetails)
        Public MustOverride Function GetNodesByLevelInTree(root_id As Integer, level_in_tree As Integer) As List(Of NodeDetails)
        ''' <summary>
        ''' Callers that omit root_id pass 0.
        ''' </summary>
        Public MustOverride Function GetNodeCount(Optional root_id As Integer = 0) As Integer
        Public MustOverride Function InsertNode(node As NodeDetails) As Integer
        Public MustOverride Function UpdateNode(node As NodeDetails) As Boolean
        Public MustOverride Function DeleteNode(node_id As Integer) As Boolean
        Public MustOverride Function DeleteNodesByRootID(root_id As Integer) As Boolean
        Public MustOverride Function SetToFirstInSortOrder(node_id As Integer) As Boolean
        Public MustOverride Function GetMaxLevelInTree(root_id As Integer) As Integer
        Public MustOverride Function UpdateNodeVirtualPathRewritten(node_id As Integer, virtual_path_rewritten As String) As Boolean
        Public MustOverride Function UpdateEntityKey(node_id As Integer, entity_key As Guid, last_modified_by As String) As Boolean
        Public MustOverride Function IncrementViewcount(root_id As Integer, node_id As Integer) As Boolean
        Public MustOverride Function GetNodeType(node_type_id As Integer) As NodeTypeDetails
        Public MustOverride Function GetNodeTypes() As List(Of NodeTypeDetails)
        Public MustOverride Function GetChildNodesSortOrder(node_id As Integer) As ChildNodeSortDetails
        Public MustOverride Function GetChildNodeSortOrders() As List(Of ChildNodeSortDetails)
        ''' <summary>
        ''' Supplies the sort type that the concrete one-argument GetChildNodes passes on.
        ''' </summary>
        Public MustOverride Function GetChildSortTypeID(node_id As Integer) As Integer
        Public MustOverride Function GetNodesUseLayoutCount(node_id As Integer) As Integer
        ''' <summary>
        ''' A concrete provider can build these strings from a reader with GetNestedNodesXML.
        ''' </summary>
        Public MustOverride Function GetNodesXML(root_id As Integer) As String
        Public MustOverride Function GetNodeXML(node_id As Integer) As String

#End Region

#Region "Constructor"

        Public Sub New()
            ' Copies the connection string, caching flag and cache duration onto the inherited
            ' DataAccess properties. The values come from the "node" entry that Instance also uses
            ' for the concrete type name.
            Dim provider As ProviderElement = Globals.Settings().Components.ComponentItem("Core").Providers.ProviderItem("node")

            ConnectionString = provider.ConnectionString
            EnableCaching = provider.EnableCaching
            CacheDuration = provider.CacheDuration

            provider = Nothing
        End Sub

#End Region

#Region "Protected Methods"

        ''' <summary>
        ''' Runs a fixed chain of case-sensitive replacements, in this order. Ampersands become
        ''' "And". Apostrophes and periods are dropped, commas become hyphens, and slashes and
        ''' backslashes become spaces. The lowercase words of, the, in and and are capitalised only
        ''' when they have spaces on both sides. Every space then becomes a hyphen, so the
        ''' capitalising must run first. Example: "Pride &amp; Prejudice, Vol. 2" gives
        ''' "Pride-And-Prejudice--Vol-2"; the comma and the space after it produce two hyphens. A
        ''' Nothing value throws NullReferenceException.
        ''' </summary>
        Protected Function SafeSEODirectoryName(value As String) As String
            Return value.Replace("&", "And") _
                .Replace("'", "") _
                .Replace(",", "-") _
                .Replace(".", "") _
                .Replace("/", " ") _
                .Replace("\", " ") _
                .Replace(" of ", " Of ") _
                .Replace(" the ", " The ") _
                .Replace(" in ", " In ") _
                .Replace(" and ", " And ") _
                .Replace(" ", "-")
        End Function

        ''' <summary>
        ''' Maps a sort type id to a sort expression. The text columns are wrapped in LOWER so that
        ''' ordering ignores case. Any id not listed, including 0, keeps the default "sort_order
        ''' ASC". The result is always one of these literal strings and never contains caller text.
        ''' </summary>
        Protected Function GetChildNodeSortExpression(child_sort_type_id As Integer) As String
            Dim retval As String = "sort_order ASC"

            Select Case child_sort_type_id
                Case CInt(BLL.ChildSortType.PublishDateDESC)
                    retval = "publish_date DESC"
                Case CInt(BLL.ChildSortType.PublishDateASC)
                    retval = "publish_date ASC"
                Case CInt(BLL.ChildSortType.MenuItemTextASC)
                    retval = "LOWER(menu_item_text) ASC"
                Case CInt(BLL.ChildSortType.MenuItemTextDESC)
                    retval = "LOWER(menu_item_text) DESC"
                Case CInt(BLL.ChildSortType.PageLinkTextASC)
                    retval = "LOWER(page_link_text) ASC"
                Case CInt(BLL.ChildSortType.PageLinkTextDESC)
                    retval = "LOWER(page_link_text) DESC"
                ' Both manual modes return the same expression as the default, so this function
                ' sorts them identically.
                Case CInt(BLL.ChildSortType.ManualNodesInsertedFirst)
                    retval = "sort_order ASC"
                Case CInt(BLL.ChildSortType.ManualNodesInsertedLast)
                    retval = "sort_order ASC"
            End Select

            Return retval
        End Function

        ''' <summary>
        ''' Needs two provider calls. The node's stored sort type is looked up first and then passed
        ''' to the two-argument overload. A caller that already knows the sort type can call that
        ''' overload directly and skip the lookup.
        ''' </summary>
        Public Function GetChildNodes(node_id As Integer) As List(Of NodeDetails)
            Dim child_sort_type_id As Integer = GetChildSortTypeID(node_id)
            Return GetChildNodes(node_id, child_sort_type_id)
        End Function

        Protected Shared Function GetNodeDetailsCollectionFromReader(reader As IDataReader) As List(Of NodeDetails)
            Dim collection As New List(Of NodeDetails)()
            ' An empty result gives an empty list; the reader is left open at its end for the
            ' caller to dispose.
            While reader.Read()
                collection.Add(GetNodeDetailsFromReader(reader))
            End While
            Return collection
        End Function

        ''' <summary>
        ''' Every column named below must be in the result set, or the reader's indexer throws.
        ''' Integer, string, double and publish_date columns go through the DBNull conversion
        ''' helpers. The six Boolean flags use CBool, and created_date and last_modified_date use
        ''' CDate. These casts throw InvalidCastException on DBNull, so the query must return real
        ''' values for those columns.
        ''' </summary>
        Protected Shared Function GetNodeDetailsFromReader(reader As IDataReader) As NodeDetails
            Dim node_id As Integer = ConvertDBNullToZeroInteger(reader("node_id"))
            Dim parent_id As Integer = ConvertDBNullToZeroInteger(reader("parent_id"))
            Dim root_id As Integer = ConvertDBNullToZeroInteger(reader("root_id"))
            Dim node_type_id As Integer = ConvertDBNullToZeroInteger(reader("node_type_id"))
            Dim component_id As Integer = ConvertDBNullToZeroInteger(reader("component_id"))
            Dim child_layout_node_id As Integer = ConvertDBNullToZeroInteger(reader("child_layout_node_id"))
            Dim child_component_id As Integer = ConvertDBNullToZeroInteger(reader("child_component_id"))
            Dim child_sort_type_id As Integer = ConvertDBNullToZeroInteger(reader("child_sort_type_id"))
            Dim master_template_id As Integer = ConvertDBNullToZeroInteger(reader("master_template_id"))
            Dim theme_id As Integer = ConvertDBNullToZeroInteger(reader("theme_id"))
            Dim page_link_text As String = ConvertDBNullToString(reader("page_link_text"))
            Dim page_link_css As String = ConvertDBNullToString(reader("page_link_css"))
            Dim menu_item_text As String = ConvertDBNullToString(reader("menu_item_text"))
            Dim menu_item_css As String = ConvertDBNullToString(reader("menu_item_css"))
            Dim link_rel As String = ConvertDBNullToString(reader("link_rel"))
            Dim link_title As String = ConvertDBNullToString(reader("link_title"))
            Dim page_anchor As String = ConvertDBNullToString(reader("page_anchor"))
            Dim short_description As String = ConvertDBNullToString(reader("short_description"))
            Dim page_title As String = ConvertDBNullToString(reader("page_title"))
            Dim meta_keywords As String = ConvertDBNullToString(reader("meta_keywords"))
            Dim meta_description As String = ConvertDBNullToString(reader("meta_description"))
            Dim meta_abstract As String = ConvertDBNullToString(reader("meta_abstract"))
            Dim meta_author As String = ConvertDBNullToString(reader("meta_author"))
            Dim meta_robots As String = ConvertDBNullToString(reader("meta_robots"))
            Dim meta_copyright As String = ConvertDBNullToString(reader("meta_copyright"))
            Dim thumbnail As String = ConvertDBNullToString(reader("thumbnail"))
            Dim main_photo As String = ConvertDBNullToString(reader("main_photo"))
            ' Unlike created_date and last_modified_date below, publish_date is read through the
            ' DBNull helper, so that column may be null.
            Dim publish_date As DateTime = ConvertDBNullToDateTime(reader("publish_date"))
            Dim external_url As String = ConvertDBNullToString(reader("external_url"))
            Dim external_target As String = ConvertDBNullToString(reader("external_target"))
            Dim display As Boolean = CBool(reader("display"))
            Dim display_in_menus As Boolean = CBool(reader("display_in_menus"))
            Dim display_in_lists As Boolean = CBool(reader("display_in_lists"))
            Dim ssl As Boolean = CBool(reader("ssl"))
            Dim sort_order As Integer = ConvertDBNullToZeroInteger(reader("sort_order"))
            Dim viewcount_historical As Integer = ConvertDBNullToZeroInteger(reader("viewcount_historical"))
            Dim viewcount_today As Integer = ConvertDBNullToZeroInteger(reader("viewcount_today"))
            Dim viewcount_dailymax As Integer = ConvertDBNullToZeroInteger(reader("viewcount_dailymax"))
            Dim level_in_tree As Integer = ConvertDBNullToZeroInteger(reader("level_in_tree"))
            Dim layout As Boolean = CBool(reader("layout"))
            Dim archived As Boolean = CBool(reader("archived"))
            Dim entity_key_object As Object = reader("entity_key")
            ' A Nothing or DBNull key yields New Guid() instead of a failed cast. Any other value
            ' must already be a Guid, or DirectCast throws InvalidCastException.
            Dim entity_key As Guid = If(entity_key_object Is Nothing OrElse IsDBNull(entity_key_object), New Guid(), DirectCast(entity_key_object, Guid))
            Dim managed_on_publish As Boolean = CBool(reader("managed_on_publish"))
            Dim slug As String = ConvertDBNullToString(reader("slug"))
            Dim virtual_path_rewritten As String = ConvertDBNullToString(reader("virtual_path_rewritten"))
            Dim sitemap_url_priority As Double = ConvertDBNullToZeroDouble(reader("sitemap_url_priority"))
            Dim sitemap_change_frequency As String = ConvertDBNullToString(reader("sitemap_change_frequency"))
            Dim created_date As DateTime = CDate(reader("created_date"))
            Dim last_modified_date As DateTime = CDate(reader("last_modified_date"))
            Dim last_modified_by As String = ConvertDBNullToString(reader("last_modified_by"))

            ' The fifty arguments are positional and must match the NodeDetails constructor order
            ' exactly. Swapping two values of the same type, such as two strings or two Integers,
            ' compiles without error and silently stores data in the wrong property.
            Return New NodeDetails(
                node_id, parent_id, root_id, node_type_id, component_id, child_layout_node_id,
                child_component_id, child_sort_type_id, master_template_id, theme_id, page_link_text,
                page_link_css, menu_item_text, menu_item_css, link_rel, link_title, page_anchor, short_description,
                page_title, meta_keywords, meta_description, meta_abstract, meta_author, meta_robots, meta_copyright,
                thumbnail, main_photo, publish_date, external_url, external_target, display, display_in_menus,
                display_in_lists, ssl, sort_order, viewcount_historical, viewcount_today, viewcount_dailymax,
                level_in_tree, layout, archived, entity_key, managed_on_publish, slug, virtual_path_rewritten, sitemap_url_priority,
                sitemap_change_frequency, created_date, last_modified_date, last_modified_by)
        End Function

        ''' <summary>
        ''' Same read-until-end pattern as the node collection; an empty result gives an empty list.
        ''' </summary>
        Protected Shared Function GetNodeTypeDetailsCollectionFromReader(reader As IDataReader) As List(Of NodeTypeDetails)
            Dim collection As New List(Of NodeTypeDetails)()
            While reader.Read()
                collection.Add(GetNodeTypeDetailsFromReader(reader))
            End While
            Return collection
        End Function

        Protected Shared Function GetNodeTypeDetailsFromReader(reader As IDataReader) As NodeTypeDetails
            ' hidden goes through CBool and the two dates through CDate, so none of these three
            ' columns may be DBNull.
            Return New NodeTypeDetails(
                    ConvertDBNullToZeroInteger(reader("node_type_id")),
                    ConvertDBNullToString(reader("name")),
                    ConvertDBNullToString(reader("description")),
                    CBool(reader("hidden")),
                    ConvertDBNullToZeroInteger(reader("sort_order")),
                    CDate(reader("created_date")),
                    CDate(reader("last_modified_date")),
                    ConvertDBNullToString(reader("last_modified_by"))
                )
        End Function

        ''' <summary>
        ''' Reads every remaining row into a list, using the single-row mapper below.
        ''' </summary>
        Protected Shared Function GetChildNodeSortDetailsCollectionFromReader(
            reader As IDataReader) As List(Of ChildNodeSortDetails)
            Dim collection As New List(Of ChildNodeSortDetails)()
            While reader.Read()
                collection.Add(GetChildNodeSortDetailsFromReader(reader))
            End While
            Return collection
        End Function

        Protected Shared Function GetChildNodeSortDetailsFromReader(reader As IDataReader) As ChildNodeSortDetails
            ' The column set is the node-type one without hidden. The dates again go through CDate
            ' and must not be null.
            Return New ChildNodeSortDetails(
                    ConvertDBNullToZeroInteger(reader("child_sort_type_id")),
                    ConvertDBNullToString(reader("name")),
                    ConvertDBNullToString(reader("description")),
                    ConvertDBNullToZeroInteger(reader("sort_order")),
                    CDate(reader("created_date")),
                    CDate(reader("last_modified_date")),
                    ConvertDBNullToString(reader("last_modified_by"))
                )
        End Function

        ''' <summary>
        ''' Turns a flat result set into nested XML. Example: rows (node 1, parent 0), (2, 1) and
        ''' (3, 2) become Nodes/Node[1]/Node[2]/Node[3]. A row whose parent is missing from the
        ''' result stays at the top level, and the row order of the reader does not matter. Cyclic
        ''' parent links, or a node that is its own parent, make AppendChild throw, because a node
        ''' cannot be moved under itself or its own descendant.
        ''' </summary>
        Protected Function GetNestedNodesXML(reader As IDataReader) As String
            ' Create the DataSet, intended to parse thru the DataReader
            Dim ds As New DataSet()
            ds.DataSetName = "Nodes"

            ' Fill the DataSet that contains both parent & child nodes but structurally, they are in one flat hierarchy
            ds.Load(reader, LoadOption.OverwriteChanges, "Node")

            ' Set up the StringWriter & XmlDocument to capture the XML output of the full DataSet
            Dim sw As New StringWriter()
            ' WriteXml leaves out elements for null column values. A row with a null parent_id
            ' therefore has no parent_id element and is not selected below.
            ds.WriteXml(sw)
            Dim xmldoc As New XmlDocument()
            xmldoc.LoadXml(sw.ToString())

            ' Parse thru each child node and create the nested relationship to its parent node
            Dim nodes As XmlNodeList = xmldoc.DocumentElement.SelectNodes("//Node[parent_id > 0]")
            Dim i As Integer = 0
            For i = 0 To nodes.Count - 1
                Dim parent_id As String = nodes.Item(i).SelectSingleNode("parent_id").InnerText
                ' The comparison is by string value, so the parent's node_id text must match
                ' exactly. The search covers the whole document, so it still finds parents that an
                ' earlier pass has already moved.
                Dim parents As XmlNodeList = xmldoc.DocumentElement.SelectNodes(String.Format("//Node[node_id='{0}']", parent_id))
                If parents.Count <> 0 Then
                    ' Only the first matching parent is used. AppendChild moves the node out of
                    ' its current place, along with any children already attached to it.
                    parents.Item(0).AppendChild(nodes.Item(i))
                End If
            Next

            ' Returns the whole document as a string, with each child nested inside its parent's
            ' Node element after that parent's column elements.
            Return xmldoc.InnerXml
        End Function

#End Region

#Region "Instance Implementation"

        Private Shared _Instance As NodeDataProvider = Nothing

#End Region

#Region "Public Shared Methods"

        ''' <summary>
        ''' Builds the provider on the first call and returns the same object afterwards. The
        ''' configured type name is resolved with Type.GetType; if it cannot be resolved, that
        ''' returns Nothing and Activator.CreateInstance throws ArgumentNullException.
        ''' </summary>
        Public Shared Function Instance() As NodeDataProvider
            If _Instance Is Nothing Then
                _Instance =
                    CType(
                    Activator.CreateInstance(
                        Type.GetType(Globals.Settings().Components.ComponentItem("Core").Providers.ProviderItem("node").ProviderType)), NodeDataProvider)
            End If
            Return _Instance
        End Function

#End Region

    End Class

End Namespace

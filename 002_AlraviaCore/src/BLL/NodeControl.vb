' Business object that places a registered control on a node. Its shared lookups read rows through
' CoreProvider.Control(), turn each NodeControlDetails record into a NodeControl, and keep the
' results in the BizObject cache under keys built from their arguments. Writes go through the same
' provider and then purge cache entries by key prefix. The shared starts of the keys
' ('nodecontrol_nodecontrol', 'nodecontrol_nodecontrols', 'nodecontrol_nodecontrol_html_') decide
' which later reads fetch fresh data. The publish helpers combine these pieces: they look up a
' node's current or working Publish, then re-tag, copy or delete that node's controls along with
' their ControlSetting rows and HTML.
Imports Microsoft.VisualBasic
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web.HttpContext
Imports System.Web.UI
Imports Alravia.Base
Imports Alravia.Core.DAL


Namespace BLL

    ''' <summary>
    ''' Each instance carries one row's values. Update and Delete write them back through the shared
    ''' methods. The settings, node, control and HTML properties fetch related data on each access
    ''' instead of holding it.
    ''' </summary>
    Public Class NodeControl : Inherits ControlBase
        ''' <summary>
        ''' Called by GetNodeControlFromNodeControlDetails. created_date, last_modified_date and
        ''' last_modified_by are not declared in this class, so they are set on inherited members.
        ''' </summary>
        Public Sub New(ByVal node_control_id As Integer, ByVal node_id As Integer, ByVal control_id As Integer, ByVal publish_id As Integer, ByVal Name As String, ByVal contentplaceholder As String, ByVal sort_order As Integer, ByVal display As Boolean, ByVal node_control_key As System.Guid, ByVal created_date As System.DateTime, ByVal last_modified_date As System.DateTime, ByVal last_modified_by As String)
            Me.node_control_id = node_control_id
            Me.node_id = node_id
            Me.control_id = control_id
            Me.publish_id = publish_id
            Me.name = Name
            Me.contentplaceholder = contentplaceholder
            Me.sort_order = sort_order
            Me.display = display
            Me.node_control_key = node_control_key
            Me.created_date = created_date
            Me.last_modified_date = last_modified_date
            Me.last_modified_by = last_modified_by
        End Sub

#Region "public static methods"
        ''' <summary>
        ''' Cache-aside read. With caching enabled and an entry present, the cached object is
        ''' returned; otherwise the row is fetched, mapped and handed to CacheData. Because the
        ''' condition uses And rather than AndAlso, the cache is read even when caching is disabled.
        ''' Example: id 42 gives the key 'nodecontrol_nodecontrol_42'.
        ''' </summary>
        Public Shared Function GetNodeControl(ByVal node_control_id As Integer) As NodeControl
            Dim cacheKey As String = "nodecontrol_nodecontrol_" + node_control_id.ToString()
            Dim retval As NodeControl = Nothing
            If ControlBase.ProviderSettings().EnableCaching = True And Not BizObject.Cache(cacheKey) Is Nothing Then
                retval = DirectCast(BizObject.Cache(cacheKey), NodeControl)
            Else
                retval = GetNodeControlFromNodeControlDetails(CoreProvider.Control().GetNodeControl(node_control_id))
                ControlBase.CacheData(cacheKey, retval)
            End If
            Return retval
        End Function

        ''' <summary>
        ''' All rows share one key. Both the 'nodecontrol_nodecontrols' purge done by insert and
        ''' delete and the 'nodecontrol_nodecontrol' purge done by update are prefixes of it, so
        ''' those writes clear it.
        ''' </summary>
        Public Shared Function GetNodeControls() As List(Of NodeControl)
            Dim cacheKey As String = "nodecontrol_nodecontrols"
            Dim retval As List(Of NodeControl) = Nothing
            If ControlBase.ProviderSettings().EnableCaching = True And Not BizObject.Cache(cacheKey) Is Nothing Then
                retval = DirectCast(BizObject.Cache(cacheKey), Generic.List(Of NodeControl))
            Else
                retval = GetNodeControlCollectionFromNodeControlDetailsList(CoreProvider.Control().GetNodeControls())
                ControlBase.CacheData(cacheKey, retval)
            End If
            Return retval
        End Function

        ''' <summary>
        ''' publish_id defaults to 0, and both ids go into the key. Node 7 with publish 3 caches as
        ''' 'nodecontrol_nodecontrols_node_7_publish_3', separately from node 7 with the default 0.
        ''' The publish helpers below call this with 0 or with a Publish's id to choose which of a
        ''' node's rows they act on.
        ''' </summary>
        Public Shared Function GetNodeControlsByNodeID(ByVal node_id As Integer, Optional ByVal publish_id As Integer = 0) As List(Of NodeControl)
            Dim cacheKey As String = "nodecontrol_nodecontrols_node_" + node_id.ToString() + "_publish_" + publish_id.ToString()
            Dim retval As List(Of NodeControl) = Nothing
            If ControlBase.ProviderSettings().EnableCaching = True And Not BizObject.Cache(cacheKey) Is Nothing Then
                retval = DirectCast(BizObject.Cache(cacheKey), Generic.List(Of NodeControl))
            Else
                retval = GetNodeControlCollectionFromNodeControlDetailsList(CoreProvider.Control().GetNodeControlsByNodeID(node_id, publish_id))
                ControlBase.CacheData(cacheKey, retval)
            End If
            Return retval
        End Function

        ''' <summary>
        ''' This overload always passes publish_id 0 and puts the Boolean's text at the end of the
        ''' key, e.g. 'nodecontrol_nodecontrols_node_7_True'. Boolean.ToString yields only 'True' or
        ''' 'False', so these keys cannot match the other overload's '_publish_' keys.
        ''' </summary>
        Public Shared Function GetNodeControlsByNodeID(ByVal node_id As Integer, ByVal display As Boolean) As List(Of NodeControl)
            Dim cacheKey As String = "nodecontrol_nodecontrols_node_" + node_id.ToString() + "_" + display.ToString()
            Dim retval As List(Of NodeControl) = Nothing
            If ControlBase.ProviderSettings().EnableCaching = True And Not BizObject.Cache(cacheKey) Is Nothing Then
                retval = DirectCast(BizObject.Cache(cacheKey), Generic.List(Of NodeControl))
            Else
                retval = GetNodeControlCollectionFromNodeControlDetailsList(CoreProvider.Control().GetNodeControlsByNodeID(node_id, 0, display))
                ControlBase.CacheData(cacheKey, retval)
            End If
            Return retval
        End Function

        ''' <summary>
        ''' The key holds only the control id, so one entry covers that control's rows across every
        ''' node.
        ''' </summary>
        Public Shared Function GetNodeControlsByControlID(ByVal control_id As Integer) As List(Of NodeControl)
            Dim cacheKey As String = "nodecontrol_nodecontrols_control_" + control_id.ToString()
            Dim retval As List(Of NodeControl) = Nothing
            If ControlBase.ProviderSettings().EnableCaching = True And Not BizObject.Cache(cacheKey) Is Nothing Then
                retval = DirectCast(BizObject.Cache(cacheKey), Generic.List(Of NodeControl))
            Else
                retval = GetNodeControlCollectionFromNodeControlDetailsList(CoreProvider.Control().GetNodeControlsByControlID(control_id))
                ControlBase.CacheData(cacheKey, retval)
            End If
            Return retval
        End Function

        Public Shared Function GetNodeControlsByNodeIDAndControlID(ByVal node_id As Integer, ByVal control_id As Integer) As List(Of NodeControl)
            ' The trailing '_node' suffix does not change the prefix, so
            ' 'nodecontrol_nodecontrols' purges still clear this entry.
            Dim cacheKey As String = "nodecontrol_nodecontrols_node_" + node_id.ToString() + "_control_" + control_id.ToString() + "_node"
            Dim retval As List(Of NodeControl) = Nothing
            If ControlBase.ProviderSettings().EnableCaching = True And Not BizObject.Cache(cacheKey) Is Nothing Then
                retval = DirectCast(BizObject.Cache(cacheKey), Generic.List(Of NodeControl))
            Else
                retval = GetNodeControlCollectionFromNodeControlDetailsList(CoreProvider.Control().GetNodeControlsByNodeIDAndControlID(node_id, control_id))
                ControlBase.CacheData(cacheKey, retval)
            End If
            Return retval
        End Function

        Public Shared Function GetNodeControlsByContentPlaceHolder(ByVal node_id As Integer, ByVal publish_id As Integer, ByVal contentplaceholder As String) As List(Of NodeControl)
            ' contentplaceholder goes into the key unchanged. For node 7, placeholder 'main',
            ' publish 0 and master template 2, the key becomes
            ' 'nodecontrol_nodecontrols_node_7_main_publish_0_master_2'.
            Dim cacheKey As String = "nodecontrol_nodecontrols_node_" + node_id.ToString() + "_" + contentplaceholder + "_publish_" + publish_id.ToString()
            ' The node's master_template_id is appended, so after a master template change, calls
            ' miss the entry built under the old template. Node.GetNode runs on every call, hit or
            ' miss; if it returns Nothing, reading master_template_id throws a
            ' NullReferenceException.
            cacheKey = cacheKey + "_master_" + Node.GetNode(node_id).master_template_id.ToString()

            Dim retval As List(Of NodeControl) = Nothing
            If ControlBase.ProviderSettings().EnableCaching = True And Not BizObject.Cache(cacheKey) Is Nothing Then
                retval = DirectCast(BizObject.Cache(cacheKey), Generic.List(Of NodeControl))
            Else
                retval = GetNodeControlCollectionFromNodeControlDetailsList(CoreProvider.Control().GetNodeControlsByContentPlaceHolder(node_id, publish_id, contentplaceholder))
                ControlBase.CacheData(cacheKey, retval)
            End If
            Return retval
        End Function

        ''' <summary>
        ''' Takes the same pair as GetNodeControlsByNodeID but in reverse order, with a differently
        ''' shaped key ('..._publish_3_node_7'). The two methods therefore cache separately even for
        ''' identical ids.
        ''' </summary>
        Public Shared Function GetNodeControlsByPublishID(ByVal publish_id As Integer, Optional ByVal node_id As Integer = 0) As List(Of NodeControl)
            Dim cacheKey As String = "nodecontrol_nodecontrols_publish_" + publish_id.ToString() + "_node_" + node_id.ToString()
            Dim retval As List(Of NodeControl) = Nothing
            If ControlBase.ProviderSettings().EnableCaching = True And Not BizObject.Cache(cacheKey) Is Nothing Then
                retval = DirectCast(BizObject.Cache(cacheKey), Generic.List(Of NodeControl))
            Else
                retval = GetNodeControlCollectionFromNodeControlDetailsList(CoreProvider.Control().GetNodeControlsByPublishID(publish_id, node_id))
                ControlBase.CacheData(cacheKey, retval)
            End If
            Return retval
        End Function

        Public Shared Function GetNodeControlsToBePublishedByNodeID(ByVal publish_id As Integer, ByVal node_id As Integer) As List(Of NodeControl)
            Dim cacheKey As String = "nodecontrol_nodecontrols_ToBePublished_" + publish_id.ToString() + "_" + node_id.ToString

            ' The list is always fetched first through GetNodeControlsByPublishID, which is itself
            ' cached. It is then replaced by this method's own entry if one exists; on a miss, the
            ' fetched list is also stored under this second key. The result is therefore the
            ' GetNodeControlsByPublishID list for these ids, as it stood when this key was filled.
            Dim retval As List(Of NodeControl) = GetNodeControlsByPublishID(publish_id, node_id)
            If ControlBase.ProviderSettings().EnableCaching = True And Not BizObject.Cache(cacheKey) Is Nothing Then
                retval = DirectCast(BizObject.Cache(cacheKey), Generic.List(Of NodeControl))
            Else
                ControlBase.CacheData(cacheKey, retval)
            End If
            Return retval
        End Function

        Public Shared Function GetOrphanedNodeControlsByNodeID(ByVal node_id As Integer, ByVal publish_id As Integer, ByVal contentplaceholders As List(Of String)) As List(Of NodeControl)
            ' contentplaceholders is passed to the provider but is not part of the key. While an
            ' entry is cached, calls for the same node, publish and master template return it
            ' whatever list they pass. As in GetNodeControlsByContentPlaceHolder, the master
            ' template id is appended from Node.GetNode.
            Dim cacheKey As String = "nodecontrol_nodecontrols_orphaned_node_" + node_id.ToString() + "_publish_" + publish_id.ToString()
            cacheKey = cacheKey + "_master_" + Node.GetNode(node_id).master_template_id.ToString()

            Dim retval As List(Of NodeControl) = Nothing
            If ControlBase.ProviderSettings().EnableCaching = True And Not BizObject.Cache(cacheKey) Is Nothing Then
                retval = DirectCast(BizObject.Cache(cacheKey), Generic.List(Of NodeControl))
            Else
                retval = GetNodeControlCollectionFromNodeControlDetailsList(CoreProvider.Control().GetOrphanedNodeControlsByNodeID(node_id, publish_id, contentplaceholders))
                ControlBase.CacheData(cacheKey, retval)
            End If
            Return retval
        End Function

        ''' <summary>
        ''' Clears only the orphaned-list entries, which begin with this prefix. Because those keys
        ''' do not record the placeholder list, this is the way to make the next orphan lookup query
        ''' the provider again. Any 'nodecontrol_nodecontrols' purge clears them as well.
        ''' </summary>
        Public Shared Sub PurgeOrphanedNodeControlCache()
            BizObject.PurgeCacheItems("nodecontrol_nodecontrols_orphaned")
        End Sub

        Public Shared Function GetNodeControlsByControlSetting(ByVal property_name As String, ByVal Value As String) As List(Of NodeControl)
            ' This key starts with 'controlsetting_' rather than 'nodecontrol_', so none of the
            ' purges in this class reach it. property_name and Value are concatenated into the key
            ' as given.
            Dim cacheKey As String = "controlsetting_controlsettings_nc_propertyname_" + property_name + "_value_" + Value
            Dim retval As List(Of NodeControl) = Nothing
            If ControlBase.ProviderSettings().EnableCaching = True And Not BizObject.Cache(cacheKey) Is Nothing Then
                retval = DirectCast(BizObject.Cache(cacheKey), Generic.List(Of NodeControl))
            Else
                retval = GetNodeControlCollectionFromNodeControlDetailsList(CoreProvider.Control().GetNodeControlsByControlSetting(property_name, Value))
                ControlBase.CacheData(cacheKey, retval)
            End If
            Return retval
        End Function

        Public Shared Function InsertNodeControl(ByVal node_id As Integer, ByVal control_id As Integer, ByVal Name As String, ByVal contentplaceholder As String, ByVal sort_order As Integer, Optional ByVal publish_id As Integer = 0, Optional ByVal display As Boolean = True) As Integer
            ' NodeControlDetails takes display before sort_order, the reverse of this class's
            ' constructor. The id is 0, the key and dates are Nothing, and last_modified_by is the
            ' current user.
            Dim details As New NodeControlDetails(0, BizObject.ConvertNullToIntegerZero(node_id), BizObject.ConvertNullToIntegerZero(control_id), BizObject.ConvertNullToIntegerZero(publish_id), BizObject.ConvertNullToEmptyString(Name), BizObject.ConvertNullToEmptyString(contentplaceholder), display, BizObject.ConvertNullToIntegerZero(sort_order), Nothing, Nothing, Nothing, BizObject.CurrentUserName)
            ' The copy methods below use this return value as the new row's node_control_id.
            Dim returnValue As Integer = CoreProvider.Control().InsertNodeControl(details)
            ' Only list keys are purged here; single-row and HTML entries are left as they are.
            BizObject.PurgeCacheItems("nodecontrol_nodecontrols")
            Return returnValue
        End Function

        ''' <summary>
        ''' Moves a node's rows between publish_id 0 and the current publish of the node's root.
        ''' Returns True once the node and a current publish are found, even if no row changed, and
        ''' False otherwise.
        ''' </summary>
        Public Shared Function SetCurrentPublishAssociation(ByVal node_id As Integer, Optional ByVal removeAssociation As Boolean = False) As Boolean
            Dim returnValue As Boolean = False
            Dim theNode = Node.GetNode(node_id)
            If Not theNode Is Nothing Then
                Dim thePublish = Publish.GetCurrentPublish(theNode.root_id)
                If Not thePublish Is Nothing Then
                    Dim nodeControls = NodeControl.GetNodeControlsByNodeID(node_id, thePublish.publish_id)
                    Dim theNodeControl As NodeControl = Nothing
                    For Each theNodeControl In nodeControls
                        ' Example with current publish 5: when not removing, a row at 0 becomes 5
                        ' and a row already at 5 is skipped. When removing, a row at 5 becomes 0.
                        ' Each change is saved through Update, which purges the node control cache
                        ' once per row.
                        If theNodeControl.publish_id = 0 And removeAssociation = False Then
                            theNodeControl.publish_id = thePublish.publish_id
                            theNodeControl.Update()
                        ElseIf theNodeControl.publish_id > 0 And removeAssociation = True Then
                            theNodeControl.publish_id = 0
                            theNodeControl.Update()
                        End If
                    Next
                    returnValue = True
                End If
            End If
            Return returnValue
        End Function

        ''' <summary>
        ''' Duplicates the node's publish_id 0 rows into the root's working publish, copying their
        ''' settings and HTML selectively. Returns True when both the node and the working publish
        ''' exist. The closing 'nodecontrol_nodecontrol' purge runs in every case, covering
        ''' single-row, list and HTML keys.
        ''' </summary>
        Public Shared Function CopyCurrentPublishNodeControlsToWorkingPublish(ByVal node_id As Integer) As Boolean
            Dim returnValue As Boolean = False
            Dim theNode = Node.GetNode(node_id)
            If Not theNode Is Nothing Then
                Dim thePublish = Publish.GetWorkingPublish(theNode.root_id)
                If Not thePublish Is Nothing Then
                    Dim nodeControls = NodeControl.GetNodeControlsByNodeID(node_id, 0)
                    Dim theNodeControl As NodeControl = Nothing
                    Dim import_node_control_id As Integer
                    For Each theNodeControl In nodeControls

                        ' Control, name, placeholder and sort order are kept, but display is
                        ' forced True. import_node_control_id is the new row's id, and the
                        ' settings and HTML below attach to it, not to the source.
                        import_node_control_id = NodeControl.InsertNodeControl(theNode.node_id, theNodeControl.control_id, theNodeControl.name, theNodeControl.contentplaceholder, theNodeControl.sort_order, thePublish.publish_id, True)

                        'get all html data and properties from the current published copy

                        Dim theRegisteredControl = RegisteredControl.GetRegisteredControl(theNodeControl.control_id)
                        Dim loadedControl = New UserControl()
                        loadedControl.LoadControl(theRegisteredControl.ascx_source)
                        Dim controlSettings = ControlSetting.GetControlSettings(theNodeControl.node_control_id)
                        Dim theControlSetting As ControlSetting = Nothing
                        ' The source HTML is read before the settings loop because that loop may
                        ' blank it.
                        Dim content As String = theNodeControl.content_html
                        For Each theControlSetting In controlSettings
                            ' Flagged settings are copied with their value and flag. Among
                            ' unflagged ones, only a setting named 'publish' has an effect: it is
                            ' written as False on the copy and stops the HTML from being copied.
                            ' Other unflagged settings are dropped. Example: {title flagged,
                            ' publish unflagged} gives the copy title and publish=False, with no
                            ' HTML. A flagged 'publish' would take the first branch instead, and
                            ' the HTML would be copied.
                            If theControlSetting.always_replicate_on_publish = True Then
                                ControlSetting.InsertControlSetting(import_node_control_id, theControlSetting.property_name, theControlSetting.value, theControlSetting.always_replicate_on_publish)
                            ElseIf theControlSetting.property_name = "publish" Then
                                content = String.Empty
                                ControlSetting.InsertUpdateControlSetting(import_node_control_id, theControlSetting.property_name, False, False)
                            End If
                        Next
                        ' Empty or Nothing content is not written, so the copy then has no HTML
                        ' row.
                        If Not String.IsNullOrEmpty(content) Then
                            NodeControl.InsertUpdateNodeControlHtml(import_node_control_id, content)
                        End If

                    Next
                    returnValue = True
                End If
            End If
            BizObject.PurgeCacheItems("nodecontrol_nodecontrol")

            Return returnValue
        End Function

        ''' <summary>
        ''' Copies a layout node's publish_id 0 rows onto a spawned node, also at publish 0 and
        ''' always displayed. No HTML is copied. Returns True whenever the spawned node exists,
        ''' including when the layout node has no rows.
        ''' </summary>
        Public Shared Function CopyLayoutNodeControlsToNewlySpawnedNode(ByVal layout_node_id As Integer, ByVal spawned_node_id As Integer) As Boolean
            Dim returnValue As Boolean = False
            Dim theNode = Node.GetNode(spawned_node_id)
            If Not theNode Is Nothing Then
                Dim nodeControls = NodeControl.GetNodeControlsByNodeID(layout_node_id, 0)
                Dim theNodeControl As NodeControl = Nothing
                Dim import_node_control_id As Integer
                For Each theNodeControl In nodeControls

                    import_node_control_id = NodeControl.InsertNodeControl(theNode.node_id, theNodeControl.control_id, theNodeControl.name, theNodeControl.contentplaceholder, theNodeControl.sort_order, 0, True)

                    Dim controlSettings = ControlSetting.GetControlSettings(theNodeControl.node_control_id)
                    Dim theControlSetting As ControlSetting = Nothing
                    For Each theControlSetting In controlSettings
                        ' Every setting is written with always_replicate_on_publish True, whatever
                        ' the source flag. CopyCurrentPublishNodeControlsToWorkingPublish will
                        ' therefore replicate all of them from the spawned node.
                        ControlSetting.InsertControlSetting(import_node_control_id, theControlSetting.property_name, theControlSetting.value, True)
                    Next
                Next
                returnValue = True
            End If
            Return returnValue
        End Function

        ''' <summary>
        ''' Deletes each row listed for the node under the working publish id, with one
        ''' DeleteNodeControl call and purge per row. No ControlSetting or HTML method is called
        ''' here. Returns True when both the node and a working publish exist.
        ''' </summary>
        Public Shared Function DeleteWorkingPublishNodeControls(ByVal node_id As Integer) As Boolean
            Dim returnValue As Boolean = False
            Dim theNode = Node.GetNode(node_id)
            If Not theNode Is Nothing Then
                Dim thePublish = Publish.GetWorkingPublish(theNode.root_id)
                If Not thePublish Is Nothing Then
                    Dim nodeControls = NodeControl.GetNodeControlsByNodeID(node_id, thePublish.publish_id)
                    Dim theNodeControl As NodeControl = Nothing
                    For Each theNodeControl In nodeControls
                        NodeControl.DeleteNodeControl(theNodeControl.node_control_id)
                    Next
                    returnValue = True
                End If
            End If
            Return returnValue
        End Function

        Public Shared Function UpdateNodeControl(ByVal node_control_id As Integer, ByVal node_id As Integer, ByVal control_id As Integer, ByVal publish_id As Integer, ByVal Name As String, ByVal contentplaceholder As String, ByVal sort_order As Integer, Optional ByVal display As Boolean = True) As Boolean
            ' Same argument order as InsertNodeControl. display defaults to True, so a caller that
            ' omits it marks the row displayed.
            Dim details As New NodeControlDetails(node_control_id, BizObject.ConvertNullToIntegerZero(node_id), BizObject.ConvertNullToIntegerZero(control_id), BizObject.ConvertNullToIntegerZero(publish_id), BizObject.ConvertNullToEmptyString(Name), BizObject.ConvertNullToEmptyString(contentplaceholder), display, BizObject.ConvertNullToIntegerZero(sort_order), Nothing, Nothing, Nothing, BizObject.CurrentUserName)
            Dim returnValue As Boolean = CoreProvider.Control().UpdateNodeControl(details)
            ' 'nodecontrol_nodecontrol' is the start of every single-row, list and HTML key in
            ' this class, so one update clears all of them.
            BizObject.PurgeCacheItems("nodecontrol_nodecontrol")
            Return returnValue
        End Function

        Public Shared Function DeleteNodeControl(ByVal node_control_id As Integer) As Boolean
            Dim returnValue As Boolean = CoreProvider.Control().DeleteNodeControl(node_control_id)
            ' List keys and this row's own key are purged, but cached HTML for the id is left in
            ' place.
            BizObject.PurgeCacheItems("nodecontrol_nodecontrols")
            BizObject.PurgeCacheItems("nodecontrol_nodecontrol_" + node_control_id.ToString())
            Return returnValue
        End Function

        ''' <summary>
        ''' Saves the instance's current property values. Callers change properties first and then
        ''' call this, as SetCurrentPublishAssociation does.
        ''' </summary>
        Public Function Update() As Boolean
            Return NodeControl.UpdateNodeControl(node_control_id, node_id, control_id, publish_id, name, contentplaceholder, sort_order, display)
        End Function

        Public Function Delete() As Boolean
            Dim returnValue As Boolean = NodeControl.DeleteNodeControl(node_control_id)
            If returnValue Then
                ' Resetting to 0 means later Update or content_html calls on this instance no
                ' longer target the deleted id.
                node_control_id = 0
            End If
            Return returnValue
        End Function

#End Region

#Region "private static methods"

        ''' <summary>
        ''' Keeps provider order. A Nothing record becomes a Nothing entry rather than being
        ''' skipped, and a Nothing recordset makes For Each throw.
        ''' </summary>
        Private Shared Function GetNodeControlCollectionFromNodeControlDetailsList(ByVal recordset As List(Of NodeControlDetails)) As List(Of NodeControl)
            Dim bizobjectList As New List(Of NodeControl)
            Dim record As NodeControlDetails = Nothing
            For Each record In recordset
                bizobjectList.Add(GetNodeControlFromNodeControlDetails(record))
            Next
            Return bizobjectList
        End Function

        ''' <summary>
        ''' Copies the record's values one to one into the constructor, and returns Nothing for a
        ''' Nothing record.
        ''' </summary>
        Private Shared Function GetNodeControlFromNodeControlDetails(ByVal record As NodeControlDetails) As NodeControl
            If Not record Is Nothing Then
                Return New NodeControl(record.node_control_id, record.node_id, record.control_id, record.publish_id, record.Name, record.contentplaceholder, record.sort_order, record.display, record.node_control_key, record.created_date, record.last_modified_date, record.last_modified_by)
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' The same cache-aside pattern applied to the HTML string. A Nothing result looks like a
        ''' miss on the next call, so ids without HTML go to the provider every time.
        ''' </summary>
        Public Shared Function GetControlHtml(ByVal node_control_id As Integer) As String
            Dim cacheKey As String = "nodecontrol_nodecontrol_html_" + node_control_id.ToString()
            Dim retval As String = Nothing
            If ControlBase.ProviderSettings().EnableCaching = True And Not BizObject.Cache(cacheKey) Is Nothing Then
                retval = CStr(BizObject.Cache(cacheKey))
            Else
                retval = CoreProvider.Control().GetControlHtml(node_control_id)
                ControlBase.CacheData(cacheKey, retval)
            End If
            Return retval
        End Function

        Public Function InsertUpdateNodeControlHtml(ByVal content_html As String) As Boolean
            ' Instance shortcut that passes this row's own id.
            Return InsertUpdateNodeControlHtml(node_control_id, content_html)
        End Function

        Public Shared Function InsertUpdateNodeControlHtml(ByVal node_control_id As Integer, ByVal content_html As String) As Boolean
            ' Insert-or-update of the HTML row; the dates are Nothing and last_modified_by is the
            ' current user.
            Dim details As New NodeControlHtmlDetails(node_control_id, content_html, Nothing, Nothing, BizObject.CurrentUserName)
            Dim returnValue As Boolean = CoreProvider.Control().InsertUpdateNodeControlHtml(details)
            ' Only this id's HTML key and single-row key are purged; list keys stay cached.
            BizObject.PurgeCacheItems("nodecontrol_nodecontrol_html_" + node_control_id.ToString())
            BizObject.PurgeCacheItems("nodecontrol_nodecontrol_" + node_control_id.ToString())
            Return returnValue
        End Function

        Public Shared Function DeleteNodeControlHtml(ByVal node_control_id As Integer) As Boolean
            Dim returnValue As Boolean = CoreProvider.Control().DeleteNodeControlHtml(node_control_id)
            ' Purges every HTML key, not only the one for this id.
            BizObject.PurgeCacheItems("nodecontrol_nodecontrol_html")
            Return returnValue
        End Function
#End Region

        ''' <summary>
        ''' This and the three properties below fetch on every access through the related lookup and
        ''' store nothing on the instance. Their results follow the current node_control_id, node_id
        ''' or control_id.
        ''' </summary>
        Public ReadOnly Property ControlSettingDictionary() As Generic.Dictionary(Of String, ControlSetting)
            Get
                Return ControlSetting.GetControlSettingsDictionary(node_control_id)
            End Get
        End Property

        Public ReadOnly Property node() As Node
            Get
                Return Node.GetNode(node_id)
            End Get
        End Property

        Public ReadOnly Property control() As RegisteredControl
            Get
                Return RegisteredControl.GetRegisteredControl(control_id)
            End Get
        End Property

        Public ReadOnly Property content_html() As String
            Get
                Return GetControlHtml(node_control_id)
            End Get
        End Property

#Region "public static cache methods"

        Public Shared Sub PurgeCachedNodeControls()
            ' The broadest purge here: the prefix starts every single-row, list and HTML key of
            ' this class, but not the 'controlsetting_' key used by
            ' GetNodeControlsByControlSetting.
            BizObject.PurgeCacheItems("nodecontrol_nodecontrol")
        End Sub

#End Region

        ''' <summary>
        ''' Plain backing fields with no checks on set. node_control_id becomes 0 after a successful
        ''' Delete.
        ''' </summary>
        Private _node_control_id As Integer
        Private _node_id As Integer
        Private _control_id As Integer
        Private _publish_id As Integer
        Private _name As String
        Private _contentplaceholder As String
        Private _sort_order As Integer
        Private _display As Boolean
        Private _node_control_key As Guid

        Public Property node_control_id() As Integer
            Get
                Return _node_control_id
            End Get
            Set(ByVal Value As Integer)
                _node_control_id = value
            End Set
        End Property


        Public Property node_id() As Integer
            Get
                Return _node_id
            End Get
            Set(ByVal Value As Integer)
                _node_id = value
            End Set
        End Property


        Public Property control_id() As Integer
            Get
                Return _control_id
            End Get
            Set(ByVal Value As Integer)
                _control_id = value
            End Set
        End Property


        ''' <summary>
        ''' 0 means no publish association. The publish helpers above switch rows between 0 and a
        ''' Publish's id.
        ''' </summary>
        Public Property publish_id() As Integer
            Get
                Return _publish_id
            End Get
            Set(ByVal Value As Integer)
                _publish_id = value
            End Set
        End Property


        Public Property name() As String
            Get
                Return _name
            End Get
            Set(ByVal Value As String)
                _name = value
            End Set
        End Property


        Public Property contentplaceholder() As String
            Get
                Return _contentplaceholder
            End Get
            Set(ByVal Value As String)
                _contentplaceholder = value
            End Set
        End Property


        Public Property sort_order() As Integer
            Get
                Return _sort_order
            End Get
            Set(ByVal Value As Integer)
                _sort_order = value
            End Set
        End Property


        Public Property display() As Boolean
            Get
                Return _display
            End Get
            Set(ByVal Value As Boolean)
                _display = value
            End Set
        End Property


        Public Property node_control_key() As Guid
            Get
                Return _node_control_key
            End Get
            Set(ByVal Value As Guid)
                _node_control_key = value
            End Set
        End Property


    End Class

End Namespace

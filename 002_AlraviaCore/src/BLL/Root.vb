' Business object for a site root. Shared methods load roots from the core data provider, convert
' each detail record into a Root, and keep the results in a shared cache under keys beginning
' "root_root" or "root_roots". Write methods push changes back through the provider and then call
' PurgeCacheItems. Instance methods and read-only properties pass this object's root_id to the
' shared methods or to Node, Tag, Theme, Domain, MasterTemplate and RegisteredControl queries, and
' each read calls the query again rather than storing its result here. The admin root is held per
' user in the ASP.NET session under "admin_initial_root", falling back to the stored admin initial
' root. Methods that use HttpContext.Current need a live request with session state.
Imports System.Web
Imports Alravia.Base
Imports Alravia.Core.DAL

Namespace BLL


Public Class Root
    Inherits BLL.RootBase

    ''' <summary>
    ''' Primary key; Delete sets it to 0 after a successful delete, and every related-data lookup in
    ''' this class is keyed on it.
    ''' </summary>
    Private _root_id As Int32
    Private _name As String
    Private _description As String
    ''' <summary>
    ''' InsertRoot and UpdateRoot always send Guid.Empty for this column, so a real value only
    ''' arrives here from a loaded details record.
    ''' </summary>
    Private _website_key As Guid
    Private _admin_initial_root As Boolean
    ''' <summary>
    ''' Node returned by default_node; a value of 0 or below means there is none.
    ''' </summary>
    Private _default_node_id As Integer
    Private _child_layout_node_id As Integer
    ''' <summary>
    ''' Node returned by embedded_controls_layout, which creates a node and stores its id here when
    ''' this id finds nothing.
    ''' </summary>
    Private _embedded_control_node_id As Integer
    Private _enforce_primary_domain As Boolean

#Region "Constructor"

    ''' <summary>
    ''' Copies every column of a loaded record, including the inherited created, modified and
    ''' modifier fields; GetRootFromRootDetails is the caller in this class.
    ''' </summary>
    Public Sub New(ByVal root_id As Int32, ByVal name As String, ByVal description As String, ByVal website_key As Guid, _
        ByVal admin_initial_root As Boolean, ByVal default_node_id As Integer, ByVal child_layout_node_id As Integer, _
        ByVal embedded_control_node_id As Integer, ByVal enforce_primary_domain As Boolean, _
        ByVal created_date As Date, ByVal last_modified_date As Date, ByVal last_modified_by As String)

        Me.root_id = root_id
        Me.name = name
        Me.description = description
        Me.website_key = website_key
        Me.admin_initial_root = admin_initial_root
        Me.default_node_id = default_node_id
        Me.child_layout_node_id = child_layout_node_id
        Me.embedded_control_node_id = embedded_control_node_id
        Me.enforce_primary_domain = enforce_primary_domain
        Me.created_date = created_date
        Me.last_modified_date = last_modified_date
        Me.last_modified_by = last_modified_by

    End Sub

#End Region

#Region "Shared Methods"

    ''' <summary>
    ''' Cache-aside lookup by id. When caching is on and an entry exists, the cached object is
    ''' returned; otherwise the provider is queried, the record is converted (Nothing when no record
    ''' comes back) and the result is handed to CacheData. Example: root_id 7 uses the key
    ''' "root_root_7".
    ''' </summary>
    Public Shared Function GetRoot(ByVal root_id As Int32) As Root
        Dim cache_key As String = "root_root_" & root_id.ToString()
        Dim rt As Root = Nothing
        ' VB's And evaluates both operands, so the cache is read even with caching off; a disabled
        ' cache always takes the provider branch.
        If (ProviderSettings.EnableCaching) And (Not (BizObject.Cache(cache_key) Is Nothing)) Then
            rt = DirectCast(BizObject.Cache(cache_key), Root)
        Else
            rt = BLL.Root.GetRootFromRootDetails(DAL.CoreProvider.Root.[GetRoot](root_id))
            BLL.Root.CacheData(cache_key, rt)
        End If
        Return rt
    End Function

    ''' <summary>
    ''' Same cache-aside pattern with one fixed key, so every caller shares one cached admin initial
    ''' root until PurgeCacheItems is called with "root_root", the start of that key.
    ''' </summary>
    Public Shared Function GetAdminInitialRoot() As Root
        Dim cache_key As String = "root_root_AdminInitialRoot"
        Dim rt As Root = Nothing
        If (ProviderSettings.EnableCaching) And (Not (BizObject.Cache(cache_key) Is Nothing)) Then
            rt = DirectCast(BizObject.Cache(cache_key), Root)
        Else
            rt = BLL.Root.GetRootFromRootDetails(DAL.CoreProvider.Root.GetAdminInitialRoot())
            BLL.Root.CacheData(cache_key, rt)
        End If
        Return rt
    End Function

    ''' <summary>
    ''' Order matters. The provider write comes first, then the calling user's session copy is
    ''' cleared so GetAdminSiteRoot must reload, then the "root_root" purge runs over the key
    ''' GetAdminInitialRoot reads. Only the current session is cleared, and the result is always
    ''' True.
    ''' </summary>
    Public Shared Function SetAdminInitialRoot(ByVal root_id As Int32) As Boolean
        DAL.CoreProvider.Root.SetAdminInitialRoot(root_id)
        ClearAdminSiteRoot()
        BizObject.PurgeCacheItems("root_root")
        Return True
    End Function

    Public Shared Function GetRootByDomainName(ByVal domain_name As String) As Root
        ' Dots become underscores in the key, e.g. "a.b.c" gives "root_root_a_b_c"; the domain
        ' name itself goes to the provider unchanged.
        Dim cache_key As String = "root_root_" + domain_name.Replace(".", "_")
        Dim rt As Root = Nothing
        If ProviderSettings.EnableCaching And Not BizObject.Cache(cache_key) Is Nothing Then
            rt = CType(BizObject.Cache(cache_key), Root)
        Else
            ' Any exception from the provider, the conversion or CacheData is caught and Nothing
            ' is returned, so callers must handle Nothing for unknown or failing domains.
            Try
                rt = BLL.Root.GetRootFromRootDetails(DAL.CoreProvider.Root.GetRootByDomainName(domain_name))
                BLL.Root.CacheData(cache_key, rt)
            Catch ex As Exception
                rt = Nothing
            End Try
        End If
        Return rt
    End Function

    Public Shared Function GetCurrentRoot() As Root
        ' Resolves the root from the host name of the current request; HttpContext.Current must be
        ' set, so this only works inside a request.
        Return GetRootByDomainName(HttpContext.Current.Request.ServerVariables("SERVER_NAME"))
    End Function

    ''' <summary>
    ''' Per-session root for admin pages: a session value wins, otherwise the stored admin initial
    ''' root is loaded and put in the session. Nothing is never stored, so when no admin root exists
    ''' the load is repeated on every call.
    ''' </summary>
    Public Shared Function GetAdminSiteRoot() As Root
        Dim theRoot As Alravia.Core.BLL.Root = TryCast(HttpContext.Current.Session("admin_initial_root"), Alravia.Core.BLL.Root)
        If theRoot Is Nothing Then
            theRoot = GetAdminInitialRoot()
            If Not theRoot Is Nothing Then
                HttpContext.Current.Session("admin_initial_root") = theRoot
            End If
        End If
        Return theRoot
    End Function

    ''' <summary>
    ''' Sets the root GetAdminSiteRoot returns for this session; passing Nothing makes the next
    ''' GetAdminSiteRoot fall back to the stored admin initial root.
    ''' </summary>
    Public Shared Sub SaveAdminSiteRoot(ByVal siteRoot As Root)
        ClearAdminSiteRoot()
        HttpContext.Current.Session("admin_initial_root") = siteRoot
    End Sub

    Public Shared Sub ClearAdminSiteRoot()
        HttpContext.Current.Session("admin_initial_root") = Nothing
    End Sub

    ''' <summary>
    ''' All roots, cached under "root_roots". InsertRoot purges this exact key, and the key also
    ''' begins with the "root_root" string used by the update and delete purges.
    ''' </summary>
    Public Shared Function GetRoots() As List(Of Root)
        Dim cache_key As String = "root_roots"
        Dim rt As List(Of Root) = Nothing
        If (ProviderSettings.EnableCaching) And (Not (BizObject.Cache(cache_key) Is Nothing)) Then
            rt = DirectCast(BizObject.Cache(cache_key), List(Of Root))
        Else
            rt = BLL.Root.GetRootCollectionFromRootDetailsList(DAL.CoreProvider.Root.GetRoots())
            BLL.Root.CacheData(cache_key, rt)
        End If
        Return rt
    End Function

#End Region

#Region "Instance Methods"

    ''' <summary>
    ''' Saves the editable fields through UpdateRoot; website_key is not passed, and UpdateRoot
    ''' sends Guid.Empty and a null created date in its place.
    ''' </summary>
    Public Function Update() As Boolean
        Return Root.UpdateRoot(Me.root_id, Me.name, Me.description, Me.admin_initial_root, Me.default_node_id, Me.child_layout_node_id, Me.embedded_control_node_id, Me.enforce_primary_domain)
    End Function

    Public Function Delete() As Boolean
        Dim rt As Boolean = Root.DeleteRoot(Me.root_id)
        ' root_id is reset only when the provider reports success, so after a failed delete the
        ' object still carries its id.
        If rt Then
            Me.root_id = 0
        End If
        Return rt
    End Function

    ''' <summary>
    ''' Builds a record with id 0, a Guid.Empty website key, embedded control node 0 and no dates,
    ''' with the current user as modifier, and returns the provider's result. Only "root_roots" is
    ''' purged.
    ''' </summary>
    Public Shared Function InsertRoot(ByVal name As String, ByVal description As String, Optional ByVal admin_initial_root As Boolean = False, Optional ByVal default_node_id As Integer = 0, Optional ByVal child_layout_node_id As Integer = 0, Optional ByVal enforce_primary_domain As Boolean = False) As Int32
        Dim rd As New DAL.RootDetails(
            0, BizObject.ConvertNullToEmptyString(name), BizObject.ConvertNullToEmptyString(description), Guid.Empty, _
            admin_initial_root, BizObject.ConvertNullToIntegerZero(default_node_id), _
            BizObject.ConvertNullToIntegerZero(child_layout_node_id), _
            0, enforce_primary_domain, Nothing, Nothing, BizObject.CurrentUserName)

        Dim rt As Int32 = DAL.CoreProvider.Root.InsertRoot(rd)
        BizObject.PurgeCacheItems("root_roots")
        Return rt
    End Function

    Public Shared Function UpdateRoot(ByVal root_id As Int32, ByVal name As String, ByVal description As String, Optional ByVal admin_initial_root As Boolean = False, Optional ByVal default_node_id As Integer = 0, Optional ByVal child_layout_node_id As Integer = 0, Optional ByVal embedded_control_node_id As Integer = 0, Optional ByVal enforce_primary_domain As Boolean = False) As Boolean

        ' Null name and description become empty strings; last_modified_date is set to now here,
        ' while created_date stays Nothing.
        Dim rd As New DAL.RootDetails(
            BizObject.ConvertNullToIntegerZero(root_id), BizObject.ConvertNullToEmptyString(name), BizObject.ConvertNullToEmptyString(description), _
            Guid.Empty, admin_initial_root, BizObject.ConvertNullToIntegerZero(default_node_id), _
            BizObject.ConvertNullToIntegerZero(child_layout_node_id), _
            BizObject.ConvertNullToIntegerZero(embedded_control_node_id), enforce_primary_domain, Nothing, DateTime.Now, BizObject.CurrentUserName)

        Dim rowsAffected As Boolean = DAL.CoreProvider.Root.UpdateRoot(rd)
        ' The cache is purged only when the provider reports a changed row.
        If rowsAffected Then
            BizObject.PurgeCacheItems("root_root")
        End If
        Return rowsAffected
    End Function

    ''' <summary>
    ''' A RecordDeletedEvent named "Root" is raised only on success, but the "root_root" purge runs
    ''' in every case.
    ''' </summary>
    Public Shared Function DeleteRoot(ByVal root_id As Int32) As Boolean
        Dim rowsAffected As Boolean = DAL.CoreProvider.Root.DeleteRoot(root_id)

        If rowsAffected Then
            Dim re As New RecordDeletedEvent("Root", root_id, Nothing)
            re.Raise()
        End If

        BizObject.PurgeCacheItems("root_root")
        Return rowsAffected
    End Function

    Public Function HasNodeCreationRequirements() As Boolean
        Return Root.HasNodeCreationRequirements(Me.root_id)
    End Function

    ''' <summary>
    ''' A root is ready for node creation only with at least one master template and at least one
    ''' domain; And runs both queries even when the first finds none.
    ''' </summary>
    Public Shared Function HasNodeCreationRequirements(ByVal root_id As Int32) As Boolean
        Dim has_master_templates As Boolean = (MasterTemplate.GetMasterTemplates(root_id).Count > 0)
        Dim has_domains As Boolean = (Domain.GetDomains(root_id).Count > 0)
        Return has_master_templates And has_domains
    End Function

    Public Function HasLayoutNodes() As Boolean
        Return Root.HasLayoutNodes(Me.root_id)
    End Function

    Public Shared Function HasLayoutNodes(ByVal root_id As Int32) As Boolean
        Return Node.GetLayoutNodes(root_id).Count > 0
    End Function

    Public Function HasNodesManagedByPublish() As Boolean
        Return Root.HasNodesManagedByPublish(Me.root_id)
    End Function

    Public Shared Function HasNodesManagedByPublish(ByVal root_id As Int32) As Boolean
        Return Node.GetNodesManagedByPublish(root_id).Count > 0
    End Function


    Public Function GetMostRecentNodes(ByVal return_count As Integer) As List(Of Node)
        Return Node.GetMostRecentlyUpdatedNodes(Me.root_id, return_count)
    End Function

    ''' <summary>
    ''' Converts provider records one to one, keeping their order.
    ''' </summary>
    Private Shared Function GetRootCollectionFromRootDetailsList(ByVal recordset As List(Of DAL.RootDetails)) As List(Of Root)
        Dim rowData As DAL.RootDetails = Nothing
        Dim coll As New List(Of Root)
        For Each rowData In recordset
            coll.Add(BLL.Root.GetRootFromRootDetails(rowData))
        Next
        Return coll
    End Function

    ''' <summary>
    ''' Returns Nothing for a Nothing record, which is how a missing row reaches the callers above
    ''' as Nothing.
    ''' </summary>
    Private Shared Function GetRootFromRootDetails(ByVal rowData As DAL.RootDetails) As Root
        If rowData Is Nothing Then
            Return Nothing
        End If
        Return New Root(rowData.root_id, rowData.name, rowData.description, rowData.website_key, rowData.admin_initial_root, rowData.default_node_id, rowData.child_layout_node_id, rowData.embedded_control_node_id, rowData.enforce_primary_domain, rowData.created_date, rowData.last_modified_date, rowData.last_modified_by)
    End Function


    Public Shared Function UpdateAllRootNodesTheme(ByVal root_id As Integer, ByVal theme_id As Integer) As Boolean
        Return Node.UpdateNodeThemes(root_id, theme_id, 0)
    End Function

    Public Function UpdateAllRootNodesTheme(ByVal theme_id As Integer) As Boolean
        Return Root.UpdateAllRootNodesTheme(root_id, theme_id)
    End Function

#End Region

#Region "Read Only Properties"

    Public ReadOnly Property node_count() As Integer
        Get
            Return Node.GetNodeCount(Me.root_id)
        End Get
    End Property

    Public ReadOnly Property can_be_deleted() As Boolean
        Get
            ' True for roots with zero or one node; node_count queries the count on each read.
            Return node_count <= 1
        End Get
    End Property

    ''' <summary>
    ''' This getter can write. When embedded_control_node_id finds no node, it creates a WebPage
    ''' node titled "Embedded Controls" under this root, using the embedded controls master template
    ''' and the Core component, then stores the new id and saves the root through Update. If the new
    ''' node cannot be read back, the id stays unchanged and Nothing is returned, so the next read
    ''' tries to create one again.
    ''' </summary>
    Public ReadOnly Property embedded_controls_layout() As Node
        Get
            Dim layout_node As Node = Node.GetNode(Me.embedded_control_node_id)
            If layout_node Is Nothing Then
                ' try to find one and set the root to this node
                Dim template As BLL.MasterTemplate = BLL.MasterTemplate.GetEmbeddedControlsMasterTemplate()
                Dim core_component_id As Integer = Globals.Settings.Components("Core").component_id
                Dim node_id As Integer = Node.InsertNode(0, root_id, NodeType.WebPage, core_component_id, template.master_template_id, 0, _
                Globals.Settings.Components("Core").component_id, ChildSortType.ManualNodesInsertedLast, 0, "Embedded Controls", _
                Nothing, "Embedded Controls", Nothing, Nothing, Nothing, Nothing, "Embedded Controls", Nothing, Nothing, _
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, DateTime.MinValue, Nothing, Nothing, Nothing, _
                False, False, False, False, True, False, Nothing, 0.5, "m")

                layout_node = Node.GetNode(node_id)
                If Not layout_node Is Nothing Then
                    ' Saving the id is what stops later reads from creating another node.
                    Me.embedded_control_node_id = node_id
                    Me.Update()
                End If
            End If
            Return layout_node
        End Get
    End Property

    Public ReadOnly Property themes() As List(Of Theme)
        Get
            Return Theme.GetThemes(Me.root_id)
        End Get
    End Property

    Public ReadOnly Property default_node() As Node
        Get
            ' Ids of 0 or below mean no default node, and the lookup is skipped.
            If default_node_id > 0 Then
                Return Node.GetNode(default_node_id)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property nodes() As List(Of Node)
        Get
            Return Node.GetNodes(Me.root_id)
        End Get
    End Property

    Public ReadOnly Property tags() As List(Of Tag)
        Get
            Return BLL.Tag.GetTags(Me.root_id)
        End Get
    End Property

    ''' <summary>
    ''' Smallest tag count for this root, or 0 when there are no tags. A min of 0 also means "not
    ''' yet set": counts 3, 1, 5 give 3, then 1, then stay at 1. A tag with count 0 sets min to 0,
    ''' and the next tag's count then replaces it.
    ''' </summary>
    Public ReadOnly Property tags_min_occurrence() As Integer
        Get
            Dim min As Integer = 0
            Dim t As Tag = Nothing
            For Each t In tags()
                If min = 0 Or t.count < min Then min = t.count
            Next
            Return min
        End Get
    End Property

    ''' <summary>
    ''' Largest tag count, or 0 with no tags; counts 3, 1, 5 give 3, stay at 3, then 5.
    ''' </summary>
    Public ReadOnly Property tags_max_occurrence() As Integer
        Get
            Dim max As Integer = 0
            Dim t As Tag = Nothing
            For Each t In tags()
                If max = 0 Or t.count > max Then max = t.count
            Next
            Return max
        End Get
    End Property

    Public ReadOnly Property master_templates() As List(Of MasterTemplate)
        Get
            Return MasterTemplate.GetMasterTemplates(Me.root_id)
        End Get
    End Property

    Public ReadOnly Property domains() As List(Of BLL.Domain)
        Get
            Return BLL.Domain.GetDomains(Me.root_id)
        End Get
    End Property

    Public ReadOnly Property primary_domain() As Domain
        Get
            Return BLL.Domain.GetPrimaryDomain(Me.root_id)
        End Get
    End Property

    Public ReadOnly Property registered_controls() As List(Of RegisteredControl)
        Get
            Return RegisteredControl.GetControls(Me.root_id)
        End Get
    End Property

    Public ReadOnly Property layouts() As List(Of Node)
        Get
            Return Node.GetLayoutNodes(Me.root_id)
        End Get
    End Property

#End Region

#Region "Object Properties"


    Public Property root_id() As Int32
        Get
            Return _root_id
        End Get
        Set(ByVal value As Int32)
            _root_id = value
        End Set
    End Property

    Public Property name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property

    Public Property description() As String
        Get
            Return _description
        End Get
        Set(ByVal value As String)
            _description = value
        End Set
    End Property

    Public Property website_key() As Guid
        Get
            Return _website_key
        End Get
        Set(ByVal value As Guid)
            _website_key = value
        End Set
    End Property

    Public Property admin_initial_root() As Boolean
        Get
            Return _admin_initial_root
        End Get
        Set(ByVal value As Boolean)
            _admin_initial_root = value
        End Set
    End Property

    Public Property default_node_id() As Integer
        Get
            Return _default_node_id
        End Get
        Set(ByVal value As Integer)
            _default_node_id = value
        End Set
    End Property

    Public Property child_layout_node_id() As Integer
        Get
            Return _child_layout_node_id
        End Get
        Set(ByVal value As Integer)
            _child_layout_node_id = value
        End Set
    End Property

    Public Property embedded_control_node_id() As Integer
        Get
            Return _embedded_control_node_id
        End Get
        Set(ByVal value As Integer)
            _embedded_control_node_id = value
        End Set
    End Property

    Public Property enforce_primary_domain() As Boolean
        Get
            Return _enforce_primary_domain
        End Get
        Set(ByVal value As Boolean)
            _enforce_primary_domain = value
        End Set
    End Property

#End Region

End Class

End Namespace

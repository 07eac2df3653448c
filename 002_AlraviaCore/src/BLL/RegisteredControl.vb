' Business object for a registered control, holding its component and root ids, a name,
' ascx_source and ascx_source_editor values, and a has_editor flag. Every shared getter follows
' one pattern. When caching is enabled and the key is present, the cached item or list is
' returned; otherwise CoreProvider.Control is queried, each ControlDetails row is mapped to a
' RegisteredControl, and the result goes to CacheData. List keys all begin with "control_controls"
' and single-item keys with "control_control_", and insert, update and delete pass those prefixes
' to PurgeCacheItems. Usage figures are read from NodeControl on demand.
Imports Alravia.Base
Imports Alravia.Syndication
Imports System.Collections.Generic
Imports System.Web.UI
Imports System.Web.Management
Imports System.Web.UI.HtmlControls
Imports Alravia.Core.DAL


Namespace BLL
    ''' <summary>
    ''' Inherits ControlBase for ProviderSettings and for the created and modified members that New
    ''' assigns.
    ''' </summary>
    Public Class RegisteredControl
        Inherits ControlBase
 
        Public Sub New(ByVal control_id As Integer, ByVal component_id As Integer, ByVal root_id As Integer, ByVal Name As String, ByVal ascx_source As String, ByVal ascx_source_editor As String, ByVal has_editor As Boolean, ByVal created_date As Datetime, ByVal last_modified_date As Datetime, ByVal last_modified_by As String)
            Me.control_id = control_id
            Me.component_id = component_id
            Me.root_id = root_id
            Me.Name = Name
            Me.ascx_source = ascx_source
            Me.ascx_source_editor = ascx_source_editor
            Me.has_editor = has_editor
            Me.created_date = created_date
            Me.last_modified_date = last_modified_date
            Me.last_modified_by = last_modified_by
        End Sub
 
        ''' <summary>
        ''' CacheKey and cacheKey below are the same variable, because VB names are
        ''' case-insensitive. A missing control maps to Nothing, which is returned and handed to
        ''' CacheData.
        ''' </summary>
        Public Shared Function GetRegisteredControl(ByVal control_id As Integer) As RegisteredControl
            Dim rv As RegisteredControl
            Dim cacheKey As String = "control_control_" & control_id.ToString

            rv = Nothing
            ' And does not short-circuit, so the cache is read even when caching is off.
            If ControlBase.ProviderSettings().EnableCaching And BizObject.Cache(CacheKey) IsNot Nothing Then
                'Retrieve the item from the cache
                rv = CType(BizObject.Cache(CacheKey), RegisteredControl)
            Else
                'Retrieve the item from the data store
                rv = GetRegisteredControlFromControlDetails(CoreProvider.Control.GetControl(control_id))
                'add the item to the cache
                CacheData(cacheKey, rv)
            End If
            Return rv
        End Function
 
        ''' <summary>
        ''' Uses the fixed key "control_controls", which is exactly the prefix that InsertControl
        ''' and UpdateControl purge.
        ''' </summary>
        Public Shared Function GetControls() As List(Of RegisteredControl)
            Dim rv As List(Of RegisteredControl)
            Dim cacheKey As String = "control_controls"

            rv = Nothing
            If ControlBase.ProviderSettings().EnableCaching And BizObject.Cache(cacheKey) IsNot Nothing Then
                'Retrieve the item from the cache
                rv = CType(BizObject.Cache(cacheKey), List(Of RegisteredControl))
            Else
                'Retrieve the item from the data store
                rv = GetRegisteredControlCollectionFromControlDetailsList(CoreProvider.Control.GetControls())
                'add the item to the cache
                CacheData(cacheKey, rv)
            End If

            Return rv
        End Function
 
        ''' <summary>
        ''' Cached per root as "control_controls_root_&lt;root_id&gt;". GetRootSpecificControls uses
        ''' its own key and provider call, so the two lists are cached independently.
        ''' </summary>
        Public Shared Function GetControls(ByVal root_id As Integer) As List(Of RegisteredControl)
            Dim rv As List(Of RegisteredControl)
            Dim cacheKey As String = "control_controls_root_" & root_id.ToString

            rv = Nothing
            If ControlBase.ProviderSettings().EnableCaching And BizObject.Cache(cacheKey) IsNot Nothing Then
                'Retrieve the item from the cache
                rv = CType(BizObject.Cache(cacheKey), List(Of RegisteredControl))
            Else
                'Retrieve the item from the data store
                rv = GetRegisteredControlCollectionFromControlDetailsList(CoreProvider.Control.GetControls(root_id))
                'add the item to the cache
                CacheData(cacheKey, rv)
            End If

            Return rv
        End Function
 
        Public Shared Function GetRootSpecificControls(ByVal root_id As Integer) As List(Of RegisteredControl)
            Dim rv As List(Of RegisteredControl)
            Dim cacheKey As String = "control_controls_specific_root_" & root_id.ToString

            rv = Nothing
            If ControlBase.ProviderSettings().EnableCaching And BizObject.Cache(cacheKey) IsNot Nothing Then
                'Retrieve the item from the cache
                rv = CType(BizObject.Cache(cacheKey), List(Of RegisteredControl))
            Else
                'Retrieve the item from the data store
                rv = GetRegisteredControlCollectionFromControlDetailsList(CoreProvider.Control.GetRootSpecificControls(root_id))
                'add the item to the cache
                CacheData(cacheKey, rv)
            End If

            Return rv
        End Function
 
        ''' <summary>
        ''' One fixed key; like every list key in this class it starts with "control_controls".
        ''' </summary>
        Public Shared Function GetSharedControls() As List(Of RegisteredControl)
            Dim rv As List(Of RegisteredControl)
            Dim cacheKey As String = "control_controls_shared"

            rv = Nothing
            If ControlBase.ProviderSettings().EnableCaching And BizObject.Cache(cacheKey) IsNot Nothing Then
                'Retrieve the item from the cache
                rv = CType(BizObject.Cache(cacheKey), List(Of RegisteredControl))
            Else
                'Retrieve the item from the data store
                rv = GetRegisteredControlCollectionFromControlDetailsList(CoreProvider.Control.GetSharedControls())
                'add the item to the cache
                CacheData(cacheKey, rv)
            End If
            Return rv
        End Function

        ''' <summary>
        ''' Keyed by component id, for example "control_controls_component_5" for component 5.
        ''' </summary>
        Public Shared Function GetControlsByComponentID(ByVal component_id As Integer) As List(Of RegisteredControl)
            Dim rv As List(Of RegisteredControl)
            Dim cacheKey As String = "control_controls_component_" & component_id.ToString

            rv = Nothing
            If ControlBase.ProviderSettings().EnableCaching And BizObject.Cache(cacheKey) IsNot Nothing Then
                'Retrieve the item from the cache
                rv = CType(BizObject.Cache(cacheKey), List(Of RegisteredControl))
            Else
                'Retrieve the item from the data store
                rv = GetRegisteredControlCollectionFromControlDetailsList(CoreProvider.Control.GetControlsByComponentID(component_id))
                'add the item to the cache
                CacheData(cacheKey, rv)
            End If

            Return rv
        End Function
 
        ''' <summary>
        ''' Keyed by control type id, the id that RegisteredControlType exposes.
        ''' </summary>
        Public Shared Function GetControlsByControlTypeID(ByVal control_type_id As Integer) As List(Of RegisteredControl)
            Dim rv As List(Of RegisteredControl)
            Dim cacheKey As String = "control_controls_controltype_" & control_type_id.ToString

            rv = Nothing
            If ControlBase.ProviderSettings().EnableCaching And BizObject.Cache(cacheKey) IsNot Nothing Then
                'Retrieve the item from the cache
                rv = CType(BizObject.Cache(cacheKey), List(Of RegisteredControl))
            Else
                'Retrieve the item from the data store
                rv = GetRegisteredControlCollectionFromControlDetailsList(CoreProvider.Control.GetControlsByControlTypeID(control_type_id))
                'add the item to the cache
                CacheData(cacheKey, rv)
            End If

            Return rv
        End Function

        ''' <summary>
        ''' Passes has_editor explicitly, so UpdateControl's optional default of False never applies
        ''' here.
        ''' </summary>
        Public Function Update() As Boolean
            Return UpdateControl(Me.control_id, Me.component_id, Me.root_id, Me.Name, Me.ascx_source, Me.ascx_source_editor, Me.has_editor)
        End Function

        ''' <summary>
        ''' After a successful delete, control_id becomes 0, so use_count and node_controls then
        ''' query id 0.
        ''' </summary>
        Public Function Delete() As Boolean
            Dim rv As Boolean = DeleteControl(Me.control_id)
            If rv Then
                Me.control_id = 0
            End If
            Return rv
        End Function
 
        ''' <summary>
        ''' Inserts with id 0, minimum dates and the current user name, and returns the provider's
        ''' result as the new id. Only the list prefix is purged, and it is purged regardless of the
        ''' outcome.
        ''' </summary>
        Public Shared Function InsertControl(ByVal component_id As Integer, ByVal root_id As Integer, ByVal Name As String, ByVal ascx_source As String, ByVal ascx_source_editor As String, Optional ByVal has_editor As Boolean = False) As Integer
            Dim rv As Integer
            Dim record As New ControlDetails(0, component_id, root_id, Name, ascx_source, ascx_source_editor, has_editor, Date.MinValue, DateTime.MinValue, BizObject.CurrentUserName)

            'save the record and get a new record_id for new records
            rv = CoreProvider.Control.InsertControl(record)

            'purge the cache items that need to be purged when a record is added or updated
            BizObject.PurgeCacheItems("control_controls")

            Return rv
        End Function
 
        ''' <summary>
        ''' Purges both the control's own key and the list prefix, and only after the provider
        ''' reports success.
        ''' </summary>
        Public Shared Function UpdateControl(ByVal control_id As Integer, ByVal component_id As Integer, ByVal root_id As Integer, ByVal Name As String, ByVal ascx_source As String, ByVal ascx_source_editor As String, Optional ByVal has_editor As Boolean = False) As Boolean
            Dim rv As Boolean
            Dim record As New ControlDetails(control_id, component_id, root_id, Name, ascx_source, ascx_source_editor, has_editor, Date.MinValue, DateTime.MinValue, BizObject.CurrentUserName)

            'save the record
            rv = CoreProvider.Control.UpdateControl(record)

            If rv Then
                'purge the cache items that need to be purged when a record is added or updated
                BizObject.PurgeCacheItems("control_control_" & control_id.ToString)
                BizObject.PurgeCacheItems("control_controls")
            End If

            Return rv
        End Function
 
        ''' <summary>
        ''' Raises a RecordDeletedEvent for "Control" and then purges "control_control", the prefix
        ''' shared by every cache key in this class. Both steps run whether or not the delete
        ''' succeeded, and the provider's result is returned unchanged.
        ''' </summary>
        Public Shared Function DeleteControl(ByVal control_id As Integer) As Boolean
            Dim rv As Boolean
            rv = CoreProvider.Control.DeleteControl(control_id)

            'purge the cache items that need to be purged when a record is deleted
            Dim deletedEvent As New RecordDeletedEvent("Control", control_id, Nothing)
            deletedEvent.Raise()

            BizObject.PurgeCacheItems("control_control")
 
            Return rv
        End Function
 
        ''' <summary>
        ''' One entry per row, in provider order; Nothing rows stay Nothing.
        ''' </summary>
        Private Shared Function GetRegisteredControlCollectionFromControlDetailsList(ByVal recordset As List(Of ControlDetails)) As List(Of RegisteredControl)
            Dim rv As List(Of RegisteredControl)
            Dim record As ControlDetails = Nothing

            rv = New List(Of RegisteredControl)
            For Each record In recordset
                rv.Add(GetRegisteredControlFromControlDetails(record))
            Next

            Return rv
        End Function
 
        ''' <summary>
        ''' Returns Nothing for a Nothing record, which lets GetRegisteredControl report a missing
        ''' id.
        ''' </summary>
        Private Shared Function GetRegisteredControlFromControlDetails(ByVal record As ControlDetails) As RegisteredControl
            If record IsNot Nothing Then
                Return New RegisteredControl(record.control_id, record.component_id, record.root_id, record.name, record.ascx_source, record.ascx_source_editor, record.has_editor, record.created_date, record.last_modified_date, record.last_modified_by)
            Else
                Return Nothing
            End If
        End Function

        '*** Fields ***

		Private _control_id As Integer 
        Private _component_id As Integer 
        Private _root_id As Integer 
        Private _Name As String 
        Private _ascx_source As String 
        Private _ascx_source_editor As String
 
        Private _has_editor As Boolean 

        '### Properties ###

        Public ReadOnly Property use_count() As Integer
            Get
                ' Runs the NodeControl query and counts the list on every read; no count is stored
                ' on the instance.
                Return NodeControl.GetNodeControlsByControlID(Me.control_id).Count
            End Get
        End Property

        Public ReadOnly Property node_controls() As List(Of NodeControl)
            Get
                ' Calls the NodeControl query afresh on each read.
                Return NodeControl.GetNodeControlsByControlID(Me.control_id)
            End Get
        End Property

        Public Property control_id() As Integer
            Get
                Return _control_id
            End Get
            Set(ByVal Value As Integer)
                _control_id = Value
            End Set
        End Property

        Public Property component_id() As Integer
            Get
                Return _component_id
            End Get
            Set(ByVal Value As Integer)
                _component_id = Value
            End Set
        End Property

        Public Property root_id() As Integer
            Get
                Return _root_id
            End Get
            Set(ByVal Value As Integer)
                _root_id = Value
            End Set
        End Property

        Public Property Name() As String
            Get
                Return _Name
            End Get
            Set(ByVal Value As String)
                _Name = Value
            End Set
        End Property

        Public Property ascx_source() As String
            Get
                Return _ascx_source
            End Get
            Set(ByVal Value As String)
                _ascx_source = Value
            End Set
        End Property

        Public Property ascx_source_editor() As String
            Get
                Return _ascx_source_editor
            End Get
            Set(ByVal Value As String)
                _ascx_source_editor = Value
            End Set
        End Property

        Public Property has_editor() As Boolean
            Get
                Return _has_editor
            End Get
            Set(ByVal Value As Boolean)
                _has_editor = Value
            End Set
        End Property
 
    End Class
End Namespace

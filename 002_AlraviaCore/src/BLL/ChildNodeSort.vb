' Reads child-node sort settings through the node data provider and wraps each detail record as a
' ChildNodeSort. Both public readers follow one path: if caching is enabled for the "node"
' provider and the key is present, the cached object is returned. Otherwise CoreProvider.Node is
' queried, the result goes through the private mapping functions, and CacheData stores it for
' CacheDuration seconds. CacheData skips Nothing, so a node with no sort record is queried again
' on every call.
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.Caching
Imports Alravia.Base
Imports Alravia.Base.Configuration
Imports Alravia.Core.DAL

Namespace BLL
    Public Class ChildNodeSort

        Inherits NodeBase

#Region "Private Fields"

        Private _child_sort_type_id As Integer

        Private _name As String

        Private _description As String

        Private _sort_order As Integer

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Copies each value as given, with no checks. created_date, last_modified_date and
        ''' last_modified_by are not declared in this class, so they set members inherited through
        ''' NodeBase.
        ''' </summary>
        Public Sub New(ByVal child_sort_type_id As Integer, ByVal name As String, ByVal description As String, ByVal sort_order As Integer, ByVal created_date As DateTime, ByVal last_modified_date As DateTime, ByVal last_modified_by As String)

            Me.child_sort_type_id = child_sort_type_id
            Me.name = name
            Me.description = description
            Me.sort_order = sort_order
            Me.created_date = created_date
            Me.last_modified_date = last_modified_date
            Me.last_modified_by = last_modified_by

        End Sub

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' The key includes the node id, so node 5 uses "node_node_5_sort" and each node is cached
        ''' separately. Returns Nothing when the provider gives no record for the node.
        ''' </summary>
        Public Shared Function GetChildNodeSortOrder(ByVal node_id As Integer) As ChildNodeSort

            Dim key As String = "node_node_" & node_id.ToString() & "_sort"

            Dim ChildNodeSort As ChildNodeSort = Nothing

            ' The cached entry is used only when caching is on and the key exists; in every other
            ' case the provider is queried.
            If ProviderSettings.EnableCaching And (Not BizObject.Cache(key) Is Nothing) Then

                ChildNodeSort = DirectCast(BizObject.Cache(key), ChildNodeSort)

            Else

                ChildNodeSort = GetChildNodeSortFromChildNodeSortDetails(CoreProvider.Node.GetChildNodesSortOrder(node_id))

                ' CacheData stores nothing if caching is off or the mapping returned Nothing.
                CacheData(key, ChildNodeSort)

            End If

            Return ChildNodeSort

        End Function

        ''' <summary>
        ''' Every caller shares the one key "node_childnodesorts" and so receives the same cached
        ''' list object. An empty list is not Nothing, so it is cached like any other result.
        ''' </summary>
        Public Shared Function GetChildNodeSortOrders() As List(Of ChildNodeSort)

            Dim key As String = "node_childnodesorts"

            Dim ChildNodeSorts As List(Of ChildNodeSort) = Nothing

            If ProviderSettings.EnableCaching And (Not BizObject.Cache(key) Is Nothing) Then

                ChildNodeSorts = DirectCast(BizObject.Cache(key), List(Of ChildNodeSort))

            Else

                ChildNodeSorts = GetChildNodeSortCollectionFromChildNodeSortDetailsList(CoreProvider.Node.GetChildNodeSortOrders())

                CacheData(key, ChildNodeSorts)

            End If

            Return ChildNodeSorts

        End Function

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' Maps the records in list order. A Nothing element becomes a Nothing entry in the result
        ''' rather than being skipped.
        ''' </summary>
        Private Shared Function GetChildNodeSortCollectionFromChildNodeSortDetailsList(ByVal recordset As List(Of ChildNodeSortDetails)) As List(Of ChildNodeSort)

            Dim ChildNodeSorts As New List(Of ChildNodeSort)

            Dim record As ChildNodeSortDetails = Nothing

            ' A Nothing recordset throws here.
            For Each record In recordset
                ChildNodeSorts.Add(GetChildNodeSortFromChildNodeSortDetails(record))
            Next

            Return ChildNodeSorts

        End Function

        ''' <summary>
        ''' Copies the record field by field into the constructor. A Nothing record yields Nothing
        ''' instead of throwing.
        ''' </summary>
        Private Shared Function GetChildNodeSortFromChildNodeSortDetails(ByVal record As ChildNodeSortDetails) As ChildNodeSort

            If Not record Is Nothing Then

                Return New ChildNodeSort( _
                	record.child_sort_type_id, _
                 	record.Name, _
                 	record.Description, _
                 	record.sort_order, _
                  record.created_date, _
                 	record.last_modified_date, _
                 	record.last_modified_by)
            Else

                Return Nothing

            End If

        End Function

#End Region

#Region "Public Properties"

        Public Property child_sort_type_id() As Integer

            Get
                Return _child_sort_type_id
            End Get
            Set(ByVal value As Integer)
                _child_sort_type_id = value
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

        Public Property sort_order() As Integer

            Get
                Return _sort_order
            End Get
            Set(ByVal value As Integer)
                _sort_order = value
            End Set
        End Property

#End Region

    End Class

End Namespace

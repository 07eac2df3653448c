' Read-only lookup of node types. GetNodeTypes fetches NodeTypeDetails records through
' CoreProvider.Node(), maps each to a NodeTypeLookup, and caches the whole list under one fixed
' key. Only reads are present, so nothing in this class purges that key.
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports Alravia.Base
Imports Alravia.Core.DAL


Namespace BLL

    ''' <summary>
    ''' Inherits NodeBase for its provider settings and CacheData. The created and modified values
    ''' set in the constructor are inherited members.
    ''' </summary>
    Public Class NodeTypeLookup : Inherits NodeBase

        Public Sub New(ByVal node_type_id As Integer, ByVal name As String, ByVal description As String, ByVal hidden As Boolean, ByVal sort_order As Integer, ByVal created_date As System.DateTime, ByVal last_modified_date As System.DateTime, ByVal last_modified_by As String)
            Me.node_type_id = node_type_id
            Me.name = name
            Me.description = description
            Me.hidden = hidden
            Me.sort_order = sort_order
            Me.created_date = created_date
            Me.last_modified_date = last_modified_date
            Me.last_modified_by = last_modified_by
        End Sub


        ''' <summary>
        ''' Cache-aside read: with caching on and 'node_nodetypes' present, the cached list is
        ''' returned. Otherwise the list is loaded, mapped and passed to NodeBase.CacheData. Because
        ''' And is used instead of AndAlso, the cache is read even when caching is off.
        ''' </summary>
        Public Shared Function GetNodeTypes() As List(Of NodeTypeLookup)
            Dim cacheKey As String = "node_nodetypes"
            Dim retval As List(Of NodeTypeLookup) = Nothing
            If NodeBase.ProviderSettings().EnableCaching = True And Not BizObject.Cache(cacheKey) Is Nothing Then
                retval = DirectCast(BizObject.Cache(cacheKey), Generic.List(Of NodeTypeLookup))
            Else
                retval = GetNodeTypeLookupCollectionFromNodeTypeDetailsList(CoreProvider.Node().GetNodeTypes())
                NodeBase.CacheData(cacheKey, retval)
            End If
            Return retval
        End Function

#Region "private static methods"

        ''' <summary>
        ''' Keeps provider order. Nothing records become Nothing entries, and a Nothing recordset
        ''' makes For Each throw.
        ''' </summary>
        Private Shared Function GetNodeTypeLookupCollectionFromNodeTypeDetailsList(ByVal recordset As List(Of NodeTypeDetails)) As List(Of NodeTypeLookup)
            Dim bizobjectList As New List(Of NodeTypeLookup)
            Dim record As NodeTypeDetails = Nothing
            For Each record In recordset
                bizobjectList.Add(GetNodeTypeLookupFromNodeTypeDetails(record))
            Next
            Return bizobjectList
        End Function

        ''' <summary>
        ''' Copies each field one to one, and returns Nothing for a Nothing record.
        ''' </summary>
        Private Shared Function GetNodeTypeLookupFromNodeTypeDetails(ByVal record As NodeTypeDetails) As NodeTypeLookup
            If Not record Is Nothing Then
                Return New NodeTypeLookup(record.node_type_id, record.name, record.description, record.hidden, record.sort_order, record.created_date, record.last_modified_date, record.last_modified_by)
            End If
            Return Nothing
        End Function


#End Region

        ''' <summary>
        ''' Plain backing fields with no validation on set.
        ''' </summary>
        Private _node_type_id As Integer
        Private _name As String
        Private _description As String
        Private _hidden As Boolean
        Private _sort_order As Integer

        Public Property node_type_id() As Integer
            Get
                Return _node_type_id
            End Get
            Set(ByVal Value As Integer)
                _node_type_id = value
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


        Public Property description() As String
            Get
                Return _description
            End Get
            Set(ByVal Value As String)
                _description = value
            End Set
        End Property


        Public Property hidden() As Boolean
            Get
                Return _hidden
            End Get
            Set(ByVal Value As Boolean)
                _hidden = value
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


    End Class

End Namespace

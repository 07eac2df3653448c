Imports Alravia.Base
Imports Alravia.Core.DAL
Imports System.Web

Namespace BLL

	Public Class Group
		Inherits Alravia.Core.BLL.GroupBase

#Region " BO Properties "

		Private _group_id As Integer
		Public Property group_id() As Integer
			Get
				Return _group_id
			End Get
			Set(ByVal value As Integer)
				_group_id = value
			End Set
		End Property

		Private _root_id As Integer
		Public Property root_id() As Integer
			Get
				Return _root_id
			End Get
			Set(ByVal value As Integer)
				_root_id = value
			End Set
		End Property

		Private _name As String
		Public Property name() As String
			Get
				Return _name
			End Get
			Set(ByVal value As String)
				_name = value
			End Set
		End Property

		Private _description As String
		Public Property description() As String
			Get
				Return _description
			End Get
			Set(ByVal value As String)
				_description = value
			End Set
		End Property

#End Region

#Region " Constructor "

		' constructor
		Public Sub New(ByVal group_id As Integer, ByVal root_id As Integer, ByVal name As String, ByVal description As String, ByVal created_date As DateTime, ByVal last_modified_date As DateTime, ByVal last_modified_by As String)
			' created_date, last_modified_date and last_modified_by are members inherited from
			' GroupBase, since this class does not declare them.
			MyBase.New()

			Me.group_id = group_id
			Me.root_id = root_id
			Me.name = name
			Me.description = description
			Me.created_date = created_date
			Me.last_modified_date = last_modified_date
			Me.last_modified_by = last_modified_by

		End Sub

#End Region

#Region " Methods with CRUD "

		Public Shared Function GetGroup(ByVal group_id As Integer) As Group
			Dim cacheKey As String = "group_group_" & group_id.ToString
			Dim o As Group = Nothing

			' And evaluates both operands, so the cache is read even when caching is off. A stored
			' Nothing is treated as a miss, so an unknown group_id goes back to the provider each
			' time.
			If ProviderSettings.EnableCaching And BizObject.Cache(cacheKey) IsNot Nothing Then
				o = DirectCast(BizObject.Cache(cacheKey), Group)
			Else
				o = GetGroupFromGroupDetails(CoreProvider.Group.GetGroup(group_id))
				CacheData(cacheKey, o)
			End If
			Return o
		End Function

		Public Shared Function GetGroups() As List(Of Group)
			Dim cacheKey As String = "group_groups"
			' c starts as Nothing, but both branches assign it, so a caller gets either the cached
			' list or a freshly mapped one.
			Dim c As List(Of Group) = Nothing

			If ProviderSettings.EnableCaching And BizObject.Cache(cacheKey) IsNot Nothing Then
				c = DirectCast(BizObject.Cache(cacheKey), List(Of Group))
			Else
				c = GetGroupCollectionFromGroupDetailsList(CoreProvider.Group.GetGroups)
				CacheData(cacheKey, c)
			End If
			Return c
		End Function

		Public Shared Function GetGroups(ByVal root_id As Integer) As List(Of Group)
			Dim cacheKey As String = "group_groups_root_" & root_id.ToString
			Dim c As List(Of Group) = Nothing

			If ProviderSettings.EnableCaching And BizObject.Cache(cacheKey) IsNot Nothing Then
				c = DirectCast(BizObject.Cache(cacheKey), List(Of Group))
			Else
				c = GetGroupCollectionFromGroupDetailsList(CoreProvider.Group.GetGroups(root_id))
				CacheData(cacheKey, c)
			End If
			Return c
		End Function

		Public Shared Function GetGroupsByNodeID(ByVal node_id As Integer) As List(Of Group)
			' Node 9 gives "group_groups_node_9"; this key also starts with "group_group", the
			' string every write here passes for purging.
			Dim cacheKey As String = "group_groups_node_" & node_id.ToString
			Dim c As List(Of Group) = Nothing

			If ProviderSettings.EnableCaching And BizObject.Cache(cacheKey) IsNot Nothing Then
				c = DirectCast(BizObject.Cache(cacheKey), List(Of Group))
			Else
				c = GetGroupCollectionFromGroupDetailsList(CoreProvider.Group.GetGroupsByNodeID(node_id))
				CacheData(cacheKey, c)
			End If
			Return c
		End Function

		Public Shared Function GetGroupsAvailableToNodeID(ByVal root_id As Integer, ByVal node_id As Integer) As List(Of Group)
			' Root 2 and node 9 give "group_groups_available_root_2_node_9", so each root and node
			' pair is cached separately.
			Dim cacheKey As String = "group_groups_available_root_" & root_id.ToString & "_node_" & node_id.ToString
			Dim c As List(Of Group) = Nothing

			If ProviderSettings.EnableCaching And BizObject.Cache(cacheKey) IsNot Nothing Then
				c = DirectCast(BizObject.Cache(cacheKey), List(Of Group))
			Else
				c = GetGroupCollectionFromGroupDetailsList(CoreProvider.Group.GetGroupsAvailableToNodeID(root_id, node_id))
				CacheData(cacheKey, c)
			End If
			Return c
		End Function

		Public Shared Function InsertNodeIntoGroup(ByVal node_id As Integer, ByVal group_id As Integer) As Boolean
			' The current user name goes to the provider together with the two ids, so the
			' membership is recorded against whoever made the call.
			Dim affected As Boolean = CoreProvider.Group.InsertNodeIntoGroup(node_id, group_id, BizObject.CurrentUserName)

			BizObject.PurgeCacheItems("group_group")
			' "node_nodes_group" is not built by any read in this class; it is passed so that node
			' lists grouped by membership are cleared with the group keys.
			BizObject.PurgeCacheItems("node_nodes_group")

			Return affected
		End Function

		''' <summary>
		''' node_id has no declared type, so it arrives as Object and CInt converts it. A value such
		''' as "12" becomes 12, and one that cannot be converted throws InvalidCastException before
		''' the provider is called.
		''' </summary>
		Public Shared Function DeleteNodeFromAllGroups(ByVal node_id) As Boolean
			Dim affected As Boolean = CoreProvider.Group.DeleteNodeFromAllGroups(CInt(node_id))

			BizObject.PurgeCacheItems("group_group")
			BizObject.PurgeCacheItems("node_nodes_group")

			Return affected
		End Function

		Public Shared Function DeleteNodeFromGroup(ByVal node_id As Integer, ByVal group_id As Integer) As Boolean
			Dim affected As Boolean = CoreProvider.Group.DeleteNodeFromGroup(node_id, group_id)

			BizObject.PurgeCacheItems("group_group")
			BizObject.PurgeCacheItems("node_nodes_group")

			Return affected
		End Function

		Public Function Update() As Boolean
			' Sends the current name and description together with the ids; both dates go to the
			' provider as Nothing.
			Return UpdateGroup(group_id, root_id, name, description)
		End Function

		Public Function Delete() As Boolean
			Dim affected As Boolean = DeleteGroup(group_id)

			If affected Then
				' group_id is reset only on success, so a failed delete keeps the object pointing
				' at its row.
				group_id = 0
			End If

			Return affected
		End Function

		Public Shared Function InsertGroup(ByVal root_id As Integer, ByVal Name As String, ByVal Description As String) As Integer
			' Both dates are passed as Nothing, which for DateTime means DateTime.MinValue, and a
			' null name or description is turned into an empty string first.
			Dim newId As Integer = CoreProvider.Group.InsertGroup(New GroupDetails(0, CInt(BizObject.ConvertNullToIntegerZero(root_id)), BizObject.ConvertNullToEmptyString(Name), BizObject.ConvertNullToEmptyString(Description), Nothing, Nothing, BizObject.CurrentUserName))

			BizObject.PurgeCacheItems("group_group")
			BizObject.PurgeCacheItems("node_nodes_group")

			Return newId
		End Function

		Public Shared Function UpdateGroup(ByVal group_id As Integer, ByVal root_id As Integer, ByVal Name As String, ByVal Description As String) As Boolean
			Dim affected As Boolean = CoreProvider.Group.UpdateGroup(New GroupDetails(CInt(BizObject.ConvertNullToIntegerZero(group_id)), CInt(BizObject.ConvertNullToIntegerZero(root_id)), BizObject.ConvertNullToEmptyString(Name), BizObject.ConvertNullToEmptyString(Description), Nothing, Nothing, BizObject.CurrentUserName))

			' Unlike insert and delete, the purge happens only when the provider reports a change,
			' so a failed update leaves the cached lists untouched.
			If affected Then
				BizObject.PurgeCacheItems("group_group")
				BizObject.PurgeCacheItems("node_nodes_group")
			End If

			Return affected
		End Function

		Public Shared Function DeleteGroup(ByVal group_id As Integer) As Boolean

			Dim deleted As Boolean

			deleted = CoreProvider.Group.DeleteGroup(group_id)

			' The event is raised even when the provider reports no row deleted, and the cache is
			' purged in either case.
			Dim e As New Alravia.Base.RecordDeletedEvent("Group", group_id, Nothing)
			e.Raise()

			BizObject.PurgeCacheItems("group_group")
			BizObject.PurgeCacheItems("node_nodes_group")

			Return deleted
		End Function

#End Region

#Region " Private Methods "

		Private Shared Function GetGroupCollectionFromGroupDetailsList(ByVal recordset As List(Of GroupDetails)) As List(Of Group)
			Dim o As GroupDetails = Nothing
			Dim c As New List(Of Group)
			' The provider must return a list, because For Each over Nothing throws. An empty list
			' yields an empty result, and each Nothing row maps to a Nothing entry.
			For Each o In recordset
				c.Add(GetGroupFromGroupDetails(o))
			Next
			Return c
		End Function

		Private Shared Function GetGroupFromGroupDetails(ByVal record As GroupDetails) As Group
			If record IsNot Nothing Then
				Return New Group(record.group_id, record.root_id, record.Name, record.Description, record.created_date, record.last_modified_date, record.last_modified_by)
			Else
				Return Nothing
			End If
		End Function

#End Region

	End Class

End Namespace

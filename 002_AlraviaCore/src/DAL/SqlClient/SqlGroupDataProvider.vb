Imports System.Data
Imports System.Data.SqlClient

Namespace DAL.SqlClient

''' <summary>
''' Summary of SqlGroupDataProvider.
''' </summary>
Public Class SqlGroupDataProvider
	Inherits GroupDataProvider

#Region " Read Methods "

	''' <summary>
	''' Returns the first row only, or Nothing when no group has this id.
	''' </summary>
	Public Overrides Function GetGroup(ByVal group_id As Integer) As GroupDetails

		' Each call opens and disposes its own connection; the reader has no Using of its own and
		' ends when the connection is disposed at End Using.
		Using con As New SqlConnection(ConnectionString)

			Dim cmd As New SqlCommand("alravia_core_group_GetGroup_sp", con)
			' StoredProcedure makes SqlClient send the string as a procedure name and bind the
			' parameters added below by name, rather than running it as SQL text.
			cmd.CommandType = CommandType.StoredProcedure
			cmd.Parameters.Add("@group_id", SqlDbType.Int).Value = group_id

			' The connection is opened only after the command is built, and it must be open before
			' the reader is requested.
			con.Open()

			' ExecuteReader's result is cast to SqlDataReader, so CType throws
			' InvalidCastException if it ever returns another reader type.
			Dim dr As SqlDataReader = CType(ExecuteReader(cmd), SqlDataReader)

			If (dr.Read()) Then

				' The row is mapped before Return leaves the Using block, because disposing the
				' connection there also ends the reader.
				Return GetGroupDetailsFromReader(dr)

			End If

		End Using

		' Reached only when Read found no row, by which point the connection is already disposed.
		Return Nothing
	End Function

	Public Overrides Function GetGroups() As List(Of GroupDetails)

		Using con As New SqlConnection(ConnectionString)

			' This is the same procedure the root_id overload calls, but here it is called with no
			' parameters at all.
			Dim cmd As New SqlCommand("alravia_core_group_GetGroups_sp", con)
			cmd.CommandType = CommandType.StoredProcedure

			con.Open()

			' The helper builds the whole list while the connection is still open. Returning the
			' reader itself would leave it unreadable once End Using disposes the connection.
			Return GetGroupDetailsCollectionFromReader(ExecuteReader(cmd))

		End Using

	End Function

	Public Overrides Function GetGroups(ByVal root_id As Integer) As List(Of GroupDetails)

		Using con As New SqlConnection(ConnectionString)

			Dim cmd As New SqlCommand("alravia_core_group_GetGroups_sp", con)
			cmd.CommandType = CommandType.StoredProcedure

			' This @root_id parameter is the only difference from the parameterless overload.
			cmd.Parameters.Add("@root_id", SqlDbType.Int).Value = root_id

			con.Open()

			Return GetGroupDetailsCollectionFromReader(ExecuteReader(cmd))

		End Using

	End Function

#End Region

#Region " Write Methods "

	Public Overrides Function InsertGroup(ByVal group As GroupDetails) As Integer

		Using con As New SqlConnection(ConnectionString)

			Dim cmd As New SqlCommand("alravia_core_group_InsertGroup_sp", con)
			cmd.CommandType = CommandType.StoredProcedure

			' root_id and the optional text fields pass through the conversion helpers. Name does
			' not, so whatever Name holds is sent directly.
			cmd.Parameters.Add("@root_id", SqlDbType.Int).Value = ConvertZeroIntegerToDBNull(group.root_id)
			' With a size of 50, SqlClient cuts a longer Name to 50 characters before sending; a
			' Nothing Name sends no parameter at all.
			cmd.Parameters.Add("@Name", SqlDbType.NVarChar, 50).Value = group.Name
			' Description allows 255 characters, while Name and last_modified_by allow 50, and the
			' same size-based cutting applies to it.
			cmd.Parameters.Add("@Description", SqlDbType.NVarChar, 255).Value = ConvertEmptyStringToDBNull(group.Description)
			cmd.Parameters.Add("@last_modified_by", SqlDbType.NVarChar, 50).Value = ConvertEmptyStringToDBNull(group.last_modified_by)
			' The output parameter starts with no value. The procedure fills it, and its value is
			' available only after execution finishes, so it is read after ExecuteNonQuery.
			cmd.Parameters.Add("@group_id", SqlDbType.Int).Direction = ParameterDirection.Output

			con.Open()

			' The row count returned here is ignored; success is judged only by the id read back
			' below.
			ExecuteNonQuery(cmd)

			' CInt throws InvalidCastException if the procedure does not set @group_id.
			Return CInt(cmd.Parameters("@group_id").Value)

		End Using

	End Function

	Public Overrides Function UpdateGroup(ByVal group As GroupDetails) As Boolean

		Using con As New SqlConnection(ConnectionString)

			Dim cmd As New SqlCommand("alravia_core_group_UpdateGroup_sp", con)
			cmd.CommandType = CommandType.StoredProcedure

			' group_id picks the row to change and, unlike root_id, is sent without any conversion
			' helper.
			cmd.Parameters.Add("@group_id", SqlDbType.Int).Value = group.group_id
			cmd.Parameters.Add("@root_id", SqlDbType.Int).Value = ConvertZeroIntegerToDBNull(group.root_id)
			cmd.Parameters.Add("@Name", SqlDbType.NVarChar, 50).Value = group.Name
			' Description and last_modified_by go through the empty-string helper, as in
			' InsertGroup, so both methods handle empty text the same way.
			cmd.Parameters.Add("@Description", SqlDbType.NVarChar, 255).Value = ConvertEmptyStringToDBNull(group.Description)
			cmd.Parameters.Add("@last_modified_by", SqlDbType.NVarChar, 50).Value = ConvertEmptyStringToDBNull(group.last_modified_by)

			con.Open()

			' True only when the procedure reports exactly one affected row.
			Return (ExecuteNonQuery(cmd) = 1)

		End Using

	End Function

	Public Overrides Function DeleteGroup(ByVal group_id As Integer) As Boolean

		Using con As New SqlConnection(ConnectionString)

			Dim cmd As New SqlCommand("alravia_core_group_DeleteGroup_sp", con)
			cmd.CommandType = CommandType.StoredProcedure
			cmd.Parameters.Add("@group_id", SqlDbType.Int).Value = group_id
			con.Open()
			' This uses the same exactly-one-row test as UpdateGroup, so any other count,
			' including zero, gives False.
			Return (ExecuteNonQuery(cmd) = 1)

		End Using

	End Function

#End Region

#Region " NodeGroups "

	''' <summary>
	''' Each membership method opens its own connection and runs one procedure, so a caller
	''' combining several of them gets no shared transaction.
	''' </summary>
	Public Overrides Function GetGroupsByNodeID(ByVal node_id As Integer) As List(Of GroupDetails)

		Using con As New SqlConnection(ConnectionString)

			Dim cmd As New SqlCommand("alravia_core_group_GetGroupsByNodeID_sp", con)
			cmd.CommandType = CommandType.StoredProcedure
			cmd.Parameters.Add("@node_id", SqlDbType.Int).Value = node_id
			con.Open()
			Return GetGroupDetailsCollectionFromReader(ExecuteReader(cmd))

		End Using

	End Function

	''' <summary>
	''' Both root_id and node_id are sent here, whereas GetGroupsByNodeID sends node_id alone.
	''' </summary>
	Public Overrides Function GetGroupsAvailableToNodeID(ByVal root_id As Integer, ByVal node_id As Integer) As List(Of GroupDetails)

		Using con As New SqlConnection(ConnectionString)

			Dim cmd As New SqlCommand("alravia_core_group_GetGroupsAvailableToNodeID_sp", con)
			cmd.CommandType = CommandType.StoredProcedure
			cmd.Parameters.Add("@root_id", SqlDbType.Int).Value = root_id
			cmd.Parameters.Add("@node_id", SqlDbType.Int).Value = node_id
			con.Open()
			Return GetGroupDetailsCollectionFromReader(ExecuteReader(cmd))

		End Using

	End Function

	''' <summary>
	''' CurrentUser defaults to an empty string, which goes through ConvertEmptyStringToDBNull like
	''' any value a caller passes.
	''' </summary>
	Public Overrides Function InsertNodeIntoGroup(ByVal node_id As Integer, ByVal group_id As Integer, Optional ByVal CurrentUser As String = "") As Boolean

		Using con As New SqlConnection(ConnectionString)

			Dim cmd As New SqlCommand("alravia_core_group_InsertNodeIntoGroup_sp", con)
			cmd.CommandType = CommandType.StoredProcedure
			cmd.Parameters.Add("@node_id", SqlDbType.Int).Value = node_id
			cmd.Parameters.Add("@group_id", SqlDbType.Int).Value = group_id
			cmd.Parameters.Add("@last_modified_by", SqlDbType.NVarChar, 50).Value = ConvertEmptyStringToDBNull(CurrentUser)
			con.Open()
			' Only a count of exactly one gives True here, while DeleteNodeFromAllGroups accepts
			' any count of zero or more.
			Return (ExecuteNonQuery(cmd) = 1)

		End Using

	End Function

	''' <summary>
	''' Only node_id is sent, with no group_id, in a single procedure call; a negative count from
	''' ExecuteNonQuery is the only result that gives False.
	''' </summary>
	Public Overrides Function DeleteNodeFromAllGroups(ByVal node_id As Integer) As Boolean

		Using con As New SqlConnection(ConnectionString)

			Dim cmd As New SqlCommand("alravia_core_group_DeleteNodeFromAllGroups_sp", con)
			cmd.CommandType = CommandType.StoredProcedure
			cmd.Parameters.Add("@node_id", SqlDbType.Int).Value = node_id
			con.Open()
			' Any number of rows counts as success, since the node may be in many groups or none.
			Return (ExecuteNonQuery(cmd) >= 0)

		End Using

	End Function

	Public Overrides Function DeleteNodeFromGroup(ByVal node_id As Integer, ByVal group_id As Integer) As Boolean

		Using con As New SqlConnection(ConnectionString)

			Dim cmd As New SqlCommand("alravia_core_group_DeleteNodeFromGroup_sp", con)
			cmd.CommandType = CommandType.StoredProcedure
			cmd.Parameters.Add("@node_id", SqlDbType.Int).Value = node_id
			cmd.Parameters.Add("@group_id", SqlDbType.Int).Value = group_id
			con.Open()
			' True only when exactly one membership row is reported, so a node not in the group
			' gives False.
			Return (ExecuteNonQuery(cmd) = 1)

		End Using

	End Function

#End Region

End Class

End Namespace

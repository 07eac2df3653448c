' Implements the tag data provider against SQL Server. Each method opens its own SqlConnection
' from the configured ConnectionString and calls one stored procedure. It then turns the result
' into TagDetails, TagBundleDetails, a new identity or a success flag. Reads go through the
' inherited ExecuteReader and the shared reader helpers of TagDataProvider, and writes go through
' ExecuteNonQuery. Every reader is consumed inside its Using block, because rows can only be read
' while the connection is still open.
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient

Imports Alravia.Base
Imports Alravia.Base.DAL

Namespace DAL.SqlClient

	#Region " SqlTagDataProvider "

	''' <summary>
	''' Keeps no fields of its own; each method builds and discards its connection and command, so
	''' calls do not depend on one another or on their order.
	''' </summary>
	Public Class SqlTagDataProvider : Inherits TagDataProvider

		#Region " Methods "

		' Selects a single tag record.
		Public Overrides Function GetTag(ByVal tag_id As Integer) As TagDetails
		
			' The Using block disposes the connection even when Return runs inside it, so both
			' branches below still close it.
			Using connection As New SqlConnection(Me.ConnectionString)

				Dim command As New SqlCommand("alravia_core_tag_GetTag_sp", connection)
				command.CommandType = CommandType.StoredProcedure

				' Add Parameters to SPROC
				command.Parameters.Add("@tag_id", SqlDbType.Int).Value = tag_id

				connection.Open()

				' The inherited ExecuteReader result is cast to SqlDataReader; if it were another
				' reader type, CType would throw InvalidCastException.
				Dim reader As SqlDataReader = CType(ExecuteReader(command), SqlDataReader)
				' Only the first row is used and any further rows are ignored; with no row the
				' caller gets Nothing rather than an empty TagDetails, so callers must check for
				' it.
				If reader.Read Then
					Return GetTagDetailsFromReader(reader)
				Else
					Return Nothing
				End If

			End Using
		
		End Function

		Public Overrides Function GetTags(ByVal root_id As Integer, Optional ByVal entity_type As String = "") As List(Of TagDetails)
			
			Using connection As New SqlConnection(Me.ConnectionString)

				Dim command As New SqlCommand("alravia_core_tag_GetTags_sp", connection)
				command.CommandType = CommandType.StoredProcedure

				' Add Parameters to SPROC
				command.Parameters.Add("@root_id", SqlDbType.Int).Value = root_id
				' entity_type defaults to an empty string and goes through
				' ConvertEmptyStringToDBNull before binding; the parameter is declared two
				' characters wide, the same width InsertTaggedEntity uses.
				command.Parameters.Add("@entity_type", SqlDbType.NVarChar, 2).Value = DataObject.ConvertEmptyStringToDBNull(entity_type)

				connection.Open()
				' The helper copies every row into a List before Return leaves the Using block, so
				' the list outlives the closed connection; an empty result set yields an empty
				' list, not Nothing.
				Return GetTagDetailsCollectionFromReader(ExecuteReader(command))

			End Using

		End Function

		Public Overrides Function GetTagsByNodeID(ByVal node_id As Integer) As List(Of TagDetails)
			
			Using connection As New SqlConnection(Me.ConnectionString)

				Dim command As New SqlCommand("alravia_core_tag_GetTagsByNodeID_sp", connection)
				command.CommandType = CommandType.StoredProcedure

				' Add Parameters to SPROC
				command.Parameters.Add("@node_id", SqlDbType.Int).Value = node_id

				connection.Open()
				Return GetTagDetailsCollectionFromReader(ExecuteReader(command))

			End Using
		
		End Function

		Public Overrides Function GetTagsByEntityKey(ByVal entity_key As System.Guid) As List(Of TagDetails)
			
			Using connection As New SqlConnection(Me.ConnectionString)

				Dim command As New SqlCommand("alravia_core_tag_GetTagsByEntityKey_sp", connection)
				command.CommandType = CommandType.StoredProcedure

				' Add Parameters to SPROC
				command.Parameters.Add("@entity_key", SqlDbType.UniqueIdentifier).Value = entity_key

				connection.Open()
				Return GetTagDetailsCollectionFromReader(ExecuteReader(command))

			End Using

		End Function

		Public Overrides Function GetBundledTags(ByVal bundle_id As Integer) As List(Of TagDetails)
		
			Using connection As New SqlConnection(Me.ConnectionString)

				Dim command As New SqlCommand("alravia_core_tag_GetBundledTags_sp", connection)
				command.CommandType = CommandType.StoredProcedure

				' Add Parameters to SPROC
				command.Parameters.Add("@bundle_id", SqlDbType.Int).Value = bundle_id

				connection.Open()
				Return GetTagDetailsCollectionFromReader(ExecuteReader(command))

			End Using

		End Function

		Public Overrides Function GetBundableTags(ByVal root_id As Integer) As List(Of TagDetails)
			
			Using connection As New SqlConnection(Me.ConnectionString)

				Dim command As New SqlCommand("alravia_core_tag_GetBundableTags_sp", connection)
				command.CommandType = CommandType.StoredProcedure

				' Add Parameters to SPROC
				command.Parameters.Add("@root_id", SqlDbType.Int).Value = root_id

				connection.Open()
				Return GetTagDetailsCollectionFromReader(ExecuteReader(command))

			End Using
		
		End Function

		Public Overrides Function GetTagBundles(ByVal root_id As Integer) As List(Of TagBundleDetails)
			
			Using connection As New SqlConnection(Me.ConnectionString)

				Dim command As New SqlCommand("alravia_core_tag_GetTagBundles_sp", connection)
				command.CommandType = CommandType.StoredProcedure

				' Add Parameters to SPROC
				command.Parameters.Add("@root_id", SqlDbType.Int).Value = root_id

				connection.Open()
				' Bundle rows are read by the bundle helper, so this procedure's columns must
				' match GetTagBundleDetailsFromReader rather than the tag row helper.
				Return GetTagBundleDetailsCollectionFromReader(ExecuteReader(command))

			End Using

		End Function

		Public Overrides Function GetUnbundledTags(ByVal root_id As Integer) As List(Of TagDetails)
			
			Using connection As New SqlConnection(Me.ConnectionString)

				Dim command As New SqlCommand("alravia_core_tag_GetUnbundledTags_sp", connection)
				command.CommandType = CommandType.StoredProcedure

				' Add Parameters to SPROC
				command.Parameters.Add("@root_id", SqlDbType.Int).Value = root_id

				connection.Open()
				Return GetTagDetailsCollectionFromReader(ExecuteReader(command))

			End Using

		End Function

		Public Overrides Function InsertTag(ByVal record As TagDetails) As Integer
		
			Using connection As New SqlConnection(Me.ConnectionString)

				Dim command As New SqlCommand("alravia_core_tag_InsertTag_sp", connection)
				command.CommandType = CommandType.StoredProcedure

				With command.Parameters
					' Add Input Parameters to SPROC
					.Add("@root_id", SqlDbType.Int).Value = record.root_id
					' A bundle_id of 0 is handed to ConvertZeroIntegerToDBNull before binding,
					' which pairs with ConvertDBNullToZeroInteger on the same column in the reader
					' helpers.
					.Add("@bundle_id", SqlDbType.Int).Value = DataObject.ConvertZeroIntegerToDBNull(record.bundle_id)
					' Name and last_modified_by are both declared NVarChar(50).
					.Add("@Name", SqlDbType.NVarChar, 50).Value = record.Name
					.Add("@used_by_code", SqlDbType.Bit).Value = record.used_by_code
					.Add("@last_modified_by", SqlDbType.NVarChar, 50).Value = record.last_modified_by

					' Add Output Parameter to SPROC
					.Add("@tag_id", SqlDbType.Int).Direction = ParameterDirection.Output
				End With


				connection.Open()
				' The output parameter has no value until the procedure has run, so reading
				' @tag_id must come after this call; the row count is ignored because the new id
				' is the result.
				ExecuteNonQuery(command)

				' Return output param
				Return CInt(command.Parameters("@tag_id").Value)

			End Using
		
		End Function

		''' <summary>
		''' Only root_id, Name and last_modified_by are read from record; its tag_id, bundle_id and
		''' used_by_code are never sent.
		''' </summary>
		Public Overrides Function InsertTaggedEntity(ByVal record As TagDetails, ByVal entity_key As System.Guid, ByVal entity_type As String) As Boolean
			
			Using connection As New SqlConnection(Me.ConnectionString)

				Dim command As New SqlCommand("alravia_core_tag_InsertTaggedEntity_sp", connection)
				command.CommandType = CommandType.StoredProcedure

				' Add Parameters to SPROC
				command.Parameters.Add("@root_id", SqlDbType.Int).Value = record.root_id
				command.Parameters.Add("@Name", SqlDbType.NVarChar, 50).Value = record.Name
				command.Parameters.Add("@entity_key", SqlDbType.UniqueIdentifier).Value = entity_key
				command.Parameters.Add("@entity_type", SqlDbType.NVarChar, 2).Value = entity_type
				' Here last_modified_by goes through ConvertEmptyStringToDBNull, while InsertTag
				' and UpdateTag bind it directly.
				command.Parameters.Add("@last_modified_by", SqlDbType.NVarChar, 50).Value = DataObject.ConvertEmptyStringToDBNull(record.last_modified_by)

				' Any positive count means success: 1 or 3 affected rows give True, 0 gives False.
				connection.Open()
				' Returns True if Insert was successful
				Return (ExecuteNonQuery(command) >= 1)

			End Using
		
		End Function

		''' <summary>
		''' tag_id selects the row and no root_id parameter is sent, so this call cannot pass a new
		''' root for the tag.
		''' </summary>
		Public Overrides Function UpdateTag(ByVal record As TagDetails) As Boolean
		
			Using connection As New SqlConnection(Me.ConnectionString)

				Dim command As New SqlCommand("alravia_core_tag_UpdateTag_sp", connection)
				command.CommandType = CommandType.StoredProcedure

				With command.Parameters
					' Add Parameters to SPROC
					.Add("@tag_id", SqlDbType.Int).Value = record.tag_id
					.Add("@bundle_id", SqlDbType.Int).Value = DataObject.ConvertZeroIntegerToDBNull(record.bundle_id)
					.Add("@Name", SqlDbType.NVarChar, 50).Value = record.Name
					.Add("@used_by_code", SqlDbType.Bit).Value = record.used_by_code
					.Add("@last_modified_by", SqlDbType.NVarChar, 50).Value = record.last_modified_by
				End With

				connection.Open()
				' True only when ExecuteNonQuery reports exactly one row; a count of 0 or 2 both
				' give False.
				Return (ExecuteNonQuery(command) = 1)

			End Using
		
		End Function

		Public Overrides Function DeleteTag(ByVal tag_id As Integer) As Boolean
		
			Using connection As New SqlConnection(Me.ConnectionString)

				Dim command As New SqlCommand("alravia_core_tag_DeleteTag_sp", connection)
				command.CommandType = CommandType.StoredProcedure

				' Add Parameters to SPROC
				command.Parameters.Add("@tag_id", SqlDbType.Int).Value = tag_id

				connection.Open()
				' Same exact-one rule as UpdateTag; a count of 0 returns False rather than
				' throwing.
				Return (ExecuteNonQuery(command) = 1)

			End Using

		End Function

		''' <summary>
		''' tag_id defaults to 0 and passes through ConvertZeroIntegerToDBNull; success is a count
		''' of 1 or more, so 2 returns True here where DeleteTag would return False.
		''' </summary>
		Public Overrides Function DeleteEntityTag(ByVal entity_key As System.Guid, Optional ByVal tag_id As Integer = 0) As Boolean
		
			Using connection As New SqlConnection(Me.ConnectionString)

				Dim command As New SqlCommand("alravia_core_tag_DeleteEntityTag_sp", connection)
				command.CommandType = CommandType.StoredProcedure

				' Add Parameters to SPROC
				command.Parameters.Add("@entity_key", SqlDbType.UniqueIdentifier).Value = entity_key
				command.Parameters.Add("@tag_id", SqlDbType.Int).Value = DataObject.ConvertZeroIntegerToDBNull(tag_id)

				connection.Open()
				' Returns True if delete was successful
				Return (ExecuteNonQuery(command) >= 1)

			End Using

		End Function

		Public Overrides Function InsertTagBundle(ByVal record As TagBundleDetails) As Integer
		
			Using connection As New SqlConnection(Me.ConnectionString)

				Dim command As New SqlCommand("alravia_core_tag_InsertTagBundle_sp", connection)
				command.CommandType = CommandType.StoredProcedure

				With command.Parameters
					' Add Input Parameters to SPROC
					.Add("@root_id", SqlDbType.Int).Value = record.root_id
					.Add("@Name", SqlDbType.NVarChar, 50).Value = record.Name
					.Add("@last_modified_by", SqlDbType.NVarChar, 50).Value = record.last_modified_by
	
					' Add Output Parameter to SPROC
					.Add("@bundle_id", SqlDbType.Int).Direction = ParameterDirection.Output
				End With

				connection.Open()
				' As in InsertTag, @bundle_id can be read only after the procedure has run, so
				' this call must come first.
				ExecuteNonQuery(command)

				' Return output param
				Return CInt(command.Parameters("@bundle_id").Value)
	
			End Using
		
		End Function

		Public Overrides Function DeleteTagBundle(ByVal bundle_id As Integer) As Boolean
		
			Using connection As New SqlConnection(Me.ConnectionString)

				Dim command As New SqlCommand("alravia_core_tag_DeleteTagBundle_sp", connection)
				command.CommandType = CommandType.StoredProcedure

				' Add Parameters to SPROC
				command.Parameters.Add("@bundle_id", SqlDbType.Int).Value = bundle_id

				connection.Open()
				' Exactly one affected row gives True; any other count gives False.
				Return (ExecuteNonQuery(command) = 1)

			End Using
		
		End Function

		#End Region

	End Class

	#End Region

End Namespace

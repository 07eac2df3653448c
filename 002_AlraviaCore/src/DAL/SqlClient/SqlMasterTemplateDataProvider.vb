' Reads and writes master template rows through SQL Server stored procedures, implementing the
' MasterTemplateDataProvider contract. Each method creates and disposes its own SqlConnection from
' ConnectionString, sends typed parameters to one procedure, and runs it through the inherited
' ExecuteReader or ExecuteNonQuery. Single-row reads map the first row with
' GetMasterTemplateDetailsFromReader. List reads hand the whole reader to
' GetMasterTemplateDetailsCollectionFromReader. Inserts return the new id from an output
' parameter.
Imports System.Data
Imports System.Data.SqlClient

Namespace DAL.SqlClient

''' <summary>
''' Summary of SqlMasterTemplateDataProvider.
''' </summary>
Public Class SqlMasterTemplateDataProvider
	Inherits MasterTemplateDataProvider

#Region " Read Methods "

	Public Overrides Function GetMasterTemplate(ByVal master_template_id As Integer) As MasterTemplateDetails

		Using con As New SqlConnection(ConnectionString)

			Dim cmd As New SqlCommand("alravia_core_mastertemplate_GetMasterTemplate_sp", con)
			cmd.CommandType = CommandType.StoredProcedure
			cmd.Parameters.Add("@master_template_id", SqlDbType.Int).Value = master_template_id

			con.Open()

			Dim dr As SqlDataReader = CType(ExecuteReader(cmd), SqlDataReader)

			' Only the first row becomes a MasterTemplateDetails; with no row the code leaves the
			' Using block and returns Nothing.
			If (dr.Read()) Then

				Return GetMasterTemplateDetailsFromReader(dr)

			End If

		End Using

		Return Nothing
	End Function

	''' <summary>
	''' Takes no key at all, so the procedure alone decides which row comes back, and only its first
	''' row is used.
	''' </summary>
	Public Overrides Function GetEmbeddedControlsMasterTemplate() As MasterTemplateDetails

		Using con As New SqlConnection(ConnectionString)

			Dim cmd As New SqlCommand("alravia_core_mastertemplate_GetEmbeddedControlsMasterTemplate_sp", con)
			cmd.CommandType = CommandType.StoredProcedure

			con.Open()

			Dim dr As SqlDataReader = CType(ExecuteReader(cmd), SqlDataReader)

			If (dr.Read()) Then

				Return GetMasterTemplateDetailsFromReader(dr)

			End If

		End Using

		Return Nothing
	End Function


	Public Overrides Function GetMasterTemplates() As List(Of MasterTemplateDetails)

		Using con As New SqlConnection(ConnectionString)

			Dim cmd As New SqlCommand("alravia_core_mastertemplate_GetMasterTemplates_sp", con)
			cmd.CommandType = CommandType.StoredProcedure

			con.Open()

			Return GetMasterTemplateDetailsCollectionFromReader(ExecuteReader(cmd))

		End Using

	End Function

	Public Overrides Function GetMasterTemplates(ByVal root_id As Integer) As List(Of MasterTemplateDetails)

		Using con As New SqlConnection(ConnectionString)

			Dim cmd As New SqlCommand("alravia_core_mastertemplate_GetMasterTemplates_sp", con)
			cmd.CommandType = CommandType.StoredProcedure

			cmd.Parameters.Add("@root_id", SqlDbType.Int).Value = root_id

			con.Open()

			Return GetMasterTemplateDetailsCollectionFromReader(ExecuteReader(cmd))

		End Using

	End Function

#End Region

#Region " Write Methods "

	Public Overrides Function InsertMasterTemplate(ByVal master As MasterTemplateDetails) As Integer

		Using con As New SqlConnection(ConnectionString)

			Dim cmd As New SqlCommand("alravia_core_mastertemplate_InsertMasterTemplate_sp", con)
			cmd.CommandType = CommandType.StoredProcedure

			' Unlike the domain provider, root_id is sent unchanged, so 0 reaches the procedure as
			' 0 rather than DBNull.
			cmd.Parameters.Add("@root_id", SqlDbType.Int).Value = master.root_id
			' Fixed sizes of 255, 500 and 50 bound the string parameters, and SqlParameter
			' truncates longer values to that size. A 300-character Name is therefore sent as its
			' first 255 characters.
			cmd.Parameters.Add("@Name", SqlDbType.NVarChar, 255).Value = master.Name
			cmd.Parameters.Add("@master_virtual_path", SqlDbType.NVarChar, 500).Value = master.master_virtual_path
			cmd.Parameters.Add("@last_modified_by", SqlDbType.NVarChar, 50).Value = ConvertEmptyStringToDBNull(master.last_modified_by)
			cmd.Parameters.Add("@master_template_id", SqlDbType.Int).Direction = ParameterDirection.Output

			con.Open()

			ExecuteNonQuery(cmd)

			' Read only after ExecuteNonQuery, once the output value has been set; a DBNull here
			' makes CInt throw.
			Return CInt(cmd.Parameters("@master_template_id").Value)

		End Using

	End Function

	Public Overrides Function UpdateMasterTemplate(ByVal master As MasterTemplateDetails) As Boolean

		Using con As New SqlConnection(ConnectionString)

			Dim cmd As New SqlCommand("alravia_core_mastertemplate_UpdateMasterTemplate_sp", con)
			cmd.CommandType = CommandType.StoredProcedure

			cmd.Parameters.Add("@master_template_id", SqlDbType.Int).Value = master.master_template_id
			cmd.Parameters.Add("@root_id", SqlDbType.Int).Value = master.root_id
			cmd.Parameters.Add("@Name", SqlDbType.NVarChar, 255).Value = master.Name
			cmd.Parameters.Add("@master_virtual_path", SqlDbType.NVarChar, 500).Value = master.master_virtual_path
			cmd.Parameters.Add("@last_modified_by", SqlDbType.NVarChar, 50).Value = ConvertEmptyStringToDBNull(master.last_modified_by)
			con.Open()

			' True only for exactly one affected row; a missing master_template_id yields 0 and
			' False.
			Return (ExecuteNonQuery(cmd) = 1)

		End Using

	End Function

	Public Overrides Function DeleteMasterTemplate(ByVal master_template_id As Integer) As Boolean

		Using con As New SqlConnection(ConnectionString)

			Dim cmd As New SqlCommand("alravia_core_mastertemplate_DeleteMasterTemplate_sp", con)
			cmd.CommandType = CommandType.StoredProcedure
			cmd.Parameters.Add("@master_template_id", SqlDbType.Int).Value = master_template_id
			con.Open()
			Return (ExecuteNonQuery(cmd) = 1)

		End Using

	End Function

	Public Overrides Function DeleteMasterTemplateByRootID(ByVal root_id As Integer) As Boolean

		Using con As New SqlConnection(ConnectionString)

			Dim cmd As New SqlCommand("alravia_core_mastertemplate_DeleteMasterTemplateByRootID_sp", con)
			cmd.CommandType = CommandType.StoredProcedure
			cmd.Parameters.Add("@root_id", SqlDbType.Int).Value = root_id
			con.Open()
			' Any non-negative count counts as success, including 0 when the root has no
			' templates; only -1 yields False.
			Return (ExecuteNonQuery(cmd) >= 0)

		End Using

	End Function

#End Region

End Class

End Namespace

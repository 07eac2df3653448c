Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient

Imports Alravia.Base
Imports Alravia.Base.DAL

Namespace DAL.SqlClient

	#Region " SqlThemeDataProvider "

	''' <summary>
	''' Same pattern as SqlTagDataProvider: one connection per call, with results mapped before the
	''' Using block closes it.
	''' </summary>
	Public Class SqlThemeDataProvider : Inherits ThemeDataProvider

		#Region " Methods "

		' Selects a single theme record.
		Public Overrides Function GetTheme(ByVal theme_id As Integer) As ThemeDetails

			Using connection As New SqlConnection(Me.ConnectionString)

				Dim command As New SqlCommand("alravia_core_theme_GetTheme_sp", connection)
				command.CommandType = CommandType.StoredProcedure

				' Add Parameters to SPROC
				command.Parameters.Add("@theme_id", SqlDbType.Int).Value = theme_id

				connection.Open()

				' Only the first row is mapped. No rows gives Nothing, which callers must check
				' for.
				Dim reader As SqlDataReader = CType(ExecuteReader(command), SqlDataReader)
				If reader.Read Then
					Return GetThemeDetailsFromReader(reader)
				Else
					Return Nothing
				End If

			End Using

		End Function

		' Selects all theme records.
		Public Overrides Function GetThemes() As List(Of ThemeDetails)

			' This calls the same procedure as GetThemes(root_id) but without @root_id. The
			' procedure must therefore give that parameter a default, because SQL Server rejects a
			' call that omits a required parameter.
			Using connection As New SqlConnection(Me.ConnectionString)

				Dim command As New SqlCommand("alravia_core_theme_GetThemes_sp", connection)
				command.CommandType = CommandType.StoredProcedure

				connection.Open()
				Return GetThemeDetailsCollectionFromReader(ExecuteReader(command))

			End Using

		End Function

		' Selects theme records for the specified root.
		Public Overrides Function GetThemes(ByVal root_id As Integer) As List(Of ThemeDetails)

			Using connection As New SqlConnection(Me.ConnectionString)

				Dim command As New SqlCommand("alravia_core_theme_GetThemes_sp", connection)
				command.CommandType = CommandType.StoredProcedure

				' Add Parameters to SPROC
				command.Parameters.Add("@root_id", SqlDbType.Int).Value = root_id

				connection.Open()
				Return GetThemeDetailsCollectionFromReader(ExecuteReader(command))

			End Using

		End Function

		' Selects only the active themes within a root node.
		Public Overrides Function GetCurrentNodeThemes(ByVal root_id As Integer) As List(Of ThemeDetails)

			Using connection As New SqlConnection(Me.ConnectionString)

				Dim command As New SqlCommand("alravia_core_theme_GetCurrentNodeThemes_sp", connection)
				command.CommandType = CommandType.StoredProcedure

				' Add Parameters to SPROC
				command.Parameters.Add("@root_id", SqlDbType.Int).Value = root_id

				connection.Open()
				Return GetThemeDetailsCollectionFromReader(ExecuteReader(command))

			End Using

		End Function

		' Inserts a theme record.
		Public Overrides Function InsertTheme(ByVal theme As ThemeDetails) As Integer

			Using connection As New SqlConnection(Me.ConnectionString)

				Dim command As New SqlCommand("alravia_core_theme_InsertTheme_sp", connection)
				command.CommandType = CommandType.StoredProcedure

				' Add Input Parameters to SPROC
				command.Parameters.Add("@root_id", SqlDbType.Int).Value = theme.root_id
				command.Parameters.Add("@name", SqlDbType.NVarChar, 50).Value = theme.name
				command.Parameters.Add("@last_modified_by", SqlDbType.NVarChar, 50).Value = theme.last_modified_by

				' Add Output Parameter to SPROC
				command.Parameters.Add("@theme_id", SqlDbType.Int).Direction = ParameterDirection.Output

				connection.Open()
				' @theme_id is read only after the command has run. If the procedure leaves it
				' unset, it is DBNull and CInt throws InvalidCastException.
				ExecuteNonQuery(command)

				' Return output param
				Return CInt(command.Parameters("@theme_id").Value)

			End Using

		End Function

		' Updates a theme record.
		Public Overrides Function UpdateTheme(ByVal theme As ThemeDetails) As Boolean

			Using connection As New SqlConnection(Me.ConnectionString)

				Dim command As New SqlCommand("alravia_core_theme_UpdateTheme_sp", connection)
				command.CommandType = CommandType.StoredProcedure

				' Add Parameters to SPROC
				command.Parameters.Add("@theme_id", SqlDbType.Int).Value = theme.theme_id
				' Unlike UpdateTag, the record's root_id is sent on update.
				command.Parameters.Add("@root_id", SqlDbType.Int).Value = theme.root_id
				command.Parameters.Add("@name", SqlDbType.NVarChar, 50).Value = theme.name
				command.Parameters.Add("@last_modified_by", SqlDbType.NVarChar, 50).Value = theme.last_modified_by

				connection.Open()
				' Returns True if update successful
				Return (ExecuteNonQuery(command) = 1)

			End Using

		End Function

		' Deletes a single theme record.
		Public Overrides Function DeleteTheme(ByVal theme_id As Integer) As Boolean

			Using connection As New SqlConnection(Me.ConnectionString)

				Dim command As New SqlCommand("alravia_core_theme_DeleteTheme_sp", connection)
				command.CommandType = CommandType.StoredProcedure

				' Add Parameters to SPROC
				command.Parameters.Add("@theme_id", SqlDbType.Int).Value = theme_id

				connection.Open()
				Return (ExecuteNonQuery(command) = 1)

			End Using

		End Function

		' Deletes all theme records for the specified root.
		Public Overrides Function DeleteThemeByRootID(ByVal root_id As Integer) As Boolean

			Using connection As New SqlConnection(Me.ConnectionString)

				Dim command As New SqlCommand("alravia_core_theme_DeleteThemeByRootID_sp", connection)
				command.CommandType = CommandType.StoredProcedure

				' Add Parameters to SPROC
				command.Parameters.Add("@root_id", SqlDbType.Int).Value = root_id

				connection.Open()
				' Returns True as long as 0 or more rows were affected 
				Return (ExecuteNonQuery(command) >= 0)

			End Using

		End Function

		' Detects if there are remaining nodes in NodePath that do not use the updated theme_id
		Public Overrides Function AllNodesInRootHaveTheme(ByVal root_id As Integer, ByVal theme_id As Integer) As Boolean
			Using connection As New SqlConnection(Me.ConnectionString)

				Dim command As New SqlCommand("alravia_core_theme_AllNodesInRootHaveTheme_sp", connection)
				command.CommandType = CommandType.StoredProcedure

				' Add Parameters to SPROC
				command.Parameters.Add("@root_id", SqlDbType.Int).Value = root_id
				' A theme_id of 0 goes through the zero-integer helper instead of being sent as an
				' id.
				command.Parameters.Add("@theme_id", SqlDbType.Int).Value = DataObject.ConvertZeroIntegerToDBNull(theme_id)

				connection.Open()
				' CBool gives False for Nothing and for a numeric 0, and True for any other
				' number. It throws InvalidCastException on DBNull.
				Return CBool(ExecuteScalar(command))

			End Using
		End Function

		#End Region

	End Class

	#End Region

End Namespace

' Reads and writes domain rows through SQL Server stored procedures, implementing the
' DomainDataProvider contract. Every method opens its own SqlConnection from the inherited
' ConnectionString inside a Using block. It then builds a StoredProcedure command and runs it
' through the base class's ExecuteReader or ExecuteNonQuery. The base reader helpers turn the
' resulting rows into DomainDetails. Calls share no state beyond ConnectionString, so they can be
' made in any order.
Imports System.Data.SqlClient

Namespace DAL.SqlClient

''' <summary>
''' Summary of SqlDomainDataProvider.
''' </summary>
Public Class SqlDomainDataProvider
	Inherits DomainDataProvider

#Region " Read Methods "

	Public Overrides Function GetDomainByID(ByVal domain_id As Integer) As DomainDetails

		' The Using block disposes the connection on every exit, including the Return from inside
		' it.
		Using con As New SqlConnection(ConnectionString)

			Dim cmd As New SqlCommand("alravia_core_domain_GetDomainByID_sp", con)
			cmd.CommandType = CommandType.StoredProcedure
			cmd.Parameters.Add("@domain_id", SqlDbType.Int).Value = domain_id

			con.Open()

			Dim dr As SqlDataReader = CType(ExecuteReader(cmd), SqlDataReader)

			' Only the first row is mapped and any further rows are ignored; an empty result falls
			' through to Nothing below.
			If (dr.Read()) Then

				Return GetDomainDetailsFromReader(dr)

			End If

		End Using

		' Reached only when the procedure returned no row, so callers must check for Nothing.
		Return Nothing
	End Function

	Public Overrides Function GetPrimaryDomain(ByVal root_id As Integer) As DomainDetails

		Using con As New SqlConnection(ConnectionString)

			Dim cmd As New SqlCommand("alravia_core_domain_GetPrimaryDomain_sp", con)
			cmd.CommandType = CommandType.StoredProcedure
			cmd.Parameters.Add("@root_id", SqlDbType.Int).Value = root_id

			con.Open()

			Dim dr As SqlDataReader = CType(ExecuteReader(cmd), SqlDataReader)

			If (dr.Read()) Then

				Return GetDomainDetailsFromReader(dr)

			End If

		End Using

		Return Nothing
	End Function

	Public Overrides Function GetDomains() As List(Of DomainDetails)

		Using con As New SqlConnection(ConnectionString)

			Dim cmd As New SqlCommand("alravia_core_domain_GetDomains_sp", con)
			cmd.CommandType = CommandType.StoredProcedure

			con.Open()

			Return GetDomainDetailsCollectionFromReader(ExecuteReader(cmd))

		End Using

	End Function

	Public Overrides Function GetDomains(ByVal root_id As Integer) As List(Of DomainDetails)

		Using con As New SqlConnection(ConnectionString)

			Dim cmd As New SqlCommand("alravia_core_domain_GetDomains_sp", con)
			cmd.CommandType = CommandType.StoredProcedure

			cmd.Parameters.Add("@root_id", SqlDbType.Int).Value = root_id

			con.Open()

			Return GetDomainDetailsCollectionFromReader(ExecuteReader(cmd))

		End Using

	End Function

#End Region

#Region " Write Methods "

	Public Overrides Function InsertDomain(ByVal domain As DomainDetails) As Integer

		Using con As New SqlConnection(ConnectionString)

			Dim cmd As New SqlCommand("alravia_core_domain_InsertDomain_sp", con)
			cmd.CommandType = CommandType.StoredProcedure

			' root_id goes through ConvertZeroIntegerToDBNull instead of being sent as-is, and
			' last_modified_by likewise goes through ConvertEmptyStringToDBNull.
			cmd.Parameters.Add("@root_id", SqlDbType.Int).Value = ConvertZeroIntegerToDBNull(domain.root_id)
			cmd.Parameters.Add("@domain_name", SqlDbType.NVarChar).Value = domain.domain_name
			cmd.Parameters.Add("@primary_domain", SqlDbType.Bit).Value = domain.primary_domain
			cmd.Parameters.Add("@last_modified_by", SqlDbType.NVarChar).Value = ConvertEmptyStringToDBNull(domain.last_modified_by)
			' The procedure fills in this output parameter, so it can be read only after
			' ExecuteNonQuery has run.
			cmd.Parameters.Add("@domain_id", SqlDbType.Int).Direction = ParameterDirection.Output

			con.Open()

			ExecuteNonQuery(cmd)
			' If the procedure leaves @domain_id unset, the value is DBNull and CInt throws
			' InvalidCastException rather than returning 0.
			Return CInt(cmd.Parameters("@domain_id").Value)

		End Using

	End Function

	Public Overrides Function UpdateDomain(ByVal domain As DomainDetails) As Boolean

		Using con As New SqlConnection(ConnectionString)

			Dim cmd As New SqlCommand("alravia_core_domain_UpdateDomain_sp", con)
			cmd.CommandType = CommandType.StoredProcedure

			cmd.Parameters.Add("@domain_id", SqlDbType.Int).Value = domain.domain_id
			cmd.Parameters.Add("@root_id", SqlDbType.Int).Value = ConvertZeroIntegerToDBNull(domain.root_id)
			cmd.Parameters.Add("@domain_name", SqlDbType.NVarChar).Value = domain.domain_name
			cmd.Parameters.Add("@primary_domain", SqlDbType.Bit).Value = domain.primary_domain
			cmd.Parameters.Add("@last_modified_by", SqlDbType.NVarChar).Value = ConvertEmptyStringToDBNull(domain.last_modified_by)

			con.Open()

			' True only when exactly one row was affected. An unknown domain_id gives 0 and False,
			' and a suppressed row count makes ExecuteNonQuery return -1, which also gives False.
			Return (ExecuteNonQuery(cmd) = 1)

		End Using

	End Function

	Public Overrides Function DeleteDomain(ByVal domain_id As Integer) As Boolean

		Using con As New SqlConnection(ConnectionString)

			Dim cmd As New SqlCommand("alravia_core_domain_DeleteDomain_sp", con)
			cmd.CommandType = CommandType.StoredProcedure
			cmd.Parameters.Add("@domain_id", SqlDbType.Int).Value = domain_id
			con.Open()
			Return (ExecuteNonQuery(cmd) = 1)

		End Using

	End Function

	Public Overrides Function DeleteDomainByRootID(ByVal root_id As Integer) As Boolean

		Using con As New SqlConnection(ConnectionString)

			Dim cmd As New SqlCommand("alravia_core_domain_DeleteDomainByRootID_sp", con)
			cmd.CommandType = CommandType.StoredProcedure
			cmd.Parameters.Add("@root_id", SqlDbType.Int).Value = root_id
			con.Open()
			' Uses >= 0 because a root may own any number of domains, so deleting 0 or 5 rows both
			' give True; only a -1 count gives False.
			Return (ExecuteNonQuery(cmd) >= 0)

		End Using

	End Function

#End Region

End Class

End Namespace

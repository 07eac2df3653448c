' Loads and stores root records through SQL Server stored procedures, as the overrides of
' RootDataProvider. The lookups by id, by domain name and for the admin initial root each return
' one mapped RootDetails or Nothing, while GetRoots maps every row into a list. The writes bind
' each RootDetails field to a typed parameter. Description, last_modified_by and the three node
' ids pass through DataObject conversion helpers instead of being sent raw. Every call opens and
' disposes its own connection. The write methods differ in how they judge success from the
' affected-row count.
Imports System.Data.SqlClient

Imports Alravia.Base.DAL
Imports Alravia.Core.DAL

Namespace DAL.SqlClient

    Public Class SqlRootDataProvider
        Inherits RootDataProvider


        ''' <summary>
        ''' Uses the same single-row pattern as GetAdminInitialRoot and GetRootByDomainName: the
        ''' first row is mapped, Nothing is returned when there is no row, and extra rows are
        ''' ignored.
        ''' </summary>
        Public Overrides Function GetRoot(ByVal root_id As Integer) As RootDetails

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand("alravia_core_root_GetRoot_sp", connection)
                command.CommandType = CommandType.StoredProcedure

                command.Parameters.Add("@root_id", SqlDbType.Int).Value = root_id

                connection.Open()

                Dim reader As SqlDataReader = ExecuteReader(command)
                If (reader.Read()) Then
                    Return GetRootDetailsFromReader(reader)
                Else
                    Return Nothing
                End If

            End Using

        End Function


        ''' <summary>
        ''' Takes no parameter, because the procedure decides which root carries the admin initial
        ''' flag; SetAdminInitialRoot is the write side of that flag.
        ''' </summary>
        Public Overrides Function GetAdminInitialRoot() As RootDetails

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand("alravia_core_root_GetAdminInitialRoot_sp", connection)
                command.CommandType = CommandType.StoredProcedure

                connection.Open()

                Dim reader As SqlDataReader = ExecuteReader(command)
                If (reader.Read()) Then
                    Return GetRootDetailsFromReader(reader)
                Else
                    Return Nothing
                End If

            End Using

        End Function


        Public Overrides Function GetRootByDomainName(ByVal domain_name As String) As RootDetails

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand("alravia_core_root_GetRootByDomainName_sp", connection)
                command.CommandType = CommandType.StoredProcedure

                command.Parameters.Add("@domain_name", SqlDbType.NVarChar, 255).Value = domain_name

                connection.Open()

                Dim reader As SqlDataReader = ExecuteReader(command)
                If (reader.Read()) Then
                    Return GetRootDetailsFromReader(reader)
                Else
                    Return Nothing
                End If

            End Using

        End Function

        Public Overrides Function GetRoots() As List(Of RootDetails)

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand("alravia_core_root_GetRoots_sp", connection)
                command.CommandType = CommandType.StoredProcedure

                connection.Open()

                ' The list is built inside the Using block so that the reader is fully consumed
                ' before the connection is disposed.
                Return GetRootDetailsCollectionFromReader(ExecuteReader(command))

            End Using

        End Function

        Public Overrides Function InsertRoot(ByVal root As RootDetails) As Integer

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand("alravia_core_root_InsertRoot_sp", connection)
                command.CommandType = CommandType.StoredProcedure

                command.Parameters.Add("@name", SqlDbType.NVarChar, 50).Value = root.name
                ' Description goes through ConvertEmptyStringToDBNull while name is sent
                ' unchanged, so only the optional text columns get the conversion.
                command.Parameters.Add("@description", SqlDbType.NVarChar, 500).Value = DataObject.ConvertEmptyStringToDBNull(root.description)
                command.Parameters.Add("@admin_initial_root", SqlDbType.Bit).Value = root.admin_initial_root
                ' The node ids go through ConvertZeroIntegerToDBNull, so 0 in the object is the
                ' value the helper handles in place of a real node id. For example, a
                ' default_node_id of 0 is never passed directly as the integer 0.
                command.Parameters.Add("@default_node_id", SqlDbType.Int).Value = DataObject.ConvertZeroIntegerToDBNull(root.default_node_id)
                command.Parameters.Add("@child_layout_node_id", SqlDbType.Int).Value = DataObject.ConvertZeroIntegerToDBNull(root.child_layout_node_id)
                command.Parameters.Add("@embedded_control_node_id", SqlDbType.Int).Value = DataObject.ConvertZeroIntegerToDBNull(root.embedded_control_node_id)
                command.Parameters.Add("@enforce_primary_domain", SqlDbType.Bit).Value = root.enforce_primary_domain
                command.Parameters.Add("@last_modified_by", SqlDbType.NVarChar, 50).Value = DataObject.ConvertEmptyStringToDBNull(root.last_modified_by)
                ' The procedure fills this output parameter with the new root's id; root.root_id
                ' is not sent.
                command.Parameters.Add("@root_id", SqlDbType.Int).Direction = ParameterDirection.Output

                connection.Open()

                ExecuteNonQuery(command)

                ' Read only after ExecuteNonQuery, when the output value has been set, and
                ' converted to the Integer return type.
                Return command.Parameters("@root_id").Value

            End Using

        End Function

        Public Overrides Function UpdateRoot(ByVal root As RootDetails) As Boolean

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand("alravia_core_root_UpdateRoot_sp", connection)
                command.CommandType = CommandType.StoredProcedure

                ' root_id selects the row, and every other column is sent from the object. A
                ' RootDetails with unset fields would therefore write their defaults, such as 0
                ' node ids, over the stored values.
                command.Parameters.Add("@root_id", SqlDbType.Int).Value = root.root_id
                command.Parameters.Add("@name", SqlDbType.NVarChar, 50).Value = root.name
                command.Parameters.Add("@description", SqlDbType.NVarChar, 500).Value = DataObject.ConvertEmptyStringToDBNull(root.description)
                command.Parameters.Add("@admin_initial_root", SqlDbType.Bit).Value = root.admin_initial_root
                command.Parameters.Add("@default_node_id", SqlDbType.Int).Value = DataObject.ConvertZeroIntegerToDBNull(root.default_node_id)
                command.Parameters.Add("@child_layout_node_id", SqlDbType.Int).Value = DataObject.ConvertZeroIntegerToDBNull(root.child_layout_node_id)
                command.Parameters.Add("@embedded_control_node_id", SqlDbType.Int).Value = DataObject.ConvertZeroIntegerToDBNull(root.embedded_control_node_id)
                command.Parameters.Add("@enforce_primary_domain", SqlDbType.Bit).Value = root.enforce_primary_domain
                command.Parameters.Add("@last_modified_by", SqlDbType.NVarChar, 50).Value = DataObject.ConvertEmptyStringToDBNull(root.last_modified_by)

                connection.Open()

                Dim rowsAffected As Integer = ExecuteNonQuery(command)

                ' Success is at least one affected row, which is looser than DeleteRoot's
                ' exactly-one test. A count of 2 returns True here but would return False there.
                Return rowsAffected >= 1

            End Using

        End Function

        Public Overrides Function DeleteRoot(ByVal root_id As Integer) As Boolean

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand("alravia_core_root_DeleteRoot_sp", connection)
                command.CommandType = CommandType.StoredProcedure

                command.Parameters.Add("@root_id", SqlDbType.Int).Value = root_id

                connection.Open()

                Dim rowsAffected As Integer = ExecuteNonQuery(command)

                ' True only for exactly one affected row; 0 or more than one returns False.
                Return rowsAffected = 1

            End Using

        End Function

        Public Overrides Function SetAdminInitialRoot(ByVal root_id As Integer) As Boolean

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand("alravia_core_root_SetAdminInitialRoot_sp", connection)
                command.CommandType = CommandType.StoredProcedure

                command.Parameters.Add("@root_id", SqlDbType.Int).Value = root_id

                connection.Open()

                Dim rowsAffected As Integer = ExecuteNonQuery(command)

                ' Any positive count is treated as success, and 0 gives False. The value depends
                ' only on the count the procedure reports.
                Return rowsAffected > 0

            End Using

        End Function

    End Class

End Namespace

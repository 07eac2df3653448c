Imports System.Data.SqlClient


Namespace DAL.SqlClient

    ''' <summary>
    ''' SQL Server implementation; each method reads its results before the Using block closes the
    ''' connection.
    ''' </summary>
    Public Class SqlComponentDataProvider
        Inherits ComponentDataProvider


        ' component methods

        Public Overrides Function GetComponent(ByVal component_id As Integer) As ComponentDetails
            ' Each call opens its own connection from ConnectionString and disposes it at End
            ' Using, so no connection is shared between calls.
            Using connection As New SqlConnection(ConnectionString)
                Dim command As SqlCommand = new SqlCommand("alravia_core_component_GetComponent_sp", connection)
                command.CommandType = CommandType.StoredProcedure

                ' Declaring the parameter as SqlDbType.Int sends the id as a SQL int rather than
                ' inferring the type from the value.
                command.Parameters.Add("@component_id", SqlDbType.Int).Value = component_id

                ' The connection must be open before ExecuteReader runs the command, because
                ' executing against a closed connection throws.
                connection.Open()

                ' Only the first row is mapped; no row gives Nothing.
                Dim reader As SqlDataReader = CType(ExecuteReader(command), SqlDataReader)

                ' The CType cast above throws InvalidCastException if ExecuteReader returns a
                ' reader of another type, and Read then moves to the first row.
                If reader.Read() Then
                    return GetComponentDetailsFromReader(reader)
                Else
                    return Nothing
                End If

            End Using
        End Function

        Public Overrides Function GetComponents() As List(Of ComponentDetails)
            Using connection As New SqlConnection(ConnectionString)
                Dim command As SqlCommand = new SqlCommand("alravia_core_component_GetComponents_sp", connection)
                command.CommandType = CommandType.StoredProcedure

                connection.Open()

                Return GetComponentDetailsCollectionFromReader(ExecuteReader(command))
            End Using
        End Function

        Public Overrides Function GetComponents(ByVal root_id As Integer) As List(Of ComponentDetails)
            Using connection As New SqlConnection(ConnectionString)
                Dim command As SqlCommand = new SqlCommand("alravia_core_component_GetComponents_sp", connection)
                command.CommandType = CommandType.StoredProcedure

                ' Unlike GetComponentsManageNode, this overload passes root_id through
                ' ConvertZeroIntegerToDBNull instead of sending it as given.
                command.Parameters.Add("@root_id", SqlDbType.Int).Value = ConvertZeroIntegerToDBNull(root_id)

                connection.Open()

                Return GetComponentDetailsCollectionFromReader(ExecuteReader(command))
            End Using
        End Function

        Public Overrides Function GetComponentsManageNode(ByVal root_id as Integer) As List(Of ComponentDetails)
            Using connection As New SqlConnection(ConnectionString)
                Dim command As SqlCommand = new SqlCommand("alravia_core_component_GetComponentsManageNode_sp", connection)
                command.CommandType = CommandType.StoredProcedure

                ' root_id is sent unchanged, so a zero reaches the procedure as 0 rather than
                ' through the conversion that GetComponents(root_id) applies.
                command.Parameters.Add("@root_id", SqlDbType.Int).Value = root_id

                connection.Open()

                Return GetComponentDetailsCollectionFromReader(ExecuteReader(command))
            End Using
        End Function

    
    End Class


End Namespace

' Reads and writes ping service records through SQL Server stored procedures, one procedure per
' operation, as the overrides of PingServiceDataProvider. Each method opens its own SqlConnection
' from the inherited ConnectionString inside a Using block, binds typed parameters, and runs the
' procedure through the inherited ExecuteReader or ExecuteNonQuery helpers. It then maps or checks
' the result before the connection is disposed. Calls share no state beyond the connection string,
' so they can run in any order.
Imports System.Data.SqlClient

Imports Alravia.Base.DAL
Imports Alravia.Core.DAL

Namespace DAL.SqlClient

    Public Class SqlPingServiceDataProvider
        Inherits PingServiceDataProvider


        ''' <summary>
        ''' Returns the first row mapped by GetPingServiceDetailsFromReader, or Nothing when the
        ''' procedure returns no row for the id; any further rows are ignored.
        ''' </summary>
        Public Overrides Function GetPingService(ByVal ping_service_id As Integer) As PingServiceDetails

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand("alravia_core_pingservice_GetPingService_sp", connection)
                command.CommandType = CommandType.StoredProcedure

                command.Parameters.Add("@ping_service_id", SqlDbType.Int).Value = ping_service_id

                connection.Open()

                Dim reader As SqlDataReader = ExecuteReader(command)
                ' Mapping happens while the connection is still open; moving it past End Using
                ' would leave the reader reading from a closed connection.
                If (reader.Read()) Then
                    Return GetPingServiceDetailsFromReader(reader)
                Else
                    Return Nothing
                End If

            End Using

        End Function

        Public Overrides Function GetPingServices() As List(Of PingServiceDetails)

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand("alravia_core_pingservice_GetPingServices_sp", connection)
                command.CommandType = CommandType.StoredProcedure

                connection.Open()

                ' The whole result set becomes a list inside the Using block, because the reader
                ' depends on the open connection.
                Return GetPingServiceDetailsCollectionFromReader(ExecuteReader(command))

            End Using

        End Function

        Public Overrides Function InsertPingService(ByVal record As PingServiceDetails) As Integer

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand("alravia_core_pingservice_InsertPingService_sp", connection)
                command.CommandType = CommandType.StoredProcedure

                With command.Parameters
                    .Add("@uri", SqlDbType.NVarChar, 255).Value = record.uri
                    .Add("@last_modified_by", SqlDbType.NVarChar, 50).Value = record.last_modified_by
                    ' Output parameter that the procedure fills with the new row's id;
                    ' record.ping_service_id is never sent on insert.
                    .Add("@ping_service_id", SqlDbType.Int).Direction = ParameterDirection.Output
                End With

                connection.Open()

                ExecuteNonQuery(command)

                ' The output value is only available after the command has run, and it is
                ' converted to Integer on return.
                Return command.Parameters("@ping_service_id").Value

            End Using

        End Function

        Public Overrides Function UpdatePingService(ByVal record As PingServiceDetails) As Boolean

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand("alravia_core_pingservice_UpdatePingService_sp", connection)
                command.CommandType = CommandType.StoredProcedure

                With command.Parameters
                    .Add("@ping_service_id", SqlDbType.Int).Value = record.ping_service_id
                    .Add("@uri", SqlDbType.NVarChar, 255).Value = record.uri
                    .Add("@last_modified_by", SqlDbType.NVarChar, 50).Value = record.last_modified_by
                End With

                connection.Open()

                Dim rowsAffected As Integer = ExecuteNonQuery(command)

                ' True only when exactly one row changed; zero rows or a count above one both give
                ' False. DeletePingService uses the same test.
                Return rowsAffected = 1

            End Using

        End Function

        Public Overrides Function DeletePingService(ByVal ping_service_id As Integer) As Boolean

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand("alravia_core_pingservice_DeletePingService_sp", connection)
                command.CommandType = CommandType.StoredProcedure

                command.Parameters.Add("@ping_service_id", SqlDbType.Int).Value = ping_service_id

                connection.Open()

                Dim rowsAffected As Integer = ExecuteNonQuery(command)

                Return rowsAffected = 1

            End Using

        End Function

    End Class

End Namespace

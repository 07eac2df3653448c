Imports System.Data.SqlClient

Imports Alravia.Base.DAL
Imports Alravia.Core.DAL

Namespace DAL.SqlClient

    ''' <summary>
    ''' Data access for publish runs and their tasks. Each method uses its own short-lived
    ''' connection. Tasks are read by publish_id, and the current, pending and working lookups are
    ''' scoped by root_id.
    ''' </summary>
    Public Class SqlPublishDataProvider
        Inherits PublishDataProvider


        Public Overrides Function GetPublish(ByVal publish_id As Integer) As PublishDetails

            ' Each call opens its own connection, and End Using closes it even when a Return or an
            ' exception leaves the block, so nothing is held between calls.
            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand("alravia_core_publish_GetPublish_sp", connection)
                ' With CommandType.StoredProcedure the command text is taken as a procedure name,
                ' and parameters are bound by name, so the order in which they are added does not
                ' matter.
                command.CommandType = CommandType.StoredProcedure

                command.Parameters.Add("@publish_id", SqlDbType.Int).Value = publish_id

                ' The connection is opened only after the command and its parameters are built,
                ' and executing a command needs an open connection.
                connection.Open()

                Dim reader As SqlDataReader = ExecuteReader(command)
                ' The row is mapped inside the Using block while the connection is still open. Any
                ' rows after the first are ignored, and with no rows at all the method gives
                ' Nothing.
                If (reader.Read()) Then
                    Return GetPublishDetailsFromReader(reader)
                Else
                    Return Nothing
                End If

            End Using

        End Function

        ''' <summary>
        ''' Returns only the first row the procedure yields for the root, or Nothing when it yields
        ''' none.
        ''' </summary>
        Public Overrides Function GetCurrentPublish(ByVal root_id As Integer) As PublishDetails

            ' This has the same shape as GetPublish, but the procedure picks the row by root_id
            ' instead of by a publish id.
            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand("alravia_core_publish_GetCurrentPublish_sp", connection)
                command.CommandType = CommandType.StoredProcedure

                command.Parameters.Add("@root_id", SqlDbType.Int).Value = root_id

                connection.Open()

                Dim reader As SqlDataReader = ExecuteReader(command)
                If (reader.Read()) Then
                    Return GetPublishDetailsFromReader(reader)
                Else
                    Return Nothing
                End If

            End Using

        End Function

        ''' <summary>
        ''' publish_type is sent as a single Char(1) here.
        ''' </summary>
        Public Overrides Function GetPublishes(ByVal root_id As Integer, ByVal publish_type As String) As List(Of PublishDetails)

            ' The collection builder has to read every row before the method returns, because
            ' leaving the Using block closes the connection the reader depends on.
            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand("alravia_core_publish_GetPublishes_sp", connection)
                command.CommandType = CommandType.StoredProcedure

                command.Parameters.Add("@root_id", SqlDbType.Int).Value = root_id
                ' InsertPublish and UpdatePublish declare publish_type as NVarChar with size 50,
                ' but here it is declared as Char with size 1.
                command.Parameters.Add("@publish_type", SqlDbType.Char, 1).Value = publish_type

                connection.Open()

                ' The reader is not disposed on its own; closing the connection at End Using ends
                ' it.
                Return GetPublishDetailsCollectionFromReader(command.ExecuteReader())

            End Using

        End Function

        ''' <summary>
        ''' The procedure decides which publishes qualify by date; this method only passes the root
        ''' id.
        ''' </summary>
        Public Overrides Function GetPendingPublishesDateQualifiedToPublish(ByVal root_id As Integer) As List(Of PublishDetails)

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand("alravia_core_publish_GetPendingPublishesQualifiedToPublish_sp", connection)
                command.CommandType = CommandType.StoredProcedure

                command.Parameters.Add("@root_id", SqlDbType.Int).Value = root_id

                connection.Open()

                ' This calls SqlCommand.ExecuteReader directly, as GetPublishes does, instead of
                ' the inherited ExecuteReader helper that the single-row lookups use.
                Return GetPublishDetailsCollectionFromReader(command.ExecuteReader())

            End Using

        End Function


        Public Overrides Function InsertPublish(ByVal record As PublishDetails) As Integer

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand("alravia_core_publish_InsertPublish_sp", connection)
                command.CommandType = CommandType.StoredProcedure

                With command.Parameters
                    .Add("@root_id", SqlDbType.Int).Value = record.root_id
                    .Add("@publish_date", SqlDbType.DateTime).Value = record.publish_date
                    .Add("@publish_type", SqlDbType.NVarChar, 50).Value = record.publish_type
                    ' header_includes goes through DataObject.ConvertEmptyStringToDBNull, while
                    ' the other strings are sent as they are.
                    .Add("@header_includes", SqlDbType.NVarChar, 500).Value = DataObject.ConvertEmptyStringToDBNull(record.header_includes)
                    .Add("@last_modified_by", SqlDbType.NVarChar, 50).Value = record.last_modified_by
                    ' The parameter is declared as Output and given no value, so the procedure
                    ' alone supplies it.
                    .Add("@publish_id", SqlDbType.Int).Direction = ParameterDirection.Output
                End With

                connection.Open()

                ' The count returned here is discarded. The Object output value is converted to
                ' Integer on return, so a DBNull output would raise an InvalidCastException
                ' instead of giving 0.
                ExecuteNonQuery(command)

                ' Read this only after ExecuteNonQuery; the value does not exist before the
                ' command has run.
                Return command.Parameters("@publish_id").Value

            End Using

        End Function

        ''' <summary>
        ''' Every field of the record is sent, keyed by publish_id, so the procedure gets the
        ''' record's current values for all of them and not only the changed ones.
        ''' </summary>
        Public Overrides Function UpdatePublish(ByVal record As PublishDetails) As Boolean

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand("alravia_core_publish_UpdatePublish_sp", connection)
                command.CommandType = CommandType.StoredProcedure

                With command.Parameters
                    .Add("@publish_id", SqlDbType.Int).Value = record.publish_id
                    .Add("@root_id", SqlDbType.Int).Value = record.root_id
                    .Add("@publish_date", SqlDbType.DateTime).Value = record.publish_date
                    .Add("@publish_type", SqlDbType.NVarChar, 50).Value = record.publish_type
                    ' This is the same DataObject.ConvertEmptyStringToDBNull call as in
                    ' InsertPublish, so both paths handle header_includes alike.
                    .Add("@header_includes", SqlDbType.NVarChar, 500).Value = DataObject.ConvertEmptyStringToDBNull(record.header_includes)
                    .Add("@last_modified_by", SqlDbType.NVarChar, 50).Value = record.last_modified_by
                End With

                connection.Open()

                ' For example, a count of 0 (no row with that publish_id) and a count of 2 both
                ' return False.
                Dim rowsAffected As Integer = ExecuteNonQuery(command)

                ' Success means exactly one changed row.
                Return rowsAffected = 1

            End Using

        End Function

        ''' <summary>
        ''' Deletes by publish_id and reports whether ExecuteNonQuery counted at least one affected
        ''' row.
        ''' </summary>
        Public Overrides Function DeletePublish(ByVal publish_id As Integer) As Boolean

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand("alravia_core_publish_DeletePublish_sp", connection)
                command.CommandType = CommandType.StoredProcedure

                command.Parameters.Add("@publish_id", SqlDbType.Int).Value = publish_id

                connection.Open()

                Dim rowsAffected As Integer = ExecuteNonQuery(command)

                ' Any positive count is success, so a procedure that touches more than one row
                ' still reports True. Zero gives False.
                Return rowsAffected >= 1

            End Using

        End Function


        ''' <summary>
        ''' The check is scoped by root_id, the same scope GetCurrentPublish and
        ''' GetPendingPublishesDateQualifiedToPublish use.
        ''' </summary>
        Public Overrides Function WorkingPublishExists(ByVal root_id As Integer) As Boolean

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand("alravia_core_publish_WorkingPublishExists_sp", connection)
                command.CommandType = CommandType.StoredProcedure

                command.Parameters.Add("@root_id", SqlDbType.Int).Value = root_id

                connection.Open()

                ' The first column of the first row is converted to Boolean on return.
                Return ExecuteScalar(command)

            End Using

        End Function

        ''' <summary>
        ''' Takes no arguments and is not scoped to any root.
        ''' </summary>
        Public Overrides Function PurgeArchivePublishes() As Boolean

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand("alravia_core_publish_PurgeArchivePublishes_sp", connection)
                command.CommandType = CommandType.StoredProcedure

                connection.Open()

                Dim rowsAffected As Integer = ExecuteNonQuery(command)

                ' Zero rows purged still counts as success. Only a negative count from
                ' ExecuteNonQuery returns False.
                Return rowsAffected >= 0

            End Using

        End Function

        ''' <summary>
        ''' This is the task counterpart of GetPublish. It maps only the first row, through
        ''' GetPublishTaskDetailsFromReader, and returns Nothing when there are no rows.
        ''' </summary>
        Public Overrides Function GetPublishTask(ByVal publish_task_id As Integer) As PublishTaskDetails

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand("alravia_core_publish_GetPublishTask_sp", connection)
                command.CommandType = CommandType.StoredProcedure

                command.Parameters.Add("@publish_task_id", SqlDbType.Int).Value = publish_task_id

                connection.Open()

                Dim reader As SqlDataReader = ExecuteReader(command)
                If (reader.Read()) Then
                    Return GetPublishTaskDetailsFromReader(reader)
                Else
                    Return Nothing
                End If

            End Using

        End Function

        ''' <summary>
        ''' Returns every task of one publish. Unlike GetPublishes, it reads through the inherited
        ''' ExecuteReader helper, and the list is built before the connection closes.
        ''' </summary>
        Public Overrides Function GetPublishTasks(ByVal publish_id As Integer) As List(Of PublishTaskDetails)

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand("alravia_core_publish_GetPublishTasks_sp", connection)
                command.CommandType = CommandType.StoredProcedure

                command.Parameters.Add("@publish_id", SqlDbType.Int).Value = publish_id

                connection.Open()

                Return GetPublishTaskDetailsCollectionFromReader(ExecuteReader(command))

            End Using

        End Function

        ''' <summary>
        ''' Filters the tasks of one publish by task name, which is sent as up to 100 characters.
        ''' </summary>
        Public Overrides Function GetPublishTasksByTaskName(ByVal publish_id As Integer, ByVal task As String) As List(Of PublishTaskDetails)

            Using connection As New SqlConnection(ConnectionString)

                ' The command text must match the procedure name in the database exactly, and that
                ' name differs in wording from the method name.
                Dim command As New SqlCommand("alravia_core_publish_GetPublicTasksByTaskName_sp", connection)
                command.CommandType = CommandType.StoredProcedure

                command.Parameters.Add("@publish_id", SqlDbType.Int).Value = publish_id
                ' This is declared with size 100, the same as @task in InsertPublishTask and
                ' UpdatePublishTask, so the filter and the stored task names share one length
                ' limit.
                command.Parameters.Add("@task", SqlDbType.NVarChar, 100).Value = task

                connection.Open()

                Return GetPublishTaskDetailsCollectionFromReader(ExecuteReader(command))

            End Using

        End Function

        Public Overrides Function InsertPublishTask(ByVal record As PublishTaskDetails) As Integer

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand("alravia_core_publish_InsertPublishTask_sp", connection)
                command.CommandType = CommandType.StoredProcedure

                With command.Parameters
                    .Add("@publish_id", SqlDbType.Int).Value = record.publish_id
                    .Add("@task", SqlDbType.NVarChar, 100).Value = record.task
                    ' Sent as is, without the empty-string conversion used for header_includes.
                    .Add("@parameter_list", SqlDbType.NVarChar, 1000).Value = record.parameter_list
                    .Add("@last_modified_by", SqlDbType.NVarChar, 50).Value = record.last_modified_by
                    ' As with @publish_id in InsertPublish, this is declared without a value so
                    ' the procedure can fill it.
                    .Add("@publish_task_id", SqlDbType.Int).Direction = ParameterDirection.Output
                End With

                connection.Open()

                ' The count is ignored here too. The Object output is converted to Integer on
                ' return, in the same way as in InsertPublish.
                ExecuteNonQuery(command)

                ' The same rule as for publishes applies: read the output id only after execution.
                Return command.Parameters("@publish_task_id").Value

            End Using

        End Function

        ''' <summary>
        ''' Every field is sent, keyed by publish_task_id. publish_id is sent with whatever value
        ''' the record currently holds.
        ''' </summary>
        Public Overrides Function UpdatePublishTask(ByVal record As PublishTaskDetails) As Boolean

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand("alravia_core_publish_UpdatePublishTask_sp", connection)
                command.CommandType = CommandType.StoredProcedure

                With command.Parameters
                    .Add("@publish_task_id", SqlDbType.Int).Value = record.publish_task_id
                    .Add("@publish_id", SqlDbType.Int).Value = record.publish_id
                    .Add("@task", SqlDbType.NVarChar, 100).Value = record.task
                    ' parameter_list is sent as it is, matching InsertPublishTask, with no
                    ' empty-string conversion.
                    .Add("@parameter_list", SqlDbType.NVarChar, 1000).Value = record.parameter_list
                    .Add("@last_modified_by", SqlDbType.NVarChar, 50).Value = record.last_modified_by
                End With

                connection.Open()

                Dim rowsAffected As Integer = ExecuteNonQuery(command)

                ' This follows the rule in UpdatePublish: success needs exactly one changed row,
                ' so a count of 0 or 2 gives False.
                Return rowsAffected = 1

            End Using

        End Function

        ''' <summary>
        ''' Deletes one task by its own id. The call does not name the publish or any other task of
        ''' it.
        ''' </summary>
        Public Overrides Function DeletePublishTask(ByVal publish_task_id As Integer) As Boolean

            Using connection As New SqlConnection(ConnectionString)

                Dim command As New SqlCommand("alravia_core_publish_DeletePublishTask_sp", connection)
                command.CommandType = CommandType.StoredProcedure

                command.Parameters.Add("@publish_task_id", SqlDbType.Int).Value = publish_task_id

                connection.Open()

                Dim rowsAffected As Integer = ExecuteNonQuery(command)

                ' As in DeletePublish, any positive count is success.
                Return rowsAffected >= 1

            End Using

        End Function

    End Class

End Namespace

' Implements the comment data contract against SQL Server stored procedures. Each method opens its
' own connection in a Using block and builds a stored-procedure command with typed parameters. It
' runs the command through the inherited ExecuteReader or ExecuteNonQuery wrapper and maps the
' result with the row-mapping helpers from CommentDataProvider, and the connection is closed when
' the method returns. Lookups give Nothing or an empty list when nothing matches, inserts return
' the new id from an output parameter, and updates and deletes report success as exactly one
' affected row.
Imports System.Data.SqlClient


Namespace DAL.SqlClient

    ''' <summary>
    ''' No constructor is declared, so VB supplies one that calls the parameterless base
    ''' constructor. The inherited ConnectionString is used by every method below.
    ''' </summary>
    Public Class SqlCommentDataProvider
        Inherits CommentDataProvider


        ' comment methods

        Public Overrides Function GetComment(ByVal comment_id As Integer) As CommentDetails
            Using connection As New SqlConnection(ConnectionString)
                Dim command As SqlCommand = new SqlCommand("alravia_core_comment_GetComment_sp", connection)
                command.CommandType = CommandType.StoredProcedure

                command.Parameters.Add("@comment_id", SqlDbType.Int).Value = comment_id

                connection.Open()

                Dim reader As SqlDataReader = CType(ExecuteReader(command), SqlDataReader)

                ' Only the first row is mapped and any further rows are ignored. No match gives
                ' Nothing rather than an exception. The Return is evaluated before the Using
                ' disposes the connection, so the row is read while the connection is still open.
                If reader.Read() Then
                    return GetCommentDetailsFromReader(reader)
                Else
                    return Nothing
                End If

            End Using
        End Function

        ''' <summary>
        ''' Performs the same single-row lookup as GetComment, keyed on the comment's Guid instead
        ''' of its integer id.
        ''' </summary>
        Public Overrides Function GetCommentByCommentKey(ByVal comment_key As Guid) As CommentDetails
            Using connection As New SqlConnection(ConnectionString)
                Dim command As SqlCommand = new SqlCommand("alravia_core_comment_GetCommentByCommentyKey_sp", connection)
                command.CommandType = CommandType.StoredProcedure

                command.Parameters.Add("@comment_key", SqlDbType.UniqueIdentifier).Value = comment_key

                connection.Open()

                Dim reader As SqlDataReader = CType(ExecuteReader(command), SqlDataReader)

                If reader.Read() Then
                    return GetCommentDetailsFromReader(reader)
                Else
                    return Nothing
                End If

            End Using
        End Function

        Public Overrides Function GetComments(ByVal entity_key as Guid) As List(Of CommentDetails)
            Using connection As New SqlConnection(ConnectionString)
                Dim command As SqlCommand = new SqlCommand("alravia_core_comment_GetComments_sp", connection)
                command.CommandType = CommandType.StoredProcedure

                command.Parameters.Add("@entity_key", SqlDbType.UniqueIdentifier).Value = entity_key

                connection.Open()

                ' The whole result is mapped into a list before End Using closes the connection. A
                ' result with no rows gives an empty list.
                Return GetCommentDetailsCollectionFromReader(ExecuteReader(command))
            End Using
        End Function

        ''' <summary>
        ''' This overload selects by root and passes max_count to the GetLastComments procedure,
        ''' which applies the limit.
        ''' </summary>
        Public Overrides Function GetComments(ByVal root_id as Integer, ByVal max_count As Integer) As List(Of CommentDetails)
            Using connection As New SqlConnection(ConnectionString)
                Dim command As SqlCommand = new SqlCommand("alravia_core_comment_GetLastComments_sp", connection)
                command.CommandType = CommandType.StoredProcedure

                command.Parameters.Add("@root_id", SqlDbType.Int).Value = root_id
                command.Parameters.Add("@max_count", SqlDbType.Int).Value = max_count

                connection.Open()

                Return GetCommentDetailsCollectionFromReader(ExecuteReader(command))
            End Using
        End Function

        Public Overrides Function GetCommentsByDateRange(ByVal root_id As Integer, ByVal start_date As DateTime, ByVal end_date As DateTime) As List(Of CommentDetails)
            Using connection As New SqlConnection(ConnectionString)
                Dim command As SqlCommand = new SqlCommand("alravia_core_comment_GetCommentsByDateRange_sp", connection)
                command.CommandType = CommandType.StoredProcedure

                command.Parameters.Add("@root_id", SqlDbType.Int).Value = root_id
                ' Both bounds are sent as SqlDbType.DateTime, whose range starts in 1753. Passing
                ' DateTime.MinValue here therefore makes the command fail when it is executed.
                command.Parameters.Add("@start_date", SqlDbType.DateTime).Value = start_date
                command.Parameters.Add("@end_date", SqlDbType.DateTime).Value = end_date
                
                connection.Open()

                Return GetCommentDetailsCollectionFromReader(ExecuteReader(command))
            End Using
        End Function

        Public Overrides Function GetCommentsNotApproved(ByVal root_id As Integer) As List(Of CommentDetails)
            Using connection As New SqlConnection(ConnectionString)
                Dim command As SqlCommand = new SqlCommand("alravia_core_comment_GetCommentsNotApproved_sp", connection)
                command.CommandType = CommandType.StoredProcedure

                command.Parameters.Add("@root_id", SqlDbType.Int).Value = root_id

                connection.Open()

                Return GetCommentDetailsCollectionFromReader(ExecuteReader(command))
            End Using
        End Function

        Public Overrides Function InsertComment(ByVal record As CommentDetails) As Integer
            Using connection As New SqlConnection(ConnectionString)
                Dim command As SqlCommand = new SqlCommand("alravia_core_comment_InsertComment_sp", connection)
                command.CommandType = CommandType.StoredProcedure

                ' The command is a stored procedure, so the parameters are bound by name. Their
                ' order here does not have to match the procedure's declaration.
                With command.Parameters
                    .Add("@entity_key", SqlDbType.UniqueIdentifier).Value = record.entity_key
                    ' author, email, website and body go through ConvertEmptyStringToDBNull, while
                    ' ip and last_modified_by are sent as given. Where a size of 50 or 255 is
                    ' declared, longer strings are cut to that length when sent.
                    .Add("@author", SqlDbType.NVarChar, 50).Value = ConvertEmptyStringToDBNull(record.author)
                    .Add("@email", SqlDbType.NVarChar, 50).Value = ConvertEmptyStringToDBNull(record.email)
                    .Add("@website", SqlDbType.NVarChar, 255).Value = ConvertEmptyStringToDBNull(record.website)
                    .Add("@date_added", SqlDbType.DateTime).Value = record.date_added
                    ' No size is given for body, so SqlClient takes the size from the value
                    ' itself.
                    .Add("@body", SqlDbType.NVarChar).Value = ConvertEmptyStringToDBNull(record.body)
                    .Add("@ip", SqlDbType.NVarChar, 50).Value = record.ip
                    .Add("@approved", SqlDbType.Bit).Value = record.approved
                    .Add("@notify", SqlDbType.Bit).Value = record.notify
                    .Add("@spam", SqlDbType.Bit).Value = record.spam
                    .Add("@last_modified_by", SqlDbType.NVarChar, 50).Value = record.last_modified_by

                    ' Marked as output-only. Its value is read back after execution and returned
                    ' as the method's result.
                    .Add("@comment_id", SqlDbType.Int).Direction = ParameterDirection.Output

                End With

                connection.Open()

                ExecuteNonQuery(command)

                ' This is read only after ExecuteNonQuery has finished. If the procedure leaves
                ' the output as DBNull, the CType to Integer throws InvalidCastException.
                Return CType(command.Parameters("@comment_id").Value, Integer)

            End Using
        End Function

        Public Overrides Function UpdateComment(ByVal record As CommentDetails) As Boolean

            Using connection As New SqlConnection(ConnectionString)
                Dim command As SqlCommand = new SqlCommand("alravia_core_comment_UpdateComment_sp", connection)
                command.CommandType = CommandType.StoredProcedure

                ' Sends the same fields as InsertComment, plus comment_id to select the row. ip is
                ' not sent, and there is no output parameter because the id is already known.
                With command.Parameters
                    .Add("@comment_id", SqlDbType.Int).Value = record.comment_id
                    .Add("@entity_key", SqlDbType.UniqueIdentifier).Value = record.entity_key
                    .Add("@author", SqlDbType.NVarChar, 50).Value = ConvertEmptyStringToDBNull(record.author)
                    .Add("@email", SqlDbType.NVarChar, 50).Value = ConvertEmptyStringToDBNull(record.email)
                    .Add("@website", SqlDbType.NVarChar, 255).Value = ConvertEmptyStringToDBNull(record.website)
                    .Add("@date_added", SqlDbType.DateTime).Value = record.date_added
                    .Add("@body", SqlDbType.NVarChar).Value = ConvertEmptyStringToDBNull(record.body)
                    .Add("@approved", SqlDbType.Bit).Value = record.approved
                    .Add("@spam", SqlDbType.Bit).Value = record.spam
                    .Add("@notify", SqlDbType.Bit).Value = record.notify
                    .Add("@last_modified_by", SqlDbType.NVarChar, 50).Value = record.last_modified_by

                End With

                connection.Open()

                Dim iResult As Integer = ExecuteNonQuery(command)

                ' Returns True only when the reported count is exactly 1. An id with no matching
                ' row gives 0 and so False, and any other count also gives False.
                Return (iResult = 1)

            End Using
        End Function

        Public Overrides Function DeleteComment(ByVal comment_id As Integer) As Boolean
            Using connection As New SqlConnection(ConnectionString)
                Dim command As SqlCommand = new SqlCommand("alravia_core_comment_DeleteComment_sp", connection)
                command.CommandType = CommandType.StoredProcedure

                command.Parameters.Add("@comment_id", SqlDbType.Int).Value = comment_id

                connection.Open()

                Dim iResult As Integer = ExecuteNonQuery(command)

                ' Follows the same rule as UpdateComment: deleting an id that does not exist
                ' reports 0 and returns False.
                Return (iResult = 1)
            End Using
        End Function

    
    End Class


End Namespace

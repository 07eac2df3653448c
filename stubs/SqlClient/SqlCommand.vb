' Stand-in: System.Data.SqlClient.SqlCommand for MariaDB, handing on to MySqlConnector's
' MySqlCommand (SQL Server can't be had here). Only the members the providers call, plus what
' IDbCommand requires, since Base's DataAccess runs every command through IDbCommand.
Imports System.Text.RegularExpressions
Imports MySqlConnector

Namespace Global.System.Data.SqlClient

    ''' <summary>
    ''' A command under the SqlClient name. Stored procedures are called as they are; text is turned
    ''' from the T-SQL forms the providers' inline SQL uses into MariaDB's first.
    ''' </summary>
    Public Class SqlCommand
        Implements IDbCommand

        Private ReadOnly command As MySqlCommand
        Private ReadOnly _parameters As SqlParameterCollection

        Public Sub New(ByVal commandText As String, ByVal connection As SqlConnection)
            command = New MySqlCommand(commandText, connection.connection)
            _parameters = New SqlParameterCollection(command.Parameters)
        End Sub

        Public ReadOnly Property Parameters As SqlParameterCollection
            Get
                Return _parameters
            End Get
        End Property

        Public Property CommandType As CommandType Implements IDbCommand.CommandType
            Get
                Return command.CommandType
            End Get
            Set(ByVal value As CommandType)
                command.CommandType = value
            End Set
        End Property

        Public Property CommandText As String Implements IDbCommand.CommandText
            Get
                Return command.CommandText
            End Get
            Set(ByVal value As String)
                command.CommandText = value
            End Set
        End Property

        Public Function ExecuteNonQuery() As Integer Implements IDbCommand.ExecuteNonQuery
            ' Unlike SqlClient's command, every execution first runs Prepare. Prepare writes the
            ' rewritten text back into CommandText and, for a procedure, adds the missing
            ' parameters to the command, so CommandText read after a call is in MariaDB's form.
            Prepare()
            Return command.ExecuteNonQuery()
        End Function

        Public Function ExecuteReader() As SqlDataReader
            Return ExecuteReader(CommandBehavior.Default)
        End Function

        Public Function ExecuteReader(ByVal behavior As CommandBehavior) As SqlDataReader
            Prepare()
            Return New SqlDataReader(command.ExecuteReader(behavior))
        End Function

        Public Function ExecuteScalar() As Object Implements IDbCommand.ExecuteScalar
            Prepare()
            Return command.ExecuteScalar()
        End Function

        ''' <summary>
        ''' A procedure parameter the caller leaves out (SQL Server's declared default) is sent as NULL,
        ''' because MariaDB has no parameter defaults. Text gets MariaDB's forms of (NOLOCK), GETDATE(),
        ''' dbo., 'True'/'False' against a bit and a leading SELECT TOP n.
        ''' </summary>
        Private Sub Prepare()
            If command.CommandType = CommandType.StoredProcedure Then
                Dim declared As New MySqlCommand(command.CommandText, command.Connection) With {.CommandType = CommandType.StoredProcedure}
                MySqlCommandBuilder.DeriveParameters(declared)
                For Each p As MySqlParameter In declared.Parameters
                    If Not command.Parameters.Contains(p.ParameterName) Then command.Parameters.AddWithValue(p.ParameterName, DBNull.Value)
                Next
            ElseIf command.CommandType = CommandType.Text Then
                Dim sql As String = Regex.Replace(command.CommandText, "\s*\(NOLOCK\)", "", RegexOptions.IgnoreCase)
                sql = Regex.Replace(sql, "\bGETDATE\(\)", "NOW()", RegexOptions.IgnoreCase)
                sql = Regex.Replace(sql, "\bdbo\.", "", RegexOptions.IgnoreCase)
                sql = Regex.Replace(sql, "'True'", "1", RegexOptions.IgnoreCase)
                sql = Regex.Replace(sql, "'False'", "0", RegexOptions.IgnoreCase)
                Dim top As Match = Regex.Match(sql, "^\s*SELECT\s+TOP\s+(\d+)\s", RegexOptions.IgnoreCase)
                ' SqlClient would send TOP unchanged. Here it becomes a trailing LIMIT, so SELECT
                ' TOP 5 * FROM t WHERE x=1 turns into SELECT * FROM t WHERE x=1 LIMIT 5.
                If top.Success Then sql = "SELECT " & sql.Substring(top.Length) & " LIMIT " & top.Groups(1).Value
                command.CommandText = sql
            End If
        End Sub

#Region " IDbCommand members the providers reach only through the interface "

        Private ReadOnly Property IDbCommand_Parameters As IDataParameterCollection Implements IDbCommand.Parameters
            Get
                ' Through IDbCommand this gives MySqlConnector's collection, where SqlClient gives
                ' its SqlParameterCollection. Parameters added this way are not found by Item on
                ' Parameters.
                Return command.Parameters
            End Get
        End Property

        Private Function IDbCommand_ExecuteReader() As IDataReader Implements IDbCommand.ExecuteReader
            Return ExecuteReader()
        End Function

        Private Function IDbCommand_ExecuteReader(ByVal behavior As CommandBehavior) As IDataReader Implements IDbCommand.ExecuteReader
            Return ExecuteReader(behavior)
        End Function

        Private Property IDbCommand_Connection As IDbConnection Implements IDbCommand.Connection
            Get
                Return command.Connection
            End Get
            Set(ByVal value As IDbConnection)
                command.Connection = CType(value, MySqlConnection)
            End Set
        End Property

        Private Property IDbCommand_Transaction As IDbTransaction Implements IDbCommand.Transaction
            Get
                Return command.Transaction
            End Get
            Set(ByVal value As IDbTransaction)
                command.Transaction = CType(value, MySqlTransaction)
            End Set
        End Property

        Private Property IDbCommand_CommandTimeout As Integer Implements IDbCommand.CommandTimeout
            Get
                Return command.CommandTimeout
            End Get
            Set(ByVal value As Integer)
                command.CommandTimeout = value
            End Set
        End Property

        Private Property IDbCommand_UpdatedRowSource As UpdateRowSource Implements IDbCommand.UpdatedRowSource
            Get
                Return command.UpdatedRowSource
            End Get
            Set(ByVal value As UpdateRowSource)
                command.UpdatedRowSource = value
            End Set
        End Property

        Private Sub IDbCommand_Prepare() Implements IDbCommand.Prepare
            command.Prepare()
        End Sub

        Private Sub IDbCommand_Cancel() Implements IDbCommand.Cancel
            command.Cancel()
        End Sub

        Private Function IDbCommand_CreateParameter() As IDbDataParameter Implements IDbCommand.CreateParameter
            Return command.CreateParameter()
        End Function

        Private Sub IDbCommand_Dispose() Implements IDisposable.Dispose
            command.Dispose()
        End Sub

#End Region

    End Class

End Namespace

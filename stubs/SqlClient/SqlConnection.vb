' Stand-in: System.Data.SqlClient.SqlConnection for MariaDB, handing on to MySqlConnector's
' MySqlConnection (SQL Server can't be had here). Only the members the providers call.
Imports MySqlConnector

Namespace Global.System.Data.SqlClient

    ''' <summary>
    ''' A connection to MariaDB under the SqlClient name; the connection string is MySqlConnector's.
    ''' </summary>
    Public Class SqlConnection
        Implements IDisposable

        Friend ReadOnly connection As MySqlConnection

        Public Sub New(ByVal connectionString As String)
            connection = New MySqlConnection(connectionString)
        End Sub

        Public Sub Open()
            connection.Open()
        End Sub

        ''' <summary>
        ''' Closes the connection, and with it a reader left open on it.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            connection.Dispose()
        End Sub

    End Class

End Namespace

Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Configuration
Imports System.Web.Caching
Imports System.Xml.Serialization

Namespace DAL
    ''' <summary>
    ''' Use this class as a base class for data managers that access a data base.
    ''' This class provides useful methods to wrap command executions, connections, resultset, conversions etc.
    ''' </summary>
    ''' <remarks></remarks>
    Public MustInherit Class DataAccess
        Inherits DataObject


        ''' <summary>
        ''' Executes the command text against the database and returns the number of rows affected
        ''' </summary>
        ''' <param name="cmd"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides Function ExecuteNonQuery(ByVal cmd As System.Data.IDbCommand) As Integer
            ' Returns -1 for statements that report no row count, such as SELECT.
            Return cmd.ExecuteNonQuery()
        End Function
        ''' <summary>
        ''' Executes the command and returns the resulting data reader
        ''' </summary>
        ''' <param name="cmd"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides Function ExecuteReader(ByVal cmd As System.Data.IDbCommand) As System.Data.IDataReader
            ' With CommandBehavior.Default, disposing the reader leaves the connection open, so
            ' the caller must close it.
            Return Me.ExecuteReader(cmd, CommandBehavior.Default)
        End Function
        ''' <summary>
        ''' Executes the command with the specified behavior and returns the resulting data reader
        ''' </summary>
        ''' <param name="cmd"></param>
        ''' <param name="behavior"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides Function ExecuteReader(ByVal cmd As System.Data.IDbCommand, ByVal behavior As System.Data.CommandBehavior) As System.Data.IDataReader
            ' The command must already have an open connection, because nothing here opens or
            ' closes it. Pass CommandBehavior.CloseConnection to tie the connection's lifetime to
            ' the reader.
            Return cmd.ExecuteReader(behavior)
        End Function
        ''' <summary>
        ''' Executes the command against ther database and returns the first non null value in the result set
        ''' </summary>
        ''' <param name="cmd"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides Function ExecuteScalar(ByVal cmd As System.Data.IDbCommand) As Object
            ' Returns the first column of the first row. The result is Nothing when there are no
            ' rows and DBNull when that cell is null.
            Return cmd.ExecuteScalar()
        End Function
    End Class
End Namespace

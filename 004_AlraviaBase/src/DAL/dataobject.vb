Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Configuration
Imports System.Web.Caching
Imports System.Xml.Serialization

Namespace DAL
    ''' <summary>
    ''' This is the base class for any methods that will interacts with data.
    ''' This class provides useful methods to wrap command executions, connections, resultset, conversions etc.
    ''' </summary>
    ''' <remarks></remarks>
    Public MustInherit Class DataObject

        ''' <summary>
        ''' Defaults: empty connection string, caching on, and duration 0.
        ''' </summary>
        Protected Property ConnectionString As String = ""
        Protected Property EnableCaching As Boolean = True
        Protected Property CacheDuration As Integer = 0


        ''' <summary>
        ''' Executes the command text against the database and returns the number of rows affected
        ''' </summary>
        ''' <param name="cmd"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected MustOverride Function ExecuteNonQuery(ByVal cmd As IDbCommand) As Integer
        ''' <summary>
        ''' Executes the command and returns the resulting data reader
        ''' </summary>
        ''' <param name="cmd"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected MustOverride Function ExecuteReader(ByVal cmd As IDbCommand) As IDataReader
        ''' <summary>
        ''' Executes the command with the specified behavior and returns the resulting data reader
        ''' </summary>
        ''' <param name="cmd"></param>
        ''' <param name="behavior"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected MustOverride Function ExecuteReader(ByVal cmd As IDbCommand, ByVal behavior As CommandBehavior) As IDataReader
        ''' <summary>
        ''' Executes the command against ther database and returns the first non null value in the result set
        ''' </summary>
        ''' <param name="cmd"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected MustOverride Function ExecuteScalar(ByVal cmd As IDbCommand) As Object

        Protected ReadOnly Property Cache() As Cache
            Get
                ' Only valid during an HTTP request. Outside one, HttpContext.Current is Nothing
                ' and this throws.
                Return HttpContext.Current.Cache
            End Get
        End Property
        ' Conversions
        Protected Shared Function ConvertBooleanToBit(ByVal val As Boolean) As Integer
            ' Matches the 1/0 form of a SQL bit column.
            If val Then
                Return 1
            Else
                Return 0
            End If
        End Function
        Protected Shared Function ConvertDBNullToString(ByVal dbval As Object) As String
            If IsDBNull(dbval) Then
                Return String.Empty
            End If
            ' A non-string value goes through VB conversion rules; for example, the integer 5
            ' becomes "5".
            Return dbval
        End Function
        Protected Shared Function ConvertDBNullToZeroDouble(ByVal dbval As Object) As Double
            If IsDBNull(dbval) Then
                Return 0D
            End If
            Return dbval
        End Function
        Protected Shared Function ConvertDBNullToZeroInteger(ByVal dbval As Object) As Integer
            If IsDBNull(dbval) Then
                Return 0
            End If
            ' Relies on implicit conversion. A Double 2.5 becomes 2 (banker's rounding), and a
            ' non-numeric value throws InvalidCastException.
            Return dbval
        End Function
        Protected Shared Function ConvertDBNullToZeroLong(ByVal dbval As Object) As Long
            If IsDBNull(dbval) Then
                Return 0
            End If
            Return dbval
        End Function
        Protected Shared Function ConvertZeroIntegerToDBNull(ByVal appVal As Integer) As Object
            ' Zero counts as "no value", so a real 0 is stored as NULL. The same rule applies to
            ' the Long and Double versions.
            If appVal = 0 Then
                Return DBNull.Value
            End If
            Return appVal
        End Function
        Protected Shared Function ConvertZeroLongToDBNull(ByVal appVal As Long) As Object
            If appVal = 0 Then
                Return DBNull.Value
            End If
            Return appVal
        End Function
        Protected Shared Function ConvertZeroDoubleToDBNull(ByVal appVal As Double) As Object
            If appVal = 0 Then
                Return DBNull.Value
            End If
            Return appVal
        End Function
        Protected Shared Function ConvertEmptyStringToDBNull(ByVal appVal As String) As Object
            ' Both Nothing and "" become NULL.
            If String.IsNullOrEmpty(appVal) Then
                Return DBNull.Value
            End If
            Return appVal
        End Function
        Protected Shared Function ConvertDefaultDateTimeToDBNull(ByVal appVal As Date) As Object
            ' A Date compared to Nothing tests for Date.MinValue, the default of a Date.
            If appVal = Nothing Then
                Return DBNull.Value
            End If
            Return appVal
        End Function
        Protected Shared Function ConvertDBNullToDateTime(ByVal dbVal As Object) As Date
            If IsDBNull(dbVal) Then
                ' DBNull becomes Date.MinValue, which ConvertDefaultDateTimeToDBNull turns back
                ' into NULL.
                Return Nothing
            End If
            Return dbVal
        End Function
        Public Shared Function ConvertDateTimeMinValueToSqlDateMinValue(ByVal value As Date) As Date
            If value = Date.MinValue Then
                ' SQL Server datetime cannot hold years before 1753, so MinValue maps to the
                ' earliest value it accepts. This string reads the same in month-first and
                ' day-first cultures.
                Return Date.Parse("1/1/1753")
            End If
            Return value
        End Function
    End Class

    ''' <summary>
    ''' Audit fields shared by detail records.
    ''' </summary>
    Public MustInherit Class DetailsBase
        Property created_date As DateTime
        Property last_modified_date As DateTime
        Property last_modified_by As String
    End Class
End Namespace

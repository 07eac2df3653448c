' Stand-in: System.Data.SqlClient.SqlDataReader for MariaDB, handing on to MySqlConnector's
' MySqlDataReader (SQL Server can't be had here). The providers cast what IDbCommand.ExecuteReader
' returns to this type, and the mappers and DataSet.Load read it as an IDataReader, so it hands on
' every IDataReader member.
Imports MySqlConnector

Namespace Global.System.Data.SqlClient

    ''' <summary>
    ''' A forward-only reader under the SqlClient name.
    ''' </summary>
    Public Class SqlDataReader
        Implements IDataReader

        Private ReadOnly reader As MySqlDataReader

        Friend Sub New(ByVal reader As MySqlDataReader)
            Me.reader = reader
        End Sub

        Public Function Read() As Boolean Implements IDataReader.Read
            Return reader.Read()
        End Function

        Default Public ReadOnly Property Item(ByVal name As String) As Object Implements IDataRecord.Item
            Get
                Return reader(name)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal i As Integer) As Object Implements IDataRecord.Item
            Get
                Return reader(i)
            End Get
        End Property

        Public ReadOnly Property FieldCount As Integer Implements IDataRecord.FieldCount
            Get
                Return reader.FieldCount
            End Get
        End Property

        Public ReadOnly Property Depth As Integer Implements IDataReader.Depth
            Get
                Return reader.Depth
            End Get
        End Property

        Public ReadOnly Property IsClosed As Boolean Implements IDataReader.IsClosed
            Get
                Return reader.IsClosed
            End Get
        End Property

        Public ReadOnly Property RecordsAffected As Integer Implements IDataReader.RecordsAffected
            Get
                Return reader.RecordsAffected
            End Get
        End Property

        Public Sub Close() Implements IDataReader.Close
            reader.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            reader.Dispose()
        End Sub

        Public Function NextResult() As Boolean Implements IDataReader.NextResult
            Return reader.NextResult()
        End Function

        Public Function GetSchemaTable() As DataTable Implements IDataReader.GetSchemaTable
            Return reader.GetSchemaTable()
        End Function

        Public Function GetName(ByVal i As Integer) As String Implements IDataRecord.GetName
            Return reader.GetName(i)
        End Function

        Public Function GetOrdinal(ByVal name As String) As Integer Implements IDataRecord.GetOrdinal
            Return reader.GetOrdinal(name)
        End Function

        ''' <summary>
        ''' Gives the type name MySqlConnector reports for the MariaDB column, where SqlClient gives
        ''' SQL Server's names such as nvarchar.
        ''' </summary>
        Public Function GetDataTypeName(ByVal i As Integer) As String Implements IDataRecord.GetDataTypeName
            Return reader.GetDataTypeName(i)
        End Function

        Public Function GetFieldType(ByVal i As Integer) As Type Implements IDataRecord.GetFieldType
            Return reader.GetFieldType(i)
        End Function

        Public Function GetValue(ByVal i As Integer) As Object Implements IDataRecord.GetValue
            Return reader.GetValue(i)
        End Function

        Public Function GetValues(ByVal values As Object()) As Integer Implements IDataRecord.GetValues
            Return reader.GetValues(values)
        End Function

        Public Function IsDBNull(ByVal i As Integer) As Boolean Implements IDataRecord.IsDBNull
            Return reader.IsDBNull(i)
        End Function

        Public Function GetBoolean(ByVal i As Integer) As Boolean Implements IDataRecord.GetBoolean
            Return reader.GetBoolean(i)
        End Function

        Public Function GetByte(ByVal i As Integer) As Byte Implements IDataRecord.GetByte
            Return reader.GetByte(i)
        End Function

        Public Function GetBytes(ByVal i As Integer, ByVal fieldOffset As Long, ByVal buffer As Byte(), ByVal bufferoffset As Integer, ByVal length As Integer) As Long Implements IDataRecord.GetBytes
            Return reader.GetBytes(i, fieldOffset, buffer, bufferoffset, length)
        End Function

        Public Function GetChar(ByVal i As Integer) As Char Implements IDataRecord.GetChar
            Return reader.GetChar(i)
        End Function

        Public Function GetChars(ByVal i As Integer, ByVal fieldoffset As Long, ByVal buffer As Char(), ByVal bufferoffset As Integer, ByVal length As Integer) As Long Implements IDataRecord.GetChars
            Return reader.GetChars(i, fieldoffset, buffer, bufferoffset, length)
        End Function

        Public Function GetData(ByVal i As Integer) As IDataReader Implements IDataRecord.GetData
            Return CType(reader, IDataRecord).GetData(i)
        End Function

        Public Function GetDateTime(ByVal i As Integer) As Date Implements IDataRecord.GetDateTime
            Return reader.GetDateTime(i)
        End Function

        Public Function GetDecimal(ByVal i As Integer) As Decimal Implements IDataRecord.GetDecimal
            Return reader.GetDecimal(i)
        End Function

        Public Function GetDouble(ByVal i As Integer) As Double Implements IDataRecord.GetDouble
            Return reader.GetDouble(i)
        End Function

        Public Function GetFloat(ByVal i As Integer) As Single Implements IDataRecord.GetFloat
            Return reader.GetFloat(i)
        End Function

        Public Function GetGuid(ByVal i As Integer) As Guid Implements IDataRecord.GetGuid
            Return reader.GetGuid(i)
        End Function

        Public Function GetInt16(ByVal i As Integer) As Short Implements IDataRecord.GetInt16
            Return reader.GetInt16(i)
        End Function

        Public Function GetInt32(ByVal i As Integer) As Integer Implements IDataRecord.GetInt32
            Return reader.GetInt32(i)
        End Function

        Public Function GetInt64(ByVal i As Integer) As Long Implements IDataRecord.GetInt64
            Return reader.GetInt64(i)
        End Function

        Public Function GetString(ByVal i As Integer) As String Implements IDataRecord.GetString
            Return reader.GetString(i)
        End Function

    End Class

End Namespace

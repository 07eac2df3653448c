' Stand-in: System.Data.SqlClient.SqlParameter and SqlParameterCollection for MariaDB, handing on
' to MySqlConnector's MySqlParameter (SQL Server can't be had here). Only the members the
' providers call.
Imports MySqlConnector

Namespace Global.System.Data.SqlClient

    ''' <summary>
    ''' A parameter under the SqlClient name, holding the MySqlParameter that is sent.
    ''' </summary>
    Public Class SqlParameter

        Friend ReadOnly parameter As MySqlParameter

        Public Sub New(ByVal parameterName As String, ByVal dbType As SqlDbType)
            Me.New(parameterName, dbType, 0)
        End Sub

        Public Sub New(ByVal parameterName As String, ByVal dbType As SqlDbType, ByVal size As Integer)
            parameter = New MySqlParameter(parameterName, ToMySqlDbType(dbType), size)
            parameter.Value = DBNull.Value
        End Sub

        ''' <summary>
        ''' Nothing is sent as NULL: SQL Server would leave the parameter out, but MariaDB needs every
        ''' declared procedure parameter. A string longer than the given size is cut to it, as
        ''' SqlClient does.
        ''' </summary>
        Public Property Value As Object
            Get
                Return parameter.Value
            End Get
            Set(ByVal value As Object)
                If parameter.Size > 0 AndAlso TypeOf value Is String AndAlso CStr(value).Length > parameter.Size Then
                    value = CStr(value).Substring(0, parameter.Size)
                End If
                parameter.Value = If(value, DBNull.Value)
            End Set
        End Property

        Public Property Direction As ParameterDirection
            Get
                Return parameter.Direction
            End Get
            Set(ByVal value As ParameterDirection)
                parameter.Direction = value
            End Set
        End Property

        Private Shared Function ToMySqlDbType(ByVal dbType As SqlDbType) As MySqlDbType
            Select Case dbType
                Case SqlDbType.Int
                    Return MySqlDbType.Int32
                Case SqlDbType.Bit
                    Return MySqlDbType.Bool
                Case SqlDbType.DateTime
                    Return MySqlDbType.DateTime
                Case SqlDbType.Decimal
                    Return MySqlDbType.Decimal
                Case SqlDbType.UniqueIdentifier
                    Return MySqlDbType.Guid
                Case SqlDbType.NText
                    Return MySqlDbType.LongText
                Case Else
                    ' NVarChar, NChar and Char
                    Return MySqlDbType.VarChar
            End Select
        End Function

    End Class

    ''' <summary>
    ''' The parameters of a SqlCommand; each one added is also added to the MySqlCommand.
    ''' </summary>
    Public Class SqlParameterCollection

        Private ReadOnly parameters As MySqlParameterCollection
        Private ReadOnly items As New List(Of SqlParameter)

        Friend Sub New(ByVal parameters As MySqlParameterCollection)
            Me.parameters = parameters
        End Sub

        Public Function Add(ByVal parameterName As String, ByVal dbType As SqlDbType) As SqlParameter
            Return Add(New SqlParameter(parameterName, dbType))
        End Function

        Public Function Add(ByVal parameterName As String, ByVal dbType As SqlDbType, ByVal size As Integer) As SqlParameter
            Return Add(New SqlParameter(parameterName, dbType, size))
        End Function

        Public Sub AddRange(ByVal values As SqlParameter())
            For Each p As SqlParameter In values
                Add(p)
            Next
        End Sub

        Private Function Add(ByVal p As SqlParameter) As SqlParameter
            items.Add(p)
            parameters.Add(p.parameter)
            Return p
        End Function

        Default Public ReadOnly Property Item(ByVal parameterName As String) As SqlParameter
            Get
                Return items.Find(Function(p) String.Equals(p.parameter.ParameterName, parameterName, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property

    End Class

End Namespace

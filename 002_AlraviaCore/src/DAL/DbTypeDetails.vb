' Pairs an integer id with a name and the audit values held by DetailsBase; the constructor copies
' each argument unchanged.
Namespace DAL

    Public Class DbTypeDetails
        Inherits Alravia.Base.DAL.DetailsBase

        Public Sub New(ByVal id As Integer, _
                       ByVal Name As String, _
                       ByVal created_date As DateTime, _
                       ByVal last_modified_date As DateTime, _
                       ByVal last_modified_by As String)

            Me.id = id
            Me.Name = Name
            Me.created_date = created_date
            Me.last_modified_date = last_modified_date
            Me.last_modified_by = last_modified_by

        End Sub

        ''' <summary>
        ''' Named plain id, unlike the prefixed keys of the other classes.
        ''' </summary>
        Public Property id As Integer

        Public Property Name As String

    End Class

End Namespace

' Holds a group's group_id, root_id, name and description, plus the audit values kept in
' DetailsBase.
Imports Alravia.Base
Imports Alravia.Base.DAL

Namespace DAL

    Public Class GroupDetails
        Inherits DetailsBase

        ''' <summary>
        ''' Every argument is required and copied as is; Name and Description may be Nothing, since
        ''' no check is made.
        ''' </summary>
        Public Sub New(ByVal group_id As Integer, _
                       ByVal root_id As Integer, _
                       ByVal Name As String, _
                       ByVal Description As String, _
                       ByVal created_date As DateTime, _
                       ByVal last_modified_date As DateTime, _
                       ByVal last_modified_by As String)

            Me.group_id = group_id
            Me.root_id = root_id
            Me.Name = Name
            Me.Description = Description
            Me.created_date = created_date
            Me.last_modified_date = last_modified_date
            Me.last_modified_by = last_modified_by

        End Sub

        ''' <summary>
        ''' Always supplied by the caller; nothing here generates it.
        ''' </summary>
        Public Property group_id As Integer

        Public Property root_id As Integer

        Public Property Name As String

        Public Property Description As String

    End Class

End Namespace

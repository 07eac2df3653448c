' Holds a control type's id, name and description plus its own audit fields. Unlike the other
' classes here, it does not inherit DetailsBase, so it declares created_date, last_modified_date
' and last_modified_by itself.
Imports Alravia.Base
Imports Alravia.Base.DAL

Namespace DAL

    Public Class ControlTypeDetails

        Public Sub New(ByVal control_type_id As Integer, _
                       ByVal Name As String, _
                       ByVal Description As String, _
                       ByVal created_date As DateTime, _
                       ByVal last_modified_date As DateTime, _
                       ByVal last_modified_by As String)

            Me.control_type_id = control_type_id
            Me.Name = Name
            Me.Description = Description
            Me.created_date = created_date
            Me.last_modified_date = last_modified_date
            Me.last_modified_by = last_modified_by

        End Sub

        Public Property control_type_id As Integer

        Public Property Name As String

        Public Property Description As String

        ''' <summary>
        ''' These three properties have the same names as the inherited ones the other classes set.
        ''' This type is still not a DetailsBase and cannot be passed where one is expected.
        ''' </summary>
        Public Property created_date As DateTime

        Public Property last_modified_date As DateTime

        Public Property last_modified_by As String

    End Class

End Namespace

' Holds one domain_name tied to a root_id, a primary_domain flag and the inherited audit values,
' all copied unchanged by the constructor.
Namespace DAL

    Public Class DomainDetails
        Inherits Alravia.Base.DAL.DetailsBase

        Public Sub New(ByVal domain_id As Integer, _
                       ByVal root_id As Integer, _
                       ByVal domain_name As String, _
                       ByVal primary_domain As Boolean, _
                       ByVal created_date As DateTime, _
                       ByVal last_modified_date As DateTime, _
                       ByVal last_modified_by As String)

            Me.domain_id = domain_id
            Me.root_id = root_id
            Me.domain_name = domain_name
            Me.primary_domain = primary_domain
            Me.created_date = created_date
            Me.last_modified_date = last_modified_date
            Me.last_modified_by = last_modified_by

        End Sub

        Public Property domain_id As Integer

        Public Property root_id As Integer

        ''' <summary>
        ''' Stored exactly as passed, with no trimming or case normalisation.
        ''' </summary>
        Public Property domain_name As String

        ''' <summary>
        ''' This is only a stored flag; nothing here keeps it unique per root_id.
        ''' </summary>
        Public Property primary_domain As Boolean

    End Class

End Namespace

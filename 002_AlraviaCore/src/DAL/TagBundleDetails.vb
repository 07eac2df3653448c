' Holds a tag bundle's bundle_id, root_id and name, plus audit values inherited from DetailsBase;
' the constructor copies each argument unchanged.
Imports Alravia.Base
Imports Alravia.Base.DAL

Namespace DAL

    Public Class TagBundleDetails
        Inherits DetailsBase

        Public Sub New(ByVal bundle_id As Integer, _
                       ByVal root_id As Integer, _
                       ByVal Name As String, _
                       ByVal created_date As DateTime, _
                       ByVal last_modified_date As DateTime, _
                       ByVal last_modified_by As String)

            Me.bundle_id = bundle_id
            Me.root_id = root_id
            Me.Name = Name
            Me.created_date = created_date
            Me.last_modified_date = last_modified_date
            Me.last_modified_by = last_modified_by

        End Sub

        ''' <summary>
        ''' Always supplied by the caller; nothing here generates it.
        ''' </summary>
        Public Property bundle_id As Integer

        Public Property root_id As Integer

        ''' <summary>
        ''' Not checked for Nothing or for uniqueness within a root_id.
        ''' </summary>
        Public Property Name As String

    End Class

End Namespace

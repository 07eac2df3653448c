' Holds one tag: its tag_id, root_id, bundle_id, name, a used_by_code flag and a count, with audit
' values from DetailsBase. The constructor copies all of them unchanged.
Imports Alravia.Base
Imports Alravia.Base.DAL

Namespace DAL

    Public Class TagDetails
        Inherits DetailsBase

        Public Sub New(ByVal tag_id As Integer, _
                       ByVal root_id As Integer, _
                       ByVal bundle_id As Integer, _
                       ByVal Name As String, _
                       ByVal used_by_code As Boolean, _
                       ByVal count As Integer, _
                       ByVal created_date As DateTime, _
                       ByVal last_modified_date As DateTime, _
                       ByVal last_modified_by As String)

            Me.tag_id = tag_id
            Me.root_id = root_id
            Me.bundle_id = bundle_id
            Me.Name = Name
            Me.used_by_code = used_by_code
            Me.count = count
            Me.created_date = created_date
            Me.last_modified_date = last_modified_date
            Me.last_modified_by = last_modified_by

        End Sub

        Public Property tag_id As Integer

        Public Property root_id As Integer

        ''' <summary>
        ''' Nothing here checks that the bundle shares this tag's root_id.
        ''' </summary>
        Public Property bundle_id As Integer

        Public Property Name As String

        Public Property used_by_code As Boolean

        ''' <summary>
        ''' Stored as passed rather than computed, and nothing here updates it afterwards. Any
        ''' Integer, including a negative one, is accepted.
        ''' </summary>
        Public Property count As Integer

    End Class

End Namespace

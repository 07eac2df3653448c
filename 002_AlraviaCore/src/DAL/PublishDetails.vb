' Holds one publish entry: its publish_id, root_id, publish_date, a publish_type string and
' header_includes text, plus DetailsBase audit values. The constructor copies all of them
' unchanged.
Namespace DAL

    Public Class PublishDetails
        Inherits Alravia.Base.DAL.DetailsBase

        Public Sub New(ByVal publish_id As Integer, _
                       ByVal root_id As Integer, _
                       ByVal publish_date As DateTime, _
                       ByVal publish_type As String, _
                       ByVal header_includes As String, _
                       ByVal created_date As DateTime, _
                       ByVal last_modified_date As DateTime, _
                       ByVal last_modified_by As String)

            Me.publish_id = publish_id
            Me.root_id = root_id
            Me.publish_date = publish_date
            Me.publish_type = publish_type
            Me.header_includes = header_includes
            Me.created_date = created_date
            Me.last_modified_date = last_modified_date
            Me.last_modified_by = last_modified_by

        End Sub

        Public Property publish_id As Integer

        Public Property root_id As Integer

        ''' <summary>
        ''' Separate from the inherited created_date; the caller supplies both, and nothing here
        ''' orders them.
        ''' </summary>
        Public Property publish_date As DateTime

        ''' <summary>
        ''' Free string; no fixed set of allowed values is enforced here.
        ''' </summary>
        Public Property publish_type As String

        Public Property header_includes As String

    End Class

End Namespace

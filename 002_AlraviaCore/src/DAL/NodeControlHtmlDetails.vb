' Holds the content_html string for one node_control_id, along with the audit values inherited
' from DetailsBase.
Imports Alravia.Base
Imports Alravia.Base.DAL

Namespace DAL

    Public Class NodeControlHtmlDetails
        Inherits DetailsBase

        Public Sub New(ByVal node_control_id As Integer, _
                       ByVal content_html As String, _
                       ByVal created_date As DateTime, _
                       ByVal last_modified_date As DateTime, _
                       ByVal last_modified_by As String)

            Me.node_control_id = node_control_id
            Me.content_html = content_html
            Me.created_date = created_date
            Me.last_modified_date = last_modified_date
            Me.last_modified_by = last_modified_by

        End Sub

        Public Property node_control_id As Integer

        ''' <summary>
        ''' Stored exactly as passed, with no encoding or length check.
        ''' </summary>
        Public Property content_html As String

    End Class

End Namespace

' Holds a theme's theme_id, root_id and name, plus audit values inherited from DetailsBase.
Namespace DAL

    Public Class ThemeDetails
        Inherits Alravia.Base.DAL.DetailsBase

        Public Sub New(ByVal theme_id As Integer, _
                       ByVal root_id As Integer, _
                       ByVal Name As String, _
                       ByVal created_date As DateTime, _
                       ByVal last_modified_date As DateTime, _
                       ByVal last_modified_by As String)

            Me.theme_id = theme_id
            Me.root_id = root_id
            ' The parameter Name fills the property name; because VB identifiers are
            ' case-insensitive, Me. is the only thing separating them.
            Me.name = Name
            Me.created_date = created_date
            Me.last_modified_date = last_modified_date
            Me.last_modified_by = last_modified_by

        End Sub

        ''' <summary>
        ''' Always supplied by the caller; nothing here generates it.
        ''' </summary>
        Public Property theme_id As Integer

        Public Property root_id As Integer

        Public Property name As String

    End Class

End Namespace

' Holds a master template's id, root_id, name and master_virtual_path string, with audit values
' from DetailsBase. Each constructor argument is stored unchanged.
Imports Alravia.Base
Imports Alravia.Base.DAL

Namespace DAL

    Public Class MasterTemplateDetails
        Inherits DetailsBase

        Public Sub New(ByVal master_template_id As Integer, _
                       ByVal root_id As Integer, _
                       ByVal Name As String, _
                       ByVal master_virtual_path As String, _
                       ByVal created_date As DateTime, _
                       ByVal last_modified_date As DateTime, _
                       ByVal last_modified_by As String)

            Me.master_template_id = master_template_id
            Me.root_id = root_id
            Me.Name = Name
            Me.master_virtual_path = master_virtual_path
            Me.created_date = created_date
            Me.last_modified_date = last_modified_date
            Me.last_modified_by = last_modified_by

        End Sub

        Public Property master_template_id As Integer

        Public Property root_id As Integer

        Public Property Name As String

        ''' <summary>
        ''' Kept as a raw string; the constructor neither checks nor resolves the path, so a bad
        ''' value shows up only where it is used.
        ''' </summary>
        Public Property master_virtual_path As String

    End Class

End Namespace

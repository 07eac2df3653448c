' Holds one control's values as a plain data object that inherits DetailsBase. The constructor
' copies each argument into its property. created_date, last_modified_date and last_modified_by go
' into inherited members, since this class does not declare them.
Imports Alravia.Base
Imports Alravia.Base.DAL

Namespace DAL

    Public Class ControlDetails
        Inherits DetailsBase

        ''' <summary>
        ''' VB identifiers are case-insensitive, so Me. is what separates each property from the
        ''' parameter of the same name. Without it, a line such as Name = Name would assign the
        ''' parameter to itself and leave the property unset.
        ''' </summary>
        Public Sub New(ByVal control_id As Integer, _
                       ByVal component_id As Integer, _
                       ByVal root_id As Integer, _
                       ByVal Name As String, _
                       ByVal ascx_source As String, _
                       ByVal ascx_source_editor As String, _
                       ByVal has_editor As Boolean, _
                       ByVal created_date As DateTime, _
                       ByVal last_modified_date As DateTime, _
                       ByVal last_modified_by As String)

            Me.control_id = control_id
            Me.component_id = component_id
            Me.root_id = root_id
            Me.Name = Name
            Me.ascx_source = ascx_source
            Me.ascx_source_editor = ascx_source_editor
            Me.has_editor = has_editor
            Me.created_date = created_date
            Me.last_modified_date = last_modified_date
            Me.last_modified_by = last_modified_by

        End Sub

        Public Property control_id As Integer

        Public Property component_id As Integer

        Public Property root_id As Integer

        Public Property Name As String

        Public Property ascx_source As String

        ''' <summary>
        ''' No check ties this to has_editor; either can be set without the other.
        ''' </summary>
        Public Property ascx_source_editor As String

        Public Property has_editor As Boolean

    End Class

End Namespace

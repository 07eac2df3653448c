' Holds one task tied to a publish_id, made of a task string and its parameter_list string, with
' audit values from DetailsBase.
Namespace DAL

    Public Class PublishTaskDetails
        Inherits Alravia.Base.DAL.DetailsBase

        Public Sub New(ByVal publish_task_id As Integer, _
                       ByVal publish_id As Integer, _
                       ByVal task As String, _
                       ByVal parameter_list As String, _
                       ByVal created_date As DateTime, _
                       ByVal last_modified_date As DateTime, _
                       ByVal last_modified_by As String)

            Me.publish_task_id = publish_task_id
            Me.publish_id = publish_id
            Me.task = task
            Me.parameter_list = parameter_list
            Me.created_date = created_date
            Me.last_modified_date = last_modified_date
            Me.last_modified_by = last_modified_by

        End Sub

        Public Property publish_task_id As Integer

        ''' <summary>
        ''' Stored id only; nothing here checks it against any PublishDetails.
        ''' </summary>
        Public Property publish_id As Integer

        Public Property task As String

        ''' <summary>
        ''' A single String; splitting it into separate parameters, and whatever format that needs,
        ''' is left to the code that reads it.
        ''' </summary>
        Public Property parameter_list As String

    End Class

End Namespace

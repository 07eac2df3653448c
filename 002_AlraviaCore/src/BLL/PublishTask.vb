' Business object for a publish task, which is a named action queued against a publish, with its
' arguments stored as one comma-separated "key=value" string. The shared Get methods read rows
' through CoreProvider.Publish and turn each PublishTaskDetails into a PublishTask. They keep the
' result in the BizObject cache under keys that all start with "publishtask_publishtask", and
' insert, update and delete pass that prefix to PurgeCacheItems. The parameter helpers reparse
' parameter_list into a dictionary on every call, and the ones that change it rebuild the string
' and save the task at once. Execute turns the task name into a change on a Node and saves that
' node.
Imports Alravia.Base
Imports Alravia.Syndication
Imports System.Collections.Generic
Imports System.Web.UI
Imports System.Web.Management
Imports System.Web.UI.HtmlControls
Imports Alravia.Core.DAL


Namespace BLL
    ''' <summary>
    ''' Inherits PublishBase for ProviderSettings and for the created_date, last_modified_date and
    ''' last_modified_by members that New assigns but this class does not declare.
    ''' </summary>
    Public Class PublishTask
        Inherits PublishBase

        ''' <summary>
        ''' The shared methods use this to wrap provider rows. New rows go through InsertPublishTask
        ''' instead, which never builds a PublishTask.
        ''' </summary>
        Public Sub New(ByVal publish_task_id As Integer, ByVal publish_id As Integer, ByVal task As String, ByVal parameter_list As String, ByVal created_date As Datetime, ByVal last_modified_date As Datetime, ByVal last_modified_by As String)
            Me.publish_task_id = publish_task_id
            Me.publish_id = publish_id
            Me.task = task
            Me.parameter_list = parameter_list
            Me.created_date = created_date
            Me.last_modified_date = last_modified_date
            Me.last_modified_by = last_modified_by
        End Sub

        ''' <summary>
        ''' A missing row maps to Nothing, which is returned and still handed to CacheData.
        ''' </summary>
        Public Shared Function GetPublishTask(ByVal publish_task_id As Integer) As PublishTask
            Dim rv As PublishTask
            Dim cacheKey As String = "publishtask_publishtask_" & publish_task_id.ToString

            rv = Nothing
            ' VB's And does not short-circuit, so the cache lookup runs even when caching is
            ' disabled. The cached branch is taken only when both sides are true.
            If PublishBase.ProviderSettings().EnableCaching And BizObject.Cache(cacheKey) IsNot Nothing Then
                'Retrieve the item from the cache
                rv = CType(BizObject.Cache(cacheKey), PublishTask)
            Else
                'Retrieve the item from the data store
                rv = GetPublishTaskFromPublishTaskDetails(CoreProvider.Publish.GetPublishTask(publish_task_id))
                'add the item to the cache
                CacheData(cacheKey, rv)
            End If

            Return rv
        End Function
 
        ''' <summary>
        ''' Scans the tasks of publish_id in provider order and returns the first one whose task
        ''' name equals task and whose paramName value equals paramValue, or Nothing if none does.
        ''' Parsed values are strings, so the comparison is VB's late-bound Object equality against
        ''' string text. Example: a task holding "node_id=12,master_template_id=3" matches paramName
        ''' "node_id" with paramValue "12".
        ''' </summary>
        Public Shared Function GetPublishTaskByTaskNameAndParameter(ByVal publish_id As Integer, ByVal task As String, ByVal paramName As String, ByVal paramValue As Object) As PublishTask
            Dim publishTasks As List(Of PublishTask)
            Dim rv As PublishTask

 
            publishTasks = GetPublishTasks(publish_id)
            rv = Nothing
            Dim i As Integer = 0
            Dim found As Boolean = False
            ' The found flag ends the loop at the first match, so later duplicates are ignored.
            While i < publishTasks.Count And Not found
                ' HasParameter guards the dictionary lookup below, which would throw
                ' KeyNotFoundException for an absent key. With And, HasParameter is also evaluated
                ' on rows whose task name does not match.
                If publishTasks(i).task = task And publishTasks(i).HasParameter(paramName) Then
                    Dim params As Dictionary(Of String, Object) = GetParametersCollectionFromDelimitedParameterString(publishTasks(i).parameter_list)
                    If params(paramName) = paramValue Then
                        found = True
                        rv = publishTasks(i)
                    End If
                End If
                i += 1
            End While

            Return rv
        End Function
 
        ''' <summary>
        ''' Same cache-or-load pattern as GetPublishTask; the list is keyed by publish_id and holds
        ''' one entry per provider row.
        ''' </summary>
        Public Shared Function GetPublishTasks(ByVal publish_id As Integer) As List(Of PublishTask)
            Dim rv As List(Of PublishTask)
            Dim cacheKey As String = "publishtask_publishtasks_" & publish_id.ToString

            rv = Nothing
            If PublishBase.ProviderSettings().EnableCaching And BizObject.Cache(cacheKey) IsNot Nothing Then
                'Retrieve the item from the cache
                rv = CType(BizObject.Cache(cacheKey), List(Of PublishTask))
            Else
                'Retrieve the item from the data store
                rv = GetPublishTaskCollectionFromPublishTaskDetailsList(CoreProvider.Publish.GetPublishTasks(publish_id))
                'add the item to the cache
                CacheData(cacheKey, rv)
            End If

            Return rv
        End Function
 
        Public Shared Function GetPublishTasksByTaskName(ByVal publish_id As Integer, ByVal task As String) As List(Of PublishTask)
            Dim rv As List(Of PublishTask)
            ' The key embeds the raw task string, so names that differ only in case get separate
            ' cache entries.
            Dim cacheKey As String = "publishtask_publishtasks_getpublictaskbytaskname_" & publish_id.ToString & "_" & task
            rv = Nothing
            If PublishBase.ProviderSettings().EnableCaching And BizObject.Cache(cacheKey) IsNot Nothing Then
                'Retrieve the item from the cache
                rv = CType(BizObject.Cache(cacheKey), List(Of PublishTask))
            Else
                'Retrieve the item from the data store
                rv = GetPublishTaskCollectionFromPublishTaskDetailsList(CoreProvider.Publish.GetPublishTasksByTaskName(publish_id, task))
                'add the item to the cache
                CacheData(cacheKey, rv)
            End If

            Return rv
        End Function
 
        ''' <summary>
        ''' Example: node 12 and template 3 are stored as "node_id=12,master_template_id=3". Returns
        ''' whatever InsertPublishTask returns.
        ''' </summary>
        Public Shared Function InsertPublishTask_setmasterpage(ByVal publish_id As Integer, ByVal node_id As Integer, ByVal master_template_id As Integer) As Integer
            Dim task As String = "setmasterpage"
            Dim parameter_list As String = String.Format("node_id={0},master_template_id={1}", node_id, master_template_id)
            Return InsertPublishTask(publish_id, task, parameter_list)
        End Function
 
        Public Shared Function InsertPublishTask_setnodetoarchived(ByVal publish_id As Integer, ByVal node_id As Integer) As Integer
            Dim task As String = "setnodetoarchived"
            Dim parameter_list As String = String.Format("node_id={0}", node_id)
            Return InsertPublishTask(publish_id, task, parameter_list)
        End Function
 
        ''' <summary>
        ''' Writes node_id, index and node_control_id in that order, with index defaulting to 0.
        ''' DeletePublishTaskByNodeControlIDParameter matches on the node_control_id key. Example:
        ''' node 12 and control 40 give "node_id=12,index=0,node_control_id=40".
        ''' </summary>
        Public Shared Function InsertPublishTask_assertnodepublishdisplay(ByVal publish_id As Integer, ByVal node_id As Integer, ByVal node_control_id As Integer, Optional ByVal index As Integer = 0) As Integer
            Dim task As String = "assertnodepublishdisplay"
            Dim parameter_list As String = String.Format("node_id={0},index={1},node_control_id={2}", node_id.ToString, index.ToString, node_control_id.ToString)
            Return InsertPublishTask(publish_id, task, parameter_list)
        End Function
 
        ''' <summary>
        ''' A call with only publish_id and node_id binds here, because the other overload requires
        ''' node_control_id. Execute reads only node_id for this task, so both forms run the same
        ''' way.
        ''' </summary>
        Public Shared Function InsertPublishTask_assertnodepublishdisplay(ByVal publish_id As Integer, ByVal node_id As Integer) As Integer
            Dim task As String = "assertnodepublishdisplay"
            Dim parameter_list As String = String.Format("node_id={0}", node_id)
            Return InsertPublishTask(publish_id, task, parameter_list)
        End Function
 
        ''' <summary>
        ''' Sends a record with id 0, minimum dates and the current user name, and returns the
        ''' provider's result as the new id. The cache prefix is purged whether or not the insert
        ''' succeeded, unlike update and delete.
        ''' </summary>
        Public Shared Function InsertPublishTask(ByVal publish_id As Integer, ByVal task As String, ByVal parameter_list As String) As Integer
            Dim rv As Integer
            Dim record As New PublishTaskDetails(0, publish_id, task, parameter_list, Date.MinValue, DateTime.MinValue, BizObject.CurrentUserName)

            'save the record and get a new record_id for new records
            rv = CoreProvider.Publish.InsertPublishTask(record)

            'purge the cache items that need to be purged when a record is added or updated
            BizObject.PurgeCacheItems("publishtask_publishtask")

            Return rv
        End Function
 
        ''' <summary>
        ''' Persists the instance's current id, publish_id, task and parameter_list. AddParameter
        ''' and RemoveParameter depend on this to save their edits.
        ''' </summary>
        Public Function Update() As Boolean
            Return UpdatePublishTask(Me.publish_task_id, Me.publish_id, Me.task, Me.parameter_list)
        End Function

        ''' <summary>
        ''' The cache is purged only when the provider reports success, so a failed update leaves
        ''' cached entries as they were.
        ''' </summary>
        Public Shared Function UpdatePublishTask(ByVal publish_task_id As Integer, ByVal publish_id As Integer, ByVal task As String, ByVal parameter_list As String) As Boolean
            Dim rv As Boolean
            Dim record As New PublishTaskDetails(publish_task_id, publish_id, task, parameter_list, Date.MinValue, DateTime.MinValue, BizObject.CurrentUserName)

            'save the record
            rv = CoreProvider.Publish.UpdatePublishTask(record)

            'purge the cache items that need to be purged when a record is added or updated
            If rv Then
                BizObject.PurgeCacheItems("publishtask_publishtask")
            End If

            Return rv
        End Function

        ''' <summary>
        ''' After a successful delete the id is set to 0, so the object no longer carries the
        ''' deleted row's id.
        ''' </summary>
        Public Function Delete() As Boolean
            Dim rv As Boolean = DeletePublishTask(Me.publish_task_id)
            If rv Then
                Me.publish_task_id = 0
            End If
            Return rv
        End Function

        Public Shared Function DeletePublishTask(ByVal publish_task_id As Integer) As Boolean
            Dim rv As Boolean
            rv = CoreProvider.Publish.DeletePublishTask(publish_task_id)

            'purge the cache items that need to be purged when a record is deleted
            If rv Then
                BizObject.PurgeCacheItems("publishtask_publishtask")
            End If
            Return rv
        End Function
 
        ''' <summary>
        ''' Deletes every task of the node's working publish whose node_control_id parameter equals
        ''' node_control_id. Returns False when the node control is not found or when any lookup or
        ''' delete throws. It returns True otherwise, even when there is no working publish or no
        ''' match, and individual Delete results are not examined.
        ''' </summary>
        Public Shared Function DeletePublishTaskByNodeControlIDParameter(ByVal node_control_id As Integer) As Boolean
            Dim nc As NodeControl = NodeControl.GetNodeControl(node_control_id)
            Dim rv As Boolean = True
            If nc IsNot Nothing Then
                Try
                    ' The publish is found through the root of the control's node, so that node
                    ' must load; any exception here is caught below and reported as False.
                    Dim p As Publish = Publish.GetWorkingPublish(Node.GetNode(nc.node_id).root_id)

                    If p IsNot Nothing Then

                        Dim publishTasks As List(Of PublishTask) = GetPublishTasks(p.publish_id)
                        Dim currentTask As PublishTask = Nothing

                        For Each currentTask In publishTasks
                            ' Stored values are strings converted by CInt. A task without the
                            ' parameter yields CInt(Nothing), which is 0, so a call with
                            ' node_control_id 0 would match those tasks too.
                            If CInt(currentTask.GetParameterValue("node_control_id")) = node_control_id Then
                                currentTask.Delete()
                            End If
                        Next

                    End If
                Catch ex As Exception
                    rv = False
                End Try
            Else
                rv = False
            End If
            Return rv
        End Function

        ''' <summary>
        ''' GetPublishTask returns Nothing for an unknown id, so the id must exist before Execute is
        ''' called on the result.
        ''' </summary>
        Public Shared Function ExecutePublishTask(ByVal publish_task_id As Integer) As Boolean
            Return GetPublishTask(publish_task_id).Execute
        End Function

        ''' <summary>
        ''' Compares task with the PublishTaskAction enum names; any other name returns False and
        ''' changes nothing. Each branch reads node_id, loads that Node, sets fields and returns the
        ''' result of Node.Update. Parameter strings are converted implicitly to Integer.
        ''' </summary>
        Public Function Execute() As Boolean
            Dim rv As Boolean = False
            Select Case Me.task
                Case PublishTaskAction.setmasterpage.ToString
                    Dim node_id As Integer = GetParameterValue("node_id")
                    Dim master_template_id As Integer = GetParameterValue("master_template_id")
                    Dim n As Node = Node.GetNode(node_id)
                    n.master_template_id = master_template_id
                    rv = n.Update

                Case PublishTaskAction.setnodetoarchived.ToString
                    Dim node_id As Integer = GetParameterValue("node_id")
                    Dim n As Node = Node.GetNode(node_id)
                    n.archived = True
                    rv = n.Update
                Case PublishTaskAction.assertnodepublishdisplay.ToString
                    Dim node_id As Integer = GetParameterValue("node_id")
                    Dim n As Node = Node.GetNode(node_id)
                    n.display = True
                    ' A future publish date is pulled back to now so the node becomes visible
                    ' immediately; past dates are left as they are.
                    If n.publish_date > DateTime.Now Then
                        n.publish_date = DateTime.Now
                    End If
                    n.archived = False
                    rv = n.Update
            End Select
            Return rv
        End Function
 
        ''' <summary>
        ''' Joins entries as key=value, separated by commas, in the dictionary's enumeration order,
        ''' using ToString on each value. Nothing is escaped, so a value containing ',' or '=' is
        ''' split differently when parsed back.
        ''' </summary>
        Private Shared Function GetDelimitedParameterStringFromParameterDictionary(ByVal params As Dictionary(Of String, Object)) As String
            Dim rv As String = ""
            Dim item As Object = Nothing
            For Each item In params.Keys
                If rv.Length > 0 Then
                    rv += ","
                End If
                rv &= item & "=" & params.Item(item).ToString

            Next
            Return rv
        End Function

        ''' <summary>
        ''' Splits on commas, then each piece on '=', keeping the trimmed key and the text between
        ''' the first and second '='. Pieces without '=' are skipped, and an empty list yields an
        ''' empty dictionary. A repeated key makes Dictionary.Add throw ArgumentException. Example:
        ''' " node_id = 12,flag" gives one entry, node_id mapped to "12".
        ''' </summary>
        Private Shared Function GetParametersCollectionFromDelimitedParameterString(ByVal parameter_list As String) As Dictionary(Of String, Object)
            Dim rv As New Dictionary(Of String, Object)
            Dim params() As String = parameter_list.Split(",")
            Dim s As String = Nothing
            For Each s In params
                Dim kv() As String = s.Split("=")
                If kv.Length > 1 Then
                    rv.Add(kv(0).Trim, kv(1).Trim)
                End If
            Next
            Return rv
        End Function

        ''' <summary>
        ''' Maps rows one to one in order; a Nothing row becomes a Nothing entry.
        ''' </summary>
        Private Shared Function GetPublishTaskCollectionFromPublishTaskDetailsList(ByVal recordset As List(Of PublishTaskDetails)) As List(Of PublishTask)
            Dim rv As New List(Of PublishTask)
            Dim record As PublishTaskDetails = Nothing

            For Each record In recordset
                rv.Add(GetPublishTaskFromPublishTaskDetails(record))
            Next

            Return rv
        End Function
 
        ''' <summary>
        ''' Returning Nothing for a Nothing record is what lets GetPublishTask return Nothing for a
        ''' missing id.
        ''' </summary>
        Private Shared Function GetPublishTaskFromPublishTaskDetails(ByVal record As PublishTaskDetails) As PublishTask
            If record IsNot Nothing Then
                Return New PublishTask(record.publish_task_id, record.publish_id, record.task, record.parameter_list, record.created_date, record.last_modified_date, record.last_modified_by)
            Else
                Return Nothing
            End If
        End Function

        '*** Fields ***

        Private _publish_task_id As Integer
        Private _publish_id As Integer
        Private _task As String
        ''' <summary>
        ''' Holds only the serialized form; the parameter helpers reparse it each time instead of
        ''' keeping a dictionary.
        ''' </summary>
        Private _parameter_list As String

        '### Properties ###

        Public Property publish_task_id() As Integer
            Get
                Return _publish_task_id
            End Get
            Set(ByVal Value As Integer)
                _publish_task_id = Value
            End Set
        End Property

        Public Property publish_id() As Integer
            Get
                Return _publish_id
            End Get
            Set(ByVal Value As Integer)
                _publish_id = Value
            End Set
        End Property

        Public Property task() As String
            Get
                Return _task
            End Get
            Set(ByVal Value As String)
                _task = Value
            End Set
        End Property

        Public Property parameter_list() As String
            Get
                Return _parameter_list
            End Get
            Set(ByVal Value As String)
                _parameter_list = Value
            End Set
        End Property
 
        ''' <summary>
        ''' Reparses on every call. Keys match case-sensitively, because the dictionary uses the
        ''' default string comparer.
        ''' </summary>
        Public Function HasParameter(ByVal name As String) As Boolean
            Dim params As Dictionary(Of String, Object) = GetParametersCollectionFromDelimitedParameterString(Me.parameter_list)
            Return params.ContainsKey(name)
        End Function

        ''' <summary>
        ''' Replaces or adds the value, rewrites parameter_list and saves immediately through
        ''' Update, returning its result. Existing keys keep their position and new ones are
        ''' appended. Example: "node_id=12" plus ("index", 2) becomes "node_id=12,index=2".
        ''' </summary>
        Public Function AddParameter(ByVal name As String, ByVal value As Object) As Boolean
            Dim params As Dictionary(Of String, Object) = GetParametersCollectionFromDelimitedParameterString(Me.parameter_list)
            If params.ContainsKey(name) Then
                params.Item(name) = value
            Else
                params.Add(name, value)
            End If

            Me.parameter_list = GetDelimitedParameterStringFromParameterDictionary(params)
            Return Me.Update
        End Function

        ''' <summary>
        ''' Rewrites the string and saves through Update even when name was not present.
        ''' </summary>
        Public Function RemoveParameter(ByVal name As String) As Boolean
            Dim params As Dictionary(Of String, Object) = GetParametersCollectionFromDelimitedParameterString(Me.parameter_list)
            If params.ContainsKey(name) Then
                params.Remove(name)
            End If

            Me.parameter_list = GetDelimitedParameterStringFromParameterDictionary(params)
            Return Me.Update
        End Function

        ''' <summary>
        ''' Returns the trimmed text as a string, or Nothing when the name is absent; callers
        ''' convert the value themselves.
        ''' </summary>
        Public Function GetParameterValue(ByVal name As String) As Object
            Dim params As Dictionary(Of String, Object) = GetParametersCollectionFromDelimitedParameterString(Me.parameter_list)
            If params.ContainsKey(name) Then
                Return params.Item(name)
            Else
                Return Nothing
            End If
        End Function

    End Class
End Namespace

' Manages the publishes of a root, which move from working "w" to pending "p" to current "c" and
' then to archive "a"; each carries a date, header includes and a set of publish tasks. Reads go
' through CoreProvider.Publish and are cached per id or per root. Every key built here begins with
' "publish_publish", the string passed to PurgeCacheItems after each insert and each successful
' update or delete, together with "nodecontrol_nodecontrol". GetWorkingPublish creates a working
' publish on demand by copying header includes and node controls from the current one, so a
' current publish must exist first. Promotion archives the current publish, runs the promoted
' publish's tasks and then marks it current; ProcessPending does this for each pending publish
' whose date qualifies.
Imports System.Collections.Generic
Imports Alravia.Base
Imports Alravia.Core.DAL
Imports System.Web.Management

Namespace BLL
    Partial Public Class Publish
        Inherits PublishBase
        ''' <summary>
        ''' Backing field for publish_id; the instance Delete sets it to 0 on success.
        ''' </summary>
        Private _publish_id As Integer
        Private _root_id As Integer
        Private _publish_date As DateTime
        Private _publish_type As String
        Private _header_includes As String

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

#Region " Data Access "

        ''' <summary>
        ''' A cached Nothing counts as a miss, so an unknown id is fetched from the provider on
        ''' every call; because And does not short-circuit, the cache is read even when caching is
        ''' off.
        ''' </summary>
        Public Shared Function GetPublish(ByVal publish_id As Integer) As Publish
            Dim cacheKey As String = "publish_publish_" & publish_id.ToString
            Dim objPublish As Publish = Nothing
            If ProviderSettings.EnableCaching And BizObject.Cache(cacheKey) IsNot Nothing Then
                objPublish = DirectCast(BizObject.Cache(cacheKey), Publish)
            Else
                objPublish = GetPublishFromPublishDetails(CoreProvider.Publish.GetPublish(publish_id))
                CacheData(cacheKey, objPublish)
            End If
            Return objPublish
        End Function

        Public Shared Function GetPublishes(ByVal root_id As Integer, ByVal publish_type As String) As List(Of Publish)
            Dim cacheKey As String = "publish_publishes_" & publish_type & "_root_" & root_id.ToString 'either work or current
            Dim colPublishes As List(Of Publish) = Nothing
            If ProviderSettings.EnableCaching And BizObject.Cache(cacheKey) IsNot Nothing Then
                colPublishes = DirectCast(BizObject.Cache(cacheKey), List(Of Publish))
            Else
                colPublishes = GetPublishCollectionFromPublishDetailsList(CoreProvider.Publish.GetPublishes(root_id, publish_type))
                CacheData(cacheKey, colPublishes)
            End If
            Return colPublishes
        End Function

        ''' <summary>
        ''' Returns Nothing when the root has no current publish. InsertWorkingPublish and both
        ''' promotion methods dereference the result, so they require one.
        ''' </summary>
        Public Shared Function GetCurrentPublish(ByVal root_id As Integer) As Publish
            Dim cacheKey As String = "publish_publish_current_" & root_id.ToString
            Dim objPublish As Publish = Nothing
            If ProviderSettings.EnableCaching And BizObject.Cache(cacheKey) IsNot Nothing Then
                objPublish = DirectCast(BizObject.Cache(cacheKey), Publish)
            Else
                objPublish = GetPublishFromPublishDetails(CoreProvider.Publish.GetCurrentPublish(root_id))
                CacheData(cacheKey, objPublish)
            End If
            Return objPublish
        End Function

        ''' <summary>
        '''    Used to get the working publish
        ''' </summary>
        Public Shared Function GetWorkingPublish(ByVal root_id As Integer) As Publish
            Dim cacheKey As String = "publish_publish_working_" & root_id.ToString
            Dim objPublish As Publish = Nothing
            If ProviderSettings.EnableCaching And BizObject.Cache(cacheKey) IsNot Nothing Then
                objPublish = DirectCast(BizObject.Cache(cacheKey), Publish)
            Else
                ' first see if there is a working publish in the database
                Dim publishes As List(Of Publish) = GetPublishes(root_id, "w")
                ' The list comes through GetPublishes and may itself be cached; if several working
                ' publishes exist, only the first is used.
                If publishes.Count > 0 Then
                    ' there is one so return the first one
                    objPublish = publishes(0)

                    ' if the working publish is out of date, update
                    If objPublish.publish_date < DateTime.Now.AddDays(CDbl(CoreSettings.GetSetting("PUBLISH_WorkingPublishAddDays"))) Then
                        ' The setting must convert to Double or CDbl throws. With 30 days, a date
                        ' 10 days ahead is below now plus 30, so it moves to 40 days ahead; a date
                        ' 100 days in the past moves only to 70 days in the past, because the
                        ' shift is applied once.
                        objPublish.publish_date = objPublish.publish_date.AddDays(CDbl(CoreSettings.GetSetting("PUBLISH_WorkingPublishAddDays")))
                        ' Update calls PurgeCacheItems before CacheData below runs, so that purge
                        ' cannot remove the working entry written there.
                        objPublish.Update()
                    End If
                Else
                    ' there isn't so insert one
                    Dim id As Integer = InsertWorkingPublish(root_id)

                    ' get it
                    objPublish = GetPublish(id)
                End If
                ' Cached under the per-root working key, which starts with the "publish_publish"
                ' string that every write here passes to PurgeCacheItems.
                CacheData(cacheKey, objPublish)
            End If
            Return objPublish
        End Function


        Public Shared Function InsertPublish(ByVal root_id As Integer, _
        ByVal publish_date As DateTime, _
        ByVal publish_type As String, Optional ByVal HeaderIncludes As String = "") As Integer
            ' The model carries id 0 and DateTime.MinValue for both audit dates; only root, date,
            ' type, header includes and CurrentUserName vary, and the new id is the provider's
            ' return value.
            Dim model As New PublishDetails(0, _
            root_id, _
            publish_date, _
            publish_type, _
            HeaderIncludes, _
            DateTime.MinValue, _
            DateTime.MinValue, _
            CurrentUserName)
            Dim retVal As Integer = CoreProvider.Publish.InsertPublish(model)
            ' Unlike UpdatePublish and DeletePublish, this purge runs whatever the provider
            ' returned.
            BizObject.PurgeCacheItems("publish_publish")
            BizObject.PurgeCacheItems("nodecontrol_nodecontrol")
            Return retVal
        End Function

        Public Shared Function InsertWorkingPublish(ByVal root_id As Integer) As Integer
            ' get the current
            Dim currentPublish As Publish = Publish.GetCurrentPublish(root_id)
            ' The working publish is dated now plus PUBLISH_WorkingPublishAddDays, the same offset
            ' GetWorkingPublish later keeps it ahead of.
            Dim pubdate As DateTime = DateTime.Now.AddDays(CDbl(CoreSettings.GetSetting("PUBLISH_WorkingPublishAddDays")))
            ' insert working
            Dim retVal As Integer = Publish.InsertPublish(root_id, pubdate, "w", currentPublish.header_includes)

            ' loop through all nodes in branch and copy the nodecontrols from current to working for each managed by publish
            Dim nodes As List(Of Node) = Node.GetNodesManagedByPublish(root_id)
            Dim item As Node = Nothing
            For Each item In nodes
                NodeControl.CopyCurrentPublishNodeControlsToWorkingPublish(item.node_id)
            Next

            Return retVal
        End Function

        ''' <summary>
        ''' Persists all of the instance's current fields, so callers change publish_type or
        ''' publish_date first and then call this, as the promotion methods do.
        ''' </summary>
        Public Overloads Function Update() As Boolean
            Return UpdatePublish(root_id, publish_id, publish_date, publish_type, header_includes)
        End Function


        Public Shared Function UpdatePublish(ByVal root_id As Integer, ByVal publish_id As Integer, _
        ByVal publish_date As DateTime, _
        ByVal publish_type As String, _
        Optional ByVal header_includes As String = "") As Boolean
            Dim model As New PublishDetails(publish_id, _
            root_id, _
            publish_date, _
            publish_type, _
            header_includes, _
            DateTime.MinValue, _
            DateTime.MinValue, _
            CurrentUserName)
            Dim retVal As Boolean = CoreProvider.Publish.UpdatePublish(model)
            ' Both cache prefixes are purged only when the provider reports success, so a failed
            ' update leaves the cached entries as they were.
            If retVal Then
                BizObject.PurgeCacheItems("publish_publish")
                BizObject.PurgeCacheItems("nodecontrol_nodecontrol")
            End If
            Return retVal
        End Function

        Public Overloads Function Delete() As Boolean
            Dim retVal As Boolean = DeletePublish(publish_id)
            ' After a successful delete the instance holds id 0, so a later Update on it targets
            ' id 0.
            If retVal Then publish_id = 0
            Return retVal
        End Function

        Public Shared Function DeletePublish(ByVal publish_id As Integer) As Boolean
            Dim retVal As Boolean = CoreProvider.Publish.DeletePublish(publish_id)
            If retVal Then
                BizObject.PurgeCacheItems("publish_publish")
                BizObject.PurgeCacheItems("nodecontrol_nodecontrol")
            End If
            Return retVal
        End Function

        Public Shared Function WorkingPublishExists(ByVal root_id As Integer) As Boolean
            Dim cacheKey As String = "publish_publish_working_exists_" & root_id.ToString
            Dim retVal As Boolean = False
            If ProviderSettings.EnableCaching And BizObject.Cache(cacheKey) IsNot Nothing Then
                ' The Boolean is boxed when cached, so a cached False is still a hit and is served
                ' without a provider call.
                retVal = CBool(BizObject.Cache(cacheKey))
            Else
                retVal = CoreProvider.Publish.WorkingPublishExists(root_id)
                CacheData(cacheKey, retVal)
            End If
            Return retVal
        End Function

        Public Shared Function SetWorkingPublishToPendingPublish(ByVal root_id As Integer, ByVal publish_date As DateTime) As Boolean
            ' GetWorkingPublish inserts a working publish when none exists, so this call always
            ' acts on some publish and moves it to pending "p" with the given date.
            Dim pub As Publish = GetWorkingPublish(root_id)
            pub.publish_date = publish_date
            pub.publish_type = "p"
            Return pub.Update()
        End Function

        ''' <summary>
        '''    Have to upadte the current publish to be the archive publish.
        '''    Also update the working publish to be the current one.
        ''' </summary>
        Public Shared Function SetWorkingPublishToCurrentPublish(ByVal root_id As Integer) As Boolean
            Dim retVal As Boolean = False
            Dim archivePub As Publish = GetCurrentPublish(root_id)
            ' Fetched before the current publish is archived, because when no working publish
            ' exists GetWorkingPublish builds one from the current publish, which must still be
            ' marked current at that point.
            Dim wrkPub As Publish = GetWorkingPublish(root_id)

            archivePub.publish_type = "a"
            ' Nothing further happens unless archiving succeeds; a failed archive leaves the
            ' working publish's tasks unrun and its type unchanged.
            retVal = archivePub.Update()
            If retVal Then
                ' publish all tasks for the working publish
                Dim tasks As List(Of PublishTask) = Alravia.Core.BLL.PublishTask.GetPublishTasks(wrkPub.publish_id)
                Dim task As PublishTask = Nothing
                For Each task In tasks
                    ' Tasks run in the order GetPublishTasks returns them, after the old current
                    ' publish is archived and before the working one becomes current.
                    task.Execute()
                Next
                wrkPub.publish_type = "c"
                ' Unlike the pending path, the promoted working publish is re-dated to now.
                wrkPub.publish_date = DateTime.Now
                retVal = wrkPub.Update()
            End If

            ' The setting is converted to Boolean implicitly, so it must hold a value such as True
            ' or False; this purge runs even when promotion failed.
            If CoreSettings.GetSetting("PUBLISH_PurgeArchivePublishesOnPublish") Then
                PurgeArchivePublishes()
            End If

            Return retVal
        End Function

        ''' <summary>
        '''    Have to upadte the current publish to be the archive publish.
        '''    Also update the pending publish to be the current one
        ''' </summary>
        Public Shared Function SetPendingPublishToCurrentPublish(ByVal publish_id As Integer) As Boolean
            ' Requires publish_id to exist and its root to have a current publish; otherwise
            ' pendingPub or currentPub is Nothing and the lines that use them throw.
            Dim pendingPub As Publish = GetPublish(publish_id)
            Dim rootid As Integer = pendingPub.root_id

            Dim currentPub As Publish = GetCurrentPublish(pendingPub.root_id)

            Dim publishMasterPageTask As PublishTask = Nothing
            currentPub.publish_type = "a"
            Dim retVal As Boolean = currentPub.Update()
            If retVal Then
                ' publish all tasks for the pending publish
                Dim tasks As List(Of PublishTask) = PublishTask.GetPublishTasks(publish_id)
                Dim task As PublishTask = Nothing
                For Each task In tasks
                    ' Compares the task name with the enum member's name, so only setmasterpage
                    ' tasks can be carried over.
                    If task.task = PublishTaskAction.setmasterpage.ToString Then
                        ' Counts the root's pending publishes through GetPublishes, and keeps the
                        ' task only when more than one is returned; with several setmasterpage
                        ' tasks, the last one kept wins.
                        If GetPublishes(rootid, PublishType.p.ToString).Count > 1 Then
                            ' only save publish task if we are in a leaf node
                            publishMasterPageTask = task
                        End If
                    End If
                    task.Execute()
                Next
                pendingPub.publish_type = "c"
                ' The pending publish keeps its own publish_date when it becomes current.
                retVal = pendingPub.Update()
            End If

            If Not publishMasterPageTask Is Nothing Then
                ' GetWorkingPublish returns the existing working publish or creates one from the
                ' publish just made current; the kept task is then added to it with the same task
                ' name and parameter list.
                Dim newWorkingPub As Publish = GetWorkingPublish(rootid)
                ' when we publish we create a new working pub
                ' when you drop to a leaf node and switch to masterpages you are basically taking that masterpage everywhere, instead of choosing another subroot to inherit from
                ' so when we publish creating that new working pub, we basically have to apply your setmasterpage everywhere
                ' so the new working pub gets a copy of your publish task
                If Not newWorkingPub Is Nothing Then
                    PublishTask.InsertPublishTask(newWorkingPub.publish_id, _
                        publishMasterPageTask.task, _
                        publishMasterPageTask.parameter_list)
                End If
            End If

            If CoreSettings.GetSetting("PUBLISH_PurgeArchivePublishesOnPublish") Then
                PurgeArchivePublishes()
            End If

            Return retVal
        End Function

        Public Shared Sub ProcessPending(ByVal root_id As Integer)
            ' Publishes are promoted in list order, and each archives whatever was current before
            ' it, so with two qualifying publishes the later one in the list ends up current.
            Dim pend As List(Of Publish) = GetPendingPublishesDateQualifiedToPublish(root_id)
            Dim item As Publish = Nothing
            For Each item In pend
                SetPendingPublishToCurrentPublish(item.publish_id)
            Next
        End Sub

        ''' <summary>
        '''    Use this function to get the publishes at the leaf root to check if there is any that are less than the now date time, for our job to run
        ''' </summary>
        Public Shared Function GetPendingPublishesDateQualifiedToPublish(ByVal root_id As Integer) As List(Of Publish)
            ' The provider decides which pending publishes qualify by date; with caching on, the
            ' result is served from cache until a write purges keys starting with
            ' "publish_publish".
            Dim cacheKey As String = "publish_publishes_qualifiedtopublish_" & root_id.ToString
            Dim colPublishes As List(Of Publish) = Nothing
            If ProviderSettings.EnableCaching And BizObject.Cache(cacheKey) IsNot Nothing Then
                colPublishes = DirectCast(BizObject.Cache(cacheKey), List(Of Publish))
            Else
                colPublishes = GetPublishCollectionFromPublishDetailsList(CoreProvider.Publish.GetPendingPublishesDateQualifiedToPublish(root_id))
                CacheData(cacheKey, colPublishes)
            End If
            Return colPublishes
        End Function

        Public Shared Function PurgeArchivePublishes() As Boolean
            ' Goes straight to the provider and purges no cache entries.
            Return CoreProvider.Publish.PurgeArchivePublishes()
        End Function


        Private Shared Function GetPublishCollectionFromPublishDetailsList( _
        ByVal recordset As List(Of PublishDetails)) As  List(Of Publish)
            ' Each record maps through GetPublishFromPublishDetails, so a Nothing record becomes a
            ' Nothing entry; a Nothing list makes For Each throw.
            Dim collection As New List(Of Publish)
            Dim item As PublishDetails = Nothing
            For Each item In recordset
                collection.Add(GetPublishFromPublishDetails(item))
            Next
            Return collection
        End Function

        Private Shared Function GetPublishFromPublishDetails( _
        ByVal record As PublishDetails) As Publish
            ' A Nothing record maps to Nothing, so callers of GetPublish and GetCurrentPublish can
            ' receive Nothing.
            If Not record Is Nothing Then
                Return New Publish(record.publish_id, _
                record.root_id, _
                record.publish_date, _
                record.publish_type, _
                record.header_includes, _
                record.created_date, _
                record.last_modified_date, _
                record.last_modified_by)
            Else
                Return Nothing
            End If
        End Function

#End Region

    End Class

End Namespace

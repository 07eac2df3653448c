#Region "Using Statements"
Imports System.Configuration
Imports System.Collections.Generic
Imports System.Web
Imports Alravia.Base
Imports Alravia.Core.DAL
#End Region

Namespace BLL
    Partial Public Class Comment
        Inherits CommentBase

#Region "Constructors"

        ''' <summary>
        ''' Creates a new Comment object.
        ''' </summary>
        ''' <param name="comment_id">comment_id.</param>
        ''' <param name="entity_key">entity_key.</param>
        ''' <param name="author">author.</param>
        ''' <param name="email">email.</param>
        ''' <param name="website">website.</param>
        ''' <param name="date_added">date_added.</param>
        ''' <param name="body">body.</param>
        ''' <param name="ip">ip.</param>
        ''' <param name="approved">approved.</param>
        ''' <param name="notify">notify.</param>
        ''' <param name="spam">spam.</param>
        ''' <param name="comment_key">comment_key.</param>
        ''' <param name="created_date">created_date.</param>
        ''' <param name="last_modified_date">last_modified_date.</param>
        ''' <param name="last_modified_by">last_modified_by.</param>
        Public Sub New _
            ( _
            comment_id As Integer, _
            entity_key As Guid, _
            author As String, _
            email As String, _
            website As String, _
            date_added As DateTime, _
            body As String, _
            ip As String, _
            approved As Boolean, _
            notify As Boolean, _
            spam As Boolean, _
            comment_key As Guid, _
            created_date As DateTime, _
            last_modified_date As DateTime, _
            last_modified_by As String)
            ' Copies each value as given, with no checks or defaults. GetCommentFromCommentDetails
            ' uses it to turn one DAL row into a Comment.
            Me.comment_id = comment_id
            Me.entity_key = entity_key
            Me.author = author
            Me.email = email
            Me.website = website
            Me.date_added = date_added
            Me.body = body
            Me.ip = ip
            Me.approved = approved
            Me.notify = notify
            Me.spam = spam
            Me.comment_key = comment_key
            Me.created_date = created_date
            Me.last_modified_date = last_modified_date
            Me.last_modified_by = last_modified_by
        End Sub

#End Region

#Region "Public Shared Methods"
        ''' <summary>
        ''' Returns a Comment object filled with the data taken from the DB.
        ''' </summary>
        ''' <param name="comment_id">comment_id</param>
        ''' <returns>A Comment object filled with the data taken from the DB.</returns>
        Public Shared Function GetComment(comment_id As Integer) As Comment
            ' Create a cacheKey
            Dim cacheKey As String = "comment_comment_" & comment_id.ToString()

            ' The key is the prefix plus the id, so comment 42 is stored under
            ' "comment_comment_42". Every key built in this class starts with "comment_comment",
            ' the same string each write passes to PurgeCacheItems, so a new key must keep that
            ' start to be purged with the rest. VB And evaluates both sides, so the cache is read
            ' even when caching is off. With caching off the provider is always called and
            ' CacheData still runs.
            Dim result As Comment = Nothing
            ' Check if the policy enables caching
            If (ProviderSettings().EnableCaching And Not BizObject.Cache(cacheKey) Is Nothing) Then
                ' Get the item from the Cache
                result = CType(BizObject.Cache(cacheKey), Comment)
            Else
                ' Get the item from the DAL
                result = GetCommentFromCommentDetails(CoreProvider.Comment().GetComment(comment_id))
                ' Cache the item
                CacheData(cacheKey, result)
            End If
            ' When no row exists the result is Nothing. The cache test treats Nothing as absent,
            ' so such a miss is never served from the cache.
            Return result
        End Function

        ''' <summary>
        ''' Returns a Comment object filled with the data taken from the DB.
        ''' </summary>
        ''' <param name="comment_key">Comment_key</param>
        ''' <returns>A Comment object filled with the data taken from the DB.</returns>
        Public Shared Function GetCommentByCommentKey(comment_key As Guid) As Comment
            ' Create a cacheKey
            Dim cacheKey As String = "comment_comment_commentkey_" & comment_key.ToString()

            ' Guid.ToString() gives the hyphenated 36-character form, which follows
            ' "comment_comment_commentkey_" in the key. This entry is separate from the id-keyed
            ' one, so one comment can be cached twice.
            Dim result As Comment = Nothing
            ' Check if the policy enables caching
            If (ProviderSettings().EnableCaching And Not BizObject.Cache(cacheKey) Is Nothing) Then
                ' Get the item from the Cache
                result = CType(BizObject.Cache(cacheKey), Comment)
            Else
                ' Get the item from the DAL
                result = GetCommentFromCommentDetails(CoreProvider.Comment().GetCommentByCommentKey(comment_key))
                ' Cache the item
                CacheData(cacheKey, result)
            End If
            ' Returns Nothing when the provider finds no row for the key.
            Return result
        End Function

        ''' <summary>
        ''' Gets a collection of Comment objects.
        ''' </summary>
        ''' <param name="entity_key">entity_key.</param>
        ''' <returns>List(Of Comment).</returns>
        Public Shared Function GetComments(entity_key As Guid) As List(Of Comment)
            ' Create a cacheKey
            Dim cacheKey As String = "comment_comments_entity_" & entity_key.ToString()

            ' Holds all comments of one entity. notify_emails reads through this method, so its
            ' addresses reflect whatever this entry holds until the next purge.
            Dim result As List(Of Comment) = Nothing
            ' Check if the policy enables caching
            If (ProviderSettings().EnableCaching And Not BizObject.Cache(cacheKey) Is Nothing) Then
                ' Get the item from the Cache
                result = CType(BizObject.Cache(cacheKey), List(Of Comment))
            Else
                ' Get the item from the DAL
                result = GetCommentCollectionFromCommentDetailsList(CoreProvider.Comment().GetComments(entity_key))
                ' Cache the item
                CacheData(cacheKey, result)
            End If
            ' A query with no rows gives an empty list, not Nothing.
            Return result
        End Function

        ''' <summary>
        ''' Returns up to max_count comments of the specified Site.
        ''' </summary>
        ''' <param name="root_id">ID of the Site to which comment belong.</param>
        ''' <param name="max_count">Max number of comment to return.</param>
        ''' <returns> A Comment Collection filled with the data taken from the DB.</returns>
        Public Shared Function GetComments(root_id As Integer, max_count As Integer) As List(Of Comment)
            ' Create a cacheKey
            Dim cacheKey As String = "comment_comments_root_" & root_id.ToString() & "_" & max_count.ToString()

            ' Each root and count pair gets its own entry. Root 3 with max_count 10 uses
            ' "comment_comments_root_3_10", and asking for 20 reads the provider again.
            Dim result As List(Of Comment) = Nothing
            ' Check if the policy enables caching
            If (ProviderSettings().EnableCaching And Not BizObject.Cache(cacheKey) Is Nothing) Then
                ' Get the item from the Cache
                result = CType(BizObject.Cache(cacheKey), List(Of Comment))
            Else
                ' Get the item from the DAL
                result = GetCommentCollectionFromCommentDetailsList(CoreProvider.Comment().GetComments(root_id, max_count))
                ' Cache the item
                CacheData(cacheKey, result)
            End If
            Return result
        End Function

        ''' <summary>
        ''' Returns all comments within date range.
        ''' </summary>
        ''' <param name="root_id">ID of the Site to which comment belong.</param>
        ''' <param name="start_date">Start date of range.</param>
        ''' <param name="end_date">End date of range.</param>
        ''' <returns> A Comment Collection filled with the data taken from the DB.</returns>
        Public Shared Function GetCommentsByDateRange(root_id As Integer, start_date As DateTime, end_date As DateTime) As List(Of Comment)
            ' Create a cacheKey
            Dim cacheKey As String = "comment_comments_daterange_root_" & root_id.ToString() & "_" & start_date.ToString() & "_" & end_date.ToString()

            ' The dates enter the key through DateTime.ToString(), which follows the current
            ' culture's general pattern and shows no fractions of a second. Two ranges that differ
            ' only below one second share an entry.
            Dim result As List(Of Comment) = Nothing
            ' Check if the policy enables caching
            If (ProviderSettings().EnableCaching And Not BizObject.Cache(cacheKey) Is Nothing) Then
                ' Get the item from the Cache
                result = CType(BizObject.Cache(cacheKey), List(Of Comment))
            Else
                ' Get the item from the DAL
                result = GetCommentCollectionFromCommentDetailsList(CoreProvider.Comment().GetCommentsByDateRange(root_id, start_date, end_date))
                ' Cache the item
                CacheData(cacheKey, result)
            End If
            Return result
        End Function

        ''' <summary>
        ''' Returns all not approved comments.
        ''' </summary>
        ''' <param name="root_id">ID of the Site to which comment belong.</param>
        ''' <returns> A Comment Collection filled with the data taken from the DB.</returns>
        Public Shared Function GetCommentsNotApproved(root_id As Integer) As List(Of Comment)
            ' Create a cacheKey
            Dim cacheKey As String = "comment_comments_notapproved_root_" & root_id.ToString()

            ' Any insert, update or delete of a comment purges this list along with the other
            ' comment keys.
            Dim result As List(Of Comment) = Nothing
            ' Check if the policy enables caching
            If (ProviderSettings().EnableCaching And Not BizObject.Cache(cacheKey) Is Nothing) Then
                ' Get the item from the Cache
                result = CType(BizObject.Cache(cacheKey), List(Of Comment))
            Else
                ' Get the item from the DAL
                result = GetCommentCollectionFromCommentDetailsList(CoreProvider.Comment().GetCommentsNotApproved(root_id))
                ' Cache the item
                CacheData(cacheKey, result)
            End If
            Return result
        End Function

        ''' <summary>
        ''' Creates a new comment and uses the Provider to save it to the database.
        ''' </summary>
        ''' <param name="entity_key">entity_key.</param>
        ''' <param name="author">author.</param>
        ''' <param name="email">email.</param>
        ''' <param name="website">website.</param>
        ''' <param name="date_added">date_added.</param>
        ''' <param name="body">body.</param>
        ''' <param name="approved">approved.</param>
        ''' <param name="notify">notify.</param>
        ''' <param name="spam">spam. (defaults to false)</param>
        ''' <returns>The primary key of the new item. If the method fails, the return value is 0.</returns>
        Public Shared Function InsertComment _
            ( _
            entity_key As Guid, _
            author As String, _
            email As String, _
            website As String, _
            date_added As DateTime, _
            body As String, _
            approved As Boolean, _
            notify As Boolean, _
            Optional spam As Boolean = False _
            ) As Integer

            ' Create the DAL object
            Dim dalObject As New DAL.CommentDetails _
            ( _
            0, _
            entity_key, _
            author, _
            email, _
            website, _
            date_added, _
            BizObject.EncodeText(body), _
            BizObject.CurrentUserIP, _
            approved, _
            notify, _
            spam, _
            Guid.Empty, _
            DateTime.MinValue, _
            DateTime.MinValue, _
            BizObject.CurrentUserName)

            ' Save the item
            Dim comment_id As Integer = CoreProvider.Comment().InsertComment(dalObject)

            'purge all
            BizObject.PurgeCacheItems("comment_comment")

            ' Returns the provider's id unchanged. The purge runs whatever the outcome, so an
            ' insert that returns 0 still empties the comment cache. Before saving, the body went
            ' through EncodeText and the IP came from BizObject.CurrentUserIP. The id, key and
            ' dates went in as 0, Guid.Empty and DateTime.MinValue.
            Return comment_id
        End Function

        ''' <summary>
        ''' Updates an entry in the database based on its primary key.
        ''' </summary>
        ''' <param name="comment_id">comment_id.</param>
        ''' <param name="entity_key">entity_key.</param>
        ''' <param name="author">author.</param>
        ''' <param name="email">email.</param>
        ''' <param name="website">website.</param>
        ''' <param name="date_added">date_added.</param>
        ''' <param name="body">body.</param>
        ''' <param name="approved">approved.</param>
        ''' <param name="notify">notify.</param>
        ''' <param name="spam">spam.</param>
        ''' <returns>True if the update is successful, False otherwise.</returns>
        Public Shared Function UpdateComment _
            ( _
            comment_id As Integer, _
            entity_key As Guid, _
            author As String, _
            email As String, _
            website As String, _
            date_added As DateTime, _
            body As String, _
            approved As Boolean, _
            notify As Boolean, _
            Optional spam As Boolean = False _
            ) As Boolean

            ' Create the DAL object
            Dim dalObject As New DAL.CommentDetails _
            ( _
            comment_id, _
            entity_key, _
            author, _
            email, _
            website, _
            date_added, _
            body, _
            String.Empty, _
            approved, _
            notify, _
            spam, _
            Guid.Empty, _
            DateTime.MinValue, _
            DateTime.MinValue, _
            BizObject.CurrentUserName)

            ' Save the item
            Dim itemSaved As Boolean = CoreProvider.Comment().UpdateComment(dalObject)

            'purge all
            BizObject.PurgeCacheItems("comment_comment")

            ' Unlike InsertComment, the body goes to the provider without EncodeText. Update
            ' passes the body as loaded, which InsertComment had already encoded, so encoding here
            ' would apply EncodeText a second time. The IP is sent as String.Empty, and the purge
            ' runs whether or not the save succeeded.
            Return itemSaved
        End Function

        ''' <summary>
        ''' Updates the current instance in the database.
        ''' </summary>
        ''' <returns>True if the update is successful, False otherwise.</returns>
        Public Function Update() As Boolean
            ' Sends the current property values. ip, comment_key and the audit dates are not part
            ' of the call, so changes to them on this instance are not written.
            Return UpdateComment(comment_id, entity_key, author, email, website, date_added, body, approved, notify, spam)
        End Function

        ''' <summary>
        ''' Deletes an entry from the database based on its primary key.
        ''' </summary>
        ''' <param name="comment_id">ID of the comment to delete.</param>
        ''' <returns>True if the delete is successful, False otherwise.</returns>
        Public Shared Function DeleteComment(comment_id As Integer) As Boolean
            ' Delete the item
            Dim itemDeleted As Boolean = CoreProvider.Comment().DeleteComment(comment_id)
            ' Send a notification for the event just completed
            Dim userEvent As New Base.RecordDeletedEvent("Comment", comment_id, Nothing)
            ' The event is raised even when the provider reports nothing deleted, and before the
            ' cache is purged.
            userEvent.Raise()

            'purge all
            BizObject.PurgeCacheItems("comment_comment")

            ' Returns the provider's result. The purge also runs after a failed delete.
            Return itemDeleted
        End Function

        ''' <summary>
        ''' Deletes an entry from the database based on the value of the current instance's Comment_id property.
        ''' </summary>
        ''' <returns>True if delete is successful, False otherwise.</returns>
        Public Function Delete() As Boolean
            ' DeleteComment already raises the event and purges the cache, so nothing else is
            ' needed here.
            Dim itemDeleted As Boolean = DeleteComment(comment_id)
            If itemDeleted Then
                ' Nothing assigned to an Integer is 0. A deleted instance therefore ends with
                ' comment_id 0, and a later Update would target id 0.
                comment_id = Nothing
            End If
            Return itemDeleted
        End Function

#End Region

#Region "Private Static Methods"

        ''' <summary>
        ''' recordset must not be Nothing, since For Each over Nothing throws
        ''' NullReferenceException. Items keep the order the provider returned.
        ''' </summary>
        Private Shared Function GetCommentCollectionFromCommentDetailsList(recordset As List(Of DAL.CommentDetails)) As List(Of Comment)
            Dim collection As New List(Of Comment)
            Dim record As DAL.CommentDetails = Nothing
            For Each record In recordset
                ' A Nothing record becomes a Nothing entry rather than being skipped.
                collection.Add(GetCommentFromCommentDetails(record))
            Next
            Return collection
        End Function

        ''' <summary>
        ''' This is how a missing row surfaces as Nothing from the single-item getters.
        ''' </summary>
        Private Shared Function GetCommentFromCommentDetails(record As DAL.CommentDetails) As Comment
            If Not record Is Nothing Then
                Return New Comment _
                ( _
                record.comment_id, _
                record.entity_key, _
                record.author, _
                record.email, _
                record.website, _
                record.date_added, _
                record.body, _
                record.ip, _
                record.approved, _
                record.notify, _
                record.spam, _
                record.comment_key, _
                record.created_date, _
                record.last_modified_date, _
                record.last_modified_by _
                )
            End If
            Return Nothing
        End Function

#End Region

    End Class
End Namespace

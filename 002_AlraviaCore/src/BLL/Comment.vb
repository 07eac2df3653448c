' Holds the stored fields of a comment and reads the comment settings through
' CoreSettings.GetSetting. The shared moderation properties read a setting on every access, and
' notify_emails builds its list from the other comments of the same entity.
#Region "Using Statements"
Imports System.Collections.Generic
Imports System.Web
#End Region

Namespace BLL
    Partial Public Class Comment

#Region "Properties"

        ''' <summary>
        ''' Delete sets comment_id to Nothing, which for an Integer is 0.
        ''' </summary>
        Private _comment_id As Integer
        Private _entity_key As Guid
        Private _author As String
        Private _email As String
        Private _website As String
        Private _date_added As DateTime
        ''' <summary>
        ''' InsertComment stores the body after BizObject.EncodeText, but UpdateComment sends it as
        ''' given. A body read back is therefore already encoded, and Update passes it on unchanged.
        ''' </summary>
        Private _body As String
        ''' <summary>
        ''' InsertComment fills ip from BizObject.CurrentUserIP, while UpdateComment passes
        ''' String.Empty instead of this value.
        ''' </summary>
        Private _ip As String
        Private _approved As Boolean
        Private _notify As Boolean
        Private _spam As Boolean
        ''' <summary>
        ''' InsertComment passes Guid.Empty here, so a usable key only comes from a record read back
        ''' through the DAL. GetCommentByCommentKey looks comments up by this value.
        ''' </summary>
        Private _comment_key As Guid


        ''' <summary>
        ''' E-mail address of the comments moderator.
        ''' </summary>
        Public Shared ReadOnly Property moderator_email() As String
            Get
                Return CoreSettings.GetSetting("COMMENTS_ModeratorEmail")
            End Get
        End Property

        Public Shared ReadOnly Property moderator_role() As String
            Get
                Return CoreSettings.GetSetting("COMMENTS_ModeratorRole")
            End Get
        End Property

        Public Shared ReadOnly Property moderate_comments() As Boolean
            Get
                ' CBool throws if the setting text cannot be converted to a Boolean.
                Return CBool(CoreSettings.GetSetting("COMMENTS_ModerateComments"))
            End Get
        End Property

        Public Shared ReadOnly Property globally_enabled() As Boolean
            Get
                Return CBool(CoreSettings.GetSetting("COMMENTS_GloballyEnabled"))
            End Get
        End Property

        Public ReadOnly Property notify_emails() As List(Of String)
            Get
                Dim emails As New List(Of String)
                ' Goes through GetComments, so the list comes from the per-entity cache when
                ' caching is on.
                Dim comments As List(Of Comment) = Comment.GetComments(Me.entity_key)
                Dim item As Comment = Nothing

                For Each item In comments
                    ' A comment is kept only if it is approved, asks for notification, and has an
                    ' email that differs from this comment's email, compared case-sensitively. The
                    ' current comment itself is left out this way. For example, take three
                    ' comments: (approved, notify, "a@x"), (approved, no notify, "b@x") and
                    ' (approved, notify, Me.email). The result is {"a@x"}.
                    If (item.approved And item.notify And (Not String.Equals(item.email, Me.email))) Then
                        ' Addresses are not de-duplicated, so an author with two qualifying
                        ' comments appears twice.
                        emails.Add(item.email)
                    End If
                Next
                Return emails
            End Get
        End Property

        Public Property comment_id() As Integer
            Get
                Return _comment_id
            End Get
            Set(value As Integer)
                _comment_id = value
            End Set
        End Property

        Public Property entity_key() As Guid
            Get
                Return _entity_key
            End Get
            Set(value As Guid)
                _entity_key = value
            End Set
        End Property

        Public Property author() As String
            Get
                Return _author
            End Get
            Set(value As String)
                _author = value
            End Set
        End Property

        Public Property email() As String
            Get
                Return _email
            End Get
            Set(value As String)
                _email = value
            End Set
        End Property

        Public Property website() As String
            Get
                Return _website
            End Get
            Set(value As String)
                _website = value
            End Set
        End Property

        Public Property date_added() As DateTime
            Get
                Return _date_added
            End Get
            Set(value As DateTime)
                _date_added = value
            End Set
        End Property

        Public Property body() As String
            Get
                Return _body
            End Get
            Set(value As String)
                _body = value
            End Set
        End Property

        Public Property ip() As String
            Get
                Return _ip
            End Get
            Set(value As String)
                _ip = value
            End Set
        End Property

        Public Property approved() As Boolean
            Get
                Return _approved
            End Get
            Set(value As Boolean)
                _approved = value
            End Set
        End Property

        Public Property notify() As Boolean
            Get
                Return _notify
            End Get
            Set(value As Boolean)
                _notify = value
            End Set
        End Property

        Public Property spam() As Boolean
            Get
                Return _spam
            End Get
            Set(value As Boolean)
                _spam = value
            End Set
        End Property

        Public Property comment_key() As Guid
            Get
                Return _comment_key
            End Get
            Set(value As Guid)
                _comment_key = value
            End Set
        End Property
#End Region
    End Class
End Namespace

' Holds one comment record: who wrote it, where they came from, its text, and its approved, notify
' and spam flags. It also carries two Guid keys. The base class supplies the audit fields the
' constructor also fills.
Namespace DAL
Public Class CommentDetails
    Inherits Alravia.Base.DAL.DetailsBase


#Region " Constructors "

    ''' <summary>
    ''' The only constructor, so Visual Basic generates no parameterless one and every instance must
    ''' supply all fifteen values. created_date, last_modified_date and last_modified_by are not
    ''' declared in this class, so they are set on members inherited from DetailsBase.
    ''' </summary>
    Public Sub New(ByVal comment_id As Integer, ByVal entity_key As Guid, ByVal author As String, ByVal email As String, ByVal website As String, ByVal date_added As DateTime, ByVal body As String, ByVal ip As String, ByVal approved As Boolean, ByVal notify As Boolean, ByVal spam As Boolean, ByVal comment_key As Guid, ByVal created_date As DateTime, ByVal last_modified_date As DateTime, ByVal last_modified_by As String)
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

#Region " Public Properties "

    Private _comment_id As Integer
    Public Property comment_id() As Integer
        Get
            Return Me._comment_id
        End Get
        Set(ByVal value As Integer)
            Me._comment_id = value
        End Set
    End Property
    ''' <summary>
    ''' A Guid value type, so it is never Nothing. An unset key reads as Guid.Empty.
    ''' </summary>
    Private _entity_key As Guid
    Public Property entity_key() As Guid
        Get
            Return Me._entity_key
        End Get
        Set(ByVal value As Guid)
            Me._entity_key = value
        End Set
    End Property
    ''' <summary>
    ''' The string fields are stored exactly as given, with no trimming, length check or null check,
    ''' so any validation must happen before construction.
    ''' </summary>
    Private _author As String
    Public Property author() As String
        Get
            Return Me._author
        End Get
        Set(ByVal value As String)
            Me._author = value
        End Set
    End Property
    Private _email As String
    Public Property email() As String
        Get
            Return Me._email
        End Get
        Set(ByVal value As String)
            Me._email = value
        End Set
    End Property
    Private _website As String
    Public Property website() As String
        Get
            Return Me._website
        End Get
        Set(ByVal value As String)
            Me._website = value
        End Set
    End Property
    Private _date_added As DateTime
    Public Property date_added() As DateTime
        Get
            Return Me._date_added
        End Get
        Set(ByVal value As DateTime)
            Me._date_added = value
        End Set
    End Property
    Private _body As String
    Public Property body() As String
        Get
            Return Me._body
        End Get
        Set(ByVal value As String)
            Me._body = value
        End Set
    End Property
    Private _ip As String
    Public Property ip() As String
        Get
            Return Me._ip
        End Get
        Set(ByVal value As String)
            Me._ip = value
        End Set
    End Property
    ''' <summary>
    ''' The approved, notify and spam flags are independent Booleans. Nothing here stops a comment
    ''' from being both approved and spam.
    ''' </summary>
    Private _approved As Boolean
    Public Property approved() As Boolean
        Get
            Return Me._approved
        End Get
        Set(ByVal value As Boolean)
            Me._approved = value
        End Set
    End Property
    Private _notify As Boolean
    Public Property notify() As Boolean
        Get
            Return Me._notify
        End Get
        Set(ByVal value As Boolean)
            Me._notify = value
        End Set
    End Property
    Private _spam As Boolean
    Public Property spam() As Boolean
        Get
            Return Me._spam
        End Get
        Set(ByVal value As Boolean)
            Me._spam = value
        End Set
    End Property
    ''' <summary>
    ''' A second Guid besides entity_key, also a value type defaulting to Guid.Empty. The
    ''' constructor takes it as a separate parameter, so the two keys can hold different values.
    ''' </summary>
    Private _comment_key As Guid
    Public Property comment_key() As Guid
        Get
            Return Me._comment_key
        End Get
        Set(ByVal value As Guid)
            Me._comment_key = value
        End Set
    End Property

#End Region

End Class
End Namespace

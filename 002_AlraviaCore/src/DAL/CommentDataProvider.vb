' Defines the abstract data provider for comments. Instance reads the provider type name
' configured under the Core component's "comment" entry, creates that subclass by reflection and
' keeps it in a shared field, so later calls reuse one object. The base constructor runs whenever
' the subclass is created and copies the same entry's connection string and caching settings into
' the inherited DataAccess properties. Subclasses implement the abstract queries and turn their
' readers into CommentDetails through the two shared mapping functions.
Imports Alravia.Base
Imports Alravia.Base.DAL
Imports Alravia.Base.Configuration
Namespace DAL
    Public MustInherit Class CommentDataProvider
        Inherits DataAccess

        'Instance of consuming application's data provider
        Private Shared _Instance As CommentDataProvider = Nothing

        'Return the application instance of the consuming data provider, given the configuration settings of the application 
        Public Shared Function Instance() As CommentDataProvider

            If _Instance Is Nothing Then
                ' Type.GetType returns Nothing for a name it cannot resolve, and CreateInstance
                ' then throws. A resolved type that does not derive from CommentDataProvider fails
                ' the CType cast. The configured class needs a public parameterless constructor.
                _Instance = CType(Activator.CreateInstance(Type.GetType(Globals.Settings.Components.ComponentItem("Core").Providers.ProviderItem("comment").ProviderType)), CommentDataProvider)
            End If
            Return _Instance
        End Function


        ' constructor
        Public Sub New()

            Dim settings As ProviderElement
            settings = Globals.Settings.Components.ComponentItem("Core").Providers.ProviderItem("comment")

            ConnectionString = settings.ConnectionString
            EnableCaching = settings.EnableCaching
            CacheDuration = settings.CacheDuration
            settings = Nothing

        End Sub

        'Data mapping function used to return collection of objects from the database reader.
        Protected Shared Function GetCommentDetailsCollectionFromReader( _
          ByVal reader As IDataReader) As List(Of CommentDetails)
            Dim res As List(Of CommentDetails) = New List(Of CommentDetails)

            ' Read advances before each row is mapped, so no rows gives an empty list rather than
            ' Nothing. The reader is left at its end and is not closed here, so the caller must
            ' dispose it.
            While reader.Read()
                res.Add(GetCommentDetailsFromReader(reader))
            End While

            Return res
        End Function

        'Data mapping function used to return individual objects from the database reader.
        Protected Shared Function GetCommentDetailsFromReader( _
          ByVal reader As IDataReader) As CommentDetails

            ' Arguments are positional and must follow the CommentDetails constructor order.
            ' Columns cast with CType, such as entity_key, approved, notify, spam, comment_key and
            ' the dates, throw InvalidCastException when the row holds DBNull; the other columns
            ' go through the DataObject helpers instead.
            Return New CommentDetails(DataObject.ConvertDBNullToZeroInteger(reader("comment_id")), _
          CType(reader("entity_key"), Guid), _
          DataObject.ConvertDBNullToString(reader("author")), _
          DataObject.ConvertDBNullToString(reader("email")), _
          DataObject.ConvertDBNullToString(reader("website")), _
          CType(reader("date_added"), Date), _
          DataObject.ConvertDBNullToString(reader("body")), _
          DataObject.ConvertDBNullToString(reader("ip")), _
          CType(reader("approved"), Boolean), _
          CType(reader("notify"), Boolean), _
          CType(reader("spam"), Boolean), _
          CType(reader("comment_key"), Guid), _
          CType(reader("created_date"), Date), _
          CType(reader("last_modified_date"), Date), _
          DataObject.ConvertDBNullToString(reader("last_modified_by")))

        End Function


        'Abstract Methods: derived classes must override these methods 
        Public MustOverride Function GetComment(ByVal comment_id As Integer) As CommentDetails
        Public MustOverride Function GetCommentByCommentKey(ByVal comment_key As Guid) As CommentDetails
        ''' <summary>
        ''' The two GetComments overloads differ only by parameters: a Guid selects by entity key,
        ''' and two Integers select by root_id with max_count.
        ''' </summary>
        Public MustOverride Function GetComments(ByVal entity_key As Guid) As List(Of CommentDetails)
        Public MustOverride Function GetComments(ByVal root_id As Integer, ByVal max_count As Integer) As List(Of CommentDetails)
        Public MustOverride Function GetCommentsByDateRange(ByVal root_id As Integer, ByVal start_date As Date, ByVal end_date As Date) As List(Of CommentDetails)
        Public MustOverride Function GetCommentsNotApproved(ByVal root_id As Integer) As List(Of CommentDetails)
        Public MustOverride Function InsertComment(ByVal record As CommentDetails) As Integer
        Public MustOverride Function UpdateComment(ByVal record As CommentDetails) As Boolean
        Public MustOverride Function DeleteComment(ByVal comment_id As Integer) As Boolean


    End Class

End Namespace

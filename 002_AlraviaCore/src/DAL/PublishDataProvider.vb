' Defines the abstract data-access layer for publishes and their tasks, plus the shared code that
' every concrete provider reuses. The constructor copies connection and caching settings from the
' "publish" provider entry of the Core component configuration. Instance uses the same entry's
' ProviderType to build one concrete subclass on the first call and returns that same object on
' later calls. Subclasses run their queries and turn the readers into PublishDetails or
' PublishTaskDetails lists through the shared row-mapping functions.
Imports System.Xml.Serialization
Imports System.Configuration
Imports System.Web

Imports Alravia.Base

Namespace DAL

    '************************************************************************/
    ' publishdataprovider
    '/************************************************************************

    Public MustInherit Class PublishDataProvider
        Inherits Alravia.Base.DAL.DataAccess

        ' constructor

        Public Sub New()
            ' Runs for every subclass, including the one Instance builds. If the "publish" lookup
            ' yields Nothing, the property reads below throw NullReferenceException before any
            ' query is made.
            Dim provider As Alravia.Base.Configuration.ProviderElement = Alravia.Base.Globals.Settings.Components("Core").Providers("publish")
            Me.ConnectionString = provider.ConnectionString
            Me.EnableCaching = provider.EnableCaching
            Me.CacheDuration = provider.CacheDuration
            ' This only clears the local variable, because the settings have already been copied
            ' into the inherited properties.
            provider = Nothing
        End Sub

        '**** static methods

        Protected Shared Function GetPublishDetailsCollectionFromReader(ByVal reader As IDataReader) As List(Of PublishDetails)

            ' Calls Read until it returns False and maps each row in order. A result with no rows
            ' gives an empty list, not Nothing, and the reader is left fully consumed.
            Dim publishdetailscollection As New List(Of PublishDetails)

            While reader.Read()
                publishdetailscollection.Add(GetPublishDetailsFromReader(reader))
            End While

            Return publishdetailscollection

        End Function 'GetPublishDetailsCollectionFromReader

        Protected Shared Function GetPublishDetailsFromReader(ByVal reader As IDataReader) As PublishDetails

            ' Maps only the current row, so the caller must already have called Read and got True.
            ' The three date columns go straight through CDate, so a DBNull in any of them throws
            ' InvalidCastException. Ids and strings pass through the DBNull helpers first. The
            ' argument order must match the PublishDetails constructor.
            Return New PublishDetails( _
                ConvertDBNullToZeroInteger(reader("publish_id")) _
                , ConvertDBNullToZeroInteger(reader("root_id")) _
                , CDate(reader("publish_date")) _
                , ConvertDBNullToString(reader("publish_type")) _
                , ConvertDBNullToString(reader("header_includes")) _
                , CDate(reader("created_date")) _
                , CDate(reader("last_modified_date")) _
                , ConvertDBNullToString(reader("last_modified_by") _
                ))

        End Function 'GetPublishDetailsFromReader

        Protected Shared Function GetPublishTaskDetailsCollectionFromReader(ByVal reader As IDataReader) As List(Of PublishTaskDetails)

            ' Uses the same loop as the publish collection, giving one PublishTaskDetails per row
            ' and an empty list for an empty result.
            Dim publishtaskdetailscollection As New List(Of PublishTaskDetails)

            While reader.Read()
                publishtaskdetailscollection.Add(GetPublishTaskDetailsFromReader(reader))
            End While

            Return publishtaskdetailscollection

        End Function 'GetPublishTaskDetailsCollectionFromReader

        Protected Shared Function GetPublishTaskDetailsFromReader(ByVal reader As IDataReader) As PublishTaskDetails

            ' Maps the current row only. created_date and last_modified_date use CDate with no
            ' DBNull handling, so a null in either column throws.
            Return New PublishTaskDetails( _
                ConvertDBNullToZeroInteger(reader("publish_task_id")) _
                , ConvertDBNullToZeroInteger(reader("publish_id")) _
                , ConvertDBNullToString(reader("task")) _
                , ConvertDBNullToString(reader("parameter_list")) _
                , CDate(reader("created_date")) _
                , CDate(reader("last_modified_date")) _
                , ConvertDBNullToString(reader("last_modified_by") _
                ))

        End Function 'GetPublishTaskDetailsFromReader

        ' singleton pattern using a configured provider

        Private Shared _Instance As PublishDataProvider = Nothing

        ' singleton static method
        Public Shared Function Instance() As PublishDataProvider

            ' The provider is created on the first call and the cached object is returned after
            ' that. If Type.GetType cannot resolve ProviderType it returns Nothing, and
            ' CreateInstance then throws ArgumentNullException; names outside the calling assembly
            ' need an assembly-qualified form. A resolved type that is not a PublishDataProvider
            ' fails the CType.
            If _Instance Is Nothing Then
                _Instance = CType(Activator.CreateInstance(Type.GetType(Alravia.Base.Globals.Settings.Components("Core").Providers("publish").ProviderType)), PublishDataProvider)
            End If

            Return _Instance

        End Function

        '****** virtual/abstract methods -- to be overriden/implemented by a data provider ******/

        ' publish methods

        Public MustOverride Function GetPublish(ByVal publish_id As Integer) As PublishDetails
        Public MustOverride Function GetCurrentPublish(ByVal root_id As Integer) As PublishDetails
        Public MustOverride Function GetPublishes(ByVal root_id As Integer, ByVal publish_type As String) As List(Of PublishDetails)
        Public MustOverride Function GetPendingPublishesDateQualifiedToPublish(ByVal root_id As Integer) As List(Of PublishDetails)
        Public MustOverride Function InsertPublish(ByVal record As PublishDetails) As Integer
        Public MustOverride Function UpdatePublish(ByVal record As PublishDetails) As Boolean
        Public MustOverride Function DeletePublish(ByVal publish_id As Integer) As Boolean

        Public MustOverride Function WorkingPublishExists(ByVal root_id As Integer) As Boolean
        Public MustOverride Function PurgeArchivePublishes() As Boolean

        ' publishtask methods
        Public MustOverride Function GetPublishTask(ByVal publish_task_id As Integer) As PublishTaskDetails
        Public MustOverride Function GetPublishTasks(ByVal publish_id As Integer) As List(Of PublishTaskDetails)
        Public MustOverride Function GetPublishTasksByTaskName(ByVal publish_id As Integer, ByVal task As String) As List(Of PublishTaskDetails)
        Public MustOverride Function InsertPublishTask(ByVal record As PublishTaskDetails) As Integer
        Public MustOverride Function UpdatePublishTask(ByVal record As PublishTaskDetails) As Boolean
        Public MustOverride Function DeletePublishTask(ByVal publish_task_id As Integer) As Boolean

    End Class
End Namespace

' Defines the abstract data provider for groups and for their node membership. Instance builds the
' subclass named by the Core component's "group" entry by reflection once and keeps it in a shared
' field. The base constructor copies that entry's connection string and caching options into
' DataAccess. The mapping functions turn reader rows into GroupDetails for subclasses, and the
' abstract members cover group records and the links between nodes and groups.
Imports System.Data
Imports Alravia.Base
Imports Alravia.Base.DAL
Imports Alravia.Base.Configuration

Namespace DAL
    Public MustInherit Class GroupDataProvider
        Inherits DataAccess

        'Instance of consuming application's data provider
        Private Shared _Instance As GroupDataProvider = Nothing

        'Return the application instance of the consuming data provider, given the configuration settings of the application 
        Public Shared Function Instance() As GroupDataProvider

            If _Instance Is Nothing Then
                ' A name that Type.GetType cannot resolve makes CreateInstance throw, and a type
                ' outside the GroupDataProvider hierarchy fails the cast. The result is cached, so
                ' this runs only while the field is Nothing.
                _Instance = CType(Activator.CreateInstance(Type.GetType(Globals.Settings.Components.ComponentItem("Core").Providers.ProviderItem("group").ProviderType)), GroupDataProvider)
            End If
            Return _Instance
        End Function


        ' constructor
        Public Sub New()

            Dim settings As ProviderElement
            settings = Globals.Settings.Components.ComponentItem("Core").Providers.ProviderItem("group")

            ConnectionString = settings.ConnectionString
            EnableCaching = settings.EnableCaching
            CacheDuration = settings.CacheDuration
            settings = Nothing

        End Sub

        'Data mapping function used to return collection of objects from the database reader.
        Protected Shared Function GetGroupDetailsCollectionFromReader( _
          ByVal reader As IDataReader) As List(Of GroupDetails)
            Dim res As List(Of GroupDetails) = New List(Of GroupDetails)

            ' No rows gives an empty list rather than Nothing. The reader is left past its last
            ' row for the caller to close.
            While reader.Read()
                res.Add(GetGroupDetailsFromReader(reader))
            End While

            Return res
        End Function

        'Data mapping function used to return individual objects from the database reader.
        Protected Shared Function GetGroupDetailsFromReader( _
          ByVal reader As IDataReader) As GroupDetails


            ' Only the two dates are cast with CType and throw on DBNull; ids and text go through
            ' the DataObject helpers. Arguments follow the GroupDetails constructor order.
            Return New GroupDetails(DataObject.ConvertDBNullToZeroInteger(reader("group_id")), _
          DataObject.ConvertDBNullToZeroInteger(reader("root_id")), _
          DataObject.ConvertDBNullToString(reader("Name")), _
          DataObject.ConvertDBNullToString(reader("Description")), _
          CType(reader("created_date"), Date), _
          CType(reader("last_modified_date"), Date), _
          DataObject.ConvertDBNullToString(reader("last_modified_by")))

        End Function

        'Abstract Methods: derived classes must override these methods 
        Public MustOverride Function GetGroup(ByVal group_id As Integer) As GroupDetails
        Public MustOverride Function GetGroups() As List(Of GroupDetails)
        Public MustOverride Function GetGroups(ByVal root_id As Integer) As List(Of GroupDetails)
        Public MustOverride Function GetGroupsByNodeID(ByVal node_id As Integer) As List(Of GroupDetails)
        ''' <summary>
        ''' Takes both root_id and node_id, unlike GetGroupsByNodeID, which takes only the node.
        ''' </summary>
        Public MustOverride Function GetGroupsAvailableToNodeID(ByVal root_id As Integer, ByVal node_id As Integer) As List(Of GroupDetails)
        ''' <summary>
        ''' An override must also declare CurrentUser as Optional with the same default, because
        ''' Visual Basic rejects overrides whose optional parameters differ.
        ''' </summary>
        Public MustOverride Function InsertNodeIntoGroup(ByVal node_id As Integer, ByVal group_id As Integer, Optional ByVal CurrentUser As String = "") As Boolean
        Public MustOverride Function DeleteNodeFromGroup(ByVal node_id As Integer, ByVal group_id As Integer) As Boolean
        Public MustOverride Function DeleteNodeFromAllGroups(ByVal node_id As Integer) As Boolean
        Public MustOverride Function InsertGroup(ByVal group As GroupDetails) As Integer
        Public MustOverride Function UpdateGroup(ByVal group As GroupDetails) As Boolean
        Public MustOverride Function DeleteGroup(ByVal group_id As Integer) As Boolean


    End Class

End Namespace

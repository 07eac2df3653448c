Imports Alravia.Base
Imports Alravia.Base.DAL
Imports Alravia.Base.Configuration

Namespace DAL
    Public MustInherit Class ComponentDataProvider
        Inherits DataAccess

        'Instance of consuming application's data provider
        Private Shared _Instance As ComponentDataProvider = Nothing

        'Return the application instance of the core components data provider, given the configuration settings of the application 
        Public Shared Function Instance() As ComponentDataProvider

            If _Instance Is Nothing Then
                ' Built once from the configured type name and kept for the process lifetime. If
                ' Type.GetType cannot resolve the name it returns Nothing and CreateInstance
                ' throws. A type not derived from this class fails the CType.
                _Instance = CType(Activator.CreateInstance(Type.GetType(Globals.Settings.Components.ComponentItem("Core").Providers.ProviderItem("component").ProviderType)), ComponentDataProvider)
            End If
            Return _Instance

        End Function


        ' constructor
        Public Sub New()

            Dim settings As ProviderElement
            ' Runs as the base constructor of the configured type, so this key must stay the same
            ' as the one in Instance().
            settings = Globals.Settings.Components.ComponentItem("Core").Providers.ProviderItem("component")

            ConnectionString = settings.ConnectionString
            EnableCaching = settings.EnableCaching
            CacheDuration = settings.CacheDuration
            settings = Nothing

        End Sub

        'Data mapping function used to return collection of objects from the database reader.
        Protected Shared Function GetComponentDetailsCollectionFromReader( _
          ByVal reader As IDataReader) As List(Of ComponentDetails)
            Dim res As List(Of ComponentDetails) = New List(Of ComponentDetails)

            ' No rows gives an empty list. The reader is left open for the caller.
            While reader.Read()
                res.Add(GetComponentDetailsFromReader(reader))
            End While

            Return res
        End Function

        'Data mapping function used to return individual objects from the database reader.
        Protected Shared Function GetComponentDetailsFromReader( _
          ByVal reader As IDataReader) As ComponentDetails

            ' Arguments are positional in ComponentDetails constructor order. manages_node and
            ' both dates are cast with CType and must not be NULL, since DBNull does not convert
            ' to Boolean or Date.
            Return New ComponentDetails(DataObject.ConvertDBNullToZeroInteger(reader("component_id")), _
          DataObject.ConvertDBNullToZeroInteger(reader("root_id")), _
          DataObject.ConvertDBNullToString(reader("name")), _
          DataObject.ConvertDBNullToString(reader("menu_text")), _
          DataObject.ConvertDBNullToString(reader("panel_ascx")), _
          CType(reader("manages_node"), Boolean), _
          DataObject.ConvertDBNullToString(reader("admin_virtual_path")), _
          CType(reader("created_date"), Date), _
          CType(reader("last_modified_date"), Date), _
          DataObject.ConvertDBNullToString(reader("last_modified_by")))

        End Function

        'Abstract Methods: derived classes must override these methods 
        Public MustOverride Function GetComponent(ByVal component_id As Integer) As ComponentDetails
        Public MustOverride Function GetComponents() As List(Of ComponentDetails)
        Public MustOverride Function GetComponents(ByVal root_id As Integer) As List(Of ComponentDetails)
        Public MustOverride Function GetComponentsManageNode(ByVal root_id As Integer) As List(Of ComponentDetails)


    End Class


End Namespace

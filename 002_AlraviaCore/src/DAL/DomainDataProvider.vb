' Defines the abstract data provider for domain names attached to roots. Instance builds the
' subclass named by the Core component's "domains" provider entry by reflection and caches it in a
' shared field. The base constructor copies that entry's connection string and caching settings
' into DataAccess. Subclasses map reader rows to DomainDetails through the shared mappers below
' and implement the abstract operations.
Imports Alravia.Base
Imports Alravia.Base.DAL
Imports Alravia.Base.Configuration
Namespace DAL
    Public MustInherit Class DomainDataProvider
        Inherits DataAccess

        'Instance of consuming application's data provider
        Private Shared _Instance As DomainDataProvider = Nothing

        'Return the application instance of the consuming data provider, given the configuration settings of the application 
        Public Shared Function Instance() As DomainDataProvider

            If _Instance Is Nothing Then
                ' The key here is "domains", plural, while the other providers use singular keys.
                ' It has to match the configuration entry name, and the constructor looks up the
                ' same key.
                _Instance = CType(Activator.CreateInstance(Type.GetType(Globals.Settings.Components.ComponentItem("Core").Providers.ProviderItem("domains").ProviderType)), DomainDataProvider)
            End If
            Return _Instance
        End Function


        ' constructor
        Public Sub New()

            Dim settings As ProviderElement
            settings = Globals.Settings.Components.ComponentItem("Core").Providers.ProviderItem("domains")

            ConnectionString = settings.ConnectionString
            EnableCaching = settings.EnableCaching
            CacheDuration = settings.CacheDuration
            settings = Nothing

        End Sub

        'Data mapping function used to return collection of objects from the database reader.
        Protected Shared Function GetDomainDetailsCollectionFromReader( _
          ByVal reader As IDataReader) As List(Of DomainDetails)
            Dim res As List(Of DomainDetails) = New List(Of DomainDetails)

            ' Each Read moves to the next row before mapping, giving an empty list when there are
            ' no rows. The reader is not closed here.
            While reader.Read()
                res.Add(GetDomainDetailsFromReader(reader))
            End While

            Return res
        End Function

        'Data mapping function used to return individual objects from the database reader.
        Protected Shared Function GetDomainDetailsFromReader( _
          ByVal reader As IDataReader) As DomainDetails


            ' primary_domain and the two dates are cast directly, so a DBNull in any of them
            ' throws InvalidCastException. The argument order must follow the DomainDetails
            ' constructor.
            Return New DomainDetails(DataObject.ConvertDBNullToZeroInteger(reader("domain_id")), _
          DataObject.ConvertDBNullToZeroInteger(reader("root_id")), _
          DataObject.ConvertDBNullToString(reader("domain_name")), _
          CType(reader("primary_domain"), Boolean), _
          CType(reader("created_date"), Date), _
          CType(reader("last_modified_date"), Date), _
          DataObject.ConvertDBNullToString(reader("last_modified_by")))

        End Function

        'Abstract Methods: derived classes must override these methods 
        Public MustOverride Function GetPrimaryDomain(ByVal root_id As Integer) As DomainDetails
        Public MustOverride Function GetDomains() As List(Of DomainDetails)
        Public MustOverride Function GetDomains(ByVal root_id As Integer) As List(Of DomainDetails)
        Public MustOverride Function GetDomainByID(ByVal domain_id As Integer) As DomainDetails
        Public MustOverride Function InsertDomain(ByVal domain As DomainDetails) As Integer
        Public MustOverride Function UpdateDomain(ByVal domain As DomainDetails) As Boolean
        Public MustOverride Function DeleteDomain(ByVal domain_id As Integer) As Boolean
        Public MustOverride Function DeleteDomainByRootID(ByVal root_id As Integer) As Boolean


    End Class


End Namespace

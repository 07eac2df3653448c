' Declares the abstract data layer for ping service records. A concrete subclass, named by the
' "pingservice" entry of the "Core" component's settings, is created once through Instance. Its
' constructor copies that entry's connection and caching options. The shared helpers map reader
' rows to PingServiceDetails.
Imports Alravia.Base
Imports Alravia.Base.Configuration
Imports Alravia.Base.DAL

Namespace DAL

    Public MustInherit Class PingServiceDataProvider
        Inherits DataAccess

#Region "Public Abstract Methods"

        Public MustOverride Function GetPingService(ping_service_id As Integer) As PingServiceDetails
        Public MustOverride Function GetPingServices() As List(Of PingServiceDetails)
        Public MustOverride Function InsertPingService(record As PingServiceDetails) As Integer
        Public MustOverride Function UpdatePingService(record As PingServiceDetails) As Boolean
        Public MustOverride Function DeletePingService(ping_service_id As Integer) As Boolean

#End Region

#Region "Constructor"

        Public Sub New()
            ' Copies the connection string and caching options from the same entry that Instance
            ' uses for the concrete type name.
            Dim provider As ProviderElement = Globals.Settings().Components.ComponentItem("Core").Providers.ProviderItem("pingservice")

            ConnectionString = provider.ConnectionString
            EnableCaching = provider.EnableCaching
            CacheDuration = provider.CacheDuration

            provider = Nothing
        End Sub

#End Region

#Region "Protected Methods"

        Protected Shared Function GetPingServiceDetailsCollectionFromReader(reader As IDataReader) As List(Of PingServiceDetails)
            Dim collection As New List(Of PingServiceDetails)()
            ' An empty result gives an empty list; the caller keeps ownership of the reader.
            While reader.Read()
                collection.Add(GetPingServiceDetailsFromReader(reader))
            End While
            Return collection
        End Function

        Protected Shared Function GetPingServiceDetailsFromReader(reader As IDataReader) As PingServiceDetails
            ' Both dates go through CDate and must not be DBNull. The id, uri and last_modified_by
            ' go through the DBNull conversion helpers.
            Return New PingServiceDetails(ConvertDBNullToZeroInteger(reader("ping_service_id")),
                ConvertDBNullToString(reader("uri")),
                CDate(reader("created_date")),
                CDate(reader("last_modified_date")),
                ConvertDBNullToString(reader("last_modified_by")))
        End Function

#End Region

#Region "Singleton Pattern Implementation"

        Private Shared _Instance As PingServiceDataProvider = Nothing

#End Region

#Region "Public Shared Methods"

        ''' <summary>
        ''' Creates the configured type once and reuses it afterwards. If the type name cannot be
        ''' resolved, Activator.CreateInstance throws ArgumentNullException.
        ''' </summary>
        Public Shared Function Instance() As PingServiceDataProvider
            If _Instance Is Nothing Then
                _Instance =
                    CType(
                    Activator.CreateInstance(
                        Type.GetType(
                            Globals.Settings().Components.ComponentItem("Core").Providers.ProviderItem("pingservice").ProviderType)), PingServiceDataProvider)
            End If
            Return _Instance
        End Function

#End Region

    End Class

End Namespace

' Declares the abstract data layer for master template records. A concrete subclass, named by the
' "masterTemplate" provider entry of the "Core" component's settings, implements the queries.
' Instance creates that subclass once by reflection, and its constructor copies the same entry's
' connection and caching options. The shared helpers turn reader rows into MasterTemplateDetails.
Imports Alravia.Base
Imports Alravia.Base.Configuration
Imports Alravia.Base.DAL

Namespace DAL

    Public MustInherit Class MasterTemplateDataProvider
        Inherits DataAccess

#Region "Public Abstract Methods"

        Public MustOverride Function GetMasterTemplate(master_template_id As Integer) As MasterTemplateDetails
        Public MustOverride Function GetEmbeddedControlsMasterTemplate() As MasterTemplateDetails
        Public MustOverride Function GetMasterTemplates() As List(Of MasterTemplateDetails)
        Public MustOverride Function GetMasterTemplates(root_id As Integer) As List(Of MasterTemplateDetails)
        Public MustOverride Function InsertMasterTemplate(master As MasterTemplateDetails) As Integer
        Public MustOverride Function UpdateMasterTemplate(master As MasterTemplateDetails) As Boolean
        Public MustOverride Function DeleteMasterTemplate(master_template_id As Integer) As Boolean
        Public MustOverride Function DeleteMasterTemplateByRootID(root_id As Integer) As Boolean

#End Region

#Region "Constructor"

        Public Sub New()
            ' The options below come from the same configuration entry whose ProviderType Instance
            ' uses to pick the concrete class.
            Dim provider As ProviderElement = Globals.Settings().Components.ComponentItem("Core").Providers.ProviderItem("masterTemplate")

            ConnectionString = provider.ConnectionString
            EnableCaching = provider.EnableCaching
            CacheDuration = provider.CacheDuration

            provider = Nothing
        End Sub

#End Region

#Region "Protected Shared Methods"

        Protected Shared Function GetMasterTemplateDetailsCollectionFromReader(reader As IDataReader) As List(Of MasterTemplateDetails)
            Dim collection As New List(Of MasterTemplateDetails)()
            ' Reads until Read returns False, so an empty result gives an empty list; the reader
            ' is not closed here, so the caller still owns it.
            While reader.Read()
                collection.Add(GetMasterTemplateDetailsFromReader(reader))
            End While
            Return collection
        End Function

        Protected Shared Function GetMasterTemplateDetailsFromReader(reader As IDataReader) As MasterTemplateDetails
            ' All seven columns must be in the result set. The two dates go through CDate, which
            ' throws InvalidCastException on DBNull.
            Return New MasterTemplateDetails(ConvertDBNullToZeroInteger(reader("master_template_id")),
                                             ConvertDBNullToZeroInteger(reader("root_id")),
                                             ConvertDBNullToString(reader("Name")),
                                             ConvertDBNullToString(reader("master_virtual_path")),
                                             CDate(reader("created_date")),
                                             CDate(reader("last_modified_date")),
                                             ConvertDBNullToString(reader("last_modified_by")))
        End Function

#End Region

#Region "Public Shared Methods"

#Region " Singleton Implementation "

        Private Shared _Instance As MasterTemplateDataProvider = Nothing

        ''' <summary>
        ''' Builds the provider on the first call and returns that same object afterwards. The
        ''' configured type name is resolved with Type.GetType and created through its parameterless
        ''' constructor. An unresolvable name makes Type.GetType return Nothing, and then
        ''' Activator.CreateInstance throws ArgumentNullException.
        ''' </summary>
        Public Shared Function Instance() As MasterTemplateDataProvider
            If _Instance Is Nothing Then
                _Instance =
                    CType(
                    Activator.CreateInstance(
                        Type.GetType(
                            Globals.Settings().Components.ComponentItem("Core").Providers.ProviderItem("masterTemplate").ProviderType)), MasterTemplateDataProvider)
            End If
            Return _Instance
        End Function

#End Region

#End Region

    End Class

End Namespace

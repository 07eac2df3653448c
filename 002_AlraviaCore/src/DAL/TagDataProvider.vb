' Defines the abstract contract for tag and tag-bundle storage, plus the shared pieces every
' concrete provider uses. These are configuration loading in the constructor, conversion of reader
' rows into TagDetails and TagBundleDetails, and a lazily created shared instance. Instance reads
' the provider type name from the Core component's tag provider settings and creates it by
' reflection. That subclass's constructor runs this base constructor, which copies the connection
' string and caching settings from the same settings entry. Concrete providers call the Protected
' Shared helpers while their reader is still open.
Imports Alravia.Base
Imports Alravia.Base.DAL

Namespace DAL

#Region "TagDataProvider"

	Public MustInherit Class TagDataProvider : Inherits DataAccess

		''' <summary>
		''' Runs for every subclass instance, so construction depends on the Core component having a
		''' tag provider entry in the settings.
		''' </summary>
		Public Sub New()

			' Read the configuration specific information for this provider
			Dim objProviderConfiguration As Alravia.Base.Configuration.ProviderElement = Alravia.Base.Globals.Settings().Components.ComponentItem("Core").Providers.ProviderItem("tag")

			' Read the attributes for this provider

			'Get Connection string from web.config
			Me.ConnectionString = objProviderConfiguration.ConnectionString

			' EnableCaching and CacheDuration are only stored here; none of the SqlTagDataProvider
			' methods read them.
			Me.EnableCaching = objProviderConfiguration.EnableCaching
			Me.CacheDuration = objProviderConfiguration.CacheDuration

		End Sub

		#Region "Abstract methods"

		Public MustOverride Function GetTag(ByVal tag_id As Integer) As TagDetails
		Public MustOverride Function GetTags(ByVal root_id As Integer, Optional ByVal entity_type As String = "") As List(Of TagDetails)
		Public MustOverride Function GetTagsByNodeID(ByVal node_id As Integer) As List(Of TagDetails)
		Public MustOverride Function GetTagsByEntityKey(ByVal entity_key As System.Guid) As List(Of TagDetails)
		Public MustOverride Function GetTagBundles(ByVal root_id As Integer) As List(Of TagBundleDetails)
		Public MustOverride Function GetUnbundledTags(ByVal root_id As Integer) As List(Of TagDetails)
		Public MustOverride Function GetBundableTags(ByVal root_id As Integer) As List(Of TagDetails)
		Public MustOverride Function GetBundledTags(ByVal bundle_id As Integer) As List(Of TagDetails)

		Public MustOverride Function InsertTagBundle(ByVal record As TagBundleDetails) As Integer
		Public MustOverride Function DeleteTagBundle(ByVal bundle_id As Integer) As Boolean

		Public MustOverride Function InsertTag(ByVal record As TagDetails) As Integer
		Public MustOverride Function InsertTaggedEntity(ByVal record As TagDetails, ByVal entity_key As System.Guid, ByVal entity_type As String) As Boolean
		Public MustOverride Function UpdateTag(ByVal record As TagDetails) As Boolean
		Public MustOverride Function DeleteTag(ByVal tag_id As Integer) As Boolean
		Public MustOverride Function DeleteEntityTag(ByVal entity_key As System.Guid, Optional ByVal tag_id As Integer = 0) As Boolean

#End Region

		#Region "Helper methods"

		' Create and populate TagDetails object from an IDataReader
		Protected Shared Function GetTagDetailsCollectionFromReader(ByVal reader As IDataReader) As List(Of TagDetails)
			' Reads until Read returns False, so an empty result gives an empty list; any row the
			' caller already consumed with Read is skipped.
			Dim records As New List(Of TagDetails)
			While reader.Read
				records.Add(GetTagDetailsFromReader(reader))
			End While
			Return records
		End Function

		Protected Shared Function GetTagDetailsFromReader(ByVal reader As IDataReader) As TagDetails
			' Every result passed here must expose all nine named columns, count included.
			' used_by_code, created_date and last_modified_date go through CBool and CDate
			' directly, so a DBNull in them throws InvalidCastException, while the other six pass
			' through the DataObject converters.
			Return New TagDetails(DataObject.ConvertDBNullToZeroInteger(reader.Item("tag_id")), _
								  DataObject.ConvertDBNullToZeroInteger(reader.Item("root_id")), _
								  DataObject.ConvertDBNullToZeroInteger(reader.Item("bundle_id")), _
								  DataObject.ConvertDBNullToString(reader.Item("Name")), _
								  CBool(reader.Item("used_by_code")), _
								  DataObject.ConvertDBNullToZeroInteger(reader.Item("count")), _
								  CDate(reader.Item("created_date")), _
								  CDate(reader.Item("last_modified_date")), _
								  DataObject.ConvertDBNullToString(reader.Item("last_modified_by")))
		End Function

		Protected Shared Function GetTagBundleDetailsCollectionFromReader(ByVal reader As IDataReader) As List(Of TagBundleDetails)
			' Same read-until-end rule as the tag list helper; each bundle row needs bundle_id,
			' root_id, Name, both dates and last_modified_by, and CDate throws on a DBNull date.
			Dim records As New List(Of TagBundleDetails)
			While reader.Read
				records.Add(GetTagBundleDetailsFromReader(reader))
			End While
			Return records
		End Function

		Protected Shared Function GetTagBundleDetailsFromReader(ByVal reader As IDataReader) As TagBundleDetails
			Return New TagBundleDetails(DataObject.ConvertDBNullToZeroInteger(reader.Item("bundle_id")), _
										DataObject.ConvertDBNullToZeroInteger(reader.Item("root_id")), _
										DataObject.ConvertDBNullToString(reader.Item("Name")), _
										CDate(reader.Item("created_date")), _
										CDate(reader.Item("last_modified_date")), _
										DataObject.ConvertDBNullToString(reader.Item("last_modified_by")))
		End Function

		#End Region

		#Region "Shared methods"

		' singleton reference to the data provider
		Private Shared _Instance As TagDataProvider = Nothing
		' return the data provider.
		Public Shared Function Instance() As TagDataProvider

			' The first call creates the provider and stores it in _Instance; later calls return
			' that same object, so a later change to ProviderType in configuration is not picked
			' up.
			If _Instance Is Nothing Then
				' Type.GetType needs an assembly-qualified name unless the type is in the calling
				' assembly or mscorlib; when it finds nothing it returns Nothing and
				' CreateInstance throws ArgumentNullException. The type needs a public
				' parameterless constructor, and CType fails if it does not inherit
				' TagDataProvider.
				_Instance = CType(Activator.CreateInstance(System.Type.GetType(Alravia.Base.Globals.Settings().Components.ComponentItem("Core").Providers.ProviderItem("tag").ProviderType)), TagDataProvider)
			End If

			Return _Instance

		End Function

	#End Region

	End Class

	#End Region

End Namespace

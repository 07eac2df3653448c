' Defines the abstract contract for theme storage, plus the shared code concrete providers rely
' on. The constructor loads the Core component's theme provider settings, the reader helpers build
' ThemeDetails from rows, and Instance creates the configured provider type by reflection on first
' use and keeps it. It follows the same pattern as TagDataProvider, reading the theme settings
' entry instead of the tag one.
Imports Alravia.Base
Imports Alravia.Base.DAL

Namespace DAL

	#Region "ThemeDataProvider"

	Public MustInherit Class ThemeDataProvider : Inherits DataAccess

		Public Sub New()

			' Read the configuration specific information for this provider
			Dim objProviderConfiguration As Alravia.Base.Configuration.ProviderElement = Alravia.Base.Globals.Settings().Components.ComponentItem("Core").Providers.ProviderItem("theme")

			' Read the attributes for this provider

			'Get Connection string from web.config
			Me.ConnectionString = objProviderConfiguration.ConnectionString

			' The caching settings are only stored; the SqlThemeDataProvider methods do not read
			' them.
			Me.EnableCaching = objProviderConfiguration.EnableCaching
			Me.CacheDuration = objProviderConfiguration.CacheDuration

		End Sub

		#Region "Abstract methods"

		Public MustOverride Function GetThemes() As List(Of ThemeDetails)
		Public MustOverride Function GetThemes(ByVal root_id As Integer) As List(Of ThemeDetails)
		Public MustOverride Function GetCurrentNodeThemes(ByVal root_id As Integer) As List(Of ThemeDetails)
		Public MustOverride Function GetTheme(ByVal theme_id As Integer) As ThemeDetails
		Public MustOverride Function InsertTheme(ByVal theme As ThemeDetails) As Integer
		Public MustOverride Function UpdateTheme(ByVal theme As ThemeDetails) As Boolean
		Public MustOverride Function DeleteTheme(ByVal theme_id As Integer) As Boolean
		Public MustOverride Function DeleteThemeByRootID(ByVal root_id As Integer) As Boolean
		Public MustOverride Function AllNodesInRootHaveTheme(ByVal root_id As Integer, ByVal theme_id As Integer) As Boolean
		#End Region

		#Region "Helper methods"

		' Create and populate ThemeDetails object from an IDataReader
		Protected Shared Function GetThemeDetailsCollectionFromReader(ByVal reader As IDataReader) As List(Of ThemeDetails)
			' An empty result yields an empty list. Each row needs theme_id, root_id, Name, both
			' dates and last_modified_by, and CDate throws on a DBNull date.
			Dim records As New List(Of ThemeDetails)
			While reader.Read
				records.Add(GetThemeDetailsFromReader(reader))
			End While
			Return records
		End Function

		Protected Shared Function GetThemeDetailsFromReader(ByVal reader As IDataReader) As ThemeDetails
			Return New ThemeDetails(DataObject.ConvertDBNullToZeroInteger(reader.Item("theme_id")), _
									DataObject.ConvertDBNullToZeroInteger(reader.Item("root_id")), _
									DataObject.ConvertDBNullToString(reader.Item("Name")), _
									CDate(reader.Item("created_date")), _
									CDate(reader.Item("last_modified_date")), _
									DataObject.ConvertDBNullToString(reader.Item("last_modified_by")))
		End Function

		#End Region

		#Region "Shared methods"

		' singleton reference to the data provider
		Private Shared _Instance As ThemeDataProvider = Nothing
		' return the data provider.
		Public Shared Function Instance() As ThemeDataProvider

			' As with tags, the first created provider is reused for every later call. The
			' ProviderType name must resolve through Type.GetType, or CreateInstance receives
			' Nothing and throws.
			If _Instance Is Nothing Then
				_Instance = CType(Activator.CreateInstance(System.Type.GetType(Alravia.Base.Globals.Settings().Components.ComponentItem("Core").Providers.ProviderItem("theme").ProviderType)), ThemeDataProvider)
			End If

			Return _Instance

		End Function

	#End Region

	End Class

#End Region

End Namespace

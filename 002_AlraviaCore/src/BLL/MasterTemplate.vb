' MasterTemplate describes an ASP.NET master page stored as a record with a name, a root and a
' virtual path, built from MasterTemplateDetails rows from CoreProvider.MasterTemplate. Lookups by
' id, by root and the full list are cached under "mastertemplate_mastertemplate..." keys, and
' writes purge that prefix string. The content placeholder list is fetched by requesting the admin
' template_discovery.aspx page for a template and reading ContentPlaceHolder ids from its XML
' reply. That list is cached with a file dependency on the master page and is also purged by key
' when the template is updated. The embedded-controls template is created on first request if the
' provider has none.
Imports Alravia.Base
Imports Alravia.Core.DAL
Imports System.Web
Imports System.Xml

Namespace BLL

	Public Class MasterTemplate
		Inherits Alravia.Core.BLL.MasterTemplateBase


#Region " BO Properties "

		''' <summary>
		''' Server.MapPath needs HttpContext.Current, so reading this outside a web request throws
		''' NullReferenceException. Code such as GetMasterTemplatesDictionary and the placeholder
		''' cache dependency relies on this mapping.
		''' </summary>
		Public ReadOnly Property path() As String
			Get
				Return HttpContext.Current.Server.MapPath(master_virtual_path)
			End Get
		End Property

		''' <summary>
		''' Nothing is cached on the object itself, so each read calls Node.GetNodesByMasterTemplate
		''' again.
		''' </summary>
		Public ReadOnly Property nodes() As List(Of Node)
			Get
				Return Alravia.Core.BLL.Node.GetNodesByMasterTemplate(master_template_id)
			End Get
		End Property

		Private _master_template_id As Integer
		Public Property master_template_id() As Integer
			Get
				Return _master_template_id
			End Get
			Set(ByVal value As Integer)
				_master_template_id = value
			End Set
		End Property

		Private _root_id As Integer
		Public Property root_id() As Integer
			Get
				Return _root_id
			End Get
			Set(ByVal value As Integer)
				_root_id = value
			End Set
		End Property

		Private _name As String
		Public Property name() As String
			Get
				Return _name
			End Get
			Set(ByVal value As String)
				_name = value
			End Set
		End Property

		Private _master_virtual_path As String
		Public Property master_virtual_path() As String
			Get
				Return _master_virtual_path
			End Get
			Set(ByVal value As String)
				_master_virtual_path = value
			End Set
		End Property

#End Region

#Region " Constructor "

		' constructor
		Public Sub New(ByVal master_template_id As Integer, ByVal root_id As Integer, ByVal name As String, ByVal master_virtual_path As String, ByVal created_date As DateTime, ByVal last_modified_date As DateTime, ByVal last_modified_by As String)
			MyBase.New()

			Me.master_template_id = master_template_id
			Me.root_id = root_id
			Me.name = name
			Me.master_virtual_path = master_virtual_path
			Me.created_date = created_date
			Me.last_modified_date = last_modified_date
			Me.last_modified_by = last_modified_by

		End Sub

#End Region

#Region " Methods with CRUD "

		Public Shared Function GetMasterTemplate(ByVal master_template_id As Integer) As MasterTemplate
			Dim cacheKey As String = "mastertemplate_mastertemplate_" & master_template_id.ToString
			Dim masterTemplate As MasterTemplate = Nothing

			' And evaluates both sides, so the cache is consulted even when caching is off, and a
			' stored Nothing counts as a miss.
			If ProviderSettings.EnableCaching And BizObject.Cache(cacheKey) IsNot Nothing Then
				masterTemplate = DirectCast(BizObject.Cache(cacheKey), MasterTemplate)
			Else
				masterTemplate = GetMasterTemplateFromMasterTemplateDetails(CoreProvider.MasterTemplate.GetMasterTemplate(master_template_id))
				CacheData(cacheKey, masterTemplate)
			End If
			Return masterTemplate
		End Function

		Public Shared Function GetEmbeddedControlsMasterTemplate() As MasterTemplate
			Dim cacheKey As String = "mastertemplate_mastertemplate_embedded_controls"
			Dim masterTemplate As MasterTemplate = Nothing

			If ProviderSettings.EnableCaching And BizObject.Cache(cacheKey) IsNot Nothing Then
				masterTemplate = DirectCast(BizObject.Cache(cacheKey), MasterTemplate)
			Else
				masterTemplate = GetMasterTemplateFromMasterTemplateDetails(CoreProvider.MasterTemplate.GetEmbeddedControlsMasterTemplate)
				CacheData(cacheKey, masterTemplate)
			End If

			' With no embedded-controls record, one is created from configuration so that callers
			' always get a template back. The branch runs again while the provider still returns
			' none.
			If masterTemplate Is Nothing Then
				Dim newId As Integer
				Dim masterText As String

				' This configured text becomes the new record's master_virtual_path, so the path
				' property and MapPath use it as a virtual path.
				masterText = Alravia.Base.Configuration.ConfigurationBase.EmbeddedControlsMaster

				' The configured text goes in as the master_virtual_path argument. newId
				' receives the Integer id.
				newId = MasterTemplate.InsertMasterTemplate("Embedded Controls Master", masterText)

				' The insert passed "mastertemplate_mastertemplate" for purging, which is the
				' start of the embedded-controls key. The reload goes by id and puts the new
				' record into the cache under "mastertemplate_mastertemplate_<newId>".
				masterTemplate = GetMasterTemplate(newId)
			End If

			Return masterTemplate
		End Function

		Public Shared Function GetMasterTemplates() As List(Of MasterTemplate)
			Dim cacheKey As String = "mastertemplate_mastertemplates"
			Dim c As New List(Of MasterTemplate)

			If ProviderSettings.EnableCaching And BizObject.Cache(cacheKey) IsNot Nothing Then
				c = DirectCast(BizObject.Cache(cacheKey), List(Of MasterTemplate))
			Else
				c = GetMasterTemplateCollectionFromMasterTemplateDetailsList(CoreProvider.MasterTemplate.GetMasterTemplates)
				CacheData(cacheKey, c)
			End If
			Return c
		End Function

		Public Shared Function GetMasterTemplates(ByVal root_id As Integer) As List(Of MasterTemplate)
			Dim cacheKey As String = "mastertemplate_mastertemplates_root_" & root_id.ToString
			Dim c As New List(Of MasterTemplate)

			If ProviderSettings.EnableCaching And BizObject.Cache(cacheKey) IsNot Nothing Then
				c = DirectCast(BizObject.Cache(cacheKey), List(Of MasterTemplate))
			Else
				c = GetMasterTemplateCollectionFromMasterTemplateDetailsList(CoreProvider.MasterTemplate.GetMasterTemplates(root_id))
				CacheData(cacheKey, c)
			End If
			Return c
		End Function

		Public Shared Function GetMasterTemplatesDictionary(ByVal root_id As Integer) As Dictionary(Of String, MasterTemplate)
			' The dictionary is keyed by physical path through the path property, so it needs a
			' web request. Two templates of a root that map to the same file make Dictionary.Add
			' throw ArgumentException.
			Dim masters As List(Of MasterTemplate) = GetMasterTemplates(root_id)
			Dim dict As New Dictionary(Of String, MasterTemplate)
			Dim master As MasterTemplate = Nothing
			For Each master In masters
				dict.Add(master.path, master)
			Next
			Return dict
		End Function

		Public Shared Function GetMasterTemplateContentPlaceholderList(ByVal master_template_id As Integer) As List(Of String)

			Dim phList As List(Of String) = Nothing
			Dim cacheKey As String = "masterlayout_" & master_template_id.ToString

			' EnableCaching is not checked here. Entries are stored by the Insert at the end of
			' the else branch with a CacheDependency on the master file's physical path, so
			' changing that file evicts the list, and UpdateMasterTemplate also purges this key.
			If BizObject.Cache(cacheKey) IsNot Nothing Then
				phList = DirectCast(BizObject.Cache(cacheKey), List(Of String))
			Else

				' purge nodecontrol cache to avoid any stale dependencies
				NodeControl.PurgeOrphanedNodeControlCache()

				' build a new list
				phList = New List(Of String)

				' find out what the admin folder is called
				Dim adminFolder As String = CoreSettings.GetSetting("ADMIN_Directory").Replace("~", "").Replace("/", "")

				' use rest API but don't give it a dynamic url
				Dim sourceUrl As String = String.Format("http://{0}{1}/Masters/template_discovery.aspx?master={2}", BizObject.ServerName, adminFolder, master_template_id.ToString)
				' The admin directory setting is stripped of every "~" and "/", so "~/admin/"
				' becomes "admin". The request goes to the discovery page with the template id in
				' the master query value, and the reply is read as an XML string.
				Dim xmlResponse As String = RemoteAPI.GetRESTQueryResults(sourceUrl)

				' load xml
				Dim xDoc As New XmlDocument()
				' With XmlResolver set to Nothing, LoadXml does not fetch external DTDs or
				' entities named in the reply.
				xDoc.XmlResolver = Nothing
				xDoc.LoadXml(xmlResponse)

				' check for errors
				If xDoc.DocumentElement.LocalName = "error" Then
					' A root element named "error" means the discovery page failed; its text is
					' thrown together with the requested URL, so no list is built or cached.
					Throw New Exception(xDoc.DocumentElement.InnerText & "<br />MAKE CERTAIN YOUR MASTER PAGE EXISTS ON PATH INDICATED " & sourceUrl)
				End If

				' grab the c.p.
				Dim contentPlaceholders As XmlNodeList = xDoc.DocumentElement.SelectNodes("//ContentPlaceHolder")

				Dim i As Integer = 0
				' "//ContentPlaceHolder" matches elements at any depth. A reply with two such
				' elements, with ids "main" and "side", yields the list {"main", "side"} in
				' document order, and a missing id attribute adds an empty string.
				For i = 0 To contentPlaceholders.Count - 1
					phList.Add(DirectCast(contentPlaceholders.Item(i), XmlElement).GetAttribute("id"))
				Next


				' cache the data
				BizObject.Cache.Insert(cacheKey, phList, New System.Web.Caching.CacheDependency(HttpContext.Current.Server.MapPath(GetMasterTemplate(master_template_id).master_virtual_path)))
			End If

			Return phList

		End Function

		Public Function GetMasterTemplateContentPlaceholderList() As List(Of String)
			' Uses this object's id, so the cached list is shared with the shared overload's
			' callers for the same id.
			Return GetMasterTemplateContentPlaceholderList(master_template_id)
		End Function

		Public Function Update() As Boolean
			' UpdateMasterTemplate returns Object, so CBool converts its boxed Boolean. Note that
			' its argument order is name, path, then root_id.
			Return CBool(UpdateMasterTemplate(master_template_id, name, master_virtual_path, root_id))
		End Function

		Public Function Delete() As Boolean
			Dim affected As Boolean = DeleteMasterTemplate(master_template_id)

			If affected Then
				' The id is cleared only after a successful delete, leaving a failed one able to
				' retry.
				master_template_id = 0
			End If

			Return affected
		End Function

		Public Shared Function InsertMasterTemplate(ByVal name As String, ByVal master_virtual_path As String, Optional ByVal root_id As Integer = 0) As Integer
			' root_id defaults to 0 when omitted, as in the embedded-controls insert, and both
			' dates go to the provider as Nothing.
			Dim newId As Integer = CoreProvider.MasterTemplate.InsertMasterTemplate(New MasterTemplateDetails(0, root_id, name, master_virtual_path, Nothing, Nothing, BizObject.CurrentUserName))

			BizObject.PurgeCacheItems("mastertemplate_mastertemplate")
			Return newId
		End Function

		Public Shared Function UpdateMasterTemplate(ByVal master_template_id As Integer, ByVal name As String, ByVal master_virtual_path As String, Optional ByVal root_id As Integer = 0) As Object
			Dim affected As Boolean = CoreProvider.MasterTemplate.UpdateMasterTemplate(New MasterTemplateDetails(master_template_id, root_id, name, master_virtual_path, Nothing, Date.Now, BizObject.CurrentUserName))

			BizObject.PurgeCacheItems("mastertemplate_mastertemplate")
			' Clearing the "masterlayout_" key forces the next placeholder lookup for this id to
			' request the discovery page again.
			BizObject.PurgeCacheItems("masterlayout_" & master_template_id.ToString)
			Return affected
		End Function

		Public Shared Function DeleteMasterTemplate(ByVal master_template_id As Integer) As Boolean
			Dim affected As Boolean = CoreProvider.MasterTemplate.DeleteMasterTemplate(master_template_id)

			Dim e As New Alravia.Base.RecordDeletedEvent("MasterTemplate", master_template_id, Nothing)
			' The event is raised even if the provider deleted nothing, while
			' DeleteMasterTemplateByRootID raises its event only when affected is True.
			e.Raise()

			BizObject.PurgeCacheItems("mastertemplate_mastertemplate")
			Return affected
		End Function

		Public Shared Function DeleteMasterTemplateByRootID(ByVal root_id As Integer) As Boolean
			Dim affected As Boolean = CoreProvider.MasterTemplate.DeleteMasterTemplateByRootID(root_id)

			If affected Then
				Dim e As New Alravia.Base.RecordDeletedEvent("MasterTemplate with root_id", root_id, Nothing)
				e.Raise()
			End If

			BizObject.PurgeCacheItems("mastertemplate_mastertemplate")
			Return affected
		End Function

#End Region

#Region " Private Methods "

		Private Shared Function GetMasterTemplateCollectionFromMasterTemplateDetailsList(ByVal recordset As List(Of MasterTemplateDetails)) As List(Of MasterTemplate)
			Dim o As MasterTemplateDetails = Nothing
			Dim c As New List(Of MasterTemplate)
			' The provider must return a list, because For Each over Nothing throws. An empty list
			' gives an empty result, and each Nothing row becomes a Nothing element.
			For Each o In recordset
				c.Add(GetMasterTemplateFromMasterTemplateDetails(o))
			Next
			Return c
		End Function

		Private Shared Function GetMasterTemplateFromMasterTemplateDetails(ByVal record As MasterTemplateDetails) As MasterTemplate
			If record IsNot Nothing Then
				Return New MasterTemplate(record.master_template_id, record.root_id, record.Name, record.master_virtual_path, record.created_date, record.last_modified_date, record.last_modified_by)
			Else
				Return Nothing
			End If
		End Function

#End Region

	End Class

End Namespace

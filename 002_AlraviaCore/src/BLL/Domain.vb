' Domain holds one domain-name record for a root, building Domain objects from the DomainDetails
' rows that CoreProvider.Domain returns. Each read builds a cache key from its arguments. It
' returns the cached object when caching is on and that key holds a value; otherwise it loads from
' the provider and passes the result to CacheData. Each write calls the provider and then passes
' key strings to BizObject.PurgeCacheItems. The instance methods Update and Delete forward the
' object's own fields to the shared UpdateDomain and DeleteDomain.
Imports Alravia.Base
Imports Alravia.Core.DAL
Imports System.Web

Namespace BLL

	Public Class Domain
		Inherits Alravia.Core.BLL.DomainBase

#Region " BO Properties "

		Private _domain_id As Integer
		Public Property domain_id() As Integer
			Get
				Return _domain_id
			End Get
			Set(ByVal value As Integer)
				_domain_id = value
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

		Private _domain_Name As String
		Public Property domain_name() As String
			Get
				Return _domain_Name
			End Get
			Set(ByVal value As String)
				_domain_Name = value
			End Set
		End Property

		Private _primary_domain As Boolean
		Public Property primary_domain() As Boolean
			Get
				Return _primary_domain
			End Get
			Set(ByVal value As Boolean)
				_primary_domain = value
			End Set
		End Property

#End Region

#Region " Constructor "

		' constructor
		Public Sub New(ByVal domain_id As Integer, ByVal root_id As Integer, ByVal domain_name As String, ByVal primary_domain As Boolean, ByVal created_date As DateTime, ByVal last_modified_date As DateTime, ByVal last_modified_by As String)
			' created_date, last_modified_date and last_modified_by are not declared in this
			' class, so the assignments below set members inherited from DomainBase.
			MyBase.New()

			Me.domain_id = domain_id
			Me.root_id = root_id
			Me.domain_name = domain_name
			Me.primary_domain = primary_domain
			Me.created_date = created_date
			Me.last_modified_date = last_modified_date
			Me.last_modified_by = last_modified_by

		End Sub

#End Region

#Region " Methods with CRUD "

		Public Shared Function GetDomain(ByVal domain_id As Integer) As Domain
			Dim cacheKey As String = "domain_domain_" & domain_id.ToString
			Dim o As Domain = Nothing

			' And does not short-circuit, so the cache is read even when caching is off. A cached
			' Nothing counts as a miss, so an id with no record goes back to the provider on every
			' call.
			If ProviderSettings.EnableCaching And BizObject.Cache(cacheKey) IsNot Nothing Then
				o = DirectCast(BizObject.Cache(cacheKey), Domain)
			Else
				' When the provider finds no row, GetDomainFromDomainDetails returns Nothing, and
				' that Nothing is what reaches both CacheData and the caller.
				o = GetDomainFromDomainDetails(CoreProvider.Domain.GetDomainByID(domain_id))
				CacheData(cacheKey, o)
			End If
			Return o
		End Function

		Public Shared Function GetPrimaryDomain(ByVal root_id As Integer) As Domain
			' For root 3 the key is "domain_domain_primary_3".
			Dim cacheKey As String = "domain_domain_primary_" & root_id.ToString
			Dim o As Domain = Nothing

			If ProviderSettings.EnableCaching And BizObject.Cache(cacheKey) IsNot Nothing Then
				o = DirectCast(BizObject.Cache(cacheKey), Domain)
			Else
				o = GetDomainFromDomainDetails(CoreProvider.Domain.GetPrimaryDomain(root_id))
				CacheData(cacheKey, o)
			End If
			Return o
		End Function

		Public Shared Function GetDomains() As List(Of Domain)
			Dim cacheKey As String = "domain_domains"
			Dim c As New List(Of Domain)

			If ProviderSettings.EnableCaching And BizObject.Cache(cacheKey) IsNot Nothing Then
				c = DirectCast(BizObject.Cache(cacheKey), List(Of Domain))
			Else
				c = GetDomainCollectionFromDomainDetailsList(CoreProvider.Domain.GetDomains)
				CacheData(cacheKey, c)
			End If
			Return c
		End Function

		Public Shared Function GetDomains(ByVal root_id As Integer) As List(Of Domain)
			Dim cacheKey As String = "domain_domains_root_" & root_id.ToString
			Dim c As New List(Of Domain)

			If ProviderSettings.EnableCaching And BizObject.Cache(cacheKey) IsNot Nothing Then
				c = DirectCast(BizObject.Cache(cacheKey), List(Of Domain))
			Else
				c = GetDomainCollectionFromDomainDetailsList(CoreProvider.Domain.GetDomains(root_id))
				CacheData(cacheKey, c)
			End If
			Return c
		End Function

		Public Function Update() As Boolean
			' created_date is not sent from here, because UpdateDomain builds its record with
			' Nothing in that place.
			Return UpdateDomain(domain_id, root_id, domain_name, primary_domain)
		End Function

		Public Function Delete() As Boolean
			Dim altered As Boolean = DeleteDomain(domain_id)

			If altered Then
				' The id is zeroed only after a successful delete, so a failed delete leaves the
				' object with its id for another attempt.
				domain_id = 0
			End If

			Return altered
		End Function

		Public Shared Function InsertDomain(ByVal root_id As Integer, ByVal domain_name As String, Optional ByVal primary_domain As Boolean = False) As Integer
			' The new row goes in with id 0 and Date.Now as both its created and modified date,
			' and the provider's return value is handed back as the new id.
			Dim record As New DomainDetails(0, CInt(BizObject.ConvertNullToIntegerZero(root_id)), BizObject.ConvertNullToEmptyString(domain_name), primary_domain, Date.Now, Date.Now, BizObject.CurrentUserName)
			Dim newId As Integer = CoreProvider.Domain.InsertDomain(record)

			' "domain_domain" is the start of every key this class builds, including
			' "domain_domains_root_3" and "domain_domain_primary_3".
			BizObject.PurgeCacheItems("domain_domain")

			Return newId
		End Function

		Public Shared Function UpdateDomain(ByVal domain_id As Integer, ByVal root_id As Integer, ByVal domain_name As String, Optional ByVal primary_domain As Boolean = False) As Boolean
			' Nothing passed for a DateTime is DateTime.MinValue, so the record carries that as
			' its created date alongside Date.Now as its modified date.
			Dim record As New DomainDetails(CInt(BizObject.ConvertNullToIntegerZero(domain_id)), CInt(BizObject.ConvertNullToIntegerZero(root_id)), BizObject.ConvertNullToEmptyString(domain_name), primary_domain, Nothing, Date.Now, BizObject.CurrentUserName)
			Dim affected As Boolean = CoreProvider.Domain.UpdateDomain(record)

			BizObject.PurgeCacheItems("domain_domain")

			Return affected
		End Function

		Public Shared Function DeleteDomain(ByVal domain_id As Integer) As Boolean

			Dim deleted As Boolean = CoreProvider.Domain.DeleteDomain(domain_id)

			Dim e As New Alravia.Base.RecordDeletedEvent("Domain", domain_id, Nothing)
			' The event is raised whether or not the provider reported a deletion, while
			' DeleteDomainByRootID raises its event only when deleted is True.
			e.Raise()

			' These clear the list keys, the key for this domain id and the primary-domain keys.
			BizObject.PurgeCacheItems("domain_domains")
			' For domain_id 7 this passes "domain_domain_7", the same key that GetDomain builds
			' for that id.
			BizObject.PurgeCacheItems("domain_domain_" & domain_id.ToString)
			BizObject.PurgeCacheItems("domain_domain_primary_")

			Return deleted
		End Function

		Public Shared Function DeleteDomainByRootID(ByVal root_id As Integer) As Boolean

			Dim deleted As Boolean = CoreProvider.Domain.DeleteDomainByRootID(root_id)
			If deleted Then
				Dim e As New Alravia.Base.RecordDeletedEvent("Domains(s) with root_id", root_id, Nothing)
				e.Raise()
			End If

			BizObject.PurgeCacheItems("domain_domains")
			' The ids of the removed domains are not loaded here, so the broader "domain_domain"
			' string is passed instead of per-id keys.
			BizObject.PurgeCacheItems("domain_domain")

			Return deleted
		End Function

#End Region

#Region " Private Methods "

		''' <summary>
		''' For Each over a Nothing recordset throws NullReferenceException, so the provider must
		''' return a list. An empty list gives an empty result, and a Nothing entry becomes a
		''' Nothing element.
		''' </summary>
		Private Shared Function GetDomainCollectionFromDomainDetailsList(ByVal recordset As List(Of DomainDetails)) As List(Of Domain)
			Dim c As New List(Of Domain)
			Dim o As DomainDetails = Nothing
			For Each o In recordset
				c.Add(GetDomainFromDomainDetails(o))
			Next
			Return c
		End Function

		Private Shared Function GetDomainFromDomainDetails(ByVal record As DomainDetails) As Domain
			If record IsNot Nothing Then
				Return New Domain(record.domain_id, record.root_id, record.domain_name, record.primary_domain, record.created_date, record.last_modified_date, record.last_modified_by)
			Else
				Return Nothing
			End If
		End Function

#End Region

	End Class

End Namespace

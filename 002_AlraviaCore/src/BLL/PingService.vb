' Notifies the configured ping services that a URL has changed, and provides cached lookups and
' edits of the ping service records. Send walks the list from GetPingServices and calls Execute
' once for each service not yet marked in the cache for that URL. It then writes two markers: one
' per service-and-URL pair, which Send checks, and one per URL, which HasBeenPinged checks. The
' data-access methods read through CoreProvider.PingService, turn PingServiceDetails records into
' PingService objects and cache them. Each write passes "pingservice_pingservice" to
' PurgeCacheItems, and every key built here begins with that string.
Imports System.Collections.Generic
Imports System.Web.Management
Imports System.Web.Mail

Imports Alravia.Base
Imports Alravia.Base.Configuration
Imports Alravia.Syndication.XmlRpc



Imports Alravia.Core.DAL

Namespace BLL
    Partial Public Class PingService
        Inherits PingServiceBase
        ''' <summary>
        ''' Backing field for ping_service_id; the instance Delete sets it to 0 on success.
        ''' </summary>
        Private _ping_service_id As Integer
        Private _uri As String
        
        ''' <summary>
        ''' Used by GetPingServiceFromPingServiceDetails to copy a provider record field for field,
        ''' assigning through the public properties.
        ''' </summary>
        Public Sub New(ByVal ping_service_id As Integer, _
        ByVal uri As String, _
        ByVal created_date As DateTime, _
        ByVal last_modified_date As DateTime, _
        ByVal last_modified_by As String)
            Me.ping_service_id = ping_service_id
            Me.uri = uri
            Me.created_date = created_date
            Me.last_modified_date = last_modified_date
            Me.last_modified_by = last_modified_by
        End Sub

#Region " Business Methods "

        Public Shared Sub Send(ByVal url As Uri)
            ' The list comes from GetPingServices, so with caching on it may be the cached copy
            ' rather than a fresh provider read.
            Dim pingServices As List(Of PingService) = GetPingServices
            Dim item As PingService = Nothing
            For Each item In pingServices
                ' The key joins the service uri and the target URL, so each pair is pinged at most
                ' once while its marker stays cached; the same service with a different URL gets
                ' its own key.
                Dim cacheKey As String = "pingservice_pingservice_send_" & item.uri & "_" & url.ToString
                ' Or evaluates both sides, so the cache is read even when caching is off; in that
                ' case every service is pinged on every call, but the markers are still written.
                If Not ProviderSettings.EnableCaching Or BizObject.Cache(cacheKey) Is Nothing Then
                    Execute(item.uri, url)
                    ' The markers are written whether or not the ping succeeded, because Execute
                    ' never throws.
                    CacheData(cacheKey, "Already Pinged")
                    ' This per-URL marker is what HasBeenPinged reads; it is rewritten after each
                    ' service is pinged for the URL.
                    CacheData("pingservice_pingservice_ping_" & url.ToString, "Already Pinged")
                End If
            Next
        End Sub

        ''' <summary>
        ''' Sends one weblogUpdates.ping XML-RPC call to service, with two string parameters: the
        ''' name of Groove.admin_root and the changed URL.
        ''' </summary>
        Public Shared Sub Execute(ByVal service As String, ByVal url As Uri)
            Try
                Dim request As XmlRpcRequest = New XmlRpcRequest
                request.methodName = "weblogUpdates.ping"
                request.params.Add(New XmlRpcValue(Alravia.Core.UI.Groove.admin_root.name, XmlRpcValue.ValueType.STRING))
                request.params.Add(New XmlRpcValue(url.ToString, XmlRpcValue.ValueType.STRING))

                ' The service string must be an absolute URI; a relative or malformed one makes
                ' the Uri constructor throw, which lands in the same Catch as a failed send.
                request.Send(New Uri(service, UriKind.Absolute))
            Catch ex As Exception
                ' The exception is swallowed here: it is written to the event log only when
                ' ConfigurationBase.EnableLogging is set, and otherwise leaves no trace.
                If ConfigurationBase.EnableLogging Then EventLogger.Write(String.Format("Failed to ping {0} - {1}", service, ex.Message), "PingService.Exectue", True)
            End Try
        End Sub

        ''' <summary>
        ''' Returns True once Send has handled this URL for at least one service and the marker is
        ''' still cached; it reads the cache directly, whatever ProviderSettings.EnableCaching says.
        ''' </summary>
        Public Shared Function HasBeenPinged(ByVal url As Uri) As Boolean
            Dim cacheKey As String = "pingservice_pingservice_ping_" & url.ToString
            Return BizObject.Cache(cacheKey) IsNot Nothing
        End Function

#End Region

#Region " Data Access "

        Public Shared Function GetPingService(ByVal ping_service_id As Integer) As PingService
            Dim cacheKey As String = "pingservice_pingservice_" & ping_service_id.ToString
            Dim objPingService As PingService = Nothing
            ' And is not short-circuiting, so the cache is read even with caching off; a cached
            ' Nothing counts as a miss, so an unknown id goes back to the provider on every call.
            If ProviderSettings.EnableCaching And BizObject.Cache(cacheKey) IsNot Nothing Then
                objPingService = CType(BizObject.Cache(cacheKey), PingService)
            Else
                ' Yields Nothing when the provider returns no record for the id.
                objPingService = GetPingServiceFromPingServiceDetails(CoreProvider.PingService.GetPingService(ping_service_id))
                CacheData(cacheKey, objPingService)
            End If
            Return objPingService
        End Function

        Public Shared Function GetPingServices() As List(Of PingService)
            ' A single fixed key holds the whole list, so callers such as Send only see an insert,
            ' update or delete once this entry is purged.
            Dim cacheKey As String = "pingservice_pingservices"
            Dim colPingServices As List(Of PingService) = Nothing
            If ProviderSettings.EnableCaching And BizObject.Cache(cacheKey) IsNot Nothing Then
                colPingServices = CType(BizObject.Cache(cacheKey), List(Of PingService))
            Else
                colPingServices = GetPingServiceCollectionFromPingServiceDetailsList(CoreProvider.PingService.GetPingServices())
                CacheData(cacheKey, colPingServices)
            End If
            Return colPingServices
        End Function

        Public Shared Function InsertPingService(ByVal uri As String) As Integer
            ' Only uri and CurrentUserName come from the caller; the model carries id 0 and
            ' DateTime.MinValue for both dates, and the new id is whatever the provider returns.
            Dim model As New PingServiceDetails(0, _
            uri, _
            DateTime.MinValue, _
            DateTime.MinValue, _
            CurrentUserName)
            Dim retVal As Integer = CoreProvider.PingService.InsertPingService(model)
            BizObject.PurgeCacheItems("pingservice_pingservice")
            Return retVal
        End Function

        Public Shared Function UpdatePingService(ByVal ping_service_id As Integer, ByVal uri As String) As Boolean
            Dim model As New PingServiceDetails(ping_service_id, _
            uri, _
            DateTime.MinValue, _
            DateTime.MinValue, _
            CurrentUserName)
            Dim retVal As Boolean = CoreProvider.PingService.UpdatePingService(model)
            BizObject.PurgeCacheItems("pingservice_pingservice")
            Return retVal
        End Function

        ''' <summary>
        ''' Writes the instance's current ping_service_id and uri through UpdatePingService, so a
        ''' caller sets uri and then calls Update to persist it.
        ''' </summary>
        Public Overloads Function Update() As Boolean
            Return UpdatePingService(ping_service_id, uri)
        End Function

        Public Shared Function DeletePingService(ByVal ping_service_id As Integer) As Boolean
            Dim retVal As Boolean = CoreProvider.PingService.DeletePingService(ping_service_id)
            ' The deletion event is raised and the cache purged whether or not the provider
            ' reported success.
            Dim de As New RecordDeletedEvent("PingService", ping_service_id, Nothing)
            de.Raise()
            BizObject.PurgeCacheItems("pingservice_pingservice")
            Return retVal
        End Function

        Public Overloads Function Delete() As Boolean
            Dim retVal As Boolean = PingService.DeletePingService(ping_service_id)
            ' After a successful delete the instance holds id 0, so a later Update or Delete on it
            ' targets id 0.
            If retVal Then ping_service_id = 0
            Return retVal
        End Function

        Private Shared Function GetPingServiceCollectionFromPingServiceDetailsList( _
        ByVal recordset As List(Of PingServiceDetails)) As  List(Of PingService)
            ' Records map one to one, so a Nothing record in the list becomes a Nothing entry; a
            ' Nothing list makes For Each throw.
            Dim collection As New List(Of PingService)
            Dim item As PingServiceDetails = Nothing
            For Each item In recordset
                collection.Add(GetPingServiceFromPingServiceDetails(item))
            Next
            Return collection
        End Function

        Private Shared Function GetPingServiceFromPingServiceDetails( _
        ByVal record As PingServiceDetails) As PingService
            ' A Nothing record maps to Nothing, which GetPingService passes straight to its
            ' caller.
            If Not record Is Nothing Then
                Return New PingService(record.ping_service_id, _
                record.uri, _
                record.created_date, _
                record.last_modified_date, _
                record.last_modified_by)
            Else
                Return Nothing
            End If
        End Function

#End Region

    End Class

End Namespace

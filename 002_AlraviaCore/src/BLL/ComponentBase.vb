' Abstract base that binds subclasses to the "component" provider entry, whose EnableCaching and
' CacheDuration control CacheData.
Imports System
Imports System.Web
Imports System.Web.Caching
Imports Alravia.Base
Imports Alravia.Base.Configuration
Imports Alravia.Core.DAL

Namespace BLL
    Public MustInherit Class ComponentBase

        Inherits CoreBase

#Region "Methods"

        Protected Shared Function ProviderSettings() As ProviderElement

            Return CoreSettings.Providers.ProviderItem("component")

        End Function

        ''' <summary>
        ''' Expiry is absolute: with CacheDuration 300 the entry leaves the cache five minutes after
        ''' insertion, whatever its reads. Insert replaces any entry already under the key, and
        ''' Nothing is skipped.
        ''' </summary>
        Protected Shared Sub CacheData(ByVal key As String, ByVal data As Object)

            If ProviderSettings.EnableCaching And (Not data Is Nothing) Then

                BizObject.Cache.Insert(key, data, Nothing, DateTime.Now.AddSeconds(ProviderSettings.CacheDuration), TimeSpan.Zero)

            End If

        End Sub

#End Region

    End Class

End Namespace

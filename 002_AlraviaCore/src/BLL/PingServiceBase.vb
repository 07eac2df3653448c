' Abstract base linking subclasses to the "pingservice" provider entry, whose EnableCaching and
' CacheDuration steer CacheData.
Imports System.Web
Imports System.Web.Caching
Imports Alravia.Base
Imports Alravia.Base.Configuration

Namespace BLL
    Public MustInherit Class PingServiceBase

        Inherits CoreBase
        
#Region "Methods"

        Protected Shared Function ProviderSettings() As ProviderElement

            Return CoreSettings.Providers.ProviderItem("pingservice")

        End Function

        ''' <summary>
        ''' Skips Nothing. Otherwise the entry expires CacheDuration seconds after insertion, and
        ''' reading it does not extend its life.
        ''' </summary>
        Protected Shared Sub CacheData(ByVal key As String, ByVal data As Object)

            If ProviderSettings.EnableCaching And (Not data Is Nothing) Then

                BizObject.Cache.Insert(key, data, Nothing, DateTime.Now.AddSeconds(ProviderSettings.CacheDuration), TimeSpan.Zero)

            End If

        End Sub

#End Region

    End Class

End Namespace

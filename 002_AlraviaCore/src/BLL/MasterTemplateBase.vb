' Abstract base binding subclasses to the "masterTemplate" provider entry, whose EnableCaching and
' CacheDuration govern CacheData.
Imports System.Web
Imports System.Web.Caching
Imports Alravia.Base
Imports Alravia.Base.Configuration

Namespace BLL
    Public MustInherit Class MasterTemplateBase

        Inherits CoreBase

#Region "Methods"

        Protected Shared Function ProviderSettings() As ProviderElement

            Return CoreSettings.Providers.ProviderItem("masterTemplate")

        End Function

        ''' <summary>
        ''' Caches non-Nothing data until CacheDuration seconds from now. Reads never push that
        ''' expiry back, because the sliding window is TimeSpan.Zero.
        ''' </summary>
        Protected Shared Sub CacheData(ByVal key As String, ByVal data As Object)

            If ProviderSettings.EnableCaching And (Not data Is Nothing) Then

                BizObject.Cache.Insert(key, data, Nothing, DateTime.Now.AddSeconds(ProviderSettings.CacheDuration), TimeSpan.Zero)

            End If

        End Sub

#End Region

    End Class

End Namespace

' Abstract base binding subclasses to the "domains" provider entry, whose EnableCaching and
' CacheDuration control CacheData.
Imports System.Web
Imports System.Web.Caching
Imports Alravia.Base
Imports Alravia.Base.Configuration

Namespace BLL
    Public MustInherit Class DomainBase

        Inherits CoreBase

#Region "Methods"

        Protected Shared Function ProviderSettings() As ProviderElement

            Return CoreSettings.Providers.ProviderItem("domains")

        End Function

        ''' <summary>
        ''' Stores only non-Nothing data while caching is on. The entry expires CacheDuration
        ''' seconds from now, and a later Insert under the same key replaces it.
        ''' </summary>
        Protected Shared Sub CacheData(ByVal key As String, ByVal data As Object)

            If ProviderSettings.EnableCaching And (Not data Is Nothing) Then

                BizObject.Cache.Insert(key, data, Nothing, DateTime.Now.AddSeconds(ProviderSettings.CacheDuration), TimeSpan.Zero)

            End If

        End Sub

#End Region

    End Class

End Namespace

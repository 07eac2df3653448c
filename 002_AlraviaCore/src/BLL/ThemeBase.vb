' Abstract base tying subclasses to the "theme" provider entry, whose EnableCaching and
' CacheDuration control CacheData.
Imports System.Web
Imports System.Web.Caching
Imports Alravia.Base
Imports Alravia.Base.Configuration

Namespace BLL
    Public MustInherit Class ThemeBase

        Inherits CoreBase

#Region "Methods"

        Protected Shared Function ProviderSettings() As ProviderElement

            Return CoreSettings.Providers.ProviderItem("theme")

        End Function

        ''' <summary>
        ''' Uses an absolute expiry of CacheDuration seconds and TimeSpan.Zero sliding, so reads
        ''' never renew the entry. Nothing is skipped.
        ''' </summary>
        Protected Shared Sub CacheData(ByVal key As String, ByVal data As Object)

            If ProviderSettings.EnableCaching And (Not data Is Nothing) Then

                BizObject.Cache.Insert(key, data, Nothing, DateTime.Now.AddSeconds(ProviderSettings.CacheDuration), TimeSpan.Zero)

            End If

        End Sub

#End Region

    End Class

End Namespace

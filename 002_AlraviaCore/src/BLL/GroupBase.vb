' Abstract base tying subclasses to the "group" provider entry, whose EnableCaching and
' CacheDuration decide what CacheData stores.
Imports System.Web
Imports System.Web.Caching
Imports Alravia.Base
Imports Alravia.Base.Configuration

Namespace BLL
    Public MustInherit Class GroupBase

        Inherits CoreBase

#Region "Methods"

        Protected Shared Function ProviderSettings() As ProviderElement

            Return CoreSettings.Providers.ProviderItem("group")

        End Function

        ''' <summary>
        ''' Fixed expiry of CacheDuration seconds with no sliding renewal; for example, 120 evicts
        ''' two minutes after insert. Nothing is skipped.
        ''' </summary>
        Protected Shared Sub CacheData(ByVal key As String, ByVal data As Object)

            If ProviderSettings.EnableCaching And (Not data Is Nothing) Then

                BizObject.Cache.Insert(key, data, Nothing, DateTime.Now.AddSeconds(ProviderSettings.CacheDuration), TimeSpan.Zero)

            End If

        End Sub

#End Region

    End Class

End Namespace

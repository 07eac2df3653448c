' Abstract base tying subclasses to the "publish" provider entry, whose EnableCaching and
' CacheDuration control CacheData.
Imports System.Web
Imports System.Web.Caching
Imports Alravia.Base
Imports Alravia.Base.Configuration

Namespace BLL
    Public MustInherit Class PublishBase

        Inherits CoreBase

#Region "Methods"

        Protected Shared Function ProviderSettings() As ProviderElement

            Return CoreSettings.Providers.ProviderItem("publish")

        End Function

        ''' <summary>
        ''' Absolute expiry only: a CacheDuration of 30 drops the entry thirty seconds after insert.
        ''' Nothing and disabled caching both store nothing.
        ''' </summary>
        Protected Shared Sub CacheData(ByVal key As String, ByVal data As Object)

            If ProviderSettings.EnableCaching And (Not data Is Nothing) Then

                BizObject.Cache.Insert(key, data, Nothing, DateTime.Now.AddSeconds(ProviderSettings.CacheDuration), TimeSpan.Zero)

            End If

        End Sub

#End Region

    End Class

End Namespace

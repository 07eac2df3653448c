' Supplies subclasses with the "comment" provider entry and a cache writer driven by that entry's
' EnableCaching and CacheDuration.
Imports System.Web
Imports System.Web.Caching
Imports Alravia.Base
Imports Alravia.Base.Configuration

Namespace BLL
    Public Class CommentBase

        Inherits CoreBase

#Region "Methods"

        Protected Shared Function ProviderSettings() As ProviderElement

            Return CoreSettings.Providers.ProviderItem("comment")

        End Function

        ''' <summary>
        ''' Inserts with an absolute expiry CacheDuration seconds from now and no sliding window, so
        ''' 60 means gone a minute later however often it is read. Nothing is never stored.
        ''' </summary>
        Protected Shared Sub CacheData(ByVal key As String, ByVal data As Object)

            If ProviderSettings.EnableCaching And (Not data Is Nothing) Then

                BizObject.Cache.Insert(key, data, Nothing, DateTime.Now.AddSeconds(ProviderSettings.CacheDuration), TimeSpan.Zero)

            End If

        End Sub

#End Region

    End Class

End Namespace

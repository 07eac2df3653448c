' Abstract base for node classes. It exposes the "node" provider entry, the general
' CoreSettings.Settings collection, and a cache writer that obeys the provider's EnableCaching and
' CacheDuration.
Imports System
Imports System.Web
Imports System.Web.Caching
Imports Alravia.Base
Imports Alravia.Base.Configuration

Namespace BLL
    Public MustInherit Class NodeBase

        Inherits CoreBase

#Region "Methods"

        Protected Shared Function ProviderSettings() As ProviderElement

            Return CoreSettings.Providers.ProviderItem("node")

        End Function

        ''' <summary>
        ''' Returns the shared settings collection rather than the node provider entry, for values
        ''' that are not provider-specific.
        ''' </summary>
        Protected Shared Function ConfigSettings() As SettingsCollection

            Return CoreSettings.Settings

        End Function

        ''' <summary>
        ''' Inserts non-Nothing data with an absolute expiry CacheDuration seconds ahead; a repeated
        ''' key overwrites the earlier entry.
        ''' </summary>
        Protected Shared Sub CacheData(ByVal key As String, ByVal data As Object)

            If ProviderSettings.EnableCaching And (Not data Is Nothing) Then

                BizObject.Cache.Insert(key, data, Nothing, DateTime.Now.AddSeconds(ProviderSettings.CacheDuration), TimeSpan.Zero)

            End If

        End Sub

#End Region

    End Class

End Namespace

' Gives callers one static entry point for every core data provider. Each function only forwards
' to that provider class's Instance, so the first call for a provider triggers its configuration
' lookup and reflective construction. Later calls return the same cached object.
Namespace DAL
    Public Class CoreProvider


        ''' <summary>
        ''' Equivalent to calling DomainDataProvider.Instance() directly. Every function below has
        ''' the same shape, so exposing another provider means adding one forwarding function.
        ''' </summary>
        Public Shared Function Domain() As DomainDataProvider
            Return DomainDataProvider.Instance()
        End Function

        Public Shared Function Comment() As CommentDataProvider
            Return CommentDataProvider.Instance()
        End Function

        Public Shared Function Component() As ComponentDataProvider
            Return ComponentDataProvider.Instance()
        End Function


        Public Shared Function Control() As ControlDataProvider
            Return ControlDataProvider.Instance()
        End Function


        Public Shared Function Group() As GroupDataProvider
            Return GroupDataProvider.Instance()
        End Function


        Public Shared Function MasterTemplate() As MasterTemplateDataProvider
            Return MasterTemplateDataProvider.Instance()
        End Function


        Public Shared Function Node() As NodeDataProvider
            Return NodeDataProvider.Instance()
        End Function


        Public Shared Function PingService() As PingServiceDataProvider
            Return PingServiceDataProvider.Instance()
        End Function


        Public Shared Function Publish() As PublishDataProvider
            Return PublishDataProvider.Instance()
        End Function


        Public Shared Function Root() As RootDataProvider
            Return RootDataProvider.Instance()
        End Function


        Public Shared Function Tag() As TagDataProvider
            Return TagDataProvider.Instance()
        End Function


        Public Shared Function Theme() As ThemeDataProvider
            Return ThemeDataProvider.Instance()
        End Function

    End Class
End Namespace

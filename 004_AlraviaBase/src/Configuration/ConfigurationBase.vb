Imports System.Configuration
Imports System.Configuration.ConfigurationManager
Imports System

Imports System.Web

Namespace Configuration

    ''' <summary>
    ''' Static access to settings. Most members read Globals.Settings, but VirtualPath comes from
    ''' the current request.
    ''' </summary>
    Public MustInherit Class ConfigurationBase

        ''' <summary>
        ''' Each property here reads Globals.Settings again on every access, so changes to that
        ''' object show through at once; the lower-case member name still binds because Visual Basic
        ''' ignores case.
        ''' </summary>
        Shared ReadOnly Property DefaultConnectionStringName() As String
            Get
                Return Globals.Settings.defaultConnectionStringName
            End Get
        End Property

        Shared ReadOnly Property DefaultCacheDuration() As Integer
            Get
                Return Globals.Settings.DefaultCacheDuration
            End Get
        End Property

        Shared ReadOnly Property SmtpServer() As String
            Get
                Return Globals.Settings.SmtpServer
            End Get
        End Property

        Shared ReadOnly Property EnableLogging() As Boolean
            Get
                Return Globals.Settings.EnableLogging
            End Get
        End Property

        ''' <summary>
        ''' Always ends with "/". The root application gives "/", and "/shop" gives "/shop/". This
        ''' needs a current request.
        ''' </summary>
        Shared ReadOnly Property VirtualPath() As String
            Get
                Dim app_path As String = HttpContext.Current.Request.ApplicationPath
                ' ApplicationPath has a slash at the end only for the root application, so the
                ' slash is added for virtual directories. Callers can then append page names
                ' directly, as "/shop/" & "default.aspx".
                If Not app_path.EndsWith("/") Then
                    app_path += "/"
                End If
                Return app_path
            End Get
        End Property

        Shared ReadOnly Property EmbeddedControlsMaster() As String
            Get
                Return Globals.Settings.EmbeddedControlsMaster
            End Get
        End Property

        Shared ReadOnly Property LogFileDirectory() As String
            Get
                Return Globals.Settings.LogFileDirectory
            End Get
        End Property

        Shared ReadOnly Property APIs() As APICollection
            Get
                Return Globals.Settings.APIs
            End Get
        End Property

        Shared Function GetTranslatedConfigurationUrl(ByVal url As String) As String
            ' Every occurrence of the token becomes the authority plus the application path, with
            ' no scheme added. For host "host:8080" and VirtualPath "/shop/",
            ' "[[Alravia.site_root]]login.aspx" becomes "host:8080/shop/login.aspx". ToAbsolute
            ' leaves an already rooted path as it is.
            If url.Contains("[[Alravia.site_root]]") Then
                url = url.Replace("[[Alravia.site_root]]", System.Web.HttpContext.Current.Request.Url.Authority & System.Web.VirtualPathUtility.ToAbsolute(VirtualPath))
            End If
            Return url
        End Function

    End Class

    ''' <summary>
    ''' Provider elements are keyed by Name. The indexer matches its argument against Name and
    ''' returns Nothing when no element has it.
    ''' </summary>
    Public Class ProviderCollection
        Inherits System.Configuration.ConfigurationElementCollection

        ''' <summary>
        ''' The configuration system calls this for each child element it reads, so every item in
        ''' the collection is a ProviderElement.
        ''' </summary>
        Protected Overrides Function CreateNewElement() As System.Configuration.ConfigurationElement
            Return New ProviderElement
        End Function

        Protected Overrides Function GetElementKey(ByVal element As System.Configuration.ConfigurationElement) As Object
            ' Name is the key that the base class uses for lookup, so the indexer and BaseGet both
            ' find elements by Name.
            Return DirectCast(element, ProviderElement).Name
        End Function

        Default ReadOnly Property ProviderItem(ByVal index As Object) As ProviderElement
            Get
                ' Because the parameter is typed Object, the BaseGet(key) overload is chosen, so
                ' an Integer argument is looked up as a key and not used as a position.
                Return DirectCast(Me.BaseGet(index), ProviderElement)
            End Get
        End Property

    End Class

End Namespace

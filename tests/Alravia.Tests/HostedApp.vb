Imports System.Web
Imports System.Web.Hosting

''' <summary>
''' Runs test code inside an ASP.NET application domain hosted in the test process, whose web.config is
''' this project's App.config, so that Globals.Settings, HttpContext.Current and the cache work there as
''' they do in the site.
''' </summary>
Public Class HostedApp
    Inherits MarshalByRefObject

    Private Shared host As HostedApp
    Private Shared ReadOnly hostLock As New Object

    Public Shared Sub Run(ByVal body As Action)
        SyncLock hostLock
            If host Is Nothing Then
                host = Create("alravia-tests-" & Process.GetCurrentProcess().Id, Nothing)
            End If
        End SyncLock
        host.Invoke(body)
    End Sub

    ''' <summary>
    ''' Lays out an application folder under the temp folder with this project's assemblies and, as its
    ''' web.config, App.config as edit leaves it, and hosts it.
    ''' </summary>
    Public Shared Function Create(ByVal folder As String, ByVal edit As Action(Of Xml.XmlDocument)) As HostedApp
        Dim outDir As String = IO.Path.GetDirectoryName(GetType(HostedApp).Assembly.Location)
        Dim app As String = IO.Path.Combine(IO.Path.GetTempPath(), folder)
        IO.Directory.CreateDirectory(IO.Path.Combine(app, "bin"))
        For Each f As String In IO.Directory.GetFiles(outDir, "*.dll")
            IO.File.Copy(f, IO.Path.Combine(app, "bin", IO.Path.GetFileName(f)), True)
        Next
        Dim config As New Xml.XmlDocument()
        config.Load(GetType(HostedApp).Assembly.Location & ".config")
        If edit IsNot Nothing Then edit(config)
        config.Save(IO.Path.Combine(app, "web.config"))
        Return CType(ApplicationHost.CreateApplicationHost(GetType(HostedApp), "/", app), HostedApp)
    End Function

    Public Sub Invoke(ByVal body As Action)
        HttpContext.Current = New HttpContext(New HttpRequest("", "http://127.0.0.1/", ""), New HttpResponse(New IO.StringWriter()))
        Try
            body()
        Catch ex As Exception
            ' xunit's exceptions do not cross application domains; their text does.
            Throw New Exception(ex.ToString())
        Finally
            HttpContext.Current = Nothing
        End Try
    End Sub

    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function
End Class

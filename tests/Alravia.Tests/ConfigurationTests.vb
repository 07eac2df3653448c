Imports Xunit
Imports Alravia
Imports Alravia.Base.Configuration

''' <summary>
''' The Obnodex/Alravia section, read from this project's App.config through Base.Globals.Settings.
''' </summary>
Public Class ConfigurationTests

    <Fact>
    Public Sub ReadsComponentsProvidersSettingsAndApis()
        ' HostedApp.Run executes the shared method inside the hosted ASP.NET domain, where
        ' Base.Globals.Settings is read from this project's App.config acting as web.config.
        HostedApp.Run(AddressOf ReadsComponentsProvidersSettingsAndApisInApp)
    End Sub

    Public Shared Sub ReadsComponentsProvidersSettingsAndApisInApp()
        Dim core As ComponentElement = Base.Globals.Settings.Components("Core")
        Assert.Equal(1, core.component_id)
        ' The lookup by component id hands back the very element that the name lookup returned. An
        ' id that no component carries, such as 2, gives Nothing.
        Assert.Same(core, Base.Globals.Settings.GetComponentSectionByComponentID(1))
        Assert.Null(Base.Globals.Settings.GetComponentSectionByComponentID(2))
        Assert.Equal("~/App_Data/ThemeManifests/", core.Settings("THEME_ManifestDirectory").Value)
        ' A settings key that is absent reads as Nothing rather than throwing.
        Assert.Null(core.Settings("missing"))
        Dim node As ProviderElement = core.Providers("node")
        Assert.Equal("Alravia.Core.DAL.SqlClient.SqlNodeDataProvider, AlraviaCore", node.ProviderType)
        Assert.False(node.EnableCaching)
        Assert.Equal(30, node.CacheDuration)
        ' The lookup of the trackback API is by name, like components, and its expose attribute is
        ' read as a Boolean.
        Assert.True(Base.Globals.Settings.APIs("trackback").expose)
        Assert.Equal("", Base.Globals.Settings.APIs("trackback").xmlns)
    End Sub

    <Fact>
    Public Sub MissingAttributesFallBackToTheSectionDefaults()
        HostedApp.Run(AddressOf MissingAttributesFallBackToTheSectionDefaultsInApp)
    End Sub

    Public Shared Sub MissingAttributesFallBackToTheSectionDefaultsInApp()
        ' The root provider is checked against defaults, unlike node above, which carries an
        ' explicit False and 30.
        Dim root As ProviderElement = Base.Globals.Settings.Components("Core").Providers("root")
        Assert.True(root.EnableCaching)
        Assert.Equal(5, root.CacheDuration)
        ' The connection string is resolved to its text, so the test matches a fragment of it
        ' rather than a name.
        Assert.Contains("Database=alravia", root.ConnectionString)
        ' Without the attribute, the default names a connection string that exists.
        Assert.NotNull(System.Web.Configuration.WebConfigurationManager.ConnectionStrings(New AlraviaSection().defaultConnectionStringName))
        ' SmtpServer and Version are both expected as the literal string "false", not as a
        ' Boolean.
        Assert.Equal("false", ConfigurationBase.SmtpServer)
        Assert.Equal("false", Base.Globals.Settings.Version)
        Assert.False(ConfigurationBase.EnableLogging)
        Assert.Equal("~/site/masters/embedded.master", ConfigurationBase.EmbeddedControlsMaster)
    End Sub

End Class

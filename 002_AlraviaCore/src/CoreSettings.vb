' Gives shared access to the "Core" component's providers, settings and URLs from
' Globals.Settings. Each property looks the component up on every call. GetSetting returns the
' Value of a named settings item.
Imports Alravia.Base
Imports Alravia.Base.Globals
Public Class CoreSettings
    Inherits Alravia.Base.Configuration.ConfigurationBase

    Public Shared ReadOnly Property Providers() As Configuration.ProviderCollection
        Get
            Return Globals.Settings.Components.ComponentItem("Core").Providers
        End Get
    End Property
    ''' <summary>
    ''' The item is looked up in the Core component's settings, the same collection the Settings
    ''' property returns.
    ''' </summary>
    Public Shared Function GetSetting(ByVal name As String) As String
        Return Settings.SettingsItem(name).Value
    End Function

    Public Shared ReadOnly Property Settings() As Configuration.SettingsCollection
        Get
            Return Globals.Settings.Components.ComponentItem("Core").Settings
        End Get
    End Property
    Public Shared ReadOnly Property Urls() As Configuration.UrlCollection
        Get
            Return Globals.Settings.Components.ComponentItem("Core").Urls
        End Get
    End Property

End Class

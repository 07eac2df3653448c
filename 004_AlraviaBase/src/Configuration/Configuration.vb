Imports System.Configuration
Imports System.Configuration.ConfigurationElementCollection
Imports System.Web.Configuration
Imports System.Web.HttpContext
Namespace Configuration
    ''' <summary>
    ''' One data provider entry. ConnectionString and CacheDuration resolve their defaults from the
    ''' Alravia section.
    ''' </summary>
    Public Class ProviderElement
        Inherits ConfigurationElement
        ''' <summary>
        ''' Name is the key attribute of a provider entry, and the getter hands back the stored
        ''' value unchanged, converted with ToString.
        ''' </summary>
        <ConfigurationProperty("name", IsKey:=True)> _
            Public Property Name() As String
            Get
                Return Me("name").ToString
            End Get
            Set(ByVal value As String)
                Me("name") = value
            End Set
        End Property
        ''' <summary>
        ''' The configuration attribute holds only a name, but this getter returns the connection
        ''' string text found under that name. Each read goes through Globals.Settings, so the
        ''' Alravia section must load whenever ConnectionString is read.
        ''' </summary>
        <ConfigurationProperty("connectionStringName")> _
            Public ReadOnly Property ConnectionString() As String
            Get
                Dim connectionStringName As String
                ' A missing or empty connectionStringName falls back to the section's
                ' defaultConnectionStringName. The resolved name must exist under
                ' connectionStrings, or reading ConnectionString on the missing entry throws.
                If String.IsNullOrEmpty(Me("connectionStringName")) Then
                    connectionStringName = Globals.Settings().defaultConnectionStringName
                Else
                    connectionStringName = Me("connectionStringName")
                End If

                ' Example: with connectionStringName omitted and defaultConnectionStringName left
                ' unset, the name becomes LocalSqlServer, the DefaultValue declared on
                ' ProviderSectionBase. The text of that connectionStrings entry is then returned.
                Return WebConfigurationManager.ConnectionStrings(connectionStringName).ConnectionString
            End Get
        End Property
        ''' <summary>
        ''' Because the attribute is required, an entry without providerType is rejected while
        ''' configuration loads. The getter returns the string as stored, with no check.
        ''' </summary>
        <ConfigurationProperty("providerType", IsRequired:=True)> _
            Public Property ProviderType() As String
            Get
                Return Me("providerType")
            End Get
            Set(ByVal value As String)
                Me("providerType") = value
            End Set
        End Property
        <ConfigurationProperty("enableCaching", DefaultValue:="true")> _
            Public Property EnableCaching() As Boolean
            Get
                ' The indexer yields Object, so this return depends on an implicit conversion to
                ' Boolean.
                Return Me("enableCaching")
            End Get
            Set(ByVal value As Boolean)
                Me("enableCaching") = value
            End Set
        End Property
        ''' <summary>
        ''' This switch is separate from EnableCaching. Neither getter reads the other flag, so code
        ''' that needs both must test both.
        ''' </summary>
        <ConfigurationProperty("enableListCaching", DefaultValue:="true")> _
             Public Property EnableListCaching() As Boolean
            Get
                Return Me("enableListCaching")
            End Get
            Set(ByVal value As Boolean)
                Me("enableListCaching") = value
            End Set
        End Property
        ''' <summary>
        ''' No DefaultValue is given, so an omitted attribute reads as Integer's zero. The getter
        ''' below treats that zero as unset.
        ''' </summary>
        <ConfigurationProperty("cacheDuration")> _
            Public Property CacheDuration() As Integer
            Get
                Dim i As Integer = Me("cacheDuration")
                ' Zero or negative means unset. For example, cacheDuration 0 returns
                ' defaultCacheDuration, which itself defaults to 0.
                If i > 0 Then
                    Return i
                Else
                    Return Globals.Settings().DefaultCacheDuration
                End If
            End Get
            Set(ByVal value As Integer)
                ' The setter stores the value as given. Setting 0 or a negative number therefore
                ' does not turn caching off; the next read returns the section default instead.
                Me("cacheDuration") = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Holds the fallback values that ProviderElement reads when an entry leaves a setting unset.
    ''' </summary>
    Public MustInherit Class ProviderSectionBase
        Inherits ConfigurationSection
        ''' <summary>
        ''' Used when a provider entry omits connectionStringName.
        ''' </summary>
        <ConfigurationProperty("defaultConnectionStringName", DefaultValue:="LocalSqlServer")> _
           Public Property defaultConnectionStringName() As String
            Get
                Return Me("defaultConnectionStringName").ToString
            End Get
            Set(ByVal value As String)
                Me("defaultConnectionStringName") = value
            End Set
        End Property
        ''' <summary>
        ''' This value applies to every provider whose own cacheDuration is zero or less. For
        ''' example, defaultCacheDuration 30 with cacheDuration 0 makes CacheDuration return 30.
        ''' </summary>
        <ConfigurationProperty("defaultCacheDuration", DefaultValue:=0)> _
        Public Property DefaultCacheDuration() As Integer
            Get
                Return Me("defaultCacheDuration")
            End Get
            Set(ByVal value As Integer)
                Me("defaultCacheDuration") = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' This collection holds SettingsElement entries, so each child element read from the section
    ''' becomes one name/value pair.
    ''' </summary>
    Public Class SettingsCollection
        Inherits ConfigurationElementCollection
        Protected Overrides Function CreateNewElement() As ConfigurationElement
            ' The configuration system calls this to build each child element before filling in
            ' its attributes.
            Return New SettingsElement()
        End Function
        Protected Overrides Function GetElementKey(ByVal element As ConfigurationElement) As Object
            ' Elements are keyed by Name.
            Return CType(element, SettingsElement).Name
        End Function
        ''' <summary>
        ''' BaseGet returns a plain ConfigurationElement, and CType narrows it to SettingsElement.
        ''' That cast succeeds because CreateNewElement only ever builds SettingsElement.
        ''' </summary>
        Default Public ReadOnly Property SettingsItem(ByVal index As Object) As SettingsElement
            Get
                Return CType(BaseGet(index), SettingsElement)
            End Get
        End Property
    End Class
    ''' <summary>
    ''' UrlCollection follows the same pattern as SettingsCollection, but its entries are
    ''' UrlElement.
    ''' </summary>
    Public Class UrlCollection
        Inherits ConfigurationElementCollection
        Protected Overrides Function CreateNewElement() As ConfigurationElement
            Return New UrlElement()
        End Function
        Protected Overrides Function GetElementKey(ByVal element As ConfigurationElement) As Object
            ' Elements are keyed by Name.
            Return CType(element, UrlElement).Name
        End Function
        ''' <summary>
        ''' The cast is valid for the same reason as in SettingsCollection: CreateNewElement only
        ''' produces UrlElement.
        ''' </summary>
        Default Public ReadOnly Property UriItem(ByVal index As Object) As UrlElement
            Get
                Return CType(BaseGet(index), UrlElement)
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Since value defaults to an empty string, an entry that gives only a name reads back with
    ''' Value equal to "" rather than failing in ToString.
    ''' </summary>
    Public Class SettingsElement
        Inherits ConfigurationElement
        ''' <summary>
        ''' This required key is the value SettingsCollection.GetElementKey returns, so lookups in
        ''' that collection go by this name.
        ''' </summary>
        <ConfigurationProperty("name", IsKey:=True, IsRequired:=True)> _
        Public Property Name() As String
            Get
                Return Me("name").ToString
            End Get
            Set(ByVal value As String)
                Me("name") = value
            End Set
        End Property
        <ConfigurationProperty("value", DefaultValue:="")> _
        Public Property Value() As String
            Get
                Return Me("value").ToString
            End Get
            Set(ByVal value As String)
                Me("value") = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' UrlElement declares only its key, so the name is both its identity and its whole content.
    ''' </summary>
    Public Class UrlElement
        Inherits ConfigurationElement
        <ConfigurationProperty("name", IsKey:=True, IsRequired:=True)> _
        Public Property Name() As String
            Get
                Return Me("name").ToString
            End Get
            Set(ByVal value As String)
                Me("name") = value
            End Set
        End Property
    End Class

End Namespace
Public Class Globals
    ''' <summary>
    ''' Nothing is kept in a field here: each call goes back to WebConfigurationManager.GetSection.
    ''' The result is Object and is converted implicitly to AlraviaSection, so a section of another
    ''' type fails that conversion.
    ''' </summary>
    Public Shared Function Settings() As Configuration.AlraviaSection
        ' The section must be declared at the group path Obnodex/Alravia. Callers use the
        ' result without a null check.
        Return WebConfigurationManager.GetSection("Obnodex/Alravia")
    End Function
End Class

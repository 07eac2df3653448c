' Declares the element collection behind the section's Components property and the element type
' for each component. Every component is keyed by its name and carries a numeric id. It can also
' hold nested providers, urls and settings collections, which the configuration system fills from
' child elements when the section loads.
Namespace Configuration
    Public Class ComponentCollection
        Inherits System.Configuration.ConfigurationElementCollection

        Protected Overrides Function CreateNewElement() As System.Configuration.ConfigurationElement
            Return New ComponentElement
        End Function

        Protected Overrides Function GetElementKey(ByVal element As System.Configuration.ConfigurationElement) As Object
            Return DirectCast(element, ComponentElement).Name
        End Function

        ''' <summary>
        ''' As in APICollection, the Object index is late-bound, so an Integer selects by position
        ''' and a String selects by component name.
        ''' </summary>
        Default ReadOnly Property ComponentItem(ByVal index As Object) As ComponentElement
            Get
                Return DirectCast(Me.BaseGet(index), ComponentElement)
            End Get
        End Property

    End Class


    Public Class ComponentElement
        Inherits System.Configuration.ConfigurationElement

        ''' <summary>
        ''' The name is the key but is not marked required, unlike APIElement's name.
        ''' </summary>
        <System.Configuration.ConfigurationProperty("name", IsKey:=True)> _
        Public Property Name() As String
            Get
                Return Me("name").ToString
            End Get
            Set(ByVal value As String)
                Me("name") = value
            End Set
        End Property

        ''' <summary>
        ''' Not required. When read, the Object value is narrowed to Integer.
        ''' </summary>
        <System.Configuration.ConfigurationProperty("component_id", IsRequired:=False)> _
        Public Property component_id() As Integer
            Get
                Return Me("component_id")
            End Get
            Set(ByVal value As Integer)
                Me("component_id") = value
            End Set
        End Property

        <System.Configuration.ConfigurationProperty("providers", IsRequired:=False)> _
        <System.Configuration.ConfigurationCollection(GetType(ProviderCollection), AddItemName:="provider")> _
        Public ReadOnly Property Providers() As ProviderCollection
            Get
                Return CType(Me("providers"), ProviderCollection)
            End Get
        End Property

        ''' <summary>
        ''' Entries inside urls use the tag name "url".
        ''' </summary>
        <System.Configuration.ConfigurationProperty("urls", IsRequired:=False)> _
         <System.Configuration.ConfigurationCollection(GetType(UrlCollection), AddItemName:="url")> _
         Public ReadOnly Property Urls() As UrlCollection
            Get
                Return CType(Me("urls"), UrlCollection)
            End Get
        End Property


        ''' <summary>
        ''' Unlike providers and urls, this property has no ConfigurationCollection attribute, so
        ''' the child tag name comes from SettingsCollection itself.
        ''' </summary>
        <System.Configuration.ConfigurationProperty("settings", IsRequired:=False)> _
        Public ReadOnly Property Settings() As SettingsCollection
            Get
                Return CType(Me("settings"), SettingsCollection)
            End Get
        End Property

    End Class

End Namespace

' The class maps the custom configuration section read through System.Configuration. Each property
' reads or writes a named attribute through the ConfigurationElement indexer, and the attribute's
' default applies when the attribute is absent. Two nested collections hang off the section:
' Components, whose elements come from ComponentCollection, and APIs, whose elements come from
' APICollection. GetComponentSectionByComponentID searches Components by numeric id, whereas the
' collection's own indexer looks components up by name.
Imports System.Configuration

Namespace Configuration

    Public Class AlraviaSection
        Inherits ConfigurationSection

        ''' <summary>
        ''' When the attribute is absent, the name falls back to "LocalSqlServer".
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
        ''' Reads 0 when the attribute is absent. The Object from the indexer is narrowed to Integer
        ''' on return.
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

        ''' <summary>
        ''' The default is the text "false", so an absent attribute reads as "false" rather than as
        ''' an empty string.
        ''' </summary>
        <ConfigurationProperty("version", DefaultValue:="false")> _
        Public Property Version() As String
            Get
                Return Me("version")
            End Get
            Set(ByVal value As String)
                Me("version") = value
            End Set
        End Property

        ''' <summary>
        ''' Like Version, this reads the text "false" when the attribute is absent.
        ''' </summary>
        <ConfigurationProperty("smtpServer", DefaultValue:="false")> _
        Public Property SmtpServer() As String
            Get
                Return Me("smtpServer")
            End Get
            Set(ByVal value As String)
                Me("smtpServer") = value
            End Set
        End Property

        <ConfigurationProperty("virtualPath")> _
        Public Property VirtualPath() As String
            Get
                Return Me("virtualPath") ' NOTE: Never use HttpContext.Current in the config section because it is under the machine.config file
            End Get
            Set(ByVal value As String)
                Me("virtualPath") = value
            End Set
        End Property

        <ConfigurationProperty("embeddedControlsMaster")> _
        Public Property EmbeddedControlsMaster() As String
            Get
                Return Me("embeddedControlsMaster") ' NOTE: Never use HttpContext.Current in the config section because it is under the machine.config file
            End Get
            Set(ByVal value As String)
                Me("embeddedControlsMaster") = value
            End Set
        End Property

        <ConfigurationProperty("enableLogging", DefaultValue:="false")> _
        Public Property EnableLogging() As Boolean
            Get
                Return Me("enableLogging")
            End Get
            Set(ByVal value As Boolean)
                Me("enableLogging") = value
            End Set
        End Property

        <ConfigurationProperty("logFileDirectory")> _
        Public Property LogFileDirectory() As String
            Get
                Return Me("logFileDirectory") ' NOTE: Never use HttpContext.Current in the config section because it is under the machine.config file
            End Get
            Set(ByVal value As String)
                Me("logFileDirectory") = value
            End Set
        End Property

        ''' <summary>
        ''' Child entries inside the Components element use the tag name "Component", not the usual
        ''' "add".
        ''' </summary>
        <System.Configuration.ConfigurationCollection(GetType(ComponentCollection), AddItemName:="Component")> _
        <System.Configuration.ConfigurationProperty("Components", IsRequired:=False)> _
        Public ReadOnly Property Components() As ComponentCollection
            Get
                Return CType(Me("Components"), ComponentCollection)
            End Get
        End Property

        ''' <summary>
        ''' Child entries of APIs use the default-style "add" tag and are keyed by their name
        ''' attribute.
        ''' </summary>
        <System.Configuration.ConfigurationCollection(GetType(APICollection), AddItemName:="add")> _
        <System.Configuration.ConfigurationProperty("APIs", IsRequired:=False)> _
        Public ReadOnly Property APIs() As APICollection
            Get
                Return CType(Me("APIs"), APICollection)
            End Get
        End Property

        ''' <summary>
        ''' Finds a component by its numeric id rather than by name. It scans in configuration order and returns the first element whose component_id
        ''' matches. It returns Nothing when none match.
        ''' </summary>
        ReadOnly Property GetComponentSectionByComponentID(ByVal component_id As Integer) As ComponentElement
            Get
                Dim componentSection As ComponentElement = Nothing

                ' The loop walks the collection's enumerator and returns on the first hit. When
                ' two components share an id, the one listed earlier in the configuration wins.
                For Each componentSection In Components
                    If componentSection.component_id = component_id Then
                        Return componentSection
                    End If
                Next
                Return Nothing
            End Get
        End Property

    End Class

End Namespace

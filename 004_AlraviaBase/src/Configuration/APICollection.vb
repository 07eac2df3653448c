' A configuration collection of APIElement entries, each read from an element with name, value,
' xmlns and expose attributes. While parsing the section, the .NET configuration system calls
' CreateNewElement for each entry and GetElementKey to key it by its name.
Namespace Configuration
    Public Class APICollection
        Inherits System.Configuration.ConfigurationElementCollection

        Protected Overrides Function CreateNewElement() As System.Configuration.ConfigurationElement
            Return New APIElement
        End Function

        Protected Overrides Function GetElementKey(ByVal element As System.Configuration.ConfigurationElement) As Object
            Return DirectCast(element, APIElement).Name
        End Function

        ''' <summary>
        ''' Option Strict is off, so an Object argument makes the BaseGet call late-bound. An
        ''' Integer index then resolves to the positional overload, and a String resolves to the
        ''' lookup by name.
        ''' </summary>
        Default ReadOnly Property APIItem(ByVal index As Object) As APIElement
            Get
                Return DirectCast(Me.BaseGet(index), APIElement)
            End Get
        End Property

    End Class

    Public Class APIElement
        Inherits System.Configuration.ConfigurationElement

        ''' <summary>
        ''' The name is both the collection key and required, so an entry without a name fails when
        ''' the section loads.
        ''' </summary>
        <System.Configuration.ConfigurationProperty("name", IsKey:=True, IsRequired:=True)> _
        Public Property Name() As String
            Get
                Return Me("name").ToString
            End Get
            Set(ByVal value As String)
                Me("name") = value
            End Set
        End Property

        <System.Configuration.ConfigurationProperty("value", IsKey:=False, IsRequired:=False, DefaultValue:="")> _
        Public Property Value() As String
            Get
                Return Me("value").ToString
            End Get
            Set(ByVal value As String)
                Me("value") = value
            End Set
        End Property

        <System.Configuration.ConfigurationProperty("xmlns", IsKey:=False, IsRequired:=False, DefaultValue:="")> _
        Public Property xmlns() As String
            Get
                Return Me("xmlns").ToString
            End Get
            Set(ByVal value As String)
                Me("xmlns") = value
            End Set
        End Property

        ''' <summary>
        ''' The stored Object is narrowed to Boolean on return, and it is False when the attribute
        ''' is absent.
        ''' </summary>
        <System.Configuration.ConfigurationProperty("expose", IsKey:=False, IsRequired:=False, DefaultValue:=False)> _
        Public Property expose() As Boolean
            Get
                Return Me("expose")
            End Get
            Set(ByVal value As Boolean)
                Me("expose") = value
            End Set
        End Property

    End Class
End Namespace

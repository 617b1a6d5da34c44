' Declares a custom configuration section holding a required "name" attribute and an optional
' "browserSettings" child collection of key/value entries. When the section is read, the
' collection builds each entry through CreateNewElement. It tells entries apart by the string that
' GetElementKey returns. The typed properties read and write the base class's attribute store by
' the same names declared in their ConfigurationProperty attributes, so each attribute name and
' its property name must be changed together.
Imports System
Imports System.Configuration

Namespace DordaLix.Config
    ' Define a ConfigElement class/
    Public Class ConfigElement
        Inherits ConfigurationElement

        ''' <summary>
        ''' The collection uses this attribute as each entry's identity. It is required, so an entry
        ''' without a "key" attribute makes the configuration fail to load.
        ''' </summary>
        <ConfigurationProperty("key", DefaultValue:="", IsKey:=True, IsRequired:=True)> _
        Public Property Key() As String
            Get
                Return MyBase.Item("key").ToString()
            End Get
            Set(ByVal value As String)
                MyBase.Item("key") = value
            End Set
        End Property

        <ConfigurationProperty("value", DefaultValue:="", IsKey:=False, IsRequired:=True)> _
        Public Property Value() As String
            Get
                Return MyBase.Item("value").ToString()
            End Get
            Set(ByVal value As String)
                MyBase.Item("value") = value
            End Set
        End Property
    End Class
    ' Define a ConfigElementCollection class.
    Public Class ConfigElementCollection
        Inherits ConfigurationElementCollection

        ''' <summary>
        ''' The base collection calls this for each added entry it reads, so every entry in
        ''' "browserSettings" is parsed as a ConfigElement.
        ''' </summary>
        Protected Overrides Function CreateNewElement() As ConfigurationElement
            Return New ConfigElement()
        End Function

        ''' <summary>
        ''' Overloads exposes the base class's protected element-tag names publicly. Setting them
        ''' changes which XML tag names the collection accepts for add and clear entries.
        ''' </summary>
        Public Overloads Property AddElementName() As String
            Get
                Return MyBase.AddElementName
            End Get
            Set(ByVal value As String)
                MyBase.AddElementName = value
            End Set
        End Property

        Public Overloads Property ClearElementName() As String
            Get
                Return MyBase.ClearElementName
            End Get
            Set(ByVal value As String)
                MyBase.ClearElementName = value
            End Set
        End Property

        Public Overloads ReadOnly Property RemoveElementName() As String
            Get
                Return MyBase.RemoveElementName
            End Get
        End Property

        ''' <summary>
        ''' Entries whose "key" strings are equal count as the same entry within the collection.
        ''' </summary>
        Protected Overrides Function GetElementKey(ByVal element As ConfigurationElement) As Object
            If TypeOf element Is ConfigElement Then
                Dim configElement As ConfigElement = CType(element, ConfigElement)
                Return configElement.Key
            Else
                ' Any other element type is rejected with an exception instead of being given a
                ' key.
                Throw New ArgumentException("The specified element is not of the correct type.")
            End If
        End Function
    End Class

    ' Define a BrowserDeviceConfigurationSection class.
    Public Class BrowserDeviceConfigurationSection
        Inherits ConfigurationSection


        ''' <summary>
        ''' IsRequired is set, so the section must supply a "name" attribute even though a default
        ''' is declared.
        ''' </summary>
        <ConfigurationProperty("name", IsRequired:=True, IsKey:=False, DefaultValue:="Browser Device Name")> _
        Property Name() As String
            Get
                Return CStr(Item("name"))
            End Get
            Set(ByVal value As String)
                Me("name") = value
            End Set
        End Property


        <ConfigurationProperty("browserSettings", IsDefaultCollection:=False, IsRequired:=False)> _
        Public ReadOnly Property ElementCollection() As ConfigElementCollection
            Get
                ' Because this property is declared as a ConfigurationProperty, the runtime
                ' supplies a collection instance even when the element is absent, so callers get
                ' an empty collection rather than Nothing.
                Return DirectCast(Item("browserSettings"), ConfigElementCollection)
            End Get
        End Property

    End Class

    
End Namespace

' Defines a custom configuration section whose default collection holds decoder entries, each
' mapping a name to a file extension and a media player name. The section exposes the collection
' through its "decoders" property. The collection creates, keys and stores Decoder elements
' through the ConfigurationElementCollection base methods. Each element reads and writes its three
' attributes through the base indexer. Entries are keyed by name, so two entries with different
' names may share one extension.
Imports System.Configuration

Namespace MediaPlayer.Configuration

Public Class Decoder
    Inherits ConfigurationElement

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Sets the key attribute from the given string; the collection's named CreateNewElement
    ''' overload passes its argument here.
    ''' </summary>
    Public Sub New(ByVal elementName As String)
        Name = elementName
    End Sub

    ''' <summary>
    ''' Reading an attribute that the file does not set yields the DefaultValue from the attribute
    ''' above, so a fresh Decoder reports name "WMA Files", extension "wma" and player "BassPlayer".
    ''' </summary>
    <ConfigurationProperty("name", DefaultValue:="WMA Files", IsRequired:=True, IsKey:=True)> _
    Public Property Name() As String
        Get
            Return CStr(Me("name"))
        End Get
        Set(ByVal value As String)
            Me("name") = value
        End Set
    End Property

    <ConfigurationProperty("extension", DefaultValue:="wma", IsRequired:=True)> _
    Public Property Extension() As String
        Get
            Return CStr(Me("extension"))
        End Get
        Set(ByVal value As String)
            Me("extension") = value
        End Set
    End Property

    <ConfigurationProperty("mediaPlayer", DefaultValue:="BassPlayer", IsRequired:=True)> _
    Public Property MediaPlayer() As String
        Get
            Return CStr(Me("mediaPlayer"))
        End Get
        Set(ByVal value As String)
            Me("mediaPlayer") = value
        End Set
    End Property

    Protected Overrides Function IsModified() As Boolean
        Return MyBase.IsModified()
    End Function
End Class

Public Class DecoderCollection
    Inherits ConfigurationElementCollection

    Public Sub New()
        ' The collection starts with one Decoder that holds the default values and is keyed "WMA
        ' Files", before any configured entries are added.
        Dim dec As Decoder = CType(CreateNewElement(), Decoder)
        Add(dec)
    End Sub

    Public Overrides ReadOnly Property CollectionType() As ConfigurationElementCollectionType
        Get
            ' AddRemoveClearMap lets the configuration file use add, remove and clear entries, so
            ' a file can drop or replace decoders it would otherwise inherit.
            Return ConfigurationElementCollectionType.AddRemoveClearMap
        End Get
    End Property

    Protected Overloads Overrides Function CreateNewElement() As ConfigurationElement
        Return New Decoder()
    End Function

    Protected Overloads Overrides Function CreateNewElement(ByVal elementName As String) As ConfigurationElement
        Return New Decoder(elementName)
    End Function

    Protected Overrides Function GetElementKey(ByVal element As ConfigurationElement) As Object
        ' Look-ups by string through Item(Name) and Remove(name) use this key.
        Return CType(element, Decoder).Name
    End Function

    Public Shadows Property AddElementName() As String
        Get
            Return MyBase.AddElementName
        End Get
        Set(ByVal value As String)
            MyBase.AddElementName = value
        End Set
    End Property

    Public Shadows Property ClearElementName() As String
        Get
            Return MyBase.ClearElementName
        End Get
        Set(ByVal value As String)
            MyBase.ClearElementName = value
        End Set
    End Property

    Public Shadows ReadOnly Property RemoveElementName() As String
        Get
            Return MyBase.RemoveElementName
        End Get
    End Property

    Public Shadows ReadOnly Property Count() As Integer
        Get
            Return MyBase.Count
        End Get
    End Property

    Default Public Shadows Property Item(ByVal index As Integer) As Decoder
        Get
            Return CType(BaseGet(index), Decoder)
        End Get
        Set(ByVal value As Decoder)
            ' Replacing at an index removes the old element first and then inserts the new one at
            ' the same position, so the count stays the same.
            If BaseGet(index) IsNot Nothing Then
                BaseRemoveAt(index)
            End If
            BaseAdd(index, value)
        End Set
    End Property

    Default Public Shadows ReadOnly Property Item(ByVal Name As String) As Decoder
        Get
            Return CType(BaseGet(Name), Decoder)
        End Get
    End Property

    Public Function IndexOf(ByVal url As Decoder) As Integer
        Return BaseIndexOf(url)
    End Function

    Public Sub Add(ByVal url As Decoder)
        BaseAdd(url)
    End Sub

    Protected Overloads Overrides Sub BaseAdd(ByVal element As ConfigurationElement)
        ' Passing False means that adding an element whose key already exists does not throw an
        ' error.
        BaseAdd(element, False)
    End Sub

    Public Sub Remove(ByVal url As Decoder)
        ' Removal goes by the element's key, and happens only when this exact element is found in
        ' the collection; otherwise nothing happens.
        If BaseIndexOf(url) >= 0 Then
            BaseRemove(url.Name)
        End If
    End Sub

    Public Sub RemoveAt(ByVal index As Integer)
        BaseRemoveAt(index)
    End Sub

    Public Sub Remove(ByVal name As String)
        BaseRemove(name)
    End Sub

    Public Sub Clear()
        BaseClear()
    End Sub
End Class

Public Class DecoderSection
    Inherits ConfigurationSection

    Private decElement As Decoder

    Public Sub New()
        decElement = New Decoder()
    End Sub

    ''' <summary>
    ''' The configuration system creates and fills this collection; IsDefaultCollection lets its
    ''' entries sit directly inside the section element.
    ''' </summary>
    <ConfigurationProperty("decoders", IsDefaultCollection:=True)> _
    Public ReadOnly Property Decoders() As DecoderCollection
        Get
            Return CType(Me("decoders"), DecoderCollection)
        End Get
    End Property
End Class

End Namespace

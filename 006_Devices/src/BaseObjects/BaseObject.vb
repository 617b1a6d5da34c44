Option Strict On
Option Explicit On

Imports FENDAVAN.Support

Namespace BaseObjects
    ''' <summary>
    ''' Tree node registered by GUID in one of the BaseGlobals registries. Path lookup walks names;
    ''' GUID lookup uses the registry.
    ''' </summary>
    Public Class BaseObject
        Implements IDisposable

        ''' <summary>
        ''' The events which can be raised on a BaseObject
        ''' </summary>
        Public Event NotifyPropertyChanged(ByVal sender As BaseObject, ByVal e As PropertyChangedEvent)
        ''' <summary>
        ''' The type of an object, ie System, Security etc..  
        ''' </summary>
        Private _Type As String
        ''' <summary>
        ''' The type family is used to group like objects into a Type Family.
        ''' The type family will be defined as {Media Objects, Zones, Switched Output}
        ''' A zone device will have a TypeFamily of {Zones}, a Switched Output will
        ''' have type of {Switched Output}, etc.. The type family only applies for
        ''' parent objects such as Devices and is used to provide a heierichal
        ''' grouping mechanism.
        ''' </summary>
        Private _TypeFamily As String
        Private _ID As Guid 'A unique identifier for this instance of the object
        Private _Name As String
        Private _Parent As BaseObject
        Private _Children As ArrayList
        Private _PropertyList As ArrayList
        Private _BaseObjectCollectionIndex As Integer

        ''' <summary>
        ''' This overload always registers in collection 0.
        ''' </summary>
        Public Sub New(ByVal Parent As BaseObject, ByVal Type As String, ByVal Name As String)
            _Children = New ArrayList
            _PropertyList = New ArrayList()
            CreateBaseObject(0, Parent, Type, Name)
        End Sub

        Public Sub New(ByVal CollectionIndex As Integer, ByVal Parent As BaseObject, ByVal Type As String, ByVal Name As String)
            _Children = New ArrayList
            _PropertyList = New ArrayList
            CreateBaseObject(CollectionIndex, Parent, Type, Name)
        End Sub

        ''' <summary>
        ''' Notify - Raises the NotifyPropertyChanged event for a changed
        ''' property unless the change is to be ignored.
        ''' </summary>
        Overridable Sub Notify(ByVal PropertyName As String, ByVal OldValue As Object, ByVal NewValue As Object, ByVal By As ChangedByEnum)
            ' Changes tagged Ignore raise no event. Values pass through CStr, so they must convert
            ' to String.
            If By <> ChangedByEnum.Ignore Then
                RaiseEvent NotifyPropertyChanged(Me, New PropertyChangedEvent(PropertyName, CStr(OldValue), CStr(NewValue), By))
            End If
        End Sub

        Public ReadOnly Property GetBaseObjectCollectionIndex() As Integer
            Get
                Return _BaseObjectCollectionIndex
            End Get
        End Property

        Protected Friend Sub CreateBaseObject(ByVal CollectionIndex As Integer, ByVal Parent As BaseObject, ByVal Type As String, ByVal Name As String)
            _BaseObjectCollectionIndex = CollectionIndex

            ' Registries are created on first use.
            If _BaseObjectCollection(CollectionIndex) Is Nothing Then
                _BaseObjectCollection(CollectionIndex) = New Hashtable
            End If

            _Type = Type
            _Parent = Parent
            _Name = Name
            _ID = System.Guid.NewGuid()  ' - Initialize the new instance of the device with the new ID ---- Device will set this in MyBase.New call
            If _Parent IsNot Nothing Then _Parent.AddChild(Me)
            ' Registration comes after the parent link. Hashtable.Add throws on an existing GUID,
            ' which leaves the object already in its parent's children.
            _BaseObjectCollection(_BaseObjectCollectionIndex).Add(_ID, Me)

        End Sub

        Overridable Sub SaveAsXML(ByVal Doc As System.Xml.XmlDocument, ByVal ParentNode As System.Xml.XmlElement)
            ' Precondition: the object has a parent. The root's Parent is Nothing.
            ParentNode.SetAttribute("ID", _ID.ToString)
            ParentNode.SetAttribute("ParentID", _Parent.GUID.ToString())
            xmlHelper.AddXmlElement(Doc, ParentNode, "InternalName", _Name)
            If PropertyList IsNot Nothing Then
                For Each prop As BaseProperty In PropertyList
                    Select Case prop.PropertyType
                        ' Only these scalar types and KeyValueList are written, and only when
                        ' Persist is set; other property types are skipped.
                        Case PropertyTypesEnum.TypeBoolean, PropertyTypesEnum.TypeDate, PropertyTypesEnum.TypeGUID, PropertyTypesEnum.TypeInteger, PropertyTypesEnum.TypeString
                            If prop.Persist Then xmlHelper.AddXmlElement(Doc, ParentNode, prop.Name, prop.ValueAsString)
                        Case PropertyTypesEnum.TypeKeyValueList ' --> This property outputs the entire Key Value list and shouldn't be a Child of the Property
                            If prop.Persist Then xmlHelper.AddXmlKeyValueList(Doc, ParentNode, prop.Name, CType(prop, PropertyKeyValueList).Value)
                    End Select
                Next
            End If
        End Sub

        Overridable Function LoadFromXml(ByVal node As System.Xml.XmlNode) As Boolean
            Dim propfound As Boolean = False
            ' Underscores map to spaces, since XML element names cannot hold the spaces that
            ' property names may contain. Returns False when neither InternalName nor a property
            ' matches; a bad value throws from the conversion.
            Dim localName As String = node.LocalName.Replace("_", " ")

            If localName.CompareTo("InternalName") = 0 Then
                _Name = node.InnerText
                propfound = True
            End If

            If PropertyList IsNot Nothing Then
                For Each prop As BaseProperty In PropertyList
                    If localName.CompareTo(prop.Name) = 0 Then
                        propfound = True
                        Select Case prop.PropertyType
                            Case PropertyTypesEnum.TypeBoolean
                                CType(prop, PropertyBoolean).SetValue(ChangedByEnum.XML) = CBool(node.InnerText)
                            Case PropertyTypesEnum.TypeDate
                                CType(prop, PropertyDate).SetValue(ChangedByEnum.XML) = CDate(node.InnerText)
                            Case PropertyTypesEnum.TypeGUID
                                CType(prop, PropertyGUID).SetValue(ChangedByEnum.XML) = New Guid(node.InnerText)
                            Case PropertyTypesEnum.TypeInteger
                                CType(prop, PropertyInteger).SetValue(ChangedByEnum.XML) = CInt(node.InnerText)
                            Case PropertyTypesEnum.TypeString
                                CType(prop, PropertyString).SetValue(ChangedByEnum.XML) = node.InnerText
                            Case PropertyTypesEnum.TypeKeyValueList
                                CType(prop, PropertyKeyValueList).SetValue(ChangedByEnum.XML) = xmlHelper.ParseXmlKeyValueList(node)
                        End Select
                        ' The first property with the name wins.
                        Exit For
                    End If
                Next
            End If
            Return propfound
        End Function

        ''' <summary>
        ''' CopyProperties - Copies an existing set of parameters to an instances of a new object.
        ''' The setting of these parameters should occur outside of the initialization as needed.
        ''' This method is provided to facilitate the creation of new objects from templates.
        ''' </summary>
        Overridable Sub CopyProperties(ByVal CopyFromSource As BaseObject)
            ' Only Name is copied.
            Name = CopyFromSource.Name
        End Sub

        Overridable Sub Dispose() Implements System.IDisposable.Dispose

            ' Each child's Dispose removes itself from this list through RemoveChild, which is
            ' what ends the loop. An override that skips the base Dispose would loop forever.
            Do Until _Children.Count = 0 'Remove all the children recursively.  
                DirectCast(_Children(0), BaseObject).Dispose()
            Loop

            If _Parent IsNot Nothing Then
                _Parent.RemoveChild(Me)
            End If

            ' Unregistered last, after the whole subtree is gone.
            _BaseObjectCollection(_BaseObjectCollectionIndex).Remove(_ID)
        End Sub

        Public ReadOnly Property PropertyList() As ArrayList
            Get
                Return _PropertyList
            End Get
        End Property

        ''' <summary>
        ''' The root gives ":", so a root child is "::Name" and its child is "::Name:Child".
        ''' Renaming an object changes the paths of its whole subtree.
        ''' </summary>
        Public Function GetObjectPath() As String
            Dim Path As String = ""
            If _Parent Is Nothing Then
                Return ":"
            Else
                Path = _Parent.GetObjectPath
                Return Path & ":" & _Name
            End If
        End Function

        Public Enum ParsePath
            Match
            PartOf
            NoMatch
        End Enum

        Public Function GetObjectChildren() As ArrayList
            Return _Children
        End Function

        Public Function FindObjectByGUID(ByVal ID As Guid) As BaseObject
            Dim obj As BaseObject

            ' Hashtable returns Nothing for a missing key. Only this object's registry is
            ' searched.
            obj = DirectCast(_BaseObjectCollection(_BaseObjectCollectionIndex)(ID), BaseObject)
            If obj Is Nothing Then
                Return Nothing
            End If

            Return obj
        End Function

        ''' <summary>
        ''' Walks down from RootObj, following the first child whose path is a prefix of Path ending
        ''' at a ':' boundary. Names containing ':' or repeated among siblings make the result
        ''' ambiguous. Returns Nothing when no child matches.
        ''' </summary>
        Public Function FindObjectByPath(ByVal Path As String) As BaseObject
            Dim currentSystemObject As BaseObject
            Dim additionalChildren As Boolean
            Dim child As BaseObject

            currentSystemObject = RootObj 'Start the search at the root of the device

            ' The literal "::" selects the root; any other path is matched segment by segment.
            If Path.CompareTo("::") = 0 Then 'This is the search path for the root system
                Return currentSystemObject
            Else
                Do
                    additionalChildren = False
                    For Each child In currentSystemObject._Children
                        Select Case CompareObjectPaths(child.GetObjectPath, Path)
                            Case ParsePath.Match
                                Return child
                            Case ParsePath.PartOf
                                currentSystemObject = child
                                additionalChildren = True
                                Exit For
                            Case ParsePath.NoMatch
                        End Select
                    Next
                    If additionalChildren = False Then
                        Return Nothing
                    End If
                Loop
            End If
        End Function

        ''' <summary>
        ''' RemoveObjectAndChildren - This function will automatically remove all the object's children from 
        ''' system memory.  If the object is a PARENT object then all of the object's children's
        ''' children will automatically be removed from the system.
        ''' </summary>
        Public Sub RemoveObjectAndChildren(ByVal obj As BaseObject)
            Dim CurrentObjToRemove As BaseObject
            Dim stk As New Stack()
            ' Descendants are pushed after their ancestors and popped first. Each object is
            ' therefore disposed after all its descendants, and its own child loop finds nothing
            ' left.
            PushObjectAndChildrenOnStack(stk, obj)

            While stk.Count > 0
                CurrentObjToRemove = DirectCast(stk.Pop, BaseObject)
                CurrentObjToRemove.Dispose()
            End While
        End Sub

        ''' <summary>
        ''' PushObjectAndChildrenOnStack - This function will push the object on to the stack and
        ''' if the object is a PARENT object, then recursively call the PushObjectAndChildrenOnStack
        ''' passing in the stack and the current child.
        ''' </summary>
        Public Sub PushObjectAndChildrenOnStack(ByRef stk As Stack, ByRef obj As BaseObject)
            Dim Counter As Integer
            stk.Push(obj)
            If obj.HasChildren Then
                For Counter = 0 To obj._Children.Count - 1
                    ' Called on RootObj, but only the arguments are used, so any instance gives
                    ' the same result.
                    RootObj.PushObjectAndChildrenOnStack(stk, DirectCast(obj._Children(Counter), BaseObject))
                Next
            End If
        End Sub

        Sub AddChild(ByVal Child As BaseObject)
            _Children.Add(Child)
        End Sub

        Sub RemoveChild(ByVal Child As BaseObject)
            _Children.Remove(Child)
        End Sub

        ''' <summary>
        ''' MoveChild moves the current child from its existing position to the new "Index" 
        ''' position within the child's parent child list.  This can be used to 
        ''' reorder an instrument's children.
        ''' </summary>
        Public Sub MoveChild(ByVal index As Integer)
            ' Index counts positions after the removal. An index above the remaining count throws
            ' from ArrayList.Insert, and a parent is required.
            Parent._Children.Remove(Me)
            Parent._Children.Insert(index, Me)
        End Sub

        ''' <summary>
        ''' The global unique identifier for the object.
        ''' There can only be one object with a specific ID.  Two objects may not have the 
        ''' same ID.  Changing the ID re-registers the object in the object collection
        ''' under the new ID.
        ''' </summary>
        Public Property GUID() As Guid
            Get
                Return _ID
            End Get
            Set(ByVal Value As Guid)
                ' If the new GUID is already registered, Add throws after the old entry is removed
                ' and _ID has changed, leaving the object unregistered.
                _BaseObjectCollection(_BaseObjectCollectionIndex).Remove(_ID)
                _ID = Value
                _BaseObjectCollection(_BaseObjectCollectionIndex).Add(_ID, Me)   'Add the object withth the new GUID
            End Set
        End Property

        ''' <summary>
        ''' The Name parameter is the user defined identifier for 
        ''' a device instance.  Each device in a system must have
        ''' its own unique name.  The name may have spaces inbetween
        ''' the characters
        ''' </summary>
        Public Property Name() As String
            Get
                Return _Name
            End Get
            Set(ByVal Value As String)
                _Name = Value
            End Set
        End Property

        Public ReadOnly Property Type() As String
            Get
                Return _Type
            End Get
        End Property

        Public Property TypeFamily() As String
            Get
                Return _TypeFamily
            End Get
            Set(ByVal value As String)
                _TypeFamily = value
            End Set
        End Property

        Public ReadOnly Property Parent() As BaseObject
            Get
                Return _Parent
            End Get
        End Property

        Public ReadOnly Property HasChildren() As Boolean
            Get
                Return _Children.Count <> 0
            End Get
        End Property

        ''' <summary>
        ''' The first argument is the candidate prefix. Against "::A", the path "::A" is Match,
        ''' "::A:B" is PartOf, and "::AB" is NoMatch because the next character is not ':'.
        ''' </summary>
        Public Function CompareObjectPaths(ByVal Parent As String, ByVal Child As String) As ParsePath
            Dim Counter As Integer

            If Parent.Length > Child.Length Then
                Return ParsePath.NoMatch
            Else
                For Counter = 0 To Parent.Length - 1
                    If Parent.Chars(Counter) <> Child.Chars(Counter) Then
                        Return ParsePath.NoMatch
                    End If
                Next
                If Child.Length = Parent.Length Then
                    Return ParsePath.Match
                Else
                    If Child.Chars(Parent.Length) = ":"c Then
                        Return ParsePath.PartOf
                    End If
                    Return ParsePath.NoMatch
                End If
            End If
        End Function

        Overridable Sub SetProperty(ByVal Prop As String, ByVal Value As String)
            ' Case-insensitive. Only NAME can be set; anything else throws ArgumentException
            ' naming Prop.
            Select Case Prop.ToUpper
                Case "NAME"
                    Name = Value
                Case Else
                    Throw New System.ArgumentException("Cannot set property", Prop)
            End Select
        End Sub

        Overridable Function GetProperty(ByVal Prop As String) As String
            ' Case-insensitive; TYPE, NAME and ID are readable.
            Select Case Prop.ToUpper
                Case "TYPE"
                    Return _Type
                Case "NAME"
                    Return _Name
                Case "ID"
                    Return _ID.ToString
                Case Else
                    Throw New System.ArgumentException("Cannot get property", Prop)
            End Select
        End Function


        ''' <summary>
        ''' GetPropertyList - Returns the list of properties of this object.
        ''' </summary>
        Overridable Function GetPropertyList() As ArrayList
            Return _PropertyList

        End Function

    End Class
End Namespace

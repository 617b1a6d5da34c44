' Typed property objects that hang off a BaseObject and report value changes to it. BaseProperty
' registers itself in its parent's PropertyList at construction and holds UI metadata (label,
' category, control type, hidden, persist), plus an optional integer range and pick list. Each
' subclass stores one value, exposes it through GetValue and Value, and writes it through a
' default SetValue indexed by who made the change; Value's setter passes ChangedByEnum.Program. A
' change calls Notify, which runs the property's own BaseObject notification and then forwards the
' same arguments to the parent, so a parent sees changes to all its properties in one place.
Option Explicit On

Imports Microsoft.VisualBasic

Namespace BaseObjects
    Public MustInherit Class BaseProperty
        Inherits BaseObject
        ''' <summary>
        ''' Parent must not be Nothing, because the property adds itself to Parent.PropertyList. The
        ''' base object receives Nothing as its parent, and the owner is kept in _Parent instead for
        ''' Notify. Defaults are visible, persisted, category "General", and a label equal to Name.
        ''' </summary>
        Sub New(ByVal Parent As BaseObject, ByVal PropType As PropertyTypesEnum, ByVal Type As String, ByVal Name As String, ByVal ReadWrite As ReadWritePropertyEnum)
            MyBase.New(Nothing, Type, Name)

            _Flags = ReadWrite
            _Hidden = False
            _Type = PropType
            _Parent = Parent
            _UILabel = Name
            _Persist = True
            _Category = "General"
            Parent.PropertyList.Add(Me)
        End Sub

        Overrides Sub Dispose()
            MyBase.Dispose()
        End Sub

        Private _Flags As ReadWritePropertyEnum
        Private _Type As PropertyTypesEnum
        ''' <summary>
        ''' Set to True by either range setter and never cleared.
        ''' </summary>
        Private _HasRange As Boolean
        Private _Min As Integer
        Private _Max As Integer
        ''' <summary>
        ''' Step size, 1 unless set. PropertyInteger clamps to the range but does not round values
        ''' to this step.
        ''' </summary>
        Private _Inc As Integer = 1
        Private _HasPickList As Boolean
        Private _List As ArrayList
        Private _ListIndex As Integer
        Private _ControlType As ControlTypeEnum
        Private _Category As String  'What category is this property on. 
        Private _UILabel As String  'What to show a human when they want to see this guy
        Private _UIHelpTip As String  'what tool tip would they see when the over this property in the UI
        Private _Hidden As Boolean
        Private _Persist As Boolean
        Private _PropertyChangedBy As ChangedByEnum
        ''' <summary>
        ''' Owner that receives forwarded notifications; the BaseObject parent of a property is
        ''' Nothing.
        ''' </summary>
        Private _Parent As BaseObject

        Public Property Persist() As Boolean
            Get
                Return (_Persist)
            End Get
            Set(ByVal Value As Boolean)
                _Persist = Value
            End Set
        End Property

        ''' <summary>
        ''' Holds the source of the last set that actually altered the value. A set with an equal
        ''' value leaves it unchanged.
        ''' </summary>
        Public Property PropertyChangedBy() As ChangedByEnum
            Get
                Return (_PropertyChangedBy)
            End Get
            Set(ByVal Value As ChangedByEnum)
                _PropertyChangedBy = Value
            End Set
        End Property


        Public ReadOnly Property PropertyType() As PropertyTypesEnum
            Get
                Return (_Type)
            End Get
        End Property

        Public Property ReadWriteFlag() As ReadWritePropertyEnum
            Get
                Return (_Flags)
            End Get
            Set(ByVal Value As ReadWritePropertyEnum)
                _Flags = Value
            End Set
        End Property

        Public ReadOnly Property HasRange() As Boolean
            Get
                Return (_HasRange)
            End Get
        End Property

        Public Property Hidden() As Boolean
            Get
                Return (_Hidden)
            End Get
            Set(ByVal Value As Boolean)
                _Hidden = Value
            End Set
        End Property

        ''' <summary>
        ''' Setting only one bound leaves the other at 0. With MaxRange = 100 alone, the range is
        ''' 0..100 and -5 is clamped to 0.
        ''' </summary>
        Public Property MinRange() As Integer
            Get
                Return (_Min)
            End Get
            Set(ByVal Value As Integer)
                _Min = Value
                _HasRange = True
            End Set
        End Property

        Public Property MaxRange() As Integer
            Get
                Return (_Max)
            End Get
            Set(ByVal Value As Integer)
                _Max = Value
                _HasRange = True
            End Set
        End Property

        Public Property Increment() As Integer
            Get
                Return (_Inc)
            End Get
            Set(ByVal Value As Integer)
                _Inc = Value
            End Set
        End Property

        Public ReadOnly Property HasPickList() As Boolean
            Get
                Return (_HasPickList)
            End Get
        End Property

        ''' <summary>
        ''' Ignored while no pick list exists; otherwise the index is clamped. With 3 items, 5
        ''' becomes 2 and -1 becomes 0. On an empty list Count - 1 is -1, which then becomes 0.
        ''' </summary>
        Public Property PickListIndex() As Integer
            Get
                Return (_ListIndex)
            End Get
            Set(ByVal Value As Integer)
                If _List IsNot Nothing Then
                    If Value >= _List.Count Then
                        Value = _List.Count - 1
                    End If
                    If (Value < 0) Then
                        Value = 0
                    End If
                    _ListIndex = Value
                End If
            End Set
        End Property

        Public ReadOnly Property GetPickList() As ArrayList
            Get
                Return (_List)
            End Get
        End Property

        ''' <summary>
        ''' Replaces any earlier list with a new empty one, dropping its items. PickListIndex is not
        ''' reset and may point past the new list until it is set again.
        ''' </summary>
        Public Function CreatePickList() As ArrayList
            _List = New ArrayList
            _HasPickList = True
            Return (_List)
        End Function

        ''' <summary>
        ''' _ListIndex keeps its last value.
        ''' </summary>
        Public Sub DisposePickList()
            _HasPickList = False
            _List = Nothing
        End Sub

        Public Property UICategory() As String

            Get
                Return (_Category)
            End Get
            Set(ByVal Value As String)
                _Category = Value
            End Set
        End Property

        Public Property UIControlType() As ControlTypeEnum
            Get
                Return (_ControlType)
            End Get
            Set(ByVal Value As ControlTypeEnum)
                _ControlType = Value
            End Set
        End Property

        Public Property UILabel() As String
            Get
                Return (_UILabel)
            End Get
            Set(ByVal Value As String)
                _UILabel = Value
            End Set
        End Property

        Public Property UIHelpTip() As String
            Get
                Return (_UIHelpTip)
            End Get
            Set(ByVal Value As String)
                _UIHelpTip = Value
            End Set
        End Property

        ''' <summary>
        ''' Each branch casts Me to the class matching PropertyType. Boolean and Date values become
        ''' text through Visual Basic's implicit conversion, so True becomes "True".
        ''' PropertyLinkLabel shares TypeString with PropertyString but does not derive from it, so
        ''' it is tested first to avoid a failed cast. Any other type, such as a command or
        ''' key-value list, throws.
        ''' </summary>
        Public Function ValueAsString() As String
            With Me
                Select Case PropertyType
                    Case PropertyTypesEnum.TypeGUID
                        Return CType(Me, PropertyGUID).GetValue.ToString
                    Case PropertyTypesEnum.TypeBoolean
                        Return CType(Me, PropertyBoolean).GetValue
                    Case PropertyTypesEnum.TypeDate
                        Return CType(Me, PropertyDate).GetValue
                    Case PropertyTypesEnum.TypeInteger
                        Return CType(Me, PropertyInteger).GetValue.ToString
                    Case PropertyTypesEnum.TypeString
                        If TypeOf Me Is PropertyLinkLabel Then Return CType(Me, PropertyLinkLabel).GetValue
                        Return CType(Me, PropertyString).GetValue
                    Case Else
                        Throw New Exception("Unexpected Property Type in ValueAsString()")
                End Select
            End With
        End Function

        ''' <summary>
        ''' The property's own notification runs first. The same arguments then go to the parent,
        ''' which learns the property name but not the property object.
        ''' </summary>
        Public Overrides Sub Notify(ByVal PropertyName As String, ByVal OldValue As Object, ByVal NewValue As Object, ByVal By As ChangedByEnum)
            MyBase.Notify(PropertyName, OldValue, NewValue, By)
            _Parent.Notify(PropertyName, OldValue, NewValue, By)
        End Sub
    End Class

    Public Class PropertyDate
        Inherits BaseProperty

        Private _Date As Date

        ''' <summary>
        ''' Constructor values are stored directly, without notification.
        ''' </summary>
        Sub New(ByVal Parent As BaseObject, ByVal Name As String, ByVal Value As Date, Optional ByVal ReadWrite As ReadWritePropertyEnum = ReadWritePropertyEnum.ReadWriteProperty)
            MyBase.New(Parent, PropertyTypesEnum.TypeDate, "Date", Name, ReadWrite)
            _Date = Value
            UIControlType = ControlTypeEnum.TextBox
        End Sub

        ''' <summary>
        ''' The new value is always stored, but listeners hear only of a real change, and
        ''' PropertyChangedBy records who made it. The Integer, GUID, Boolean and String classes
        ''' below follow the same pattern.
        ''' </summary>
        Default WriteOnly Property SetValue(ByVal By As ChangedByEnum) As Date
            Set(ByVal Value As Date)
                Dim Prev As Date = _Date
                _Date = Value
                If Prev <> Value Then
                    PropertyChangedBy = By
                    Notify(Name, Prev, Value, By)
                End If
            End Set
        End Property

        ReadOnly Property GetValue() As Date
            Get
                Return (_Date)
            End Get
        End Property

        Property Value() As Date
            Get
                Return (GetValue)
            End Get
            Set(ByVal Value As Date)
                SetValue(ChangedByEnum.Program) = Value
            End Set
        End Property
    End Class

    Public Class PropertyInteger
        Inherits BaseProperty

        Private _Int As Integer

        ''' <summary>
        ''' The initial value bypasses clamping, since a range can only be set after construction.
        ''' </summary>
        Sub New(ByVal Parent As BaseObject, ByVal Name As String, ByVal Value As Integer, Optional ByVal ReadWrite As ReadWritePropertyEnum = ReadWritePropertyEnum.ReadWriteProperty)
            MyBase.New(Parent, PropertyTypesEnum.TypeInteger, "Integer", Name, ReadWrite)
            _Int = Value
            UIControlType = ControlTypeEnum.TextBox
        End Sub

        Default WriteOnly Property SetValue(ByVal By As ChangedByEnum) As Integer
            Set(ByVal Value As Integer)
                Dim Prev As Integer = _Int
                ' Clamping happens before the comparison. With range 0..100 and a current value of
                ' 100, setting 150 stores 100 and raises no notification.
                If HasRange Then
                    If Value < MinRange Then
                        Value = MinRange
                    End If

                    If Value > MaxRange Then
                        Value = MaxRange
                    End If
                End If

                _Int = Value
                If Prev <> Value Then
                    PropertyChangedBy = By
                    Notify(Name, Prev, Value, By)
                End If
            End Set
        End Property

        ReadOnly Property GetValue() As Integer
            Get
                Return (_Int)
            End Get
        End Property

        Property Value() As Integer
            Get
                Return (GetValue)
            End Get
            Set(ByVal Value As Integer)
                SetValue(ChangedByEnum.Program) = Value
            End Set
        End Property


    End Class

    Public Class PropertyGUID
        Inherits BaseProperty

        Private _Id As Guid

        Sub New(ByVal Parent As BaseObject, ByVal Name As String, ByVal Value As Guid, Optional ByVal ReadWrite As ReadWritePropertyEnum = ReadWritePropertyEnum.ReadWriteProperty)
            MyBase.New(Parent, PropertyTypesEnum.TypeGUID, "GUID", Name, ReadWrite)
            _Id = Value
            UIControlType = ControlTypeEnum.TextBox

        End Sub

        Default WriteOnly Property SetValue(ByVal By As ChangedByEnum) As Guid
            Set(ByVal Value As Guid)
                Dim Prev As Guid = _Id
                _Id = Value
                ' Values are compared as strings, and Notify receives the string forms rather than
                ' Guid values.
                If Prev.ToString.CompareTo(Value.ToString) <> 0 Then
                    PropertyChangedBy = By
                    Notify(Name, Prev.ToString, Value.ToString, By)
                End If
            End Set
        End Property

        ReadOnly Property GetValue() As Guid
            Get
                Return (_Id)
            End Get
        End Property

        Property Value() As Guid
            Get
                Return (GetValue)
            End Get
            Set(ByVal Value As Guid)
                SetValue(ChangedByEnum.Program) = Value
            End Set

        End Property
    End Class

    Public Class PropertyBoolean
        Inherits BaseProperty

        Private _Bool As Boolean

        Sub New(ByVal Parent As BaseObject, ByVal Name As String, ByVal Value As Boolean, Optional ByVal ReadWrite As ReadWritePropertyEnum = ReadWritePropertyEnum.ReadWriteProperty)
            MyBase.New(Parent, PropertyTypesEnum.TypeBoolean, "Boolean", Name, ReadWrite)
            _Bool = Value
            UIControlType = ControlTypeEnum.CheckBox
        End Sub

        Default WriteOnly Property SetValue(ByVal By As ChangedByEnum) As Boolean
            Set(ByVal Value As Boolean)
                Dim Prev As Boolean = _Bool
                _Bool = Value
                If Prev <> Value Then
                    PropertyChangedBy = By
                    Notify(Name, Prev, Value, By)
                End If
            End Set
        End Property

        ReadOnly Property GetValue() As Boolean
            Get
                Return (_Bool)
            End Get
        End Property

        Property Value() As Boolean
            Get
                Return (GetValue)
            End Get
            Set(ByVal Value As Boolean)
                SetValue(ChangedByEnum.Program) = Value
            End Set
        End Property


    End Class

    Public Class PropertyCommand
        Inherits BaseProperty

        ''' <summary>
        ''' Stays -1 until Width is set.
        ''' </summary>
        Private _width As Integer = -1

        Sub New(ByVal Parent As BaseObject, ByVal Name As String, ByVal ReadWrite As ReadWritePropertyEnum)
            MyBase.New(Parent, PropertyTypesEnum.TypeCommand, "Command", Name, ReadWrite)
            UIControlType = ControlTypeEnum.Button
        End Sub

        ''' <summary>
        ''' No value is stored. Notify always receives False then True, so every invocation reaches
        ''' listeners as a change.
        ''' </summary>
        Public Sub Invoke(ByVal By As ChangedByEnum)
            'the by is for user defined commands like "StartTimer(start|stop|dance)" or maybe "Paint(Count)" ''
            Notify(Name, False, True, By)
        End Sub

        Public Property Width() As Integer
            Get
                Return _width
            End Get
            Set(ByVal value As Integer)
                _width = value
            End Set
        End Property

    End Class

    Public Class PropertyString
        Inherits BaseProperty

        Private _Str As String

        Sub New(ByVal Parent As BaseObject, ByVal Name As String, ByVal Value As String, Optional ByVal ReadWrite As ReadWritePropertyEnum = ReadWritePropertyEnum.ReadWriteProperty)
            MyBase.New(Parent, PropertyTypesEnum.TypeString, "String", Name, ReadWrite)
            _Str = Value
            UIControlType = ControlTypeEnum.TextBox
        End Sub

        Default WriteOnly Property SetValue(ByVal By As ChangedByEnum) As String
            Set(ByVal Value As String)
                Dim Prev As String
                Prev = _Str
                ' Nothing is stored as an empty string, so after any set GetValue does not return
                ' Nothing.
                If Value Is Nothing Then
                    Value = ""
                End If
                _Str = Value
                If (Prev.CompareTo(Value) <> 0) Then
                    PropertyChangedBy = By
                    Notify(Name, Prev, Value, By)
                End If
            End Set
        End Property

        ReadOnly Property GetValue() As String
            Get
                Return (_Str)
            End Get
        End Property

        Property Value() As String
            Get
                Return (GetValue)
            End Get
            Set(ByVal Value As String)
                SetValue(ChangedByEnum.Program) = Value
            End Set
        End Property


    End Class

    Public Class PropertyKeyValueList
        Inherits BaseProperty

        Private _List As Dictionary(Of String, String)

        Sub New(ByVal Parent As BaseObject, ByVal Name As String, ByVal Value As Dictionary(Of String, String), Optional ByVal ReadWrite As ReadWritePropertyEnum = ReadWritePropertyEnum.ReadWriteProperty)
            MyBase.New(Parent, PropertyTypesEnum.TypeKeyValueList, "KeyValueList", Name, ReadWrite)
            ' Keeps the caller's dictionary reference, so later edits to that dictionary change
            ' this property without any notification.
            _List = Value
        End Sub

        ''' <summary>
        ''' The reference is replaced and listeners are notified on every set, even when the same
        ''' dictionary or equal contents are passed.
        ''' </summary>
        Default WriteOnly Property SetValue(ByVal By As ChangedByEnum) As Dictionary(Of String, String)
            Set(ByVal Value As Dictionary(Of String, String))
                Dim Prev As Dictionary(Of String, String) = _List
                _List = Value
                PropertyChangedBy = By
                Notify(Name, Prev, Value, By)
            End Set
        End Property

        ReadOnly Property GetValue() As Dictionary(Of String, String)
            Get
                Return (_List)
            End Get
        End Property

        Property Value() As Dictionary(Of String, String)
            Get
                Return (GetValue)
            End Get
            Set(ByVal Value As Dictionary(Of String, String))
                SetValue(ChangedByEnum.Program) = Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Holds a start index and a length; only the start is exposed.
    ''' </summary>
    Public Class LinkArea
        Private _StartIndex As Integer
        Private _Length As Integer

        Sub New(ByVal Start As Integer, ByVal Length As Integer)
            _StartIndex = Start
            _Length = Length
        End Sub

        ReadOnly Property StartIndex() As Integer
            Get
                Return _StartIndex
            End Get
        End Property

    End Class

    Public Class PropertyLinkLabel
        Inherits BaseProperty

        Private _Str As String
        ''' <summary>
        ''' Created empty in the constructor.
        ''' </summary>
        Private _LinkAreas As ArrayList

        Sub New(ByVal Parent As BaseObject, ByVal Name As String, ByVal Value As String, Optional ByVal ReadWrite As ReadWritePropertyEnum = ReadWritePropertyEnum.ReadWriteProperty)
            ' TypeString makes ValueAsString treat it as text, while the type name "LinkLabel" and
            ' the LinkLabel control type set it apart from PropertyString.
            MyBase.New(Parent, PropertyTypesEnum.TypeString, "LinkLabel", Name, ReadWrite)

            _LinkAreas = New ArrayList
            _Str = Value
            UIControlType = ControlTypeEnum.LinkLabel
        End Sub

        Default WriteOnly Property SetValue(ByVal By As ChangedByEnum) As String
            Set(ByVal Value As String)
                Dim Prev As String = _Str
                _Str = Value
                ' Nothing is stored as is, unlike in PropertyString. String.Compare accepts a
                ' stored Nothing on the next set.
                If String.Compare(Prev, Value) <> 0 Then
                    PropertyChangedBy = By
                    Notify(Name, Prev, Value, By)
                End If
            End Set
        End Property

        ReadOnly Property GetValue() As String
            Get
                Return (_Str)
            End Get
        End Property

        Property Value() As String
            Get
                Return (GetValue)
            End Get
            Set(ByVal Value As String)
                SetValue(ChangedByEnum.Program) = Value
            End Set
        End Property


        Public Sub AddLinkArea(ByVal start As Integer, ByVal length As Integer)

        End Sub

    End Class
End Namespace

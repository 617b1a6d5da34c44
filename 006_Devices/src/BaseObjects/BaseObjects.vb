' Core device classes for the object tree. BaseDevice adds a display-name property and overridable
' lifecycle hooks (Init, Open, Refresh, Close) to BaseObject, and Container is a plain named
' BaseDevice. GetObjectsByType walks the global object collection slot belonging to a given object
' and yields only entries whose Type matches a filter, or every entry for "*".
' PropertyChangedEvent carries one property change as strings, together with the source of the
' change.
Imports System.Xml
Imports Devices.XmlHelper

Namespace BaseObjects
    Public Class BaseDevice
        Inherits BaseObject

        'common settings
        Private _Initialized As Boolean
        Public DisplayName As PropertyString

        ''' <summary>
        ''' DisplayName starts empty and is then set to Name with ChangedByEnum.Device, so a
        ''' non-empty name raises a change notification during construction.
        ''' </summary>
        Sub New(ByVal Parent As BaseObject, ByVal Type As String, ByVal Name As String)
            MyBase.New(Parent, Type, Name)

            _Initialized = False
            DisplayName = New PropertyString(Me, "Name", "", ReadWritePropertyEnum.ReadWriteProperty)
            DisplayName.SetValue(ChangedByEnum.Device) = Name
        End Sub

        Public Overridable Sub Refresh()

        End Sub

        ''' <summary>
        ''' The default returns False because the body sets no result.
        ''' </summary>
        Public Overridable Function Open() As Boolean

        End Function

        ''' <summary>
        ''' Overrides must call MyBase.Init; otherwise Initialized stays False.
        ''' </summary>
        Public Overridable Sub Init()
            _Initialized = True
        End Sub

        ReadOnly Property Initialized() As Boolean
            Get
                Return _Initialized
            End Get
        End Property

        Public Overridable Sub Close()

        End Sub

        Public Overrides Sub CopyProperties(ByVal CopyFromSource As BaseObject)
            MyBase.CopyProperties(CopyFromSource)
            ' The source must be a BaseDevice or the CType cast throws. ChangedByEnum.Ignore marks
            ' the copied name as the source of the change.
            DisplayName.SetValue(ChangedByEnum.Ignore) = CType(CopyFromSource, BaseDevice).DisplayName.Value
        End Sub


    End Class

    Public Class Container
        Inherits BaseDevice

        Sub New(ByVal Parent As BaseObject, ByVal Name As String)
            MyBase.New(Parent, "Container", Name)
            ' The base constructor already set this same name, so this second set finds no change
            ' and raises no notification.
            DisplayName.SetValue(ChangedByEnum.Device) = Name
        End Sub

        ''' <summary>
        ''' Shared by all Containers and never reset, so unnamed containers get Container1,
        ''' Container2 and so on for the life of the process.
        ''' </summary>
        Shared uniqueID As Integer = 1

        Sub New(ByVal Parent As BaseObject)
            MyBase.New(Parent, "Container", "Container" & uniqueID)
            uniqueID += 1
        End Sub

        Sub New(ByVal Parent As BaseObject, ByVal Type As String, ByVal Name As String)
            MyBase.New(Parent, Type, Name)
        End Sub
    End Class

    ''' <summary>
    ''' Wraps an object and a type filter so it can be used in For Each. Each GetEnumerator call
    ''' returns a fresh enumerator positioned before the first entry.
    ''' </summary>
    Public Class GetObjectsByType
        Implements IEnumerable

        Private _Filter As String
        Private _obj As BaseObject

        Sub New(ByVal obj As BaseObject, ByVal Filter As String)
            _Filter = Filter
            _obj = obj
        End Sub

        Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return New GetObjectsByTypeEnumerator(_obj, _Filter)
        End Function

        Class GetObjectsByTypeEnumerator
            Implements IEnumerator


            Private _Enumerator As System.Collections.IDictionaryEnumerator
            Private _Filter As String
            Private _CurrentObject As BaseObject

            Public Sub New(ByVal obj As BaseObject, ByVal filter As String)

                ' Walks the dictionary held in the global collection at the index this object
                ' reports.
                _Enumerator = BaseGlobals._BaseObjectCollection(obj.GetBaseObjectCollectionIndex).GetEnumerator
                _Filter = filter
            End Sub
            ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
                Get
                    ' Returns the dictionary entry value found by the last successful MoveNext,
                    ' which is the matched object.
                    Return _Enumerator.Value
                End Get
            End Property

            Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
                ' Loops past non-matching entries until one matches or the dictionary is
                ' exhausted.
                Do
                    If _Enumerator.MoveNext Then
                        _CurrentObject = CType(_Enumerator.Value, BaseObject)
                        ' Or evaluates both sides, so Type is compared even for the wildcard.
                        ' Matching is case-sensitive: filter "Container" skips an object whose
                        ' Type is "container".
                        If _Filter.CompareTo("*") = 0 Or _CurrentObject.Type.CompareTo(_Filter) = 0 Then
                            Return True
                        End If
                    Else
                        Return False
                    End If
                Loop
            End Function

            Public Sub Reset() Implements System.Collections.IEnumerator.Reset
                _Enumerator.Reset()
            End Sub
        End Class
    End Class
    Public Class PropertyChangedEvent
        Inherits EventArgs

        Sub New(ByVal PropertyName As String, ByVal OldValue As String, ByVal NewValue As String, ByVal By As ChangedByEnum)
            Me.PropertyName = PropertyName
            Me.OldValue = OldValue
            Me.NewValue = NewValue
            ChangeBy = By
        End Sub

        Public PropertyName As String
        Public NewValue As String
        Public OldValue As String
        Public ChangeBy As ChangedByEnum
    End Class
End Namespace

' Holds the base-object registries and the root system object. BaseGlobals keeps six hashtable
' slots, indices 0 to 5, and each BaseSystem takes the next slot from a shared counter, starting
' at 0. BaseSystem also keeps the devices it closes.
Option Strict On
Option Explicit On

Namespace BaseObjects

    Public Module BaseGlobals
        Private Const MAX_COLLECTIONS As Integer = 5
        Public InstanceCounter As Integer = 1
        Public _BaseObjectCollection(MAX_COLLECTIONS) As Hashtable
        Public RootObj As New BaseSystem
    End Module

    Public Class BaseSystem
        Inherits BaseObject
        Private Shared _BaseObjectCollectionIndex As Integer
        Private _CloseList As System.Collections.ArrayList

        Sub New()
            MyBase.New(_BaseObjectCollectionIndex, Nothing, "RootObject", "RootObject")
            _CloseList = New ArrayList()
            _BaseObjectCollectionIndex += 1
        End Sub

        Public Overloads Sub Close()
            For Each device As BaseDevice In _CloseList
                device.Close()
            Next
        End Sub

        Public Sub AddToCloseList(ByVal obj As BaseDevice)
            ' Inserting at the front makes Close shut devices down in reverse order of
            ' registration.
            _CloseList.Insert(0, obj)
        End Sub

        Public Sub RemoveFromCloseList(ByVal obj As BaseDevice)
            _CloseList.Remove(obj)
        End Sub
    End Class
End Namespace

' Defines the nodes of a navigation tree, a shared place to hold a root node and two hashtables,
' and two sort orders. Each NavigateListItem wraps a media item or collection and links to its
' parent and children. NavigateListItemComparer orders nodes by collection name and puts Favorites
' first. MusicServiceItemComparer orders collections by group, then by name.
Imports System.Collections.Generic

Public Module NavigateGlobals
    Public Root As NavigateListItem
    Public LookupNavigationItem As New Hashtable
    Public SearchResults As New Hashtable

End Module

''' <summary>
''' ParentItem and ContainedItems let nodes form a tree; ContainedItems stays Nothing until a list
''' is assigned.
''' </summary>
Public Class NavigateListItem

    Public ID As String
    Public LibID As String
    Public isMediaItem As Boolean

    Public MediaItem As MediaItem
    Public CollectionItem As MediaCollection
    Public MediaItem2 As MediaItem2

    Public LastUpdated As Date

    Public ParentItem As NavigateListItem
    Public ContainedItems As List(Of NavigateListItem)

    Public MediaItemType As MediaItemTypeEnum
    Public MediaViewType As MediaViewTypeEnum
    Public IsStatic As Boolean
    Public ContainsFolders As Boolean

    Public Tag As Object
End Class

Public Class NavigateListItemComparer
    Implements Generic.IComparer(Of NavigateListItem)

    Public Function Compare(ByVal x As NavigateListItem, ByVal y As NavigateListItem) As Integer Implements System.Collections.Generic.IComparer(Of NavigateListItem).Compare

        Dim XItem As MediaCollection = Nothing
        Dim YItem As MediaCollection = Nothing
        Dim ReturnValue As Integer

        If x IsNot Nothing Then XItem = x.CollectionItem
        If y IsNot Nothing Then YItem = y.CollectionItem

        ' Nodes that are null or have no CollectionItem sort before those that have one, and two
        ' such nodes compare equal.
        If XItem Is Nothing Then
            If YItem Is Nothing Then
                Return 0
            Else
                Return -1
            End If
        Else
            If YItem Is Nothing Then Return 1
        End If

        ReturnValue = XItem.Name.CompareTo(YItem.Name)
        If ReturnValue <> 0 Then
            ' When the names differ, a collection named exactly "Favorites" wins regardless of the
            ' alphabet, so comparing "Favorites" with "Albums" returns -1.
            If XItem.Name.CompareTo("Favorites") = 0 Then
                Return -1
            ElseIf YItem.Name.CompareTo("Favorites") = 0 Then
                Return 1
            Else
                Return ReturnValue
            End If

        Else
            Return ReturnValue
        End If
    End Function
End Class

Public Class MusicServiceItemComparer
    Implements Generic.IComparer(Of MediaCollection)

    Public Function Compare(ByVal x As MediaCollection, ByVal y As MediaCollection) As Integer Implements Generic.IComparer(Of MediaCollection).Compare
        If x Is Nothing Then
            If y Is Nothing Then
                Return 0
            Else
                Return -1
            End If
        Else
            If y Is Nothing Then Return 1
        End If

        ' Group names decide first; only inside the same group does Name break the tie.
        If x.GroupName = y.GroupName Then
            Return String.Compare(x.Name, y.Name)
        Else
            Return String.Compare(x.GroupName, y.GroupName)
        End If
    End Function
End Class

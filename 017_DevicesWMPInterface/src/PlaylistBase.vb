''' <summary>
''' Interface to a playlist object
''' </summary>
''' <remarks></remarks>
Public MustInherit Class PlaylistBase : Implements IList
    ''' <summary>
    ''' Returns type of mediaitem returned
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public MustOverride ReadOnly Property Type() As Remote.MediaItemTypeEnum

    ''' <summary>
    ''' Works with AttributeName, which takes an Integer index; each subclass decides which indexes
    ''' are valid.
    ''' </summary>
    Public MustOverride ReadOnly Property AttributeCount() As Integer

    Public MustOverride ReadOnly Property AttributeName(ByVal index As Integer) As String

    Public MustOverride Property Name() As String

    Public MustOverride Function GetItemInfo(ByVal attrib As String) As String

    Public MustOverride Sub SetItemInfo(ByVal attrib As String, ByVal value As String)

    ''' <summary>
    ''' Every ICollection and IList member is abstract, so each subclass supplies its own storage
    ''' and behaviour; the base class holds no items or state.
    ''' </summary>
    Public MustOverride Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo

    Public MustOverride ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count

    Public MustOverride ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized

    Public MustOverride ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot

    ''' <summary>
    ''' For Each over a playlist uses this enumerator.
    ''' </summary>
    Public MustOverride Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator

    ''' <summary>
    ''' By the IList contract, Add returns the position of the new item, or -1 when the item was not
    ''' added.
    ''' </summary>
    Public MustOverride Function Add(ByVal value As Object) As Integer Implements System.Collections.IList.Add

    Public MustOverride Sub Clear() Implements System.Collections.IList.Clear

    Public MustOverride Function Contains(ByVal value As Object) As Boolean Implements System.Collections.IList.Contains

    Public MustOverride Function IndexOf(ByVal value As Object) As Integer Implements System.Collections.IList.IndexOf

    Public MustOverride Sub Insert(ByVal index As Integer, ByVal value As Object) Implements System.Collections.IList.Insert

    ''' <summary>
    ''' By the IList contract, IsFixedSize and IsReadOnly tell callers whether Add, Insert and
    ''' Remove may be used. This base class does not enforce either.
    ''' </summary>
    Public MustOverride ReadOnly Property IsFixedSize() As Boolean Implements System.Collections.IList.IsFixedSize

    Public MustOverride ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.IList.IsReadOnly

    Public MustOverride Property Item(ByVal index As Integer) As Object Implements System.Collections.IList.Item

    Public MustOverride Sub Remove(ByVal value As Object) Implements System.Collections.IList.Remove

    Public MustOverride Sub RemoveAt(ByVal index As Integer) Implements System.Collections.IList.RemoveAt

End Class

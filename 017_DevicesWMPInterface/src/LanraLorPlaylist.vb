' Holds a named, in-memory list of tracks in an ArrayList and exposes it through the list-style
' members of PlaylistBase. Add, Contains, IndexOf and Insert take a LanraLorMediaItem and work on
' the track it wraps, while Item, Remove and RemoveAt work on the stored entries directly.
' Enumeration goes through the nested MyEnumerator, which reads entries by index through Item and
' checks against the live Count. Attribute and item-info members carry no data: the attribute
' count is zero and the info methods throw NotSupportedException.
Imports Devices.WMPInterface.MediaLibrary
Imports Remote
Imports SharePodLib
Imports iTunesLib
Imports WMPLib

''' <summary>
''' In-memory playlist. It stores the LanraLorTrack unwrapped from each LanraLorMediaItem, not the
''' media item itself.
''' </summary>
Public Class LanraLorPlaylist
    Inherits PlaylistBase
    ''' <summary>
    ''' Backing store for every list member; it holds tracks, not media items, and is Friend so the
    ''' whole assembly can reach it.
    ''' </summary>
    Friend Tracks As New ArrayList
    Private PlaylistName As String
    Private _IsSynchronized As Boolean = False

    ''' <summary>
    ''' Name of the library file the playlist was read from.
    ''' </summary>
    Public Property LibraryName As String

    ''' <summary>
    ''' Only the name is set here; Tracks starts empty.
    ''' </summary>
    Public Sub New(ByVal Name As String)
        MyBase.New()
        PlaylistName = Name
    End Sub

    Public Overrides Function Add(ByVal value As Object) As Integer
        ' value must be a LanraLorMediaItem wrapping a LanraLorTrack, or the casts throw. Returns
        ' the new index.
        Return Tracks.Add(DirectCast(CType(value, LanraLorMediaItem).GetItem, LanraLorTrack))
    End Function

    ''' <summary>
    ''' No attributes are exposed, so AttributeName returns Nothing for any index.
    ''' </summary>
    Public Overrides ReadOnly Property AttributeCount() As Integer
        Get
            Return 0
        End Get
    End Property

    Default Public Overrides ReadOnly Property AttributeName(ByVal index As Integer) As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides Sub Clear()
        Tracks.Clear()
    End Sub

    Public Overrides Function Contains(ByVal value As Object) As Boolean
        ' ArrayList.Contains compares with Object.Equals, so a match depends on how LanraLorTrack
        ' defines equality.
        Return Tracks.Contains(DirectCast(CType(value, LanraLorMediaItem).GetItem, LanraLorTrack))
    End Function

    ''' <summary>
    ''' Callers that need a copy must enumerate the playlist instead.
    ''' </summary>
    Public Overrides Sub CopyTo(ByVal array As System.Array, ByVal index As Integer)
        Throw New NotSupportedException("CopyTo function not supported in LanraLorPlaylist Class")
    End Sub

    Public Overrides ReadOnly Property Count() As Integer
        Get
            Return Tracks.Count
        End Get
    End Property

    Public Overrides Function GetEnumerator() As System.Collections.IEnumerator
        Return New MyEnumerator(Me)
    End Function

    Public Overrides Function GetItemInfo(ByVal attrib As String) As String
        Throw New NotSupportedException("GetItemInfo() function is not supported in LanraLorPlaylist Class")
    End Function

    Public Overrides Function IndexOf(ByVal value As Object) As Integer
        ' Returns -1 when the wrapped track is not in the list.
        Return Tracks.IndexOf(CType(value, LanraLorMediaItem).GetItem)
    End Function

    Public Overrides Sub Insert(ByVal index As Integer, ByVal value As Object)
        ' An index equal to Count appends; a larger index makes ArrayList throw
        ' ArgumentOutOfRangeException.
        Tracks.Insert(index, CType(value, LanraLorMediaItem).GetItem)
    End Sub

    Public Overrides ReadOnly Property IsFixedSize() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property IsReadOnly() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property IsSynchronized() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Property Item(ByVal index As Integer) As Object
        Get
            ' Returns the stored track, not a media item, so this value cannot be passed back to
            ' Add or Contains, which cast to LanraLorMediaItem.
            Return Tracks.Item(index)
        End Get
        Set(ByVal value As Object)
            ' The value is stored unchanged, with no unwrapping.
            Tracks.Item(index) = value
        End Set
    End Property

    Public Overrides Property Name() As String
        Get
            Return PlaylistName
        End Get
        Set(ByVal value As String)
            PlaylistName = value
        End Set
    End Property

    Public Overrides Sub Remove(ByVal value As Object)
        ' Matches stored entries directly, so the caller must pass a track, such as one read
        ' through Item, rather than a media item.
        Tracks.Remove(value)
    End Sub

    Public Overrides Sub RemoveAt(ByVal index As Integer)
        Tracks.RemoveAt(index)
    End Sub

    Public Overrides Sub SetItemInfo(ByVal attrib As String, ByVal value As String)
        Throw New NotSupportedException("SetItemInfo() is not support in LanraLorPlaylist")
    End Sub

    Public Overrides ReadOnly Property SyncRoot() As Object
        Get
            _IsSynchronized = True
            ' The playlist instance itself serves as the lock object.
            Return Me
        End Get
    End Property
    Public Overrides ReadOnly Property Type() As MediaItemTypeEnum
        Get
            Return MediaItemTypeEnum.iTunes
        End Get
    End Property

    Public Class MyEnumerator
        Implements IEnumerator
        ''' <summary>
        ''' Minus one means the enumerator is before the first entry, so MoveNext must run before
        ''' Current is read.
        ''' </summary>
        Private _currIndex As Integer = -1
        Private _pl As LanraLorPlaylist

        Sub New(ByVal playlist As LanraLorPlaylist)
            _pl = playlist
        End Sub

        Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
            Get
                ' Reads through the playlist's Item, so it yields the stored track.
                Return _pl.Item(_currIndex)
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            _currIndex += 1

            If _currIndex < _pl.Count Then
                Return True
            Else
                ' Past the end, the index is parked on the last entry so Current still returns it;
                ' for example, with Count 3, calls one to three give indices 0 to 2 and True, and
                ' the fourth gives index 3, resets to 2 and returns False.
                _currIndex = _pl.Count - 1
                Return False
            End If
        End Function

        Public Sub Reset() Implements System.Collections.IEnumerator.Reset
            ' Returns to the before-first position so enumeration can restart.
            _currIndex = -1
        End Sub
    End Class ' class MyEnumerator

End Class

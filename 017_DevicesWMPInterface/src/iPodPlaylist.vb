' Shows a named playlist in the iPod's iTunesDB as a PlaylistBase list. Only the library and a
' title are stored, and each operation looks up the playlist by that title again through
' GetPlaylist. If no iPod is attached or no playlist has the name, reads return 0, -1, False or
' Nothing and writes do nothing. Add, Insert, Remove, Contains and IndexOf take an iPodMediaItem,
' the batch methods take iTunesDB.Track objects, and Item returns tracks. The class compiles only
' when DEFINE is not already true at this point.
#If Not DEFINE Then
#Const DEFINE = 1

Imports SharePodLib.Parsers

Public Class iPodPlaylist
    Inherits PlaylistBase

    Private _iPodML As iPodMediaLibrary
    ''' <summary>
    ''' This title is the key that each lookup of the playlist uses.
    ''' </summary>
    Private Title As String

    Public Sub New(ByVal iPodLib As iPodMediaLibrary, ByVal Name As String)
        _iPodML = iPodLib
        Title = Name
    End Sub

    ''' <summary>
    ''' Returns Nothing when the library has no iPod. Otherwise it returns whatever
    ''' GetPlaylistByName finds for the current Title, which may also be Nothing.
    ''' </summary>
    Private Function GetPlaylist() As iTunesDB.Playlist
        If Not _iPodML.iPod Is Nothing Then
            Return _iPodML.iPod.Playlists.GetPlaylistByName(Title)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' The playlist is looked up once before the loop. Each entry must be an iTunesDB.Track. If no
    ''' playlist is found, the loop still runs but adds nothing.
    ''' </summary>
    Public Sub AddItemsToPlaylist(ByVal items As ArrayList)
        Dim pl As iTunesDB.Playlist = GetPlaylist()
        For Each track As iTunesDB.Track In items
            If Not pl Is Nothing Then pl.AddTrack(track)
        Next
    End Sub

    Public Sub RemoveItemsFromPlaylist(ByVal items As ArrayList)
        Dim pl As iTunesDB.Playlist = GetPlaylist()
        For Each track As iTunesDB.Track In items
            ' Only tracks the playlist already holds are removed, and the rest are ignored.
            If Not pl Is Nothing AndAlso pl.ContainsTrack(track) Then pl.RemoveTrack(track)
        Next
    End Sub

    'Functions to implement IList Interface
    '-------------------------------------------------
    Public Overrides Function Add(ByVal value As Object) As Integer
        Dim pl As iTunesDB.Playlist = GetPlaylist()
        If Not pl Is Nothing Then
            pl.AddTrack(CType(value, iPodMediaItem).GetItem)
            ' Returns TrackCount minus one after the add, or -1 when no playlist is found.
            Return pl.TrackCount - 1
        End If
        Return -1
    End Function

    Public Overrides ReadOnly Property AttributeCount() As Integer
        Get
            Return 0
        End Get
    End Property

    Default Public Overrides ReadOnly Property AttributeName(ByVal index As Integer) As String
        Get
            ' This list has no attributes, so every index is out of range.
            Throw New ArgumentOutOfRangeException(CStr(index))
        End Get
    End Property

    Public Overrides Sub Clear()

    End Sub

    Public Overrides Function Contains(ByVal value As Object) As Boolean
        Dim pl As iTunesDB.Playlist = GetPlaylist()
        If Not pl Is Nothing Then
            Return pl.ContainsTrack(CType(value, iPodMediaItem).GetItem)
        End If
        Return False
    End Function

    Public Overrides Sub CopyTo(ByVal array As System.Array, ByVal index As Integer)
        Throw New NotSupportedException("CopyTo function not supported in iPodPlaylist Class")
    End Sub

    Public Overrides ReadOnly Property Count() As Integer
        Get
            Dim pl As iTunesDB.Playlist = GetPlaylist()
            If Not pl Is Nothing Then
                Return pl.TrackCount
            End If
            Return 0
        End Get
    End Property

    Public Overrides Function GetItemInfo(ByVal attrib As String) As String
        Throw New ArgumentException(attrib)
    End Function

    Public Overrides Function IndexOf(ByVal value As Object) As Integer
        Dim pl As iTunesDB.Playlist = GetPlaylist()
        If Not pl Is Nothing Then
            ' Compares each track by reference with the unwrapped item and returns the first
            ' 0-based match.
            For i As Integer = 0 To pl.TrackCount - 1
                If pl.Item(i) Is CType(value, iPodMediaItem).GetItem Then
                    Return i
                End If
            Next
        End If
        Return -1
    End Function

    Public Overrides Sub Insert(ByVal index As Integer, ByVal value As Object)
        Dim pl As iTunesDB.Playlist = GetPlaylist()
        If Not pl Is Nothing Then
            ' The position goes to AddTrack together with the track. Nothing happens when no
            ' playlist is found.
            pl.AddTrack(CType(value, iPodMediaItem).GetItem, index)
        End If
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

    Private _IsSynchronized As Boolean   'Need access to the locking variable when call internally.
    Public Overrides ReadOnly Property IsSynchronized() As Boolean
        Get
            Return _IsSynchronized
        End Get
    End Property

    Public Overrides Property Item(ByVal index As Integer) As Object
        Get
            Dim pl As iTunesDB.Playlist = GetPlaylist()
            If Not pl Is Nothing Then
                ' An index outside 0 to TrackCount-1 returns Nothing instead of throwing.
                If (index >= 0 And index < (pl.TrackCount)) Then
                    Return pl.Item(index)
                End If
            End If
            Return Nothing
        End Get
        Set(ByVal Value As Object)
        End Set
    End Property

    Public Overrides Property Name() As String
        Get
            Return Title
        End Get
        Set(ByVal Value As String)
            ' Changes only the stored title. The iPod playlist keeps its name, and later lookups
            ' search for the new title.
            Title = Value
        End Set
    End Property

    Public Overrides Sub Remove(ByVal value As Object)
        Dim pl As iTunesDB.Playlist = GetPlaylist()
        If Not pl Is Nothing Then
            If pl.ContainsTrack(CType(value, iPodMediaItem).GetItem) Then
                pl.RemoveTrack(CType(value, iPodMediaItem).GetItem)
            End If
        End If
    End Sub

    Public Overrides Sub RemoveAt(ByVal index As Integer)
        Dim pl As iTunesDB.Playlist = GetPlaylist()
        If Not pl Is Nothing Then
            ' Reuses the Item getter, so an out-of-range index gives Nothing and the call removes
            ' nothing.
            Dim track As iTunesDB.Track = CType(Me.Item(index), iTunesDB.Track)
            If Not track Is Nothing Then
                pl.RemoveTrack(track)
            End If
        End If
    End Sub

    Public Overrides Sub SetItemInfo(ByVal attrib As String, ByVal value As String)
        Throw New NotSupportedException("SetItemInfo function not supported in iPodPlaylist Class")
    End Sub

    Public Overrides ReadOnly Property SyncRoot() As Object
        Get
            ' Reading SyncRoot marks the list as synchronized and returns this object as the lock.
            _IsSynchronized = True
            Return Me
        End Get
    End Property

    Public Overrides ReadOnly Property Type() As Remote.MediaItemTypeEnum
        Get
            Return Remote.MediaItemTypeEnum.iPod
        End Get
    End Property

    Public Overrides Function GetEnumerator() As System.Collections.IEnumerator
        ' The enumerator goes through this wrapper's Item and Count, so each step looks up the
        ' playlist again.
        Return New MyEnumerator(Me)
    End Function

    Public Class MyEnumerator
        Implements IEnumerator

        Public Sub New(ByVal playlist As iPodPlaylist)
            _pl = playlist
        End Sub

        Private _pl As iPodPlaylist
        Private _currIndex As Integer = -1

        Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
            Get
                Return _pl.Item(_currIndex)
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            _currIndex += 1
            ' Count is read again on each step. At the end the index clamps to the last position,
            ' which is -1 when the list is empty.
            If _currIndex <= _pl.Count - 1 Then Return True
            _currIndex = _pl.Count - 1
            Return False
        End Function

        Public Sub Reset() Implements System.Collections.IEnumerator.Reset
            _currIndex = -1
        End Sub

    End Class

End Class

#End If

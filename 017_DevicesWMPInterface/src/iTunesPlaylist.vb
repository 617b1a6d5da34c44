' Wraps an iTunes user playlist together with the iTunes application object. Items are IITTrack
' objects, indices follow iTunes' 1-based track collection, and tracks are matched by
' TrackDatabaseID. The batch methods turn iTunesMediaID entries into tracks through
' GetITObjectByID, using all four of their IDs. The class compiles only when DEFINE is not already
' true at this point.
#If Not DEFINE Then
#Const DEFINE = 1

Imports iTunesLib


Public Class iTunesPlaylist
    Inherits PlaylistBase


    Private _iPlayList As iTunesLib.IITUserPlaylist   'Playlist associated with this object
    ''' <summary>
    ''' The application object is used only to resolve iTunesMediaID entries into tracks.
    ''' </summary>
    Private _iTunesApp As iTunesLib.iTunesApp

    Public Sub New(ByVal ITRootObj As iTunesLib.iTunesApp, ByVal pl As iTunesLib.IITUserPlaylist)
        _iTunesApp = ITRootObj
        _iPlayList = pl
    End Sub

    ''' <summary>
    ''' Gives callers the wrapped playlist for direct iTunes calls.
    ''' </summary>
    Public ReadOnly Property GetIITPlaylist() As iTunesLib.IITUserPlaylist
        Get
            Return _iPlayList
        End Get
    End Property

    Public Overrides ReadOnly Property Type() As Remote.MediaItemTypeEnum
        Get
            Return Remote.MediaItemTypeEnum.iTunes
        End Get
    End Property

    Public Overrides Function Add(ByVal value As Object) As Integer
        _iPlayList.AddTrack(CType(value, IITTrack))
        ' Returns the new count, which under 1-based indexing is the last position. For example, 3
        ' tracks become 4 and Add returns 4.
        Return _iPlayList.Tracks.Count
    End Function

    Public Sub AddItemsToPlaylist(ByVal items As ArrayList)
        For Each mediaID As iTunesMediaID In items
            Dim track As IITTrack = _
                CType(_iTunesApp.GetITObjectByID(mediaID.SourceID, mediaID.PlaylistID, mediaID.TrackID, mediaID.TrackDatabaseID), IITTrack)
            ' Entries that do not resolve to a track are skipped without notice.
            If Not track Is Nothing Then _iPlayList.AddTrack(track)
        Next
    End Sub

    Public Sub RemoveItemsFromPlaylist(ByVal items As ArrayList)
        For Each mediaID As iTunesMediaID In items
            Dim track As IITTrack = _
                CType(_iTunesApp.GetITObjectByID(mediaID.SourceID, mediaID.PlaylistID, mediaID.TrackID, mediaID.TrackDatabaseID), IITTrack)
            ' The track resolved from all four IDs in the entry is matched by TrackDatabaseID
            ' and deleted from _iPlayList only.
            If Not track Is Nothing Then Me.Remove(track)
        Next
    End Sub

    Public Overrides ReadOnly Property AttributeCount() As Integer
        Get
            ' Only one attribute is shown, "Time", at index 0. Any other index returns an empty
            ' string.
            Return 1
        End Get
    End Property

    Default Public Overrides ReadOnly Property AttributeName(ByVal index As Integer) As String
        Get
            If index = 0 Then
                Return "Time"
            End If
            Return ""
        End Get
    End Property

    Public Overrides Sub Clear()
        ' Deletes item 1 while the count is non-zero. After each delete the remaining tracks shift
        ' down, so the next one is always at position 1.
        Do While _iPlayList.Tracks.Count
            _iPlayList.Tracks.Item(1).Delete()
        Loop
    End Sub

    Public Overrides Function Contains(ByVal value As Object) As Boolean
        If Me.IndexOf(value) <> -1 Then
            Return True
        End If
        Return False
    End Function

    Public Overrides Sub CopyTo(ByVal array As System.Array, ByVal index As Integer)
        Throw New NotSupportedException("CopyTo function not supported in MyPlayList Class")
    End Sub


    Public Overrides ReadOnly Property Count() As Integer
        Get
            Return _iPlayList.Tracks.Count
        End Get
    End Property

    Public Overrides Function GetItemInfo(ByVal attrib As String) As String
        ' Only the exact name "Time" returns the playlist's time, and any other name returns
        ' Nothing. A Nothing attrib throws on CompareTo.
        If attrib.CompareTo("Time") = 0 Then
            Return _iPlayList.Time
        End If
        Return Nothing
    End Function

    Public Overrides Function IndexOf(ByVal value As Object) As Integer
        ' The value is cast before the loop, so a non-track value throws even on an empty
        ' playlist.
        Dim trackID As Integer = CType(value, IITTrack).TrackDatabaseID
        Dim index As Integer = -1
        SyncLock Me
            'Finds the track in the Playlist and returns the index if found, -1 otherwise
            For i As Integer = 1 To _iPlayList.Tracks.Count
                If _iPlayList.Tracks.Item(i).TrackDatabaseID = trackID Then
                    index = i
                    Exit For
                End If
            Next
        End SyncLock
        Return index
    End Function

    Public Overrides Sub Insert(ByVal index As Integer, ByVal value As Object)
        ' The index is ignored, and the track goes through Add like any other.
        Me.Add(value)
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

    Private _IsSynchronized As Boolean   'Need access to the locking variable
    Public Overrides ReadOnly Property IsSynchronized() As Boolean
        Get
            Return _IsSynchronized
        End Get
    End Property

    Public Overrides Property Item(ByVal index As Integer) As Object
        Get
            'ID list is 0 based, playlist is 1 based
            If (index < 1) Or (index > _iPlayList.Tracks.Count) Then
                ' With 3 tracks, 0 or 4 throws, and the exception's parameter name is the index
                ' text.
                Throw New ArgumentOutOfRangeException(CStr(index))
            End If
            Return _iPlayList.Tracks.Item(index)
        End Get
        Set(ByVal Value As Object)
            Throw New NotSupportedException("Cannot set a Media Item using this function.  Call insert or add instead")
        End Set
    End Property

    Public Overrides Property Name() As String
        Get
            Return _iPlayList.Name
        End Get
        Set(ByVal Value As String)
            _iPlayList.Name = Value
        End Set
    End Property

    Public Overrides Sub Remove(ByVal value As Object)
        Dim index As Integer = Me.IndexOf(value)
        If index <> -1 Then
            ' The index from IndexOf is already 1-based, so it can be passed straight to
            ' Tracks.Item.
            _iPlayList.Tracks.Item(index).Delete()
        End If
    End Sub

    Public Overrides Sub RemoveAt(ByVal index As Integer)
        'ID list is 0 based, playlist is 1 based
        If (index < 1) Or (index > _iPlayList.Tracks.Count) Then
            Throw New ArgumentOutOfRangeException(CStr(index))
        End If
        ' Deletes the track at that 1-based position.
        _iPlayList.Tracks.Item(index).Delete()
    End Sub

    Public Overrides Sub SetItemInfo(ByVal attrib As String, ByVal value As String)
        Throw New NotSupportedException("SetItemInfo function not supported in ITPlayList Class")
    End Sub

    Public Overrides ReadOnly Property SyncRoot() As Object
        Get
            _IsSynchronized = True
            Return Me
        End Get
    End Property

    Public Overrides Function GetEnumerator() As System.Collections.IEnumerator
        ' The enumerator walks the wrapped iTunes playlist directly.
        Return New MyEnumerator(_iPlayList)
    End Function

    Public Class MyEnumerator
        Implements IEnumerator

        Public Sub New(ByVal playlist As iTunesLib.IITUserPlaylist)
            _pl = playlist
        End Sub

        Private _pl As iTunesLib.IITUserPlaylist
        ''' <summary>
        ''' Starts at 0 because positions are 1-based, so the first MoveNext lands on track 1.
        ''' </summary>
        Private _currIndex As Integer = 0

        Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
            Get
                Return _pl.Tracks.Item(_currIndex)
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            _currIndex += 1
            ' With 2 tracks, MoveNext moves to 1 and returns True, then to 2 and returns True,
            ' then stops and clamps to 2, so Current after the end stays on the last track.
            If _currIndex <= _pl.Tracks.Count Then Return True
            _currIndex = _pl.Tracks.Count
            Return False
        End Function

        Public Sub Reset() Implements System.Collections.IEnumerator.Reset
            ' Resetting puts the enumerator back before the first track, the same as a new
            ' enumerator.
            _currIndex = 0
        End Sub

    End Class

End Class

#End If

' Keeps the now-playing queue as an ArrayList of NowPlayingItem wrappers. Each wrapper pairs a raw
' media object with its media type, its library ID, a sequence number and a random shuffle key.
' Callers append raw objects in bulk and then read by index, either as IDs, types and library IDs
' or as MediaItemTrackOrStream wrappers built on demand from the stored type. Order is changed by
' sorting on the shuffle key, or on the sequence number, which brings back the order in which
' items were created. Clearing, deleting, moving, sorting and reshuffling raise
' PlayingListChanged, but appending does not.
Imports System.Collections.Generic
Imports Devices.WMPInterface.WMMediaItem
Imports Devices.WMPInterface
Imports Remote

Public Class NowPlaying

    Public Event PlayingListChanged(ByVal Sender As NowPlaying, ByVal e As EventArgs)

    Private _PlayingList As ArrayList

    Public Sub New()
        _PlayingList = New ArrayList
    End Sub
    ''' <summary>
    ''' Returns 0 for an index outside the list. Real IDs start at 1 from the shared counter, so 0
    ''' matches no item that is actually queued.
    ''' </summary>
    Default Public ReadOnly Property GetNowPlayingItemID(ByVal index As Integer) As Integer
        Get
            If index >= 0 And index < _PlayingList.Count Then
                Return DirectCast(_PlayingList(index), NowPlayingItem).NP_ID
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' One queued entry. NP_ID ascends in creation order across all instances, and Shuffle is a
    ''' random key in [0,1) that is redrawn whenever the list is reshuffled.
    ''' </summary>
    Public Class NowPlayingItem
        Public MediaObj As Object
        Public NP_ID As Integer
        Public Shuffle As Double
        Public Type As Remote.MediaItemTypeEnum
        Public LibID As String
        Private Shared Rand As New Random
        ''' <summary>
        ''' Shared and never reset, so IDs keep rising after the list is cleared: if the first batch
        ''' used IDs 1 to 5, the next item created gets 6.
        ''' </summary>
        Private Shared InstanceCounter As Integer = 1

        Public Sub New(ByVal MediaItem As Object, ByVal MediaType As Remote.MediaItemTypeEnum, ByVal MediaLibraryID As String)
            MediaObj = MediaItem
            NP_ID = InstanceCounter
            InstanceCounter += 1
            Shuffle = Rand.NextDouble
            Type = MediaType
            LibID = MediaLibraryID
        End Sub
    End Class

    ''' <summary>
    ''' Only the first queued item's library decides the answer for the whole queue. An empty queue
    ''' answers True.
    ''' </summary>
    Public Function GetMetaDataFromStream() As Boolean
        If _PlayingList.Count > 0 Then
            Dim pi As NowPlayingItem = DirectCast(_PlayingList(0), NowPlayingItem)
            Dim mlDef As MediaLibraryDefinition = MediaLibrary.GetMediaLibraryDefinitionByID(pi.LibID)
            Return mlDef.GetMetaDataFromStream
        End If
        Return True
    End Function

    ''' <summary>
    ''' Prefers the library's own next-item lookup when the library offers one for this object.
    ''' Otherwise it falls back to wrapping the queued item itself, and an index out of range gives
    ''' Nothing.
    ''' </summary>
    Public Function GetNextPlayingItem(ByVal Index As Integer, ByVal ForceRefresh As Boolean) As MediaItemTrackOrStream
        If Index >= 0 And Index < _PlayingList.Count Then
            Dim pi As NowPlayingItem = DirectCast(_PlayingList(Index), NowPlayingItem)
            If MediaLibrary.IsGetNextMediaItemFunctionAvailable(pi.LibID, DirectCast(_PlayingList(Index), NowPlayingItem).MediaObj) Then
                Return MediaLibrary.GetNextMediaItem(pi.LibID, DirectCast(_PlayingList(Index), NowPlayingItem).MediaObj)
            Else
                Return GetNowPlayingItem(Index, ForceRefresh)
            End If
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Builds a new wrapper on every call. MediaObj must match Type: IWMPMedia3 for WM, a
    ''' LanraLorTrack for iTunes, an iTunesDB Track for iPod, and a String key for MusicService.
    ''' Any other Type throws.
    ''' </summary>
    Public Function GetNowPlayingItem(ByVal index As Integer, ByVal ForceRefresh As Boolean) As MediaItemTrackOrStream
        If index >= 0 And index < _PlayingList.Count Then
            Dim pi As NowPlayingItem = DirectCast(_PlayingList(index), NowPlayingItem)
            Select Case pi.Type
                Case MediaItemTypeEnum.iTunes
                    Return New LanraLorMediaItem(pi.LibID, DirectCast(_PlayingList(index), NowPlayingItem).MediaObj)
                Case MediaItemTypeEnum.WM
                    Return New WMMediaItem(pi.LibID, DirectCast(DirectCast(_PlayingList(index), NowPlayingItem).MediaObj, WMPLib.IWMPMedia3))
                Case MediaItemTypeEnum.iPod
                    Return New iPodMediaItem(pi.LibID, DirectCast(DirectCast(_PlayingList(index), NowPlayingItem).MediaObj, SharePodLib.Parsers.iTunesDB.Track))
                Case MediaItemTypeEnum.MusicService
                    ' MusicService entries store a String key that the library resolves. This is
                    ' the only branch that uses ForceRefresh.
                    Return MediaLibrary.GetMediaItem(pi.LibID, CStr(DirectCast(_PlayingList(index), NowPlayingItem).MediaObj), ForceRefresh)
                Case Else
                    Throw New System.Exception(" Invlaid Type in GetNowPlayingItem(index as Integer)")
            End Select
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' An index out of range returns Nothing, which becomes the enum's zero value rather than a
    ''' separate "no item" marker.
    ''' </summary>
    Public Function GetNowPlayingItemMediaType(ByVal index As Integer) As Remote.MediaItemTypeEnum
        If index >= 0 And index < _PlayingList.Count Then
            Return DirectCast(_PlayingList(index), NowPlayingItem).Type
        Else
            Return Nothing
        End If
    End Function

    Public Function GetNowPlayingItemMediaLibraryID(ByVal index As Integer) As String
        If index >= 0 And index < _PlayingList.Count Then
            Return DirectCast(_PlayingList(index), NowPlayingItem).LibID
        Else
            Return Nothing
        End If
    End Function

    Public Sub ClearNowPlayingList()
        _PlayingList.Clear()
        RaiseEvent PlayingListChanged(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Every appended item gets the same type and library ID. Nothing entries are skipped with a
    ''' debug line, and the count of added items is returned: for [a, Nothing, b] the result is 2,
    ''' and for a null list it is 0.
    ''' </summary>
    Public Function AppendToNowPlaylingList(ByVal MediaItems As ArrayList, ByVal MediaType As Remote.MediaItemTypeEnum, ByVal MediaLibraryID As String) As Integer
        Dim cnt As Integer
        Dim cnti As Integer
        Dim item As NowPlayingItem

        If Not MediaItems Is Nothing Then
            For cnti = 0 To MediaItems.Count - 1
                If Not MediaItems(cnti) Is Nothing Then
                    item = New NowPlayingItem(MediaItems(cnti), MediaType, MediaLibraryID)
                    _PlayingList.Add(item)
                    cnt += 1
                Else
                    Debug.WriteLine("Failed to add media item in AppendToNowPlayingList()")
                End If
            Next
        End If
        Return cnt
    End Function

    ''' <summary>
    ''' Builds a new list of the raw media objects in the current queue order. Adding to or removing
    ''' from the result leaves the queue as it is.
    ''' </summary>
    Public Function GetNowPlayingList() As ArrayList
        Dim NewArray As New ArrayList
        Dim cnt As Integer

        For cnt = 0 To _PlayingList.Count - 1
            NewArray.Add(CType(_PlayingList(cnt), NowPlayingItem).MediaObj)
        Next

        Return NewArray
    End Function

    Public Function GetNowPlayingListCount() As Integer
        Return _PlayingList.Count()
    End Function

    ''' <summary>
    ''' An index out of range is ignored silently, and the event is raised only when an item was
    ''' actually removed.
    ''' </summary>
    Public Sub DeleteNowPlayingItem(ByVal index As Integer)
        If index >= 0 And index < _PlayingList.Count Then
            _PlayingList.RemoveAt(index)
            RaiseEvent PlayingListChanged(Me, EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' fromIndex is not range-checked. toIndex is applied to the list after the removal, so with 5
    ''' items, moving 1 to 4 leaves 4 items, 4 is not less than 4, and the item is appended at index
    ''' 4.
    ''' </summary>
    Public Sub MoveNowPlayingItem(ByVal fromIndex As Integer, ByVal toIndex As Integer)
        Dim obj As NowPlayingItem

        obj = CType(_PlayingList(fromIndex), NowPlayingItem)
        _PlayingList.RemoveAt(fromIndex)
        If toIndex < _PlayingList.Count Then
            _PlayingList.Insert(toIndex, obj)
        Else
            _PlayingList.Add(obj)
        End If
        RaiseEvent PlayingListChanged(Me, EventArgs.Empty)
    End Sub
    ''' <summary>
    ''' Sorts ascending by shuffle key. ArrayList.Sort is not stable, so items with equal keys can
    ''' come out in either order.
    ''' </summary>
    Public Class ComparerInShuffleMode
        Implements IComparer
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            If DirectCast(x, NowPlayingItem).Shuffle < DirectCast(y, NowPlayingItem).Shuffle Then Return -1
            If DirectCast(x, NowPlayingItem).Shuffle = DirectCast(y, NowPlayingItem).Shuffle Then Return 0
            Return 1
        End Function
    End Class

    ''' <summary>
    ''' Sorting by NP_ID brings back the order in which the items were created, because IDs only
    ''' increase.
    ''' </summary>
    Public Class ComparerInNormalMode
        Implements IComparer
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            If DirectCast(x, NowPlayingItem).NP_ID < DirectCast(y, NowPlayingItem).NP_ID Then Return -1
            If DirectCast(x, NowPlayingItem).NP_ID = DirectCast(y, NowPlayingItem).NP_ID Then Return 0
            Return 1
        End Function
    End Class

    ''' <summary>
    ''' Draws a fresh key for every item, then sets the current song's key to 0 so it sorts to the
    ''' front. With currentSongIndex 3, that item ends at index 0. Passing -1 means there is no
    ''' current song, and other values are not range-checked.
    ''' </summary>
    Public Sub ReShuffleList(ByVal currentSongIndex As Integer)
        Dim item As NowPlayingItem
        Dim rand As New Random

        For Each item In _PlayingList
            item.Shuffle = rand.NextDouble
        Next
        If currentSongIndex <> -1 Then
            DirectCast(_PlayingList(currentSongIndex), NowPlayingItem).Shuffle = 0
        End If
        _PlayingList.Sort(New ComparerInShuffleMode)
        RaiseEvent PlayingListChanged(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' On the shuffle path ReShuffleList already raises PlayingListChanged, so listeners receive it
    ''' twice there and once on the normal path.
    ''' </summary>
    Public Sub SortNowPlayingList(ByVal shuffle As Boolean, ByVal currentSongIndex As Integer)
        If shuffle Then
            ReShuffleList(currentSongIndex)
        Else
            _PlayingList.Sort(New ComparerInNormalMode)
        End If
        RaiseEvent PlayingListChanged(Me, EventArgs.Empty)
    End Sub

    Public Sub ReShuffleNowPlayingList(ByVal currentSongIndex As Integer)
        ReShuffleList(currentSongIndex)
    End Sub

    ''' <summary>
    ''' Linear search that returns the item's current position, or -1. Together with the default
    ''' property it lets a caller find the same song again after a sort moves it.
    ''' </summary>
    Public Function FindNowPlayingSongByID(ByVal NP_ID As Integer) As Integer
        Dim cnt As Integer

        For cnt = 0 To _PlayingList.Count - 1
            If DirectCast(_PlayingList(cnt), NowPlayingItem).NP_ID = NP_ID Then
                Return cnt
            End If
        Next

        Return -1
    End Function
End Class

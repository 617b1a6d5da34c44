'*****************************************************************************************************************************************************************
'This class provides a box for Windows Media Player Playlists.
'  It provides all of the interface capabilities of the Standard WMPlayer playlist, plus overridden functions for the following:
'  Windows Media Player Obviously
'*****************************************************************************************************************************************************************
Imports WMPLib

''' <summary>
''' Wraps one Windows Media Player playlist and passes each list, count and attribute call through
''' to it. Add, Insert, Remove and IndexOf take a WMMediaItem and unwrap it with GetItem, and any
''' other type throws InvalidCastException. Item and the enumerator give back the raw WMP media
''' objects instead.
''' </summary>
Public Class WMPlaylist
    Inherits PlaylistBase

    'Constructor:Begin------------------------------------------------------------------------------------------------------------------------
    Private Shared WithEvents _Player As WMPLib.WindowsMediaPlayer = New WMPLib.WindowsMediaPlayerClass()
    ''' <summary>
    ''' This is the wrapped playlist. Every member reads and writes through it, so any change lands
    ''' straight in WMP's playlist.
    ''' </summary>
    Friend _PlayList As WMPLib.IWMPPlaylist
    ''' <summary>
    ''' The reference is stored without a check. If it is Nothing, the first member that uses it
    ''' will fail.
    ''' </summary>
    Public Sub New(ByVal playlist As WMPLib.IWMPPlaylist)
        _PlayList = playlist
    End Sub
    'Constructor:End--------------------------------------------------------------------------------------------------------------------------

    Public Overrides ReadOnly Property Type() As Remote.MediaItemTypeEnum
        Get
            Return Remote.MediaItemTypeEnum.WM
        End Get
    End Property

'Properties for IMediaItem Interface
'------------------------------------------------------------------------------------------------------------------------------
'AttributeCount:Begin---------------------------------------------------------------------------------------------------------
    Public Overrides ReadOnly Property AttributeCount() As Integer
        Get
            ' The count and the valid index range come from WMP's own attribute list for the
            ' playlist.
            Return _PlayList.attributeCount
        End Get
    End Property
'AttributeCount:End-----------------------------------------------------------------------------------------------------------

'AttributeName:Begin---------------------------------------------------------------------------------------------------------
    Overrides Default ReadOnly Property AttributeName(ByVal index As Integer) As String
        Get
            Return _PlayList.attributeName(index)
        End Get
    End Property
'AttributeName:End-----------------------------------------------------------------------------------------------------------

'Name:Begin-----------------------------------------------------------------------------------------------------------------
    Overrides Property Name() As String
        Get
            Return _PlayList.name
        End Get
        Set(ByVal Value As String)
            _PlayList.name = Value
        End Set
    End Property
'Name:End-------------------------------------------------------------------------------------------------------------------

'MoveItem:Begin----------------------------------------------------------------------------------------------------------------------
    Public Sub MoveItem(ByVal OldIndex As Integer, ByVal NewIndex As Integer)
        ' Both indices go to WMP unchanged, so they follow its 0-based ordering.
        _PlayList.moveItem(OldIndex, NewIndex)
    End Sub
'MoveItem:End------------------------------------------------------------------------------------------------------------------------


'GetItemInfo:Begin-----------------------------------------------------------------------------------------------------------------
    Overrides Function GetItemInfo(ByVal attrib As String) As String
        ' Attribute names and values pass through as strings with no checking here.
        Return _PlayList.getItemInfo(attrib)
    End Function
'GetItemInfo:End-------------------------------------------------------------------------------------------------------------------

'SetItemInfo:Begin-----------------------------------------------------------------------------------------------------------------
    Overrides Sub SetItemInfo(ByVal attrib As String, ByVal value As String)
        _PlayList.setItemInfo(attrib, value)
    End Sub
'SetItemInfo:End-------------------------------------------------------------------------------------------------------------------

'Functions to implement IList Interface
'----------------------------------------------------------------------------------------------------------------------------
'Add:Begin-------------------------------------------------------------------------------------------------------------------
    Public Overrides Function Add(ByVal value As Object) As Integer
        ' The item is appended at the end, so its index is the new count minus one. For example, a
        ' playlist of 3 items becomes 4 long and Add returns 3.
        _PlayList.appendItem(CType(value, WMMediaItem).GetItem)
        Return _PlayList.count - 1
    End Function

    ''' <summary>
    ''' Each entry must be a String TrackingID, or the For Each throws InvalidCastException. Each ID
    ''' is looked up in the shared player's library and only the first match is appended. IDs with
    ''' no match are skipped without notice.
    ''' </summary>
    Public Sub AddItemsToPlaylist(ByVal items As ArrayList)
        For Each trackingID As String In items
            Dim metadata As WMPLib.IWMPPlaylist _
                = _Player.mediaCollection.getByAttribute("TrackingID", trackingID)
            If Not metadata Is Nothing Then
                ' A non-zero count counts as True here. This guard keeps Item(0) from being read
                ' on an empty search result.
                If metadata.count Then
                    _PlayList.appendItem(metadata.Item(0))
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Mirrors AddItemsToPlaylist. Each TrackingID is resolved through the library, and the first
    ''' match found there is the object passed to removeItem on this playlist.
    ''' </summary>
    Public Sub RemoveItemsFromPlaylist(ByVal items As ArrayList)
        For Each trackingID As String In items
            Dim metadata As WMPLib.IWMPPlaylist _
                = _Player.mediaCollection.getByAttribute("TrackingID", trackingID)
            If Not metadata Is Nothing Then
                If metadata.count Then
                    _PlayList.removeItem(metadata.Item(0))
                End If
            End If
        Next
    End Sub

'Add:End---------------------------------------------------------------------------------------------------------------------

'Interface implementations for ICollection
'----------------------------------------------------------------------------------------------------------------------------
'IsSynchronized:Begin--------------------------------------------------------------------------------------------------------
    Private _IsSynchronized As Boolean   'Need access to the locking variable when call internally.
    Public Overrides ReadOnly Property IsSynchronized() As Boolean
        Get
            Return _IsSynchronized
        End Get
    End Property
'IsSynchronized:End----------------------------------------------------------------------------------------------------------------

'SyncRoot:Begin--------------------------------------------------------------------------------------------------------------------
    Public Overrides ReadOnly Property SyncRoot() As Object
        Get
            ' Reading SyncRoot marks the list as synchronized. It returns the playlist object
            ' itself, which is the same object IndexOf locks on.
            _IsSynchronized = True
            Return Me
        End Get
    End Property
'SyncRoot:End----------------------------------------------------------------------------------------------------------------------

'Count:Begin-----------------------------------------------------------------------------------------------------------------------
    Public Overrides ReadOnly Property Count() As Integer
        Get
            Return _PlayList.count
        End Get
    End Property
'Count:End-------------------------------------------------------------------------------------------------------------------------

'Interface implementations for IList
'----------------------------------------------------------------------------------------------------------------------------------
'Insert:Begin----------------------------------------------------------------------------------------------------------------------
    Public Overrides Sub Insert(ByVal index As Integer, ByVal value As Object)
        ' The index goes straight to WMP's insertItem, so WMP's range rules apply.
        _PlayList.insertItem(index, CType(value, WMMediaItem).GetItem)
    End Sub
'Insert:End------------------------------------------------------------------------------------------------------------------------

'IndexOf:Begin------------------------------------------------------------------------------------------------------------------
    Public Overrides Function IndexOf(ByVal value As Object) As Integer
        ' Scans from position 0 and compares each entry by reference with the unwrapped item, so
        ' the first match wins. For example, an item held at positions 1 and 3 gives 1. The cast
        ' sits inside the loop, so on an empty playlist any value returns -1 without throwing.
        Dim index As Integer = -1
        ' Locks on the same object that SyncRoot hands out, so callers who lock on SyncRoot are
        ' kept out of the scan.
        SyncLock Me
            'Finds the media item in the Playlist and returns the index if found, -1 otherwise
            For i As Integer = 0 To _PlayList.count - 1
                If _PlayList.Item(i) Is CType(value, WMMediaItem).GetItem Then
                    index = i
                    Exit For
                End If
            Next i
        End SyncLock
        Return index
    End Function
'IndexOf:End-----------------------------------------------------------------------------------------------------------------------
'IsReadOnly:Begin----------------------------------------------------------------------------------------------------------------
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
'IsReadOnly:End------------------------------------------------------------------------------------------------------------------

'Item:Begin-----------------------------------------------------------------------------------------------------------------------
    Public Overrides Property Item(ByVal index As Integer) As Object
        Get
            ' Valid indices run from 0 to Count-1. With 3 items, index 3 or -1 throws, and the
            ' exception's parameter name is the index text. On success it returns the raw WMP
            ' media object, not a WMMediaItem.
            If index < 0 Or index >= _PlayList.count Then
                Throw New ArgumentOutOfRangeException(CStr(index))
            Else
                Return _PlayList.item(index)
            End If
        End Get
        Set(ByVal Value As Object)
            ' Replacing an item by index is never allowed. New items have to come in through Add
            ' or Insert.
            Throw New NotSupportedException("Cannot set a Media Item using this function.  Call insert or add instead")
        End Set
    End Property
'Item:End-------------------------------------------------------------------------------------------------------------------------

'Remove:Begin---------------------------------------------------------------------------------------------------------------------
    Public Overrides Sub Remove(ByVal value As Object)
        ' The value is unwrapped and handed to WMP's removeItem. Any value that is not a
        ' WMMediaItem throws InvalidCastException.
        _PlayList.removeItem(CType(value, WMMediaItem).GetItem)
    End Sub

    ''' <summary>
    ''' Checks the range the same way the Item getter does. It then fetches the media at that index
    ''' and removes it by object, because WMP removes by item and not by position.
    ''' </summary>
    Public Overrides Sub RemoveAt(ByVal index As Integer)
        If index < 0 Or index >= _PlayList.count Then
            Throw New ArgumentOutOfRangeException(CStr(index))
        Else
            Dim media As WMPLib.IWMPMedia3 = _PlayList.item(index)
            _PlayList.removeItem(media)
        End If
    End Sub
'Remove:End-----------------------------------------------------------------------------------------------------------------------

'Implementations for IEnumerable
'----------------------------------------------------------------------------------------------------------------------------------
'GetEnumerator:Begin-----------------------------------------------------------------------------------------------------------
    Overrides Function GetEnumerator() As System.Collections.IEnumerator
        ' The enumerator walks the wrapped WMP playlist directly, not this wrapper.
        Return New MyEnumerator(_PlayList)
    End Function

    ''' <summary>
    ''' The enumerator starts before the first item at -1 and reads the count again on every
    ''' MoveNext, so items added while it runs are still reached.
    ''' </summary>
    Public Class MyEnumerator
        Implements IEnumerator

        Public Sub New(ByVal playlist As WMPLib.IWMPPlaylist)
            _pl = playlist
        End Sub

        Private _pl As WMPLib.IWMPPlaylist
        Private _currIndex As Integer = -1

        Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
            Get
                Return _pl.item(_currIndex)
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            _currIndex += 1
            ' With 2 items, MoveNext moves to 0 and returns True, then to 1 and returns True, then
            ' stops and clamps the index to 1. After the end, Current keeps giving the last item.
            ' On an empty playlist the clamp leaves the index at -1.
            If _currIndex <= _pl.count - 1 Then Return True
            _currIndex = _pl.count - 1
            Return False
        End Function

        Public Sub Reset() Implements System.Collections.IEnumerator.Reset
            _currIndex = -1
        End Sub

    End Class
    'GetEnumerator:End------------------------------------------------------------------------------------------------------------

'Overrides for Classes with no support from WMP
'------------------------------------------------------------------------------------------------------------------------------
'CopyTo:Begin------------------------------------------------------------------------------------------------------------------
    Overrides Sub CopyTo(ByVal array As System.Array, ByVal index As Integer)
        ' This list has no array copy, so callers must enumerate or index instead.
        Throw New NotSupportedException("CopyTo function not supported in MyPlayList Class")
    End Sub
    'CopyTo:End--------------------------------------------------------------------------------------------------------------
'
'
'Standard Implementations
'------------------------------------------------------------------------------------------------------------------
'Clear:Begin-------------------------------------------------------------------------------------------------------------
    Overrides Sub Clear()
        _PlayList.clear()
    End Sub
    'Clear:End--------------------------------------------------------------------------------------------------------------

'Contains:Begin------------------------------------------------------------------------------------------------------------
    Overrides Function Contains(ByVal value As Object) As Boolean
        ' Relies on IndexOf, so membership means the same wrapped object, matched by reference.
        If Me.IndexOf(value) <> -1 Then Return True
        Return False
    End Function
    'Contains:End------------------------------------------------------------------------------------------------------------


    'Private Functions
    '------------------------------------------------------------
    Private Shared Sub _Player_Error() Handles _Player.Error
        ' Shared handler for the shared player's Error event, which passes the player to WMPHelper
        ' to report the error.
        WMPHelper.DisplayMediaPlayerError(_Player)
    End Sub

End Class

Imports System.Runtime.Serialization

Public Enum ArtworkCacheStatus
    NotAvailable = 0
    InProcess = 1
    Available = 2
End Enum

Public Enum ArtworkSourceEnum
    FromURL
    FromiTunes
    FromWindows
    FromiPod
    Embedded
    FolderJpg
End Enum

Public Enum ArtworkTypeEnum
    JPEG
    Bitmap
    PNG
End Enum

''' <summary>
''' One image with what is known about it, as handed out by the cache.
''' </summary>
Public Class ArtworkInfo
    Public ImageData As Byte()
    Public Height As Integer
    Public Width As Integer
    Public Type As ArtworkTypeEnum
    Public Source As ArtworkSourceEnum
    Public ImageID As String
    Public Status As ArtworkCacheStatus
End Class

''' <summary>
''' Head of the cache index: the number of cached items and the length the image file must have.
''' </summary>
<DataContract()> _
Public Class CacheFileHeader
    <DataMember()> Public NumberOfItems As Integer
    <DataMember()> Public NextFileOffset As Integer
End Class

''' <summary>
''' Index entry of one cached image: where its bytes lie in the image file and what they are.
''' </summary>
<DataContract()> _
Public Class CacheItem
    <DataMember()> Public ID As String
    <DataMember()> Public Status As ArtworkCacheStatus
    <DataMember()> Public ArtworkSource As ArtworkSourceEnum
    <DataMember()> Public ArtworkType As ArtworkTypeEnum
    <DataMember()> Public Height As Integer
    <DataMember()> Public Width As Integer
    <DataMember()> Public ImageFileOffset As Integer
    <DataMember()> Public ImageSizeInBytes As Integer

    Public Sub New(ByVal ID As String)
        Me.ID = ID
        Status = ArtworkCacheStatus.NotAvailable
    End Sub
End Class

''' <summary>
''' Albums for which no source gave artwork, keyed by artwork ID, so that they can be listed page
''' by page. An album reported again keeps one entry.
''' </summary>
Public Class MissingAlbumArtwork
    Private ReadOnly _Albums As New SortedList

    Private Class MissingAlbum
        Public Album As String
        Public Artist As String
        Public Year As String
    End Class

    Public Sub AddMissingAlbumArtwork(ByVal ArtworkID As String, ByVal Album As String, ByVal Artist As String, ByVal Year As String)
        SyncLock _Albums
            _Albums(ArtworkID) = New MissingAlbum With {.Album = Album, .Artist = Artist, .Year = Year}
        End SyncLock
    End Sub

    Public Function GetMissingAlbumArtworkCount() As Integer
        Return _Albums.Count
    End Function

    ''' <summary>
    ''' The artwork IDs from StartIndex on, at most MaxItems of them, in ID order.
    ''' </summary>
    Public Function GetMissingAlbumArtworkList(ByVal StartIndex As Integer, ByVal MaxItems As Integer) As String()
        Dim ids As New List(Of String)
        SyncLock _Albums
            For i As Integer = StartIndex To Math.Min(StartIndex + MaxItems, _Albums.Count) - 1
                ids.Add(CStr(_Albums.GetKey(i)))
            Next
        End SyncLock
        Return ids.ToArray()
    End Function

    Public Sub Close()
        SyncLock _Albums
            _Albums.Clear()
        End SyncLock
    End Sub
End Class

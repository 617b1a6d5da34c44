Imports System.IO
Imports System.Runtime.Serialization
#Region "Album CoverArt cache Helper classes"
''' <summary>
''' This class is used to implement a cache file for Album Cover Art
''' The AlbumCache class acts as a container to cache up Images that are downloaded from the internet
''' The cache structure is designed to be rebuild-able with the intent that we should be able to 
''' rediscover the information instead of storing it in a file.
''' Rebuilding may be prohibitive for some portions of the structures, but I have not spent the time
''' to quantify the cost of rebuilding those structures.
''' The AlbumArtworkCache supports being serialized to a "safe" file, like the Application Data direcory
''' for the user, and then being read back on application start.
''' Comparing the CacheHeader structure values with the actual file parameters sizes allows the application
''' to determine if it needs to rebuild the cache or can use the values as previously serialized.
''' </summary>
Public Class AlbumArtworkCache

#Region "Member Variables"
    ''' <summary>
    ''' All fields are Shared, so every instance works on the same sorted list and the same two open
    ''' files. The list is keyed by the artwork ID string, which is the URL for downloaded images.
    ''' </summary>
    Private Shared AlbumCacheHeader As CacheFileHeader
    Private Shared AlbumCache As Collections.SortedList
    Private Shared IndexFile As FileStream
    Private Shared ImageFile As FileStream
    ' the only types the index file may contain
    Private Shared ReadOnly CacheKnownTypes As Type() = {GetType(CacheFileHeader), GetType(CacheItem), GetType(Collections.SortedList)}
    ' Callers and download threads share one list and one position in the image file, so they
    ' add and read images under this lock.
    Private Shared ReadOnly CacheLock As New Object
#End Region

#Region "Constructor"
    Public Sub New()
        ' Only the first construction in a process, or the first after Close, opens the files.
        ' FileShare.None means a second process trying to open them in the meantime gets an
        ' IOException.
        If IndexFile Is Nothing Then
            ' new view
            IndexFile = New FileStream(My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData + "\AlbumCacheIndex.bin", FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None)
            ImageFile = New FileStream(My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData + "\AlbumCacheImages.bin", FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None)
            ' The cache saved by the last Close is read back; one that does not match its image
            ' file is started afresh.
            If Not LoadCache() Then
                AlbumCacheHeader = New CacheFileHeader
                AlbumCache = New SortedList
                ImageFile.SetLength(0)
            End If
        End If
    End Sub
#End Region

#Region "Unmanaged Support"
    Public Shared Sub Close()
        Try
            SyncLock CacheLock
                ' The serializer only accepts the types in CacheKnownTypes, so any new type stored in
                ' the list has to be added there as well.
                Dim bi As DataContractSerializer = New DataContractSerializer(GetType(Object()), CacheKnownTypes)
                'serialize both data structures to the file
                If IndexFile IsNot Nothing Then
                    ' Truncate first, so that a shorter serialization does not leave trailing bytes
                    ' from an older, longer one.
                    IndexFile.SetLength(0)
                    ' The order, header then list, must match the indexes LoadCache reads back as
                    ' cacheData(0) and cacheData(1).
                    bi.WriteObject(IndexFile, New Object() {AlbumCacheHeader, AlbumCache})
                    IndexFile.Flush()
                    IndexFile.Close()
                    ' Setting the streams to Nothing makes a second Close skip the write.
                    IndexFile = Nothing
                End If
                If ImageFile IsNot Nothing Then
                    ImageFile.Flush()
                    ImageFile.Close()
                    ImageFile = Nothing
                End If
            End SyncLock
        Catch ex As Exception
            ApplicationGlobals.Globals.glbAppTracer.TraceEvent(TraceEventType.Error, 203, "Error in AlbumArtwork::Close(): " + ex.Message)
        End Try
    End Sub
#End Region

#Region "Cache Persistence"

    Public Function LoadCache() As Boolean
        Try
            ' An empty index file returns False without an error. Any exception, including a
            ' failed check below, is logged and also returns False.
            If IndexFile.Length > 0 Then
                ' file had something in it
                Dim bi As DataContractSerializer = New DataContractSerializer(GetType(Object()), CacheKnownTypes)
                IndexFile.Position = 0
                Dim cacheData As Object() = CType(bi.ReadObject(IndexFile), Object())
                ' The fields are replaced only after the size check, so after a False return
                ' they still hold what they held before.
                Dim header As CacheFileHeader = CType(cacheData(0), CacheFileHeader)
                Dim list As Collections.SortedList = CType(cacheData(1), Collections.SortedList)
                ' validate the file for size
                If header.NumberOfItems <> list.Count _
                    Or header.NextFileOffset <> ImageFile.Length Then
                    Throw New Exception("Image File Size does not match calculated file size")
                End If
                AlbumCacheHeader = header
                AlbumCache = list
                Return True
            End If
        Catch ex As Exception
            ApplicationGlobals.Globals.glbAppTracer.TraceEvent(TraceEventType.Error, 203, "Error in [AlbumArtCache::LoadCache] " + ex.Message + vbCrLf + "Rebuilding Cover Art Cache")
        End Try
        Return False
    End Function
#End Region

#Region "Cache Management"
    ''' <summary>
    ''' This function tell the caller that the image is in our cache
    ''' </summary>
    ''' <param name="AlbumCoverArtID">Unique identifier assigned to this album</param>
    ''' <returns>Found in cache(eg Available) or NotAvailable (if we couldn't/didn't find the image)</returns>
    ''' <remarks></remarks>
    Public Function isArtworkInCache(ByVal AlbumCoverArtID As String) As ArtworkCacheStatus
        ' SortedList.Contains throws on a Nothing key, so a Nothing ID is answered as NotAvailable
        ' first.
        If AlbumCoverArtID IsNot Nothing Then
            If AlbumCache.Contains(AlbumCoverArtID) = True Then
                Dim result As CacheItem = CType(AlbumCache.Item(AlbumCoverArtID), CacheItem)
                Return result.Status
            Else
                Return ArtworkCacheStatus.NotAvailable
            End If
        End If
        Return ArtworkCacheStatus.NotAvailable
    End Function
    Public Function AddArtworkFromURLToCache(ByVal ImageURL As String) As ArtworkCacheStatus
        Try
            SyncLock CacheLock
                If AlbumCache.Contains(ImageURL) = False Then
                    Dim newCacheItem As New CacheItem(ImageURL)
                    newCacheItem.ArtworkSource = ArtworkSourceEnum.FromURL
                    newCacheItem.ArtworkType = ArtworkTypeEnum.JPEG
                    ' The item goes into the list as InProcess before the thread starts. A repeat call
                    ' for the same URL then returns that status instead of starting a second download.
                    newCacheItem.Status = ArtworkCacheStatus.InProcess
                    ' since this could take a while, do this is a background thread
                    ' The item is counted here, as the download adds its image in place of it.
                    AlbumCache.Add(ImageURL, newCacheItem)
                    AlbumCacheHeader.NumberOfItems += 1
                    ' Returns at once. Callers poll isArtworkInCache for the outcome.
                    Dim myThread As New System.Threading.Thread(AddressOf Me.DownloadImageForURL)
                    myThread.Start(ImageURL)
                    Return ArtworkCacheStatus.InProcess
                Else
                    Dim result As CacheItem = CType(AlbumCache.Item(ImageURL), CacheItem)
                    Return result.Status
                End If
            End SyncLock
        Catch ex As Exception
            ApplicationGlobals.Globals.glbAppTracer.TraceEvent(TraceEventType.Error, 203, "Error in AddAlbumToCache: " + ex.Message)
        End Try
        Return ArtworkCacheStatus.NotAvailable
    End Function
    Private Sub DownloadImageForURL(ByVal URL As String)
        Dim item As CacheItem
        SyncLock CacheLock
            item = CType(AlbumCache.Item(URL), CacheItem)
        End SyncLock
        Try
            If (Not item Is Nothing) Then
                Using webClient As New System.Net.WebClient
                    Dim buffer As Byte() = Nothing
                    buffer = webClient.DownloadData(URL)
                    If (Not buffer Is Nothing) Then
                        ' Passing True updates the InProcess item in place rather than adding a
                        ' second entry. -1 stands for height and width not known.
                        AddArtworkToCache(URL, buffer, item.ArtworkSource, item.ArtworkType, -1, -1, True)
                    Else
                        item.Status = ArtworkCacheStatus.NotAvailable
                    End If
                End Using
            End If
        Catch ex As Exception
            ' A failed download leaves the item in the list as NotAvailable. Later calls with the
            ' same URL return that status and do not retry.
            item.Status = ArtworkCacheStatus.NotAvailable
        End Try
    End Sub
    Public Sub AddArtworkToCache(ByVal AlbumCoverArtID As String, ByVal coverArt As Byte(), _
                            ByVal artworkSource As ArtworkSourceEnum, _
                            ByVal artworkType As ArtworkTypeEnum, _
                            ByVal Height As Integer, ByVal Width As Integer, _
                            ByVal [override] As Boolean)

        ' With override False, an ID that is already cached is ignored. With override True, the ID
        ' must already be in the list, because the item is looked up and updated in place.
        SyncLock CacheLock
            If ((AlbumCache.Contains(AlbumCoverArtID) = False) Or ([override] = True)) Then
                Dim newCacheItem As CacheItem
                If ([override]) Then
                    newCacheItem = CType(AlbumCache.Item(AlbumCoverArtID), CacheItem)
                Else
                    newCacheItem = New CacheItem(AlbumCoverArtID)
                    ' add this item to the album cache
                    AlbumCache.Add(AlbumCoverArtID, newCacheItem)
                End If

                newCacheItem.Status = ArtworkCacheStatus.Available
                newCacheItem.ArtworkSource = artworkSource
                newCacheItem.ArtworkType = artworkType
                newCacheItem.Height = Height
                newCacheItem.Width = Width

                ' now write the AlbumArt to the file
                Try
                    ' Images are always appended at the end of the file. For an overridden item, only
                    ' the offset moves; the old bytes stay in the file. Example: length 1000 and a
                    ' 250-byte image give offset 1000, size 250 and NextFileOffset 1250.
                    Dim ImageOffset As Integer = CInt(ImageFile.Length)

                    ImageFile.Position = ImageOffset
                    If coverArt IsNot Nothing Then
                        ImageFile.Write(coverArt, 0, coverArt.Length)
                    End If
                    newCacheItem.ImageFileOffset = ImageOffset
                    newCacheItem.ImageSizeInBytes = coverArt.Length

                    If Not [override] Then
                        AlbumCacheHeader.NumberOfItems += 1
                    End If
                    ' LoadCache compares this value with the image file length.
                    AlbumCacheHeader.NextFileOffset = CInt(ImageFile.Position)
                Catch ex As Exception
                    ApplicationGlobals.Globals.glbAppTracer.TraceEvent(TraceEventType.Error, 203, "Error in AddAlbumToCache: " + ex.Message)
                End Try
            End If
        End SyncLock
    End Sub
    Public Function GetArtworkFromCache(ByVal AlbumID As String) As Byte()
        If AlbumCache.Contains(AlbumID) = True Then
            Return GetAlbumImage(AlbumID)
        End If
        ' default value can be empty byte array, or null
        Return Nothing
    End Function
    Public Function GetArtworkAsBytes(ByVal ArtworkID As String) As Byte()
        If AlbumCache.Contains(ArtworkID) = True Then
            Return GetAlbumImage(ArtworkID)
        End If
        ' default value can be empty byte array, or null
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns Nothing for an unknown ID. ImageData is Nothing when GetAlbumImage cannot read the
    ''' full image.
    ''' </summary>
    Public Function GetArtworkInfoFromCache(ByVal AlbumID As String) As ArtworkInfo
        If AlbumCache.Contains(AlbumID) = True Then
            Dim newInfo As New ArtworkInfo
            Dim result As CacheItem = CType(AlbumCache.Item(AlbumID), CacheItem)
            With newInfo
                .ImageData = GetAlbumImage(AlbumID)
                .Height = result.Height
                .Width = result.Width
                .Type = result.ArtworkType
                .Source = result.ArtworkSource
                .ImageID = AlbumID
                .Status = result.Status
            End With
            Return newInfo
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Returning Nothing from an Integer function gives 0, which is also the offset of the first
    ''' stored image. The list must already exist, so an instance has to have been constructed.
    ''' </summary>
    Public Shared Function GetArtworkIDAsInteger(ByVal albumID As String) As Integer
        If albumID IsNot Nothing Then
            If AlbumCache.Contains(albumID) Then
                Return AlbumCache(albumID).ImageFileOffset
            End If
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' This function returns a JPEG image into the <code>coverArt</code> array.
    ''' </summary>
    ''' <param name="albumID"></param>
    ''' <returns></returns>
    ''' <remarks>if this function returns a null value then the album was not found</remarks>
    Private Function GetAlbumImage(ByVal albumID As String) As Byte()
        Try
            SyncLock CacheLock
                Dim item As CacheItem = CType(AlbumCache.Item(albumID), CacheItem)
                ' Returns Nothing for a zero size, a short read or any exception.
                If (item.ImageSizeInBytes > 0) Then
                    ' VB array bounds are upper bounds, so size - 1 gives exactly ImageSizeInBytes
                    ' bytes.
                    Dim coverArt() As Byte = New Byte(item.ImageSizeInBytes - 1) {}
                    ImageFile.Position = item.ImageFileOffset
                    Dim dataRead As Integer = ImageFile.Read(coverArt, 0, item.ImageSizeInBytes)
                    If dataRead = item.ImageSizeInBytes Then
                        ' successful read
                        Return coverArt
                    End If
                End If
            End SyncLock
        Catch ex As Exception
            ApplicationGlobals.Globals.glbAppTracer.TraceEvent(TraceEventType.Error, 203, "Error in GetAlbumImage(): " + ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Pages through the keys in sorted key order. Example: with 10 keys, StartIndex 8 and MaxItems
    ''' 5 return keys 8 and 9. An empty page returns Nothing, not an empty array.
    ''' </summary>
    Public Function GetCachedItems(ByVal StartIndex As Integer, ByVal MaxItems As Integer) As [String]()
        Dim list As ArrayList = New ArrayList
        SyncLock CacheLock
            If (StartIndex < AlbumCache.Count) Then
                For i As Integer = StartIndex To ((StartIndex + MaxItems) - 1)
                    If (i < AlbumCache.Count) Then
                        list.Add(AlbumCache.Keys(i))
                    Else
                        Exit For
                    End If
                Next i
            End If
        End SyncLock
        If list.Count <> 0 Then
            Return DirectCast(list.ToArray(GetType(System.String)), String())
        End If
        Return Nothing
    End Function
    Public Function GetCachedItemCount() As Integer
        Return AlbumCache.Count
    End Function
#End Region

End Class
''' <summary>
''' The AlbumCoverArt class is a façade class to present the AlbumcoverArt Cache 
''' services to applications
''' </summary>
''' <remarks></remarks>
Public Class AlbumCoverArt
    ''' <summary>
    ''' Shared, so every façade instance uses one cache and one missing-artwork object.
    ''' </summary>
    Private Shared _ArtworkCache As AlbumArtworkCache
    Private Shared _MissingArtwork As MissingAlbumArtwork
    Public Sub New()
        If (_MissingArtwork Is Nothing) Then
            _MissingArtwork = New MissingAlbumArtwork
        End If
        If (_ArtworkCache Is Nothing) Then
            _ArtworkCache = New AlbumArtworkCache
        End If
    End Sub

    Public Sub Close()
        If (Not _ArtworkCache Is Nothing) Then
            AlbumArtworkCache.Close()
        End If
        If (Not _MissingArtwork Is Nothing) Then
            _MissingArtwork.Close()
        End If
    End Sub
    Public ReadOnly Property Cache() As AlbumArtworkCache
        Get
            Return _ArtworkCache
        End Get
    End Property

    Public ReadOnly Property MissingArtwork() As MissingAlbumArtwork
        Get
            Return _MissingArtwork
        End Get
    End Property
    ''' <summary>
    ''' Downloads on the caller's thread and never adds the result to the cache. Each call gets a
    ''' new Guid as its ImageID, so the same URL yields different IDs. Any download or
    ''' image-decoding error is written to debug output, and the function returns Nothing.
    ''' </summary>
    Public Shared Function GetArtworkInfoFromURL(ByVal URL As String) As ArtworkInfo
        Dim info As ArtworkInfo = Nothing
        Try
            Dim webClient As New System.Net.WebClient
            Dim buffer As Byte() = Nothing
            buffer = webClient.DownloadData(URL)
            If (Not buffer Is Nothing) Then
                ' The Bitmap is used only to read the dimensions. Data that is not an image throws
                ' here.
                Dim bitmap As New System.Drawing.Bitmap(New System.IO.MemoryStream(buffer))
                If (Not bitmap Is Nothing) Then
                    info = New ArtworkInfo
                    With info
                        .Height = bitmap.Height
                        .Width = bitmap.Width
                        .ImageData = buffer
                        .ImageID = System.Guid.NewGuid.ToString
                        .Source = ArtworkSourceEnum.FromURL
                        ' The type is taken from the text after the last dot. Example: "a.png?x=1"
                        ' yields "png?x=1" and falls through to JPEG. A URL with no dot leaves
                        ' Type unset.
                        Dim index As Integer = URL.LastIndexOf(".")
                        If index <> -1 Then
                            Dim ext As String = URL.Substring(index + 1)
                            Select Case (ext.ToLower)
                                Case "bmp"
                                    .Type = ArtworkTypeEnum.Bitmap
                                Case "png"
                                    .Type = ArtworkTypeEnum.PNG
                                Case Else   'default
                                    .Type = ArtworkTypeEnum.JPEG
                            End Select
                        End If
                    End With
                End If
            End If
        Catch ex As Exception
            System.Diagnostics.Debug.WriteLine("Exception downloading Image from URL: " + URL + vbCrLf + "Error: " + ex.ToString)
        End Try
        Return info
    End Function
End Class
#End Region

' Abstract media library that builds in-memory indexes from metadata supplied by a subclass and
' answers browse, paging and search requests from those indexes. Subclasses expose each item
' through GetMediaObject and a set of MustOverride accessors that take that opaque object.
' CreateMediaLibrary walks every item index once and fills four things: a title-sorted array of
' index links, per-item search name arrays, and three ordered lists keyed by album, artist and
' genre. GetMediaLibraryObjects2 (through InitializeMLItemQuery and GetNextMLItemQuery),
' GetMediaLibraryObjects, GetAlbumInfo and Search only read those structures, so
' CreateMediaLibrary must run first and MediaItemCount must not change afterwards. A shared
' drive-letter-to-UNC table is filled by the first constructor call and read by
' ConvertMappedDriveToUNCpath.
Imports System.Runtime.InteropServices
Imports System.Text                    ' Needed for StringBuilder
Imports System.Windows
Imports Remote
Imports ApplicationGlobals.Globals

''' <summary>
''' Defines the interface for a media library
''' </summary>
Public MustInherit Class MediaLibraryBase
    Implements IDisposable

    ''' <summary>
    ''' One entry per media item, holding the lowercased title with leading punctuation stripped and
    ''' Link, the item's index for GetMediaObject. CreateMediaLibrary sizes this array, fills it and
    ''' then sorts it with SortMediaItemsComparer. After sorting, a position in the array is no
    ''' longer the item index, so readers must go through Link.
    ''' </summary>
    Protected SortedMediaItems() As SortedMediaItemLink

    ''' <summary>
    ''' Keyed by display artist, in which a leading "The " is moved to the end as ", The". Each
    ''' value is an ArrayList of item indexes in library order, and keys are ordered by
    ''' IgnoreCaseComparer.
    ''' </summary>
    Public ArtistList As New SortedList(New IgnoreCaseComparer)
    ''' <summary>
    ''' Keyed by album name, with one exception: a later album that has the same name but a
    ''' different AlbumID is keyed by HelperFunctions.CreateUniqueKey(album, artist). Each value is
    ''' an AlbumInfo that collects the album's track indexes, artists and genres.
    ''' </summary>
    Public AlbumList As New SortedList(New IgnoreCaseComparer)
    ''' <summary>
    ''' Keyed by the genre string exactly as the Genre accessor returns it, with values being
    ''' ArrayLists of item indexes in library order.
    ''' </summary>
    Public GenreList As New SortedList(New IgnoreCaseComparer)

    ''' <summary>
    ''' Holds parallel arrays indexed by item number: the original-case title, the display album and
    ''' the display artist. These arrays are what Search scans.
    ''' </summary>
    Public SearchInfo As New SearchData

    ' lookup table for drive that has been remapped to a UNC path
    Private Shared MappedDriveToUNCServerShareName As SortedList

    ''' <summary>
    ''' The shared table is built only while it is still Nothing, so only the first instance asks
    ''' Windows for drive mappings and every later instance reuses that result.
    ''' </summary>
    Public Sub New()
        ' Initialize the list if it is not initialized

        If MappedDriveToUNCServerShareName Is Nothing Then
            MappedDriveToUNCServerShareName = New SortedList
            For Each drive In MappedDriveLetters
                Dim UNCpath = MappedDriveToUnc(drive)
                ' An empty result means the drive is not mapped or the call wrote nothing. Such
                ' drives are left out, so ConvertMappedDriveToUNCpath returns paths on them
                ' unchanged. Each letter appears once in MappedDriveLetters, so Add never meets a
                ' duplicate key.
                If Not String.IsNullOrEmpty(UNCpath) Then
                    MappedDriveToUNCServerShareName.Add(drive, UNCpath)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' ANSI entry point of the Windows networking API. For a local device name such as "F:" it
    ''' writes the remote server-and-share name into remoteName, treating length as the buffer size
    ''' in characters. The Integer result is a Windows status code, where zero means success.
    ''' </summary>
    Public Declare Function WNetGetConnection Lib "mpr.dll" Alias "WNetGetConnectionA" ( _
            ByVal localName As String, _
            ByVal remoteName As StringBuilder, _
            ByRef length As Integer) As Integer

    ''' <summary>
    ''' Drives C: through Z:, each written as letter plus colon so that it matches the two-character
    ''' prefix taken from paths in ConvertMappedDriveToUNCpath.
    ''' </summary>
    Private Shared MappedDriveLetters() As String = {"C:", "D:", "E:", "F:", "G:", "H:", "I:", "J:", "K:", "L:", "M:", "N:", "O:", "P:", "Q:", "R:", "S:", "T:", "U:", "V:", "W:", "X:", "Y:", "Z:"}

    ''' <summary>
    ''' Looks up the first two characters of path as a drive and returns whatever the call left in
    ''' the buffer. The result is therefore the UNC name for a mapped drive and an empty string
    ''' otherwise.
    ''' </summary>
    Private Function MappedDriveToUnc(ByVal path As String) As String
        ' 255 is both the StringBuilder capacity and the length passed ByRef, which keeps the size
        ' the API is told about equal to the space actually reserved.
        Dim buff As Integer = 255 ' Max-length buffer for NetUse call
        Dim UNCNameBuff As New StringBuilder(buff)

        ' This call does not need a leading slash "\" or "/",
        ' only the drive letter and a colon. If there is something
        ' after the ":" it will cause a failed call.
        Dim Drive As String = Left(path, 2)

        ' The status code is not read; the constructor treats an empty buffer as no mapping.
        ' Where Windows' mpr.dll is absent no drive is mapped.
        Try
            WNetGetConnection(Drive, UNCNameBuff, buff)
        Catch ex As DllNotFoundException
        End Try
        Return UNCNameBuff.ToString
    End Function

    ''' <summary>
    ''' Rewrites a path on a mapped drive into its UNC form by replacing the two-character drive
    ''' prefix. For example, with F: mapped, "F:\Music\a.mp3" becomes the share path followed by
    ''' "\Music\a.mp3". The table is created in the constructor, so at least one instance must have
    ''' been constructed before this Shared call. A non-null path must be at least two characters
    ''' long for Substring(0, 2).
    ''' </summary>
    Public Shared Function ConvertMappedDriveToUNCpath(path As String) As String
        If Not path Is Nothing Then
            If MappedDriveToUNCServerShareName.Contains(path.Substring(0, 2)) Then
                Return MappedDriveToUNCServerShareName(path.Substring(0, 2)) & path.Substring(2)
            End If
        End If
        ' Nothing, and any path whose prefix is not in the table, are returned as given.
        Return path
    End Function

    ''' <summary>
    ''' Everything below is supplied by the concrete library. Each metadata accessor receives an
    ''' object previously returned by GetMediaObject.
    ''' </summary>
    Public MustOverride ReadOnly Property PlaylistCollection() As PlaylistCollectionBase
    Public MustOverride Sub BuildMediaLibrary(Optional ByVal p1 As Object = Nothing)
    Public MustOverride Sub RefreshMediaLibrary()
    ''' <summary>
    ''' The index overload is called with values from 0 to MediaItemCount - 1 by every
    ''' index-building and query method in this class. The indexes stored in the lists and in Link
    ''' only stay meaningful while that numbering is stable.
    ''' </summary>
    Public MustOverride Function GetMediaObject(ByVal Index As Integer) As Object
    Public MustOverride Function GetMediaObject(ByVal mediaObjectID As String) As Object

    ''' <summary>
    ''' Default property, so that lib(mediaObj) returns the album ID. CreateMediaLibrary compares it
    ''' case-insensitively against AlbumInfo.ID to tell apart different albums that share a name.
    ''' </summary>
    Default Public MustOverride ReadOnly Property AlbumID(ByVal MediaObj As Object) As String
    Public MustOverride ReadOnly Property Album(ByVal MediaObj As Object) As String
    Public MustOverride ReadOnly Property ArtworkID(ByVal MediaObj As Object) As String
    Public MustOverride ReadOnly Property Artists(ByVal MediaObj As Object) As String
    Public MustOverride ReadOnly Property Composers(ByVal MediaObj As Object) As String
    Public MustOverride ReadOnly Property Conductors(ByVal MediaObj As Object) As String
    Public MustOverride ReadOnly Property Duration(ByVal MediaObj As Object) As Double
    Public MustOverride ReadOnly Property Genre(ByVal MediaObj As Object) As String
    Public MustOverride ReadOnly Property ID(ByVal MediaObj As Object) As Object
    Public MustOverride ReadOnly Property Location(ByVal MediaObj As Object) As String
    Public MustOverride ReadOnly Property Released(ByVal MediaObj As Object) As String
    Public MustOverride ReadOnly Property Title(ByVal MediaObj As Object) As String
    Public MustOverride ReadOnly Property Track(ByVal MediaObj As Object) As String

    ''' <summary>
    ''' Sizes SortedMediaItems and the SearchInfo arrays, and bounds the loops in Search and the
    ''' query methods. It must match the count that was in effect when CreateMediaLibrary last ran.
    ''' </summary>
    Public MustOverride ReadOnly Property MediaItemCount() As Integer

    Public MustOverride ReadOnly Property DRMProtected(ByVal MediaObj As Object) As Boolean

    Public MustOverride ReadOnly Property Type As MediaItemTypeEnum

    Public MustOverride Sub SerializeAsXML(ByVal xw As Xml.XmlWriter, ByVal mItem As MediaItemTrack)

    ''' <summary>
    ''' Overridable hook with no base behaviour.
    ''' </summary>
    Public Overridable Sub Close()
    End Sub

    ''' <summary>
    ''' Rebuilds every index from scratch in one pass over the items, then sorts the title array.
    ''' Any exception is caught and traced rather than rethrown, which leaves the structures holding
    ''' only the items processed so far. The Finally block always reports 100 percent progress.
    ''' </summary>
    Public Overridable Sub CreateMediaLibrary(ByVal mediaType As MediaItemTypeEnum)
        Dim DisplayArtist As String
        Dim DisplayGenre As String
        Dim DisplayAlbum As String
        Dim SongsList As ArrayList
        Dim TStart As DateTime
        ' Stripped only from the start of the sort title, so punctuated titles sort by their first
        ' letter. For example, "(Live) Song" becomes "live) song". SearchInfo keeps the unstripped
        ' title.
        Dim prefixCharsToStrip() As Char = {""""c, "~"c, _
        "`"c, "!"c, "@"c, "#"c, "$"c, "%"c, "^"c, "&"c, "*"c, "("c, ")"c, _
        "-"c, "_"c, "+"c, "="c, "{"c, "}"c, "["c, "]"c, _
        ";"c, ";"c, "'"c, "<"c, ">"c, ","c, "."c, "?"c, "/"c}
        Dim sMsg As String
        Dim Key As String
        Dim FullAlbumKey As String
        Dim AlbumInfo As AlbumInfo
        Dim mDescr As String
        Dim i As Integer


        Try

            ' Start time for the elapsed-seconds figure in the completion trace.
            TStart = Now
            glbAppTracer.TraceEvent(TraceEventType.Information, 500, "Started building Media Library")

            ' Clear existing media library
            ArtistList.Clear()
            AlbumList.Clear()
            GenreList.Clear()

            ' ReDim without Preserve discards the previous contents. With zero items, ReDim(-1)
            ' produces empty arrays and the loop below does not execute.
            ReDim SortedMediaItems(MediaItemCount - 1)
            ReDim SearchInfo.AlbumNames(MediaItemCount - 1)
            ReDim SearchInfo.ArtistNames(MediaItemCount - 1)
            ReDim SearchInfo.TitleNames(MediaItemCount - 1)

            For i = 0 To MediaItemCount - 1 Step 1
                ' Title - Grab fields that we care about
                mDescr = Title(GetMediaObject(i))
                ' A Nothing title is stored as "" so the title arrays never hold Nothing. The sort
                ' copy is lowercased, while SearchInfo keeps the original case.
                If mDescr IsNot Nothing Then
                    SearchInfo.TitleNames(i) = mDescr
                    mDescr = mDescr.ToLower
                Else
                    SearchInfo.TitleNames(i) = ""
                    mDescr = ""
                End If
                SortedMediaItems(i).Title = mDescr.TrimStart(prefixCharsToStrip)
                ' Link carries the item index through the later Array.Sort.
                SortedMediaItems(i).Link = i

                ' Artist  Ignore the prefix "The" in all media types except video where
                ' it is ignored for album names
                DisplayArtist = Artists(GetMediaObject(i))
                ' The check is case-insensitive, so "THE Who" becomes "Who, The". Artists and
                ' Album must return a non-null string, because Nothing raises an exception here
                ' that ends the build in the general Catch.
                If DisplayArtist.StartsWith("the ", StringComparison.CurrentCultureIgnoreCase) Then
                    DisplayArtist = DisplayArtist.Substring(4) & ", The"
                End If
                ' Track Album Name
                DisplayAlbum = Album(GetMediaObject(i))
                ' Albums get the same move as artists, so "The Wall" becomes "Wall, The". That
                ' display form is used both as the AlbumList key and as the search name.
                If DisplayAlbum.StartsWith("the ", StringComparison.CurrentCultureIgnoreCase) Then
                    DisplayAlbum = DisplayAlbum.Substring(4) & ", The"
                End If
                ' Track Genre
                DisplayGenre = Genre(GetMediaObject(i))

                SearchInfo.AlbumNames(i) = DisplayAlbum
                SearchInfo.ArtistNames(i) = DisplayArtist

                ' The plain album name is tried first. The key is only switched to the unique form
                ' when a different album already holds this name.
                FullAlbumKey = DisplayAlbum
                AlbumInfo = Nothing

                ' Build a unique key for the album id based on the album name and artist
                ' This will ensure that multople albums with the same name will be in different spots
                ' example spawn by searching for the album name
                ' also makes it easier to provide feedback on duplicate albums (particular in the
                ' server startup log)

                If Not AlbumList.Contains(FullAlbumKey) Then
                    ' The first track seen for a name creates the entry, and its Released value
                    ' becomes the album's.
                    AlbumInfo = New AlbumInfo(DisplayAlbum, Me.AlbumID(GetMediaObject(i)), FullAlbumKey)
                    ' Add new albums to our dictionary
                    AlbumInfo.Released = Released(GetMediaObject(i))
                    AlbumList.Add(FullAlbumKey, AlbumInfo)
                Else
                    AlbumInfo = AlbumList(FullAlbumKey)
                    ' Same name but a different album ID (compared case-insensitively) means this
                    ' track belongs to another album. For example, if "Greatest Hits" by artist A
                    ' is seen first, it keeps the key "Greatest Hits", and tracks from "Greatest
                    ' Hits" by artist B go to CreateUniqueKey("Greatest Hits", "B"). When the IDs
                    ' are equal, the existing entry is reused.
                    If String.Compare(AlbumInfo.ID, Me.AlbumID(GetMediaObject(i)), True) <> 0 Then

                        ' Build a unique key for the album id based on the album name and artist
                        ' This will ensure that multople albums with the same name will be in different spots
                        ' example spawn by searching for the album name
                        ' also makes it easier to provide feedback on duplicate albums (particular in the
                        ' server startup log)
                        FullAlbumKey = HelperFunctions.CreateUniqueKey(DisplayAlbum, DisplayArtist)

                        If Not AlbumList.Contains(FullAlbumKey) Then
                            ' For a unique-key album, the AlbumInfo's name is the unique key
                            ' rather than the display album name.
                            AlbumInfo = New AlbumInfo(FullAlbumKey, Me.AlbumID(GetMediaObject(i)), FullAlbumKey)
                            ' Add new albums to our dictionary
                            AlbumInfo.Released = Released(GetMediaObject(i))
                            AlbumList.Add(FullAlbumKey, AlbumInfo)
                        Else
                            ' Later tracks of that second album reach this branch, because they
                            ' again mismatch the plain-name entry's ID and then find the unique
                            ' key already present.
                            AlbumInfo = AlbumList(FullAlbumKey)
                        End If

                    End If

                End If

                ' Track Artwork ID
                AlbumInfo.ArtworkID = ArtworkID(GetMediaObject(i))

                ' ArtworkID is overwritten by every track, so the last track processed sets the
                ' album's artwork. Each track's duration is passed to AddTrack.
                AlbumInfo.AddTrack(Duration(GetMediaObject(i)))

                ' We will only "index" the Id of the media object to keep the
                ' size in memory reasonably small
                AlbumInfo.Songs.Add(i)


                ' We are going to build a different table for each type
                ' of item

                ' Artist
                If Not ArtistList.Contains(DisplayArtist) Then
                    ' Add new artists to our dictionary
                    SongsList = New ArrayList
                    ArtistList.Add(DisplayArtist, SongsList)
                Else
                    SongsList = ArtistList(DisplayArtist)
                End If
                ' Indexes are appended in library order, not title order, so the song lists in
                ' ArtistList and GenreList stay in ascending index order.
                SongsList.Add(i)

                ' Add the song artist to the AlbumInfo.  Album or artist names may have
                ' been changed to make a unique key for the Albumlist
                If Not AlbumInfo Is Nothing Then
                    ' AlbumInfo is assigned on every branch above. This check keeps each display
                    ' artist in an album's Artists at most once.
                    If Not AlbumInfo.Artists.Contains(DisplayArtist) Then
                        AlbumInfo.Artists.Add(DisplayArtist)
                    End If
                End If

                ' Genre
                If Not GenreList.Contains(DisplayGenre) Then
                    ' Add new genres to our dictionary
                    SongsList = New ArrayList
                    ' The genre key is the raw Genre value, with no "The" handling.
                    GenreList.Add(DisplayGenre, SongsList)
                    SongsList.Add(i)
                Else
                    SongsList = GenreList(DisplayGenre)
                    SongsList.Add(i)
                End If
                If Not AlbumInfo Is Nothing Then
                    ' Each genre is added to an album once, however many of its tracks carry it.
                    If Not AlbumInfo.Genres.Contains(DisplayGenre) Then
                        AlbumInfo.Genres.Add(DisplayGenre)
                    End If
                End If

                ' CInt rounds half to even. For example, i = 49 with 200 items gives 24.5, which
                ' becomes 24. The last item yields just under 100, and the Finally block reports
                ' 100.
                Dim pct As Integer = CInt(100 * i / MediaItemCount)
                ' Update app UI
                LanraLor.AppStatusNotification.NotifyAppStatus.Update(LanraLor.AppStatusNotification.NotifyAppStatus.TaskName, pct)
            Next


            ' Sort the SortedMediaItem list
            Array.Sort(SortedMediaItems, New SortMediaItemsComparer)

            ' DateDiff with DateInterval.Second reports whole seconds between TStart and now.
            sMsg = "Completed building Media Library" & vbCrLf
            sMsg += "Total songs processed = " & CStr(MediaItemCount) & vbCrLf
            sMsg += "Total albums processed = " & CStr(AlbumList.Count) & vbCrLf
            sMsg += "Total artists processed = " & CStr(ArtistList.Count) & vbCrLf
            sMsg += "Total genres processed = " & CStr(GenreList.Count) & vbCrLf
            sMsg += "Total seconds = " & DateDiff(DateInterval.Second, TStart, Now) & vbCrLf
            glbAppTracer.TraceEvent(TraceEventType.Information, 500, sMsg)

        Catch ex As System.Runtime.InteropServices.COMException
            ' COM failures from the underlying library are traced without item details.
            glbAppTracer.TraceEvent(TraceEventType.Error, 200, "Error building Media Library: " & ex.Message & vbCrLf & _
                "Stack Trace: " & ex.StackTrace)
        Catch ex As Exception
            glbAppTracer.TraceEvent(TraceEventType.Error, 200, "Error building Media Library: " & ex.Message & vbCrLf & _
                            "Stack Trace: " & ex.StackTrace)
            ' For other failures, the fields of item i, the item being processed when the error
            ' occurred, are also traced by calling the accessors again.
            glbAppTracer.TraceEvent(TraceEventType.Warning, 200, "Title =" & Title(GetMediaObject(i)) & _
                            "Album = " & Album(GetMediaObject(i)) & _
                            "Artist = " & Artists(GetMediaObject(i)))
        Finally
            ' Update app UI
            LanraLor.AppStatusNotification.NotifyAppStatus.Update(LanraLor.AppStatusNotification.NotifyAppStatus.TaskName, 100)
        End Try

    End Sub

    ''' <summary>
    ''' Looks up AlbumList by its key, which is the album name or the unique key, not by the AlbumID
    ''' accessor value. Returns Nothing when the key is absent.
    ''' </summary>
    Public Function GetAlbumInfo(ByVal AlbumID As String) As AlbumInfo

        If AlbumList.Contains(AlbumID) Then
            GetAlbumInfo = AlbumList(AlbumID)
        Else
            GetAlbumInfo = Nothing
        End If

    End Function

    ''' <summary>
    ''' Finds the album entry holding a track whose Location equals the given location
    ''' (case-sensitive String.Compare). It checks the plain-name entry first, then the
    ''' CreateUniqueKey(Album, Artist) entry. The fallback only runs when the plain name exists,
    ''' which always holds for unique-key albums because they are created only after a same-name
    ''' entry. Each check calls Location for every track of the album.
    ''' </summary>
    Public Function GetAlbumInfo(ByVal Album As String, ByVal Artist As String, ByVal Location As String) As AlbumInfo


        If AlbumList.Contains(Album) Then
            Dim AI As AlbumInfo = AlbumList(Album)

            For Each SongID As Integer In AI.Songs
                If String.Compare(Me.Location(GetMediaObject(SongID)), Location) = 0 Then
                    Return AI
                End If
            Next

            ' Built from the same inputs as in CreateMediaLibrary. Artist therefore has to be the
            ' display form, with "The" moved to the end, to reproduce the key.
            Dim LookupKey As String = HelperFunctions.CreateUniqueKey(Album, Artist)
            If AlbumList.Contains(LookupKey) Then
                AI = AlbumList(LookupKey)

                For Each SongID As Integer In AI.Songs
                    If String.Compare(Me.Location(GetMediaObject(SongID)), Location) = 0 Then
                        Return AI
                    End If
                Next
            End If

        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Prepares paging state for the All view only. Any other view keeps firstIndex at -1, which
    ''' ends the query at once. The mode follows filter precedence: an artist, genre or album key
    ''' (in that order) gives an index list; otherwise a search prefix gives a search map; otherwise
    ''' the sorted title array is walked directly. startIndex is ByRef because a StartWithChar jump
    ''' rewrites it.
    ''' </summary>
    Private Function InitializeMLItemQuery(ByVal view As MediaViews, _
                                           ByVal AlbumKey As String, _
                                           ByVal Artist As String, _
                                           ByVal Genre As String, _
                                           ByVal Search As String, _
                                           ByRef startIndex As Integer, _
                                           ByVal NumItems As Integer, _
                                           ByVal StartWithChar As String) As MLItemQueryState
        Dim i As Integer
        Dim result As New MLItemQueryState
        ' -1 means the query is empty. GetNextMLItemQuery returns -1 immediately for this state.
        result.firstIndex = -1
        result.View = view

        Select Case view
            Case MediaViews.All
                ' This is the only filter we can apply
                If Not Artist Is Nothing Or Not Genre Is Nothing Or Not AlbumKey Is Nothing Then

                    If Not Artist Is Nothing Then
                        ' An unknown key makes the SortedList indexer return Nothing, and the
                        ' following Count or Songs access then throws. GetMediaLibraryObjects2
                        ' catches that and returns Nothing.
                        result.SongList = Me.ArtistList(Artist)
                    ElseIf Not Genre Is Nothing Then
                        result.SongList = Me.GenreList(Genre)
                    ElseIf Not AlbumKey Is Nothing Then
                        result.SongList = Me.AlbumList(AlbumKey).Songs
                    End If

                    ' Finds the first song in list order, not title order, whose accessor title
                    ' compares at or after StartWithChar, ignoring case. For example, with
                    ' StartWithChar "M" and titles Zoo, Alpha, Moon in that order, Zoo already
                    ' qualifies and firstIndex becomes 0. If no title qualifies, firstIndex stays
                    ' -1.
                    If Not StartWithChar Is Nothing Then
                        For i = 0 To result.SongList.Count - 1
                            If StringComparer.OrdinalIgnoreCase.Compare(StartWithChar, _
                                                                        Title(GetMediaObject(result.SongList(i)))) <= 0 Then
                                result.firstIndex = i
                                startIndex = i
                                Exit For
                            End If
                        Next
                    ElseIf startIndex < result.SongList.Count Then
                        ' Without StartWithChar, the caller's startIndex is used when it falls
                        ' inside the list; otherwise the query is empty.
                        result.firstIndex = startIndex
                    End If

                    result.QryType = MLItemQueryStateEnum.SongIndexMap

                ElseIf Not Search Is Nothing Then
                    ' Find which SortedMediaItems starts with Search
                    Dim found As Boolean = False
                    ' Lowercased to match the lowercased sort titles. Because leading punctuation
                    ' was stripped from those titles, a prefix like "(live" cannot match.
                    result.searchFilter = Search.ToLower
                    ' Finds the first entry in sorted order whose title starts with the prefix. If
                    ' the loop completes without a match, found stays False and the query stays
                    ' empty.
                    For i = 0 To Me.MediaItemCount - 1
                        If SortedMediaItems(i).Title.StartsWith(result.searchFilter) Then
                            found = True
                            Exit For
                        End If
                    Next

                    If found Then
                        ' The page starts startIndex entries after the first match, but only if
                        ' that entry still begins with the prefix. For example, with matches at
                        ' positions 10 to 14, startIndex 3 gives 13, while startIndex 7 lands on
                        ' 17, a non-match, so the result is empty.
                        If i + startIndex < Me.MediaItemCount Then
                            If SortedMediaItems(i + startIndex).Title.StartsWith(result.searchFilter) Then
                                result.firstIndex = i + startIndex
                            End If
                        End If
                    End If

                    result.QryType = MLItemQueryStateEnum.SongWithSearchMap
                Else
                    result.QryType = MLItemQueryStateEnum.SongDirectMap
                    If Not StartWithChar Is Nothing Then
                        ' The upper bound MediaItemCount - NumItems leaves room for a full page.
                        ' With 100 items and NumItems 20, positions 0 to 80 are checked. With no
                        ' match, the For loop leaves i at 81, giving a 19-item page. When NumItems
                        ' exceeds the count, the loop does not run and i stays 0. Empty titles are
                        ' skipped.
                        For i = 0 To Me.MediaItemCount - NumItems
                            If SortedMediaItems(i).Title.Length > 0 Then
                                If StringComparer.OrdinalIgnoreCase.Compare(StartWithChar, _
                                                                            SortedMediaItems(i).Title) <= 0 Then
                                    Exit For
                                End If
                            End If
                        Next
                        ' The jump position is written back so the caller learns which page offset
                        ' it got.
                        startIndex = i
                        result.firstIndex = i
                    ElseIf startIndex < Me.MediaItemCount Then
                        result.firstIndex = startIndex
                    End If
                End If
        End Select


        Return result

    End Function

    ' returns the index to the actual media item, -1 if at end of query results
    Private Function GetNextMLItemQuery(ByVal index As Integer, ByVal state As MLItemQueryState) As Integer

        ' index is the offset within the page, counted from firstIndex.
        If state.firstIndex = -1 Then Return -1

        Select Case state.View
            Case MediaViews.All
                Select Case state.QryType
                    Case MLItemQueryStateEnum.SongIndexMap
                        If state.firstIndex + index < state.SongList.Count Then
                            ' Index-list mode returns the stored item index directly.
                            Return state.SongList(state.firstIndex + index)
                        End If

                    Case MLItemQueryStateEnum.SongDirectMap
                        If state.firstIndex + index < Me.MediaItemCount Then
                            ' Direct mode converts a sorted position into the media index through
                            ' Link.
                            Return SortedMediaItems(state.firstIndex + index).Link
                        End If

                    Case MLItemQueryStateEnum.SongWithSearchMap
                        If state.firstIndex + index < Me.MediaItemCount Then
                            ' Search mode ends the page at the first entry that no longer starts
                            ' with the prefix.
                            If SortedMediaItems(state.firstIndex + index).Title.StartsWith(state.searchFilter) Then
                                Return SortedMediaItems(state.firstIndex + index).Link
                            End If
                        End If

                End Select
        End Select

        Return -1

    End Function

    ''' <summary>
    ''' Returns one page of NumItems rows for a view, starting at StartIndex, or Nothing after any
    ''' exception. The All view yields media objects through the query helpers. The album views
    ''' yield AlbumInfo objects, and the artist and genre views yield key strings. In those list
    ''' views, matching rows are counted in cnt, and only rows with counts from StartIndex up to
    ''' StartIndex + NumItems are added. StartIndex is ByRef and is rewritten when StartWithChar
    ''' selects a jump position.
    ''' </summary>
    Public Function GetMediaLibraryObjects2(ByVal view As MediaViews, _
                                            ByVal AlbumKeyFilter As String, _
                                            ByVal ArtistFilter As String, _
                                            ByVal GenreFilter As String, _
                                            ByVal SearchFilter As String, _
                                            ByRef StartIndex As Integer, _
                                            ByVal NumItems As Integer, _
                                            ByVal StartWithChar As String) As ArrayList
        Try

            GetMediaLibraryObjects2 = New ArrayList

            Dim IsMatch As Boolean
            Dim cnt As Integer
            Dim EndIndex As Integer
            Dim qryState As New QueryState

            Dim lower As Integer = 0
            Dim increment As Integer = 1
            Dim reverse As Boolean = True
            Dim i As Integer
            Dim mlQryState As MLItemQueryState

            ' We are going to loop through the Library logically ASCII-betically until
            ' we reach the start of our page

            Select Case view
                Case MediaViews.ByAlbum, _
                MediaViews.VideoAlbums, _
                MediaViews.VideoMovies
                    ' EndIndex is the last position in the collection the view walks. Views not
                    ' listed here keep 0 and then reach the Case Else below.
                    EndIndex = AlbumList.Count - 1
                Case MediaViews.All
                    EndIndex = Me.MediaItemCount - 1
                Case MediaViews.ByArtist
                    EndIndex = ArtistList.Count - 1
                Case MediaViews.ByGenre
                    EndIndex = GenreList.Count - 1
            End Select

            ' Process each view type
            Select Case view
                Case MediaViews.All ' Music Tracks, Music Videos, Pictures
                    mlQryState = InitializeMLItemQuery(MediaViews.All, _
                                                       AlbumKeyFilter, _
                                                       ArtistFilter, _
                                                       GenreFilter, _
                                                       SearchFilter, _
                                                       StartIndex, _
                                                       NumItems, _
                                                       StartWithChar)

                    ' Asks for offsets 0 to NumItems - 1 and stops at the first -1, so a short
                    ' final page is returned without padding.
                    For i = 0 To NumItems - 1
                        Dim cntr As Integer = GetNextMLItemQuery(i, mlQryState)
                        If cntr = -1 Then
                            Exit For
                        Else
                            GetMediaLibraryObjects2.Add(GetMediaObject(cntr))
                        End If
                    Next

                    Return GetMediaLibraryObjects2

                Case MediaViews.ByAlbum, _
                     MediaViews.VideoAlbums, _
                     MediaViews.VideoMovies
                    ' "1" means start at the beginning, where numeric names sort. Any other value
                    ' finds the first album whose Name starts with StartWithChar, ignoring case in
                    ' the current culture. The search is capped at EndIndex - NumItems + 1 to keep
                    ' a full page. With 50 albums and NumItems 10, positions 0 to 40 are checked,
                    ' and with no match i ends at 41.
                    If Not StartWithChar Is Nothing Then
                        ' Skip over any leading non-ascii characters
                        ' All of the non-ascii chars have values that are less than "A"
                        If StartWithChar.StartsWith("1") Then ' beginning numbers
                            i = lower
                        Else
                            For i = lower To EndIndex - NumItems + 1
                                ' GetValueList returns values in key order. For both plain and
                                ' unique-key albums, Name equals the key, so names are checked in
                                ' sorted order.
                                If CType(AlbumList.GetValueList()(i), AlbumInfo).Name.StartsWith(StartWithChar, True, Nothing) Then
                                    Exit For
                                End If
                            Next
                        End If
                        ' cnt starts at the jump position, as though every earlier album had
                        ' matched the filters. Without StartWithChar, i and cnt both start at 0,
                        ' so StartIndex counts matching albums only.
                        StartIndex = i
                        cnt = i
                    End If
                    ' The loop continues from the jump position found above.
                    For i = i To EndIndex Step increment
                        Dim found As AlbumInfo = AlbumList.GetValueList()(i)
                        IsMatch = True
                        If Not SearchFilter Is Nothing Then
                            ' The filters combine with And: a substring match on name, on key, on
                            ' any one of the album's artists, and on any one of its genres.
                            IsMatch = HelperFunctions.ContainedInString(found.Name, SearchFilter)
                        End If
                        If (IsMatch And Not AlbumKeyFilter Is Nothing) Then
                            IsMatch = HelperFunctions.ContainedInString(found.Key, AlbumKeyFilter)
                        End If
                        If (IsMatch And Not ArtistFilter Is Nothing) Then
                            If found.Artists.Count > 0 Then
                                For Each foundArtist In found.Artists
                                    IsMatch = HelperFunctions.ContainedInString(CStr(foundArtist), ArtistFilter)
                                    If IsMatch Then
                                        Exit For
                                    End If
                                Next
                            Else
                                ' An album with no artists fails an artist filter; the same rule
                                ' applies to genres below.
                                IsMatch = False
                            End If
                        End If
                        If (IsMatch And Not GenreFilter Is Nothing) Then
                            If found.Genres.Count > 0 Then
                                For Each foundGenre In found.Genres
                                    IsMatch = HelperFunctions.ContainedInString(CStr(foundGenre), GenreFilter)
                                    If IsMatch Then
                                        Exit For
                                    End If
                                Next
                            Else
                                IsMatch = False
                            End If
                        End If

                        If IsMatch Then

                            ' Check to see if we are supposed to terminate the loop
                            If cnt >= StartIndex + NumItems Then Exit For

                            If cnt >= StartIndex Then
                                ' Track the first row
                                If cnt = StartIndex Then
                                    qryState.QryIndexFirstItem = i
                                End If

                                GetMediaLibraryObjects2.Add(found)

                                ' As we move through each page, set the last item in the query state
                                ' This is done in case we reach the end of the library before we finish
                                ' the current query
                                qryState.QryIndexLastItem = i
                            End If
                            cnt += 1
                        End If
                    Next

                    qryState.FirstRow = StartIndex
                    qryState.LastRow = StartIndex + GetMediaLibraryObjects2.Count

                    Return GetMediaLibraryObjects2

                ' Same paging pattern over ArtistList keys. Only SearchFilter applies here; the
                ' album, artist and genre filters are not consulted.
                Case MediaViews.ByArtist
                    If Not StartWithChar Is Nothing Then
                        ' Skip over any leading non-ascii characters
                        ' All of the non-ascii chars have values that are less than "A"
                        If StartWithChar.StartsWith("1") Then ' beginning numbers
                            i = lower
                        Else
                            For i = lower To EndIndex - NumItems + 1
                                If CStr(ArtistList.GetKey(i)).StartsWith(StartWithChar, True, Nothing) Then
                                    Exit For
                                End If
                            Next
                        End If
                        StartIndex = i
                        cnt = i
                    End If

                    For i = i To EndIndex Step increment
                        IsMatch = True
                        Dim found As String = ArtistList.GetKey(i)
                        If Not SearchFilter Is Nothing Then
                            IsMatch = HelperFunctions.ContainedInString(found, SearchFilter)
                        End If

                        If IsMatch Then

                            ' Check to see if we are supposed to terminate the loop
                            If cnt >= StartIndex + NumItems Then Exit For

                            If cnt >= StartIndex Then
                                ' Track the first row
                                If cnt = StartIndex Then
                                    qryState.QryIndexFirstItem = i
                                End If

                                GetMediaLibraryObjects2.Add(found)

                                ' As we move through each page, set the last item in the query state
                                ' This is done in case we reach the end of the library before we finish
                                ' the current query
                                qryState.QryIndexLastItem = i
                            End If
                            cnt += 1
                        End If
                    Next

                    qryState.FirstRow = StartIndex
                    qryState.LastRow = StartIndex + GetMediaLibraryObjects2.Count

                    Return GetMediaLibraryObjects2

                ' Same paging pattern over GenreList keys, again filtered only by SearchFilter.
                Case MediaViews.ByGenre
                    If Not StartWithChar Is Nothing Then
                        ' Skip over any leading non-ascii characters
                        ' All of the non-ascii chars have values that are less than "A"
                        If StartWithChar.StartsWith("1") Then ' beginning numbers
                            i = lower
                        Else
                            For i = lower To EndIndex - NumItems + 1
                                If CStr(GenreList.GetKey(i)).StartsWith(StartWithChar, True, Nothing) Then
                                    Exit For
                                End If
                            Next
                        End If
                        StartIndex = i
                        cnt = i
                    End If
                    For i = i To EndIndex Step increment
                        IsMatch = True
                        Dim found As String = GenreList.GetKey(i)
                        If Not SearchFilter Is Nothing Then
                            IsMatch = HelperFunctions.ContainedInString(found, SearchFilter)
                        End If

                        If IsMatch Then

                            ' Check to see if we are supposed to terminate the loop
                            If cnt >= StartIndex + NumItems Then Exit For

                            If cnt >= StartIndex Then
                                ' Track the first row
                                If cnt = StartIndex Then
                                    qryState.QryIndexFirstItem = i
                                End If

                                GetMediaLibraryObjects2.Add(found)

                                ' As we move through each page, set the last item in the query state
                                ' This is done in case we reach the end of the library before we finish
                                ' the current query
                                qryState.QryIndexLastItem = i
                            End If
                            cnt += 1
                        End If
                    Next

                    qryState.FirstRow = StartIndex
                    qryState.LastRow = StartIndex + GetMediaLibraryObjects2.Count

                    Return GetMediaLibraryObjects2

                Case Else
                    ' Any other view is rejected. The Catch below traces the exception and the
                    ' method returns Nothing.
                    Throw New Exception("Invalid view in GetMediaLibraryObjects2")

            End Select

        Catch ex As Exception
            glbAppTracer.TraceEvent(TraceEventType.Error, 200, "Error in GetMediaLibraryObjects2(): " & ex.Message & vbCrLf & _
                    "Stack Trace: " & ex.StackTrace)
        End Try

        ' Reached only after an exception, because every handled view returns inside the Select.
        Return Nothing

    End Function

    ''' <summary>
    ''' Returns the whole filtered result for a view, with no paging, using
    ''' HelperFunctions.MatchString for the tests. The function variable is assigned at the start,
    ''' so after a caught exception the caller gets the rows collected before the failure rather
    ''' than Nothing.
    ''' </summary>
    Public Function GetMediaLibraryObjects(ByVal view As MediaViews, ByVal AlbumFilter As String, ByVal ArtistFilter As String, ByVal GenreFilter As String, ByVal SearchFilter As String) As ArrayList

        Try
            GetMediaLibraryObjects = New ArrayList

            Dim album As AlbumInfo
            Dim i As Integer
            Dim s As String
            Dim count As Integer
            Dim found As Boolean

            Select Case view
                Case MediaViews.All
                    If Not AlbumFilter Is Nothing Then
                        ' The album filter is an exact AlbumList key lookup. A missing key gives
                        ' no album, but the artist and genre passes below still run on the empty
                        ' list.
                        album = AlbumList(AlbumFilter)
                        If Not album Is Nothing Then
                            ' Gather all songs from this album
                            i = 0
                            For Each item As Integer In album.Songs
                                If HelperFunctions.MatchString(Title(GetMediaObject(item)), SearchFilter) Then
                                    GetMediaLibraryObjects.Add(GetMediaObject(item))
                                    i += 1
                                End If
                            Next
                        End If

                        ' Filter by artist
                        If Not ArtistFilter Is Nothing Then
                            i = 0
                            ' i only advances when an item is kept, because RemoveAt shifts later
                            ' items down into position i.
                            While i < GetMediaLibraryObjects.Count
                                ' Compares with CompareTo (case-sensitive) against the raw Artists
                                ' value, not the display form used as the ArtistList key. A filter
                                ' of "Beatles, The" therefore removes tracks whose artist is "The
                                ' Beatles".
                                If ArtistFilter.CompareTo(Artists(GetMediaLibraryObjects.Item(i))) <> 0 Then
                                    ' Remove items not from this artist
                                    GetMediaLibraryObjects.RemoveAt(i)
                                Else
                                    i = i + 1
                                End If
                            End While
                        End If

                        ' Filter by genre
                        If Not GenreFilter Is Nothing Then
                            i = 0
                            While i < GetMediaLibraryObjects.Count
                                If GenreFilter.CompareTo(Genre(GetMediaLibraryObjects.Item(i))) <> 0 Then
                                    ' Remove items not from this genre
                                    GetMediaLibraryObjects.RemoveAt(i)
                                Else
                                    i = i + 1
                                End If
                            End While
                        End If


                    ElseIf Not ArtistFilter Is Nothing Then
                        ' Without an album, the artist, genre and title filters each require a
                        ' full scan over every item.
                        For i = 0 To Me.MediaItemCount - 1
                            If HelperFunctions.MatchString(Artists(GetMediaObject(i)), ArtistFilter) Then
                                If HelperFunctions.MatchString(Title(GetMediaObject(i)), SearchFilter) Then
                                    GetMediaLibraryObjects.Add(GetMediaObject(i))
                                End If
                            End If
                        Next
                    ElseIf Not GenreFilter Is Nothing Then
                        For i = 0 To Me.MediaItemCount - 1
                            If HelperFunctions.MatchString(Genre(GetMediaObject(i)), GenreFilter) Then
                                If HelperFunctions.MatchString(Title(GetMediaObject(i)), SearchFilter) Then
                                    GetMediaLibraryObjects.Add(GetMediaObject(i))
                                End If
                            End If
                        Next
                    Else
                        For i = 0 To Me.MediaItemCount - 1
                            If HelperFunctions.MatchString(Title(GetMediaObject(i)), SearchFilter) Then
                                GetMediaLibraryObjects.Add(GetMediaObject(i))
                            End If
                        Next
                    End If
                Case MediaViews.ByAlbum, MediaViews.VideoAlbums, MediaViews.VideoMovies
                    ' With no filters at all, every album is returned in key order.
                    If (SearchFilter Is Nothing) And (ArtistFilter Is Nothing) And (GenreFilter Is Nothing) Then
                        If AlbumFilter Is Nothing Then
                            For Each album In AlbumList.GetValueList()
                                GetMediaLibraryObjects.Add(album)
                            Next
                        Else
                            For Each album In AlbumList.GetValueList()
                                If HelperFunctions.MatchString(album.Name, AlbumFilter) Then
                                    GetMediaLibraryObjects.Add(album)
                                End If
                            Next
                        End If
                    Else
                        For Each album In AlbumList.GetValueList()
                            found = True
                            ' An artist filter takes precedence, and a genre filter is ignored
                            ' when both are given. An album with an empty Artists or Genres list
                            ' keeps found True, because the loop body never runs.
                            If Not ArtistFilter Is Nothing Then
                                For Each s In album.Artists
                                    found = HelperFunctions.MatchString(s, ArtistFilter)
                                    If found Then
                                        Exit For
                                    End If
                                Next
                            ElseIf Not GenreFilter Is Nothing Then
                                For Each s In album.Genres
                                    found = HelperFunctions.MatchString(s, GenreFilter)
                                    If found Then
                                        Exit For
                                    End If
                                Next
                            End If

                            If found Then
                                If Not SearchFilter Is Nothing Then
                                    If HelperFunctions.MatchString(album.Name, SearchFilter) Then
                                        GetMediaLibraryObjects.Add(album)
                                    End If
                                Else
                                    GetMediaLibraryObjects.Add(album)
                                End If
                            End If
                        Next
                    End If

                Case MediaViews.ByArtist

                    ' Artist and genre views return key strings in sorted order, optionally
                    ' filtered by MatchString.
                    If ArtistFilter Is Nothing Then
                        For i = 0 To Me.ArtistList.Count - 1
                            s = CStr(Me.ArtistList.GetKey(i))

                            GetMediaLibraryObjects.Add(s)
                        Next
                    Else
                        For i = 0 To Me.ArtistList.Count - 1
                            s = CStr(Me.ArtistList.GetKey(i))
                            If HelperFunctions.MatchString(s, ArtistFilter) Then
                                GetMediaLibraryObjects.Add(s)
                            End If
                        Next
                    End If

                Case MediaViews.ByGenre

                    If GenreFilter Is Nothing Then
                        For i = 0 To Me.GenreList.Count - 1
                            s = CStr(Me.GenreList.GetKey(i))
                            GetMediaLibraryObjects.Add(s)
                        Next
                    Else
                        For i = 0 To Me.GenreList.Count - 1
                            s = CStr(Me.GenreList.GetKey(i))

                            If HelperFunctions.MatchString(s, GenreFilter) Then
                                GetMediaLibraryObjects.Add(s)
                            End If
                        Next
                    End If

                Case Else
                    Throw New Exception("Invalid view in GetMediaLibraryObjects()")
            End Select

        Catch ex As Exception
            glbAppTracer.TraceEvent(TraceEventType.Error, 200, "Error in GetMediaLibraryObjects(): " & ex.Message & vbCrLf & _
                            "Stack Trace: " & ex.StackTrace)
        End Try

    End Function


    ''' <summary>
    ''' Scans the SearchInfo arrays for every item and tests each chosen field against each word as
    ''' a case-insensitive ordinal substring. A field matches when any word matches. Artist and
    ''' album names are added once each (ArrayList.Contains uses case-sensitive equality), while a
    ''' track is added once per matching item. An empty word matches everything, because IndexOf("")
    ''' returns 0, and an empty SearchWords array matches nothing.
    ''' </summary>
    Public Overridable Function Search(ByVal SearchIn As SearchByAttributeEnum, ByVal SearchWords() As String) As SearchResults
        Dim SongName As String = Nothing
        Dim AlbumName As String = Nothing
        Dim ArtistName As String = Nothing

        Dim results As New SearchResults
        results.TrackList = New ArrayList
        results.AlbumList = New ArrayList
        results.ArtistList = New ArrayList

        For i = 0 To Me.MediaItemCount - 1
            Select Case SearchIn
                Case SearchByAttributeEnum.SearchAll
                    ' Fields not selected by SearchIn keep their initial Nothing and are skipped
                    ' below.
                    SongName = SearchInfo.TitleNames(i)
                    AlbumName = SearchInfo.AlbumNames(i)
                    ArtistName = SearchInfo.ArtistNames(i)
                Case SearchByAttributeEnum.SearchAlbums
                    AlbumName = SearchInfo.AlbumNames(i)
                Case SearchByAttributeEnum.SearchArtists
                    ArtistName = SearchInfo.ArtistNames(i)
                Case SearchByAttributeEnum.SearchTitles
                    SongName = SearchInfo.TitleNames(i)
            End Select

            If Not ArtistName Is Nothing Then
                If Not results.ArtistList.Contains(ArtistName) Then
                    For Each w In SearchWords
                        If ArtistName.IndexOf(w, StringComparison.OrdinalIgnoreCase) <> -1 Then
                            results.ArtistList.Add(ArtistName)
                            Exit For
                        End If
                    Next
                End If
            End If

            If Not AlbumName Is Nothing Then
                If Not results.AlbumList.Contains(AlbumName) Then
                    For Each w In SearchWords
                        If AlbumName.IndexOf(w, StringComparison.OrdinalIgnoreCase) <> -1 Then
                            results.AlbumList.Add(AlbumName)
                            Exit For
                        End If
                    Next
                End If
            End If

            If Not SongName Is Nothing Then
                For Each w In SearchWords
                    If SongName.IndexOf(w, StringComparison.OrdinalIgnoreCase) <> -1 Then
                        results.TrackList.Add(GetMediaObject(i))
                        Exit For
                    End If
                Next
            End If
        Next

        Return results
    End Function

    ''' <summary>
    ''' Wildcard modes: "=x" means equals, "*x*" contains, "*x" ends with, "x*" starts with, and
    ''' None means no wildcard.
    ''' </summary>
    Private Enum FilterTypeEnum
        None
        Contains
        Equals
        StartsWith
        EndsSwith
    End Enum

    ''' <summary>
    ''' Strips the wildcard markers, reports the mode through FilterType and returns the remainder
    ''' lowercased. For example, "*Love*" returns "love" with Contains, and "Love*" returns "love"
    ''' with StartsWith.
    ''' </summary>
    Private Function CalculateFilterTypeAndFormatSearchString(ByVal Filter As String, ByRef FilterType As FilterTypeEnum) As String

        FilterType = FilterTypeEnum.None

        If Not Filter Is Nothing Then
            If Filter.StartsWith("=") Then
                ' Contains the full object value
                FilterType = FilterTypeEnum.Equals
                Filter = Filter.Substring(1)
            ElseIf Filter.StartsWith("*") Then
                If Filter.EndsWith("*") Then
                    ' Contains string somewhere within the object value
                    FilterType = FilterTypeEnum.Contains
                    Filter = Filter.Substring(1)
                    Filter = Filter.Substring(0, Filter.Length - 1)
                Else
                    ' end eith this string
                    FilterType = FilterTypeEnum.EndsSwith
                    Filter = Filter.Substring(1)
                End If
            ElseIf Filter.EndsWith("*") Then
                ' String start with this string
                FilterType = FilterTypeEnum.StartsWith
                Filter = Filter.Substring(0, Filter.Length - 1)
            End If
        End If

        Return Filter.ToLower
    End Function

    ''' <summary>
    ''' Only Text is lowercased here, so Filter must already be lowercase, as
    ''' CalculateFilterTypeAndFormatSearchString returns it. The None mode accepts every text.
    ''' </summary>
    Private Function TextMatchesFilter(ByVal Text As String, ByVal Filter As String, ByVal FilterType As FilterTypeEnum) As Boolean
        Select Case FilterType
            Case FilterTypeEnum.Contains
                Return Text.ToLower.Contains(Filter)
            Case FilterTypeEnum.EndsSwith
                Return Text.ToLower.EndsWith(Filter)
            Case FilterTypeEnum.Equals
                ' Equals uses CompareTo, which is a culture-sensitive comparison of the lowercased
                ' text.
                If Text.ToLower.CompareTo(Filter) = 0 Then
                    Return True
                Else
                    Return False
                End If
            Case FilterTypeEnum.StartsWith
                Return Text.ToLower.StartsWith(Filter)
        End Select
        Return True
    End Function

#Region " IDisposable Support "
    ' IDisposable
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The base class holds nothing to release. Subclasses override this method to free their
        ' own resources, and disposedValue makes repeated calls do nothing further.
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' Finalization is suppressed after an explicit Dispose, so cleanup runs through
        ' Dispose(True) only.
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class

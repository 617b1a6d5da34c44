' Exposes the iTunes COM track library through the MediaLibraryBase contract. BuildMediaLibrary
' starts the iTunes application object, picks its library playlist, creates the playlist
' collection and then hands off to CreateMediaLibrary. Tracks are addressed by zero-based indexes
' that map onto the one-based iTunes Tracks collection. The per-track property getters cast the
' media object to IITFileOrCDTrack to read its metadata. MediaItemCount, GetMediaObject and the
' filtering function all read _iTunesMediaLibrary, so BuildMediaLibrary must have set it before
' they are used.
Option Explicit On

Imports iTunesLib

Public Class iTunesMediaLibrary
    Inherits MediaLibraryBase

    ''' <summary>
    ''' Groups the four integer identifiers of an item, all set together by the constructor.
    ''' </summary>
    Public Structure ObjectID
        Public Sub New(ByVal Source As Integer, ByVal Playlist As Integer, ByVal Track As Integer, ByVal TrackDatabase As Integer)
            SourceID = Source
            PlaylistID = Playlist
            TrackID = Track
            TrackDatabaseID = TrackDatabase
        End Sub
        Public SourceID As Integer
        Public PlaylistID As Integer
        Public TrackID As Integer
        Public TrackDatabaseID As Integer
    End Structure


#Region "Member Variables"

    ''' <summary>
    ''' Live iTunes application object, replaced each time BuildMediaLibrary runs.
    ''' </summary>
    Private _iTunesApp As IiTunes
    ''' <summary>
    ''' The playlist of kind Library, whose Tracks collection is the full track list used for counts
    ''' and lookups.
    ''' </summary>
    Private _iTunesMediaLibrary As IITPlaylist
    Private _PlaylistCollection As PlaylistCollectionBase

#End Region


    ''' <summary>
    ''' A refresh is a full rebuild, including a new iTunes application object.
    ''' </summary>
    Public Overrides Sub RefreshMediaLibrary()
        BuildMediaLibrary()
    End Sub

    ''' <summary>
    ''' The p1 argument is not read. iTunes collections are one-based, so the loop runs from 1 to
    ''' Count and stops at the first playlist of kind Library.
    ''' </summary>
    Public Overrides Sub BuildMediaLibrary(Optional ByVal p1 As Object = Nothing)

        Dim i As Integer
        _iTunesApp = New iTunesLib.iTunesAppClass
        For i = 1 To _iTunesApp.LibrarySource.Playlists.Count
            If _iTunesApp.LibrarySource.Playlists.Item(i).Kind = ITPlaylistKind.ITPlaylistKindLibrary Then
                _iTunesMediaLibrary = _iTunesApp.LibrarySource.Playlists.Item(i)
                Exit For
            End If
        Next
        _PlaylistCollection = New iTunesPlaylistCollection
        ' CreateMediaLibrary runs only when a library playlist has been found, because the
        ' base-class build reads tracks through this class's overrides.
        If Not _iTunesMediaLibrary Is Nothing Then
            CreateMediaLibrary(Remote.MediaItemTypeEnum.iTunes)
        End If
    End Sub


    ''' <summary>
    ''' Builds a SortedList for the requested view, narrowed by the optional filters. Any exception,
    ''' including the one thrown by SortedList.Add for a duplicate key, is logged with its stack
    ''' trace, and the caller gets Nothing.
    ''' </summary>
    Public Function OLD_GetMediaLibraryObjects(ByVal view As MediaViews, ByVal AlbumFilter As String, ByVal ArtistFilter As String, ByVal GenreFilter As String, ByVal SearchFilter As String) As SortedList
        Try

            Dim i As Integer
            Dim sl As New SortedList
            Select Case view
                Case MediaViews.All
                    ' An album filter takes precedence over the other filters. iTunes finds the
                    ' album's tracks, the search filter narrows them by name, and the artist and
                    ' genre filters then remove tracks whose values are not exactly equal.
                    If Not AlbumFilter Is Nothing Then
                        Dim tc As IITTrackCollection = Me._iTunesMediaLibrary.Search(AlbumFilter, ITPlaylistSearchField.ITPlaylistSearchFieldAlbums)
                        For i = 1 To tc.Count
                            If HelperFunctions.MatchString(tc.Item(i).Name, SearchFilter) Then
                                sl.Add(tc.Item(i).TrackDatabaseID, tc.Item(i))
                            End If
                        Next
                        If Not ArtistFilter Is Nothing Then
                            Dim j As Integer = 0
                            ' The index moves forward only when a track is kept, because RemoveAt
                            ' shifts later entries down. For example, in [A,B,C], removing B at 1
                            ' moves C to 1, and C is checked next.
                            While j < sl.Count
                                Dim t As IITTrack = DirectCast(sl.GetByIndex(j), IITTrack)
                                If Not ArtistFilter.CompareTo(t.Artist) = 0 Then
                                    sl.RemoveAt(j)
                                Else
                                    j += 1
                                End If
                                t = Nothing
                            End While
                        End If
                        If Not GenreFilter Is Nothing Then
                            Dim j As Integer = 0
                            While j < sl.Count
                                Dim t As IITTrack = DirectCast(sl.GetByIndex(j), IITTrack)
                                If Not GenreFilter.CompareTo(t.Genre) = 0 Then
                                    sl.RemoveAt(j)
                                Else
                                    j += 1
                                End If
                                t = Nothing
                            End While
                        End If
                    ElseIf Not ArtistFilter Is Nothing Then
                        ' Tracks are keyed by TrackDatabaseID, so each track appears at most once
                        ' in the list.
                        Dim tc As IITTrackCollection = Me._iTunesMediaLibrary.Search(ArtistFilter, ITPlaylistSearchField.ITPlaylistSearchFieldArtists)
                        For i = 1 To tc.Count
                            If HelperFunctions.MatchString(tc.Item(i).Name, SearchFilter) Then
                                sl.Add(tc.Item(i).TrackDatabaseID, tc.Item(i))
                            End If
                        Next
                    ElseIf Not GenreFilter Is Nothing Then
                        ' The All search field also matches the genre text in other fields, so
                        ' each hit is checked again for an exact Genre match.
                        Dim tc As IITTrackCollection = Me._iTunesMediaLibrary.Search(GenreFilter, ITPlaylistSearchField.ITPlaylistSearchFieldAll)
                        For i = 1 To tc.Count
                            If GenreFilter.CompareTo(tc.Item(i).Genre) = 0 Then
                                If HelperFunctions.MatchString(tc.Item(i).Name, SearchFilter) Then
                                    sl.Add(tc.Item(i).TrackDatabaseID, tc.Item(i))
                                End If
                            End If
                        Next
                    Else
                        ' With no filters at all, every library track from index 1 to
                        ' MediaItemCount is added.
                        If SearchFilter Is Nothing Then
                            For i = 1 To Me.MediaItemCount
                                Dim t As IITTrack = Me._iTunesMediaLibrary.Tracks.Item(i)
                                sl.Add(t.TrackDatabaseID, t)
                            Next
                        Else
                            For i = 1 To Me.MediaItemCount
                                Dim t As IITTrack = Me._iTunesMediaLibrary.Tracks.Item(i)
                                If HelperFunctions.MatchString(t.Name, SearchFilter) Then
                                    sl.Add(t.TrackDatabaseID, t)
                                End If
                            Next
                        End If

                    End If
                    Return sl
                Case MediaViews.ByAlbum
                    ' With no filters, the base AlbumList itself is returned as a reference, not a
                    ' copy.
                    If SearchFilter Is Nothing And ArtistFilter Is Nothing And GenreFilter Is Nothing Then Return Me.AlbumList
                    Dim ae As IDictionaryEnumerator = Me.AlbumList.GetEnumerator
                    While ae.MoveNext
                        Dim ai As AlbumInfo = DirectCast(ae.Value, AlbumInfo)

                        Dim match As Boolean = True
                        ' An artist filter takes precedence over a genre filter. The match flag
                        ' starts True and the loop stops at the first matching name. An album with
                        ' no artists, or no genres, therefore passes the filter.
                        If Not ArtistFilter Is Nothing Then
                            For Each artist As String In ai.Artists
                                match = HelperFunctions.MatchString(artist, ArtistFilter)
                                If match Then
                                    Exit For
                                End If
                            Next
                        ElseIf Not GenreFilter Is Nothing Then
                            For Each genre As String In ai.Genres
                                match = HelperFunctions.MatchString(genre, GenreFilter)
                                If match Then
                                    Exit For
                                End If
                            Next
                        End If
                        If match Then
                            If Not SearchFilter Is Nothing Then
                                ' Albums are keyed by name, and the search filter is applied to
                                ' the album name only after the artist or genre test.
                                If HelperFunctions.MatchString(ai.Name, SearchFilter) Then sl.Add(ai.Name, ai)
                            Else
                                sl.Add(ai.Name, ai)
                            End If
                        End If

                    End While

                    Return sl
                Case MediaViews.ByArtist
                    ' Only the search filter applies here. Each matching artist name is stored as
                    ' both key and value.
                    If SearchFilter Is Nothing Then
                        Return Me.ArtistList
                    Else
                        For i = 0 To Me.ArtistList.Count - 1
                            Dim Artist As String = CType(Me.ArtistList.GetKey(i), String)
                            If HelperFunctions.MatchString(Artist, SearchFilter) Then sl.Add(Artist, Artist)
                        Next
                        Return sl
                    End If
                ' MyPlaylists and Unknown have empty cases, so they leave the Select and reach the
                ' final Return Nothing.
                Case MediaViews.MyPlaylists
                Case MediaViews.ByGenre
                    If SearchFilter Is Nothing Then
                        Return Me.GenreList
                    Else
                        For i = 0 To Me.GenreList.Count - 1
                            Dim genre As String = CType(Me.GenreList.GetKey(i), String)
                            If HelperFunctions.MatchString(genre, SearchFilter) Then sl.Add(genre, genre)
                        Next
                        Return sl
                    End If
                Case MediaViews.Unknown
                Case Else
                    ' This exception is caught by the function's own handler, so an invalid view
                    ' is logged and returns Nothing.
                    Throw New Exception("Invalid view in iTunes:GetMediaLibraryObjects")
            End Select
        Catch ex As Exception
            ApplicationGlobals.Globals.glbAppTracer.TraceEvent(TraceEventType.Error, 200, "Error in iTunes GetMediaLibraryObjects: " + ex.Message + ControlChars.CrLf + "Stack Trace: " + ex.StackTrace)
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Index is zero-based. For example, 0 maps to Item(1), and MediaItemCount-1 maps to the last
    ''' track. Any other index returns Nothing.
    ''' </summary>
    Public Overrides Function GetMediaObject(ByVal Index As Int32) As Object
        If Index >= 0 And Index < MediaItemCount Then
            Return Me._iTunesMediaLibrary.Tracks.Item(Index + 1)
        End If
        Return Nothing
    End Function

    Public Overrides ReadOnly Property PlaylistCollection() As PlaylistCollectionBase
        Get
            Return Me._PlaylistCollection
        End Get
    End Property

    ''' <summary>
    ''' As the default property, the library can be indexed by a media object to read its album.
    ''' Every getter below needs an object that can be cast to IITFileOrCDTrack, or the cast throws.
    ''' </summary>
    Default Public Overrides ReadOnly Property Album(ByVal MediaObj As Object) As String
        Get
            Return DirectCast(MediaObj, IITFileOrCDTrack).Album
        End Get
    End Property


    Public Overrides ReadOnly Property Artists(ByVal MediaObj As Object) As String
        Get
            Return DirectCast(MediaObj, IITFileOrCDTrack).Artist
        End Get
    End Property

    Public Overrides ReadOnly Property Composers(ByVal MediaObj As Object) As String
        Get
            Return DirectCast(MediaObj, IITFileOrCDTrack).Composer
        End Get
    End Property

    ''' <summary>
    ''' iTunes tracks provide no conductor here, so the value is always an empty string.
    ''' </summary>
    Public Overrides ReadOnly Property Conductors(ByVal MediaObj As Object) As String
        Get
            Return ""
        End Get
    End Property

    Public Overrides ReadOnly Property Duration(ByVal MediaObj As Object) As Double
        Get
            Return DirectCast(MediaObj, IITFileOrCDTrack).Duration
        End Get
    End Property

    Public Overrides ReadOnly Property Genre(ByVal MediaObj As Object) As String
        Get
            Return DirectCast(MediaObj, IITFileOrCDTrack).Genre
        End Get
    End Property

    ''' <summary>
    ''' The iTunes track object serves as its own identifier.
    ''' </summary>
    Public Overrides ReadOnly Property ID(ByVal MediaObj As Object) As Object
        Get
            Return MediaObj
        End Get
    End Property

    Public Overrides ReadOnly Property Location(ByVal MediaObj As Object) As String
        Get
            ' The raw iTunes file location is passed through ConvertMappedDriveToUNCpath before it
            ' is returned.
            Return ConvertMappedDriveToUNCpath(DirectCast(MediaObj, IITFileOrCDTrack).Location)
        End Get
    End Property

    Public Overrides ReadOnly Property Released(ByVal MediaObj As Object) As String
        Get
            ' The numeric year is converted to text, for example 1999 becomes "1999".
            Return CStr(DirectCast(MediaObj, IITFileOrCDTrack).Year)
        End Get
    End Property

    Public Overrides ReadOnly Property Title(ByVal MediaObj As Object) As String
        Get
            Return DirectCast(MediaObj, IITFileOrCDTrack).Name
        End Get
    End Property

    Public Overrides ReadOnly Property Track(ByVal MediaObj As Object) As String
        Get
            ' The numeric track number is converted to text in the same way.
            Return CStr(DirectCast(MediaObj, IITFileOrCDTrack).TrackNumber)
        End Get
    End Property

    Public Overrides Sub Dispose()
        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' Read live from iTunes on every call, not cached, so it reflects tracks added or removed
    ''' since the build.
    ''' </summary>
    Public Overrides ReadOnly Property MediaItemCount() As Int32
        Get
            Return Me._iTunesMediaLibrary.Tracks.Count
        End Get
    End Property

    ''' <summary>
    ''' Always reports iTunes tracks as unprotected.
    ''' </summary>
    Public Overrides ReadOnly Property DRMProtected(ByVal MediaObj As Object) As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Always Nothing, so ArtworkID below always passes Nothing to MapNameToUniqueID.
    ''' </summary>
    Public Overrides ReadOnly Property AlbumID(ByVal MediaObj As Object) As String
        Get
            Return Nothing
        End Get
    End Property
    Public Overrides ReadOnly Property ArtworkID(ByVal MediaObj As Object) As String
        Get
            Return ApplicationGlobals.Globals.MapNameToUniqueID(AlbumID(MediaObj))
        End Get
    End Property
    Public Overrides ReadOnly Property Type() As Remote.MediaItemTypeEnum
        Get
            Return Remote.MediaItemTypeEnum.iTunes
        End Get
    End Property
    Public Overloads Overrides Function GetMediaObject(ByVal mediaObjectID As String) As Object

    End Function

    Public Overrides Sub SerializeAsXML(ByVal xw As System.Xml.XmlWriter, ByVal mItem As MediaItemTrack)

    End Sub

End Class

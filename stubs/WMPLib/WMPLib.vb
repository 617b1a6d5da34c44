' Stand-in for Windows Media Player's COM library (wmp.dll, interop assembly Interop.WMPLib), with
' only the members the media library part calls. The player's media collection is the audio files
' under the folder named by the appSetting "WMPMediaFolder" (else the user's music folder), their
' tags read with TagLibSharp; its playlists are the .m3u files in that folder.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Text

Namespace Global.WMPLib

    Public Interface IWMPMedia3
        ReadOnly Property name As String
        Function getItemInfo(ByVal bstrItemName As String) As String
        Function getAttributeCountByType(ByVal bstrType As String, ByVal bstrLanguage As String) As Integer
        Function getItemInfoByType(ByVal bstrType As String, ByVal bstrLanguage As String, ByVal lIndex As Integer) As Object
    End Interface

    Public Interface IWMPPlaylist
        ReadOnly Property count As Integer
        Property name As String
        ReadOnly Property attributeCount As Integer
        ReadOnly Property attributeName(ByVal lIndex As Integer) As String
        ReadOnly Property Item(ByVal lIndex As Integer) As IWMPMedia3
        Function getItemInfo(ByVal bstrName As String) As String
        Sub setItemInfo(ByVal bstrName As String, ByVal bstrValue As String)
        Sub clear()
        Sub insertItem(ByVal lIndex As Integer, ByVal pIWMPMedia As IWMPMedia3)
        Sub appendItem(ByVal pIWMPMedia As IWMPMedia3)
        Sub removeItem(ByVal pIWMPMedia As IWMPMedia3)
        Sub moveItem(ByVal lIndexOld As Integer, ByVal lIndexNew As Integer)
    End Interface

    Public Interface IWMPPlaylistArray
        ReadOnly Property count As Integer
        Function Item(ByVal lIndex As Integer) As IWMPPlaylist
    End Interface

    Public Interface IWMPPlaylistCollection
        Function newPlaylist(ByVal bstrName As String) As IWMPPlaylist
        Function getByName(ByVal bstrName As String) As IWMPPlaylistArray
        Sub remove(ByVal pItem As IWMPPlaylist)
    End Interface

    Public Interface IWMPMediaCollection
        Function getByAttribute(ByVal bstrAttribute As String, ByVal bstrValue As String) As IWMPPlaylist
    End Interface

    Public Interface IWMPErrorItem
        ReadOnly Property errorDescription As String
    End Interface

    Public Interface IWMPError
        ReadOnly Property errorCount As Integer
        Default ReadOnly Property Item(ByVal dwIndex As Integer) As IWMPErrorItem
        Sub clearErrorQueue()
    End Interface

    Public Interface IWMPCore
        ReadOnly Property playlistCollection As IWMPPlaylistCollection
        ReadOnly Property mediaCollection As IWMPMediaCollection
        ReadOnly Property [Error] As IWMPError
        Sub close()
    End Interface

    Public Delegate Sub _WMPOCXEvents_ErrorEventHandler()

    Public Interface _WMPOCXEvents_Event
        Event [Error] As _WMPOCXEvents_ErrorEventHandler
    End Interface

    <ComImport(), Guid("9a1b6a44-6f53-4c36-8a43-2f4e2a7d5b10"), CoClass(GetType(WindowsMediaPlayerClass))>
    Public Interface WindowsMediaPlayer
        Inherits IWMPCore, _WMPOCXEvents_Event
    End Interface

    ''' <summary>
    ''' Every player reads the one shared library of the media folder.
    ''' </summary>
    Public Class WindowsMediaPlayerClass
        Implements WindowsMediaPlayer

        ''' <summary>
        ''' This stub never raises the Error event, while the real player raises it when an error
        ''' joins its error queue.
        ''' </summary>
        Public Event [Error] As _WMPOCXEvents_ErrorEventHandler Implements _WMPOCXEvents_Event.Error

        Private ReadOnly _Errors As New ErrorQueue

        Public ReadOnly Property mediaCollection As IWMPMediaCollection Implements IWMPCore.mediaCollection
            Get
                MediaFolder.Current.Refresh()
                Return MediaFolder.Current
            End Get
        End Property

        Public ReadOnly Property playlistCollection As IWMPPlaylistCollection Implements IWMPCore.playlistCollection
            Get
                MediaFolder.Current.Refresh()
                Return MediaFolder.Current
            End Get
        End Property

        Public ReadOnly Property ErrorQueue As IWMPError Implements IWMPCore.Error
            Get
                Return _Errors
            End Get
        End Property

        ''' <summary>
        ''' Does nothing in this stub, while the real player's close closes the current media.
        ''' </summary>
        Public Sub close() Implements IWMPCore.close
        End Sub
    End Class

    ''' <summary>
    ''' An error queue that is always empty: errorCount is 0, any index throws and clearing does
    ''' nothing, while the real player's queue holds the errors it met until it is cleared.
    ''' </summary>
    Friend Class ErrorQueue
        Implements IWMPError

        Public ReadOnly Property errorCount As Integer Implements IWMPError.errorCount
            Get
                Return 0
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal dwIndex As Integer) As IWMPErrorItem Implements IWMPError.Item
            Get
                Throw New ArgumentOutOfRangeException(NameOf(dwIndex))
            End Get
        End Property

        Public Sub clearErrorQueue() Implements IWMPError.clearErrorQueue
        End Sub
    End Class

    ''' <summary>
    ''' One media file (or playlist file) with its attributes; an attribute may hold several values.
    ''' </summary>
    Friend Class Media
        Implements IWMPMedia3

        Public ReadOnly Path As String
        Private ReadOnly _Attributes As New Dictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)

        Public Sub New(ByVal filePath As String)
            Path = filePath
        End Sub

        Public Sub SetAttribute(ByVal attrName As String, ByVal ParamArray values() As String)
            Dim list As New List(Of String)
            If values IsNot Nothing Then
                For Each v As String In values
                    If Not String.IsNullOrEmpty(v) Then list.Add(v)
                Next
            End If
            _Attributes(attrName) = list
        End Sub

        Public ReadOnly Property name As String Implements IWMPMedia3.name
            Get
                Return getItemInfo("Title")
            End Get
        End Property

        Public Function getItemInfo(ByVal bstrItemName As String) As String Implements IWMPMedia3.getItemInfo
            Dim values As List(Of String) = Nothing
            If _Attributes.TryGetValue(bstrItemName, values) AndAlso values.Count > 0 Then Return values(0)
            Return ""
        End Function

        Public Function getAttributeCountByType(ByVal bstrType As String, ByVal bstrLanguage As String) As Integer Implements IWMPMedia3.getAttributeCountByType
            Dim values As List(Of String) = Nothing
            If _Attributes.TryGetValue(bstrType, values) Then Return values.Count
            Return 0
        End Function

        Public Function getItemInfoByType(ByVal bstrType As String, ByVal bstrLanguage As String, ByVal lIndex As Integer) As Object Implements IWMPMedia3.getItemInfoByType
            Dim values As List(Of String) = Nothing
            If _Attributes.TryGetValue(bstrType, values) AndAlso lIndex >= 0 AndAlso lIndex < values.Count Then Return values(lIndex)
            Return ""
        End Function
    End Class

    ''' <summary>
    ''' A list of media: the result of a query, or a playlist kept in an .m3u file (FilePath), which
    ''' every change rewrites.
    ''' </summary>
    Friend Class Playlist
        Implements IWMPPlaylist

        Public FilePath As String
        Public ReadOnly Items As New List(Of IWMPMedia3)
        Private ReadOnly _Info As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Private _Name As String

        Public Sub New(ByVal playlistName As String, ByVal file As String)
            _Name = playlistName
            FilePath = file
        End Sub

        Private Sub Save()
            If FilePath Is Nothing Then Return
            Dim lines As New List(Of String) From {"#EXTM3U"}
            For Each m As Media In Items
                lines.Add(m.Path)
            Next
            File.WriteAllLines(FilePath, lines)
        End Sub

        Public ReadOnly Property count As Integer Implements IWMPPlaylist.count
            Get
                Return Items.Count
            End Get
        End Property

        Public Property name As String Implements IWMPPlaylist.name
            Get
                Return _Name
            End Get
            Set(ByVal value As String)
                If FilePath IsNot Nothing Then
                    Dim renamed As String = IO.Path.Combine(IO.Path.GetDirectoryName(FilePath), value & ".m3u")
                    File.Move(FilePath, renamed)
                    FilePath = renamed
                End If
                _Name = value
            End Set
        End Property

        Public ReadOnly Property attributeCount As Integer Implements IWMPPlaylist.attributeCount
            Get
                Return _Info.Count
            End Get
        End Property

        Public ReadOnly Property attributeName(ByVal lIndex As Integer) As String Implements IWMPPlaylist.attributeName
            Get
                Return _Info.Keys(lIndex)
            End Get
        End Property

        Public ReadOnly Property Item(ByVal lIndex As Integer) As IWMPMedia3 Implements IWMPPlaylist.Item
            Get
                Return Items(lIndex)
            End Get
        End Property

        Public Function getItemInfo(ByVal bstrName As String) As String Implements IWMPPlaylist.getItemInfo
            Dim value As String = Nothing
            If _Info.TryGetValue(bstrName, value) Then Return value
            Return ""
        End Function

        Public Sub setItemInfo(ByVal bstrName As String, ByVal bstrValue As String) Implements IWMPPlaylist.setItemInfo
            _Info(bstrName) = bstrValue
        End Sub

        Public Sub clear() Implements IWMPPlaylist.clear
            Items.Clear()
            Save()
        End Sub

        Public Sub insertItem(ByVal lIndex As Integer, ByVal pIWMPMedia As IWMPMedia3) Implements IWMPPlaylist.insertItem
            Items.Insert(lIndex, pIWMPMedia)
            Save()
        End Sub

        Public Sub appendItem(ByVal pIWMPMedia As IWMPMedia3) Implements IWMPPlaylist.appendItem
            Items.Add(pIWMPMedia)
            Save()
        End Sub

        Public Sub removeItem(ByVal pIWMPMedia As IWMPMedia3) Implements IWMPPlaylist.removeItem
            Items.Remove(pIWMPMedia)
            Save()
        End Sub

        Public Sub moveItem(ByVal lIndexOld As Integer, ByVal lIndexNew As Integer) Implements IWMPPlaylist.moveItem
            Dim m As IWMPMedia3 = Items(lIndexOld)
            Items.RemoveAt(lIndexOld)
            Items.Insert(lIndexNew, m)
            Save()
        End Sub
    End Class

    Friend Class PlaylistArray
        Implements IWMPPlaylistArray

        Private ReadOnly _Lists As List(Of IWMPPlaylist)

        Public Sub New(ByVal lists As List(Of IWMPPlaylist))
            _Lists = lists
        End Sub

        Public ReadOnly Property count As Integer Implements IWMPPlaylistArray.count
            Get
                Return _Lists.Count
            End Get
        End Property

        Public Function Item(ByVal lIndex As Integer) As IWMPPlaylist Implements IWMPPlaylistArray.Item
            Return _Lists(lIndex)
        End Function
    End Class

    ''' <summary>
    ''' The library of the media folder: one Media per audio file (listed by path) and per .m3u
    ''' playlist. Refresh adds new files and drops removed ones; files already read keep their Media
    ''' object.
    ''' </summary>
    Friend Class MediaFolder
        Implements IWMPMediaCollection, IWMPPlaylistCollection

        Private Shared ReadOnly AudioExtensions As String() = {".mp3", ".wma", ".wav", ".m4a", ".aac", ".flac", ".ogg", ".aif", ".aiff"}
        Private Shared _Current As MediaFolder

        Private ReadOnly _Folder As String
        Private ReadOnly _Media As New SortedDictionary(Of String, Media)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly _Playlists As New Dictionary(Of String, Playlist)(StringComparer.OrdinalIgnoreCase)

        Private Sub New(ByVal folder As String)
            _Folder = folder
        End Sub

        ''' <summary>
        ''' The library of the folder the setting names now; a changed setting starts a new library.
        ''' </summary>
        Public Shared ReadOnly Property Current As MediaFolder
            Get
                Dim folder As String = System.Configuration.ConfigurationManager.AppSettings("WMPMediaFolder")
                If String.IsNullOrEmpty(folder) Then folder = Environment.GetFolderPath(Environment.SpecialFolder.MyMusic)
                folder = Path.GetFullPath(folder)
                SyncLock GetType(MediaFolder)
                    If _Current Is Nothing OrElse Not String.Equals(_Current._Folder, folder, StringComparison.Ordinal) Then
                        _Current = New MediaFolder(folder)
                    End If
                    Return _Current
                End SyncLock
            End Get
        End Property

        Private Shared Function MakeID(ByVal text As String) As String
            Using md5 As MD5 = MD5.Create()
                Return New Guid(md5.ComputeHash(Encoding.UTF8.GetBytes(text.ToLowerInvariant()))).ToString("B").ToUpperInvariant()
            End Using
        End Function

        Public Sub Refresh()
            SyncLock Me
                Dim files As String() = If(Directory.Exists(_Folder), Directory.GetFiles(_Folder, "*", SearchOption.AllDirectories), New String() {})
                Dim audio = files.Where(Function(f) AudioExtensions.Contains(Path.GetExtension(f).ToLowerInvariant())).ToList()
                For Each gone In _Media.Keys.Where(Function(k) Not audio.Contains(k, StringComparer.OrdinalIgnoreCase)).ToList()
                    _Media.Remove(gone)
                Next
                For Each f In audio
                    If Not _Media.ContainsKey(f) Then
                        Dim m As Media = ReadAudioFile(f)
                        If m IsNot Nothing Then _Media.Add(f, m)
                    End If
                Next
                _Playlists.Clear()
                For Each f In files.Where(Function(x) Path.GetExtension(x).Equals(".m3u", StringComparison.OrdinalIgnoreCase))
                    _Playlists.Add(f, ReadPlaylistFile(f))
                Next
            End SyncLock
        End Sub

        Private Shared Function ReadAudioFile(ByVal file As String) As Media
            Dim tagFile As TagLib.File
            Try
                tagFile = TagLib.File.Create(file)
            Catch ex As Exception
                ' a file that is not a readable audio file is left out of the library, as the
                ' player does
                Return Nothing
            End Try
            Using tagFile
                Dim tag As TagLib.Tag = tagFile.Tag
                Dim m As New Media(Path.GetFullPath(file))
                Dim title As String = If(String.IsNullOrEmpty(tag.Title), Path.GetFileNameWithoutExtension(file), tag.Title)
                m.SetAttribute("MediaType", "audio")
                m.SetAttribute("Title", title)
                ' the path as the player gives it, with backslashes (Mono maps them with MONO_IOMAP=all)
                m.SetAttribute("SourceURL", m.Path.Replace("/"c, "\"c))
                m.SetAttribute("TrackingID", MakeID(m.Path))
                m.SetAttribute("Duration", tagFile.Properties.Duration.TotalSeconds.ToString("0.###", Globalization.CultureInfo.InvariantCulture))
                m.SetAttribute("Author", tag.Performers)
                m.SetAttribute("WM/AlbumArtist", tag.AlbumArtists)
                m.SetAttribute("WM/AlbumTitle", tag.Album)
                m.SetAttribute("WM/Composer", tag.Composers)
                m.SetAttribute("WM/Conductor", tag.Conductor)
                m.SetAttribute("WM/Genre", tag.Genres)
                m.SetAttribute("WM/TrackNumber", If(tag.Track > 0, CStr(tag.Track), ""))
                m.SetAttribute("ReleaseDateYear", If(tag.Year > 0, CStr(tag.Year), ""))
                m.SetAttribute("Is_Protected", "False")
                If Not String.IsNullOrEmpty(tag.Album) Then
                    ' one album: the same album title by the same album artist
                    Dim albumID As String = If(tag.FirstAlbumArtist, If(tag.FirstPerformer, "")) & tag.Album
                    m.SetAttribute("AlbumID", albumID)
                    m.SetAttribute("WM/WMCollectionID", MakeID(albumID))
                End If
                Return m
            End Using
        End Function

        Private Function ReadPlaylistFile(ByVal file As String) As Playlist
            Dim pl As New Playlist(Path.GetFileNameWithoutExtension(file), file)
            For Each line As String In IO.File.ReadAllLines(file)
                Dim entry As String = line.Trim()
                If entry.Length = 0 OrElse entry.StartsWith("#") Then Continue For
                If Not Path.IsPathRooted(entry) Then entry = Path.Combine(Path.GetDirectoryName(file), entry)
                Dim m As Media = Nothing
                If _Media.TryGetValue(Path.GetFullPath(entry), m) Then pl.Items.Add(m)
            Next
            Return pl
        End Function

        Private Function PlaylistMedia(ByVal pl As Playlist) As Media
            Dim m As New Media(pl.FilePath)
            m.SetAttribute("MediaType", "playlist")
            m.SetAttribute("Title", pl.name)
            m.SetAttribute("MediaContentTypes", "")
            m.SetAttribute("SourceURL", pl.FilePath)
            Return m
        End Function

        Public Function getByAttribute(ByVal bstrAttribute As String, ByVal bstrValue As String) As IWMPPlaylist Implements IWMPMediaCollection.getByAttribute
            Dim result As New Playlist(bstrValue, Nothing)
            SyncLock Me
                Dim all As IEnumerable(Of Media) = _Media.Values.Concat(_Playlists.Values.Select(Function(p) PlaylistMedia(p)))
                For Each m As Media In all
                    For i As Integer = 0 To m.getAttributeCountByType(bstrAttribute, "") - 1
                        If String.Equals(CStr(m.getItemInfoByType(bstrAttribute, "", i)), bstrValue, StringComparison.OrdinalIgnoreCase) Then
                            result.Items.Add(m)
                            Exit For
                        End If
                    Next
                Next
            End SyncLock
            Return result
        End Function

        Public Function getByName(ByVal bstrName As String) As IWMPPlaylistArray Implements IWMPPlaylistCollection.getByName
            SyncLock Me
                Return New PlaylistArray(_Playlists.Values.Where(Function(p) String.Equals(p.name, bstrName, StringComparison.OrdinalIgnoreCase)).Cast(Of IWMPPlaylist).ToList())
            End SyncLock
        End Function

        Public Function newPlaylist(ByVal bstrName As String) As IWMPPlaylist Implements IWMPPlaylistCollection.newPlaylist
            Dim file As String = Path.Combine(_Folder, bstrName & ".m3u")
            Directory.CreateDirectory(_Folder)
            IO.File.WriteAllText(file, "#EXTM3U" & Environment.NewLine)
            Dim pl As New Playlist(bstrName, file)
            SyncLock Me
                _Playlists(file) = pl
            End SyncLock
            Return pl
        End Function

        Public Sub remove(ByVal pItem As IWMPPlaylist) Implements IWMPPlaylistCollection.remove
            Dim pl As Playlist = DirectCast(pItem, Playlist)
            SyncLock Me
                _Playlists.Remove(pl.FilePath)
            End SyncLock
            If IO.File.Exists(pl.FilePath) Then IO.File.Delete(pl.FilePath)
        End Sub
    End Class

End Namespace

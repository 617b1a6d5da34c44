' Keeps one index of saved playlists, keyed by playlist ID and shared by every instance. The first
' constructor call fills it from the root attributes of the .ctp XML files in the all-users
' application data Playlists folder. CreatePlaylist finds the media-player source routed to a
' zone, writes that source's current music selections to a file and registers the header. Update
' and Delete change the index, and Delete also removes the file. Each of these changes raises the
' shared change event. GetPlaylistSelections reads a file again to rebuild its selections and
' refresh the header, and PlayLanraLorPlaylist2 passes them to a player with the saved shuffle and
' repeat settings.
Imports Devices
Imports Devices.AVMatrixSwitch
Imports System.IO.StreamWriter
Imports System.Timers
Imports System.Collections.Generic
Imports Remote
Imports System.Xml


Public Class CTPlaylists

    'Each Playlist file holds a bunch of pointers to MediaLibrary entries.

    'Each playlist file contains a header (Playlist ID [GUID], name, shuffle, repeat, dynamic)
    'The key from the SortedList for each playlist will be the Playlist ID

    Private Shared PlaylistPath As String = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Playlists"

    ''' <summary>
    ''' Stays Nothing until the first constructor runs. Because it is Shared, every instance reads
    ''' and changes the same entries.
    ''' </summary>
    Private Shared playlists As SortedList(Of String, CTPlaylistInfo)

    ''' <summary>
    ''' Declared Shared, so one handler receives the changes made through any instance.
    ''' </summary>
    Public Shared Event NotifyCTPlaylistChanged(ByVal Change As CTPlaylistChangedEnum)

    Public Sub New()
        ' Only the first instance scans the folder. Later instances reuse the list, so files added
        ' to disk afterwards enter the index only through CreatePlaylist.
        If playlists Is Nothing Then
            playlists = New SortedList(Of String, CTPlaylistInfo)()

            ' A missing folder is created and the index starts empty.
            If (IO.Directory.Exists(PlaylistPath) = False) Then
                IO.Directory.CreateDirectory(PlaylistPath)
            Else
                ' GetFiles with only a pattern searches the top folder and skips subfolders.
                Dim files() As String = IO.Directory.GetFiles(PlaylistPath, "*.ctp")
                For i = 0 To files.Length - 1
                    Dim tmp As String = files(i)
                    Dim hdr As CTPlaylistInfo = GetPlaylistHeader(tmp)
                    ' Files that fail to load or lack an ID or Name give Nothing and are left out.
                    If hdr Is Nothing = False Then
                        ' The key is the ID attribute inside the file, not the file name.
                        ' SortedList.Add throws ArgumentException if two files carry the same ID.
                        playlists.Add(hdr.PlaylistID, hdr)
                    End If
                Next

            End If
        End If

    End Sub


    ''' <summary>
    ''' Returns the header from a playlist file's root attributes, or Nothing when the file cannot
    ''' be loaded or parsed or has no usable root.
    ''' </summary>
    Private Function GetPlaylistHeader(Path As String) As CTPlaylistInfo
        Try
            Dim doc As New Xml.XmlDocument
            ' With no resolver, the load fetches no external DTDs or entities.
            doc.XmlResolver = Nothing
            doc.Load(Path)
            ' Only top-level nodes are checked, so the XML declaration is skipped and the root
            ' element must be named LanraLorPlaylist.
            For Each e As Xml.XmlNode In doc.ChildNodes
                If e.Name.CompareTo("LanraLorPlaylist") = 0 Then
                    Dim hdr As New CTPlaylistInfo
                    For Each attr As Xml.XmlAttribute In e.Attributes
                        Select Case attr.Name
                            Case "ID"
                                hdr.PlaylistID = attr.Value
                            Case "Name"
                                hdr.Name = attr.Value
                            Case "Shuffle"
                                hdr.ShuffleMode = attr.Value
                            Case "Repeat"
                                ' Both boolean text and the numeric text that CreatePlaylist
                                ' writes are accepted here. For example, "True" maps to RepeatOn,
                                ' and "1" goes through Case Else, where it is converted to the
                                ' enum value 1. Text that cannot convert throws, and the Catch
                                ' then skips the file.
                                Select Case attr.Value.ToLower
                                    Case "false"
                                        hdr.RepeatMode = RepeatModeEnum.RepeatOff
                                    Case "true"
                                        hdr.RepeatMode = RepeatModeEnum.RepeatOn
                                    Case Else
                                        hdr.RepeatMode = attr.Value
                                End Select
                            Case "Dynamic"
                                hdr.Dynamic = attr.Value
                        End Select
                    Next
                    ' ID and Name are required. Shuffle, Repeat and Dynamic may be missing and
                    ' then keep their defaults.
                    If hdr.PlaylistID Is Nothing = False And hdr.Name Is Nothing = False Then
                        Return hdr
                    End If
                End If
            Next
        Catch ex As Exception

        End Try

        ' Reached on any exception, or when the root is not LanraLorPlaylist or lacks an ID or
        ' Name.
        Return Nothing
    End Function


    'Returns a list of LanraLor Playlists, sorted alphabetically by Name, NULL if there are none
    Public Function GetLanraLorPlaylists() As List(Of CTPlaylistInfo)

        ' When the index is empty the result is Nothing rather than an empty list, so callers must
        ' check for it.
        Dim playlist As List(Of CTPlaylistInfo) = Nothing

        If playlists.Count > 0 Then
            playlist = New List(Of CTPlaylistInfo)
            For Each entry In playlists.Values
                playlist.Add(entry)
            Next

            ' Only this copy is sorted by name. The index itself stays ordered by ID.
            playlist.Sort(New CTPlayListInfoComparer())
        End If

        Return playlist

    End Function

    Public Function LanraLorPlaylistCount() As Integer
        Return playlists.Count
    End Function

    ''' <summary>
    ''' Replaces the in-memory header only when its ID is already indexed. Unknown IDs are ignored
    ''' and raise no event. The file is not rewritten, so the change lasts only until CreatePlaylist
    ''' saves the playlist again or the index is rebuilt.
    ''' </summary>
    Public Sub UpdateLanraLorPlaylistInfo(ByVal Info As CTPlaylistInfo)

        If playlists.ContainsKey(Info.PlaylistID) Then
            playlists.Remove(Info.PlaylistID)
            playlists.Add(Info.PlaylistID, Info)
            RaiseEvent NotifyCTPlaylistChanged(CTPlaylistChangedEnum.Updated)
        End If
        
    End Sub

    ''' <summary>
    ''' The file name is rebuilt from the ID, so it matches only files saved as ID.ctp by
    ''' CreatePlaylist.
    ''' </summary>
    Public Sub DeleteLanraLorPlaylist(ByVal Info As CTPlaylistInfo)
        If playlists.ContainsKey(Info.PlaylistID) Then
            playlists.Remove(Info.PlaylistID)
            If IO.File.Exists(PlaylistPath & "\" & Info.PlaylistID & ".ctp") Then
                IO.File.Delete(PlaylistPath & "\" & Info.PlaylistID & ".ctp")
            End If
            RaiseEvent NotifyCTPlaylistChanged(CTPlaylistChangedEnum.Removed)
        End If
    End Sub

    'Creates the playlist from the given ZoneID and Playlist Info (ID, Shuffle Mode, Repeat Mode),
    'assigning it to or overwriting an existing playlist with the same id if it exists.
    'Returns false if unable to create the playlist
    Public Function CreatePlaylist(ByVal ZoneID As Integer, ByVal Info As CTPlaylistInfo) As Boolean

        Dim folderPath As String = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Playlists"
        Dim fpath As String = Nothing
        Dim fs As IO.StreamWriter = Nothing

        Try
            ' Resolves the zone to the source currently routed to it. Nothing means there is no
            ' matrix or the lookup failed, and the method then returns False.
            Dim src As AVSource = GetSourceByZoneID(ZoneID)

            If Not src Is Nothing Then

                ' Exit Try jumps past the whole block to Return False.
                If Not src.IsMediaPlayerDevice() Then
                    ' We can only do this if the source is an AVSource_AudioPlayer
                    Exit Try
                End If

                ' The new GUID is written back into Info, so the caller sees the ID that was
                ' assigned.
                If Info.PlaylistID Is Nothing Then
                    Info.PlaylistID = Guid.NewGuid.ToString
                End If

                fpath = folderPath & "\" & Info.PlaylistID & ".ctp"
                ' CreateText overwrites any file with the same ID, which is how an existing
                ' playlist is replaced.
                fs = IO.File.CreateText(fpath)

                If Not fs Is Nothing Then
                    Dim writer As New Xml.XmlTextWriter(fs)
                    writer.Formatting = Xml.Formatting.Indented
                    writer.Indentation = 2
                    writer.QuoteChar = """"c

                    ' Writes an XML declaration marked standalone="yes".
                    writer.WriteStartDocument(True)
                    writer.WriteStartElement("LanraLorPlaylist")
                    writer.WriteAttributeString("ID", Info.PlaylistID)
                    writer.WriteAttributeString("Name", Info.Name)
                    writer.WriteAttributeString("Shuffle", Info.ShuffleMode)
                    ' The enum is converted to its numeric text, which GetPlaylistHeader reads
                    ' back through its Case Else branch.
                    writer.WriteAttributeString("Repeat", Info.RepeatMode)
                    writer.WriteAttributeString("Dynamic", Info.Dynamic)
                    ' The cast requires the source to really be an AVSource_AudioPlayer. Otherwise
                    ' InvalidCastException goes to the Catch.
                    Dim audiosrc As AVSource_AudioPlayer = DirectCast(src, AVSource_AudioPlayer)
                    For Each selection As MediaLibrarySelection In audiosrc.Player.GetMusicSelections()
                        ' Internet radio entries are saved only when they have a StationID, and
                        ' they carry just the station and none of the descriptive fields.
                        If selection.MediaType = MediaItemTypeEnum.iNetRadio Then
                            If Not selection.StationID Is Nothing Then
                                writer.WriteStartElement("Selection")
                                writer.WriteAttributeString("LibID", selection.MediaLibraryID)
                                writer.WriteAttributeString("MediaType", selection.MediaType)
                                writer.WriteAttributeString("SelectionType", selection.SelectionType)
                                writer.WriteElementString("StationID", selection.StationID)
                                writer.WriteEndElement()
                            End If

                        Else
                            Dim isItemType As Integer
                            ' Songs and tracks are saved by item ID or index as well; every
                            ' selection is saved with its descriptive fields.
                            Select Case selection.SelectionType
                                Case MediaLibrarySelectionEnum.ByItem, MediaLibrarySelectionEnum.ByItemDetail
                                    ' Save ItemID if it's one of these types
                                    isItemType = 1
                                Case Else
                                    isItemType = 0
                            End Select
                            writer.WriteStartElement("Selection")
                            writer.WriteAttributeString("LibID", selection.MediaLibraryID)
                            writer.WriteAttributeString("MediaType", selection.MediaType)
                            writer.WriteAttributeString("SelectionType", selection.SelectionType)
                            ' The Integer flag counts as True when it is non-zero.
                            If isItemType Then
                                If Not selection.ItemID Is Nothing Then
                                    writer.WriteElementString("MediaID", selection.ItemID)
                                Else
                                    ' Without an ItemID the position is saved instead. For
                                    ' example, a ByItem selection with ItemIndex 5 writes an Index
                                    ' element of 5.
                                    writer.WriteElementString("Index", selection.ItemIndex)
                                End If
                            End If
                            If Not selection.Artist Is Nothing Then
                                writer.WriteElementString("Artist", selection.Artist)
                            End If
                            If Not selection.Album Is Nothing Then
                                writer.WriteElementString("Album", selection.Album)
                            End If
                            If Not selection.Genre Is Nothing Then
                                writer.WriteElementString("Genre", selection.Genre)
                            End If
                            If Not selection.Playlist Is Nothing Then
                                writer.WriteElementString("Playlist", selection.Playlist)
                            End If
                            If Not selection.Filter Is Nothing Then
                                writer.WriteElementString("Filter", selection.Filter)
                            End If
                            writer.WriteEndElement()
                        End If
                    Next
                    writer.WriteEndElement()
                    writer.WriteEndDocument()
                    ' Closing the writer also flushes and closes the StreamWriter under it.
                    ' Clearing fs then keeps the Catch from deleting the finished file.
                    writer.Close()
                    fs = Nothing

                    ' An overwritten playlist replaces its index entry but still raises Added.
                    If playlists.ContainsKey(Info.PlaylistID) Then
                        playlists.Remove(Info.PlaylistID)
                    End If
                    playlists.Add(Info.PlaylistID, Info)

                    RaiseEvent NotifyCTPlaylistChanged(CTPlaylistChangedEnum.Added)
                    Return True
                Else
                    Debug.WriteLine("CreatePlaylist(): Error creating playlist file")
                End If
            End If
        Catch ex As Exception
            ' A file that was opened and only partly written is removed, and any failure to delete
            ' it is ignored. If the error came before the file was opened, nothing is deleted.
            If Not fs Is Nothing Then
                fs.Dispose()
                Try
                    IO.File.Delete(fpath)
                Catch
                End Try
            End If
        End Try
        Return False

    End Function


    ''' <summary>
    ''' Reads the in-memory index only and never opens the file.
    ''' </summary>
    Public Function GetPlaylistNameByID(ByVal ID As String) As String
        If playlists.ContainsKey(ID) Then
            Return playlists(ID).Name
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Fills Info in place from the file's root attributes, so callers can read its shuffle and
    ''' repeat settings afterwards. The index entry is not touched. Returns Nothing when the ID is
    ''' not indexed, the file is missing or the root does not match. Returns an empty list when the
    ''' root has no children.
    ''' </summary>
    Public Function GetPlaylistSelections(ByVal Info As CTPlaylistInfo) As List(Of MediaLibrarySelection)
        Dim xmlDoc As New Xml.XmlDocument
        Dim selections As List(Of MediaLibrarySelection) = Nothing

        Try
            
            If playlists.ContainsKey(Info.PlaylistID) Then
                If (IO.File.Exists(PlaylistPath & "\" & Info.PlaylistID & ".ctp")) Then
                    xmlDoc.XmlResolver = Nothing
                    xmlDoc.Load(PlaylistPath & "\" & Info.PlaylistID & ".ctp")
                    For Each e As Xml.XmlNode In xmlDoc.ChildNodes
                        ' Skips the XML declaration and any other non-element top-level node.
                        If e.NodeType = Xml.XmlNodeType.Element Then
                            If e.Name.CompareTo("LanraLorPlaylist") = 0 Then
                                selections = New List(Of MediaLibrarySelection)
                                For Each attr As Xml.XmlAttribute In e.Attributes
                                    Select Case attr.Name
                                        Case "Name"
                                            Info.Name = attr.Value
                                        Case "ID"
                                            Info.PlaylistID = attr.Value
                                        Case "Shuffle"
                                            Info.ShuffleMode = attr.Value
                                        Case "Repeat"
                                            ' Here an unreadable Repeat value falls back to
                                            ' RepeatOff instead of failing the whole read.
                                            Try
                                                Select Case attr.Value.ToLower
                                                    Case "false"
                                                        Info.RepeatMode = RepeatModeEnum.RepeatOff
                                                    Case "true"
                                                        Info.RepeatMode = RepeatModeEnum.RepeatOn
                                                    Case Else
                                                        Info.RepeatMode = attr.Value
                                                End Select
                                            Catch ex As Exception
                                                Info.RepeatMode = RepeatModeEnum.RepeatOff
                                            End Try
                                        Case "Dynamic"
                                            Info.Dynamic = attr.Value
                                    End Select
                                Next

                                ' Each child of the root becomes one selection, filled from its
                                ' attributes and then from its child elements.
                                For Each selchild As Xml.XmlNode In e.ChildNodes
                                    Dim sel As New MediaLibrarySelection
                                    For Each selattr As Xml.XmlAttribute In selchild.Attributes
                                        Select Case selattr.Name
                                            Case "LibID"
                                                sel.MediaLibraryID = selattr.Value
                                            Case "MediaType"
                                                sel.MediaType = selattr.Value
                                            Case "SelectionType"
                                                sel.SelectionType = selattr.Value
                                        End Select
                                    Next

                                    ' Child elements are matched by name, and names not listed are
                                    ' ignored.
                                    For Each code As Xml.XmlElement In selchild.ChildNodes
                                        Select Case code.Name
                                            Case "MediaID"
                                                ' Single item
                                                sel.ItemID = code.InnerText
                                            Case "Album"
                                                sel.Album = code.InnerText
                                            Case "Artist"
                                                sel.Artist = code.InnerText
                                            Case "Genre"
                                                sel.Genre = code.InnerText
                                            Case "Filter"
                                                sel.Filter = code.InnerText
                                            Case "Index"
                                                sel.ItemIndex = code.InnerText
                                            Case "Playlist"
                                                sel.Playlist = code.InnerText
                                            Case "StationID"
                                                sel.StationID = code.InnerText
                                        End Select
                                    Next
                                    ' A selection is added even when none of its fields were
                                    ' recognised.
                                    selections.Add(sel)
                                Next
                            End If
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            ' The list is created before the children are parsed, so an error part way through
            ' returns the selections read so far.
            Debug.WriteLine("Error in GetPlaylistSelections(): " & ex.Message & vbNewLine & ex.StackTrace)
        End Try
        Return selections
    End Function

    ''' <summary>
    ''' Only reads the playlist's selections and returns them. No player is changed here, and
    ''' Nothing means the playlist could not be read.
    ''' </summary>
    Public Function PlayLanraLorPlaylist(ByVal playlistID As String) As List(Of MediaLibrarySelection)
        Dim Info As New CTPlaylistInfo
        Try

            Info.PlaylistID = playlistID
            Return GetPlaylistSelections(Info)

        Catch ex As Exception
            Debug.WriteLine("Error in CTPlaylists:LoadPlaylistSelections(): " & ex.Message & ex.StackTrace)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Loads the playlist onto the given source's now-playing list and returns the count from
    ''' AddToNowPlayingList. Return Nothing in an Integer function gives 0. So the result is 0 when
    ''' the source is not a media player, the playlist is missing or empty, or an exception occurs.
    ''' </summary>
    Public Function PlayLanraLorPlaylist2(ByVal SourceID As Integer, playlistID As String, AddToQueue As AddToQueueEnum) As Integer
        Dim xmlDoc As New Xml.XmlDocument
        Dim selections As List(Of MediaLibrarySelection) = Nothing
        Dim Info As New CTPlaylistInfo

        Try
            ' The source is looked up directly by index, unlike CreatePlaylist, which goes through
            ' a zone.
            Dim Source As AVMatrixSwitch.AVSource = AVMatrixSwitch.CurrentMatrix.Matrix.Sources(SourceID)

            If Source.IsMediaPlayerDevice Then

                Info.PlaylistID = playlistID
                ' This call also loads the saved shuffle and repeat settings into Info, which are
                ' applied below.
                selections = GetPlaylistSelections(Info)
                If Not selections Is Nothing Then
                    If selections.Count > 0 Then
                        ' Implicit narrowing conversion, which throws into the Catch if the source
                        ' is another type.
                        Dim player As Devices.AVMatrixSwitch.AVSource_AudioPlayer = Source
                        player.Shuffle.Value = Info.ShuffleMode
                        player.RepeatEx.Value = Info.RepeatMode
                        Return player.Player.AddToNowPlayingList(selections, AddToQueue, True)
                    End If
                End If
            End If

        Catch ex As Exception
            Debug.WriteLine("Error in CTPlaylists:LoadPlaylistSelections(): " & ex.Message & ex.StackTrace)
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' The zone's Source value is used as an index into Sources. Any failure, such as an index out
    ''' of range, returns Nothing.
    ''' </summary>
    Private Function GetSourceByZoneID(ByVal ZoneID As Integer) As AVSource
        Try
            If Not CurrentMatrix.Matrix Is Nothing Then
                Dim idx As Integer = CurrentMatrix.Matrix.Zones(ZoneID).Source.Value
                Return CurrentMatrix.Matrix.Sources(idx)
            End If
        Catch ex As Exception

        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Builds a KeyValueElem from the two strings.
    ''' </summary>
    Private Function CreateKeyValueElem(ByVal Key As String, ByVal Value As String) As KeyValueElem
        Dim elem As New KeyValueElem()
        elem.Key = Key
        elem.Value = Value
        Return elem
    End Function

End Class

Public Class CTPlayListInfoComparer
    Implements IComparer(Of CTPlaylistInfo)

    ' Playlists are listed by name, ignoring case.
    Public Function Compare(ByVal x As CTPlaylistInfo, ByVal y As CTPlaylistInfo) As Integer Implements IComparer(Of CTPlaylistInfo).Compare
        ' Passing True makes the comparison ignore case, and String.Compare places a Nothing name
        ' before any other name.
        Return String.Compare(x.Name, y.Name, True)
    End Function
End Class

' Two remotable classes expose radio tuning and a station library to remote clients, each deriving
' from MarshalByRefObject so calls run in this process against live objects. Each class keeps its
' own shared matrix field, which starts as Nothing and is filled only when the current matrix
' raises NotifyMatrixChanged; each constructor subscribes to that event. Until then, every source
' lookup yields Nothing. RemoteTuner turns a source ID into a tuner source and forwards scan, seek
' and tune commands to it, and builds station details from the source's live properties plus the
' global radio database. RemoteRadioPlayer maps a source to a media type, pages through
' categories, stations and favorites from that database, cycles through them, and plays a station
' by tuning a tuner or queuing it on a WMP source.
Imports System.ComponentModel
Imports Remote
Imports LanraLor.RemoteObjects.RemoteRadioPlayer
Imports Devices

Imports System.Configuration
Imports System.Drawing.Imaging
Imports BelnoVio
Public Class RemoteTuner
    Inherits MarshalByRefObject
    Implements Remote.iTuner
    ''' <summary>
    ''' Shared by all RemoteTuner instances and written only by NotifyMatrixChangedHandler, so every
    ''' instance sees the most recently announced matrix.
    ''' </summary>
    Private Shared matrix As Devices.AVMatrixSwitch.AVMatrixSwitchBase

    ''' <summary>
    ''' The handler is Shared, so AddressOf gives an equal delegate on every construction. Removing
    ''' it before adding it keeps one subscription, however many instances are created.
    ''' </summary>
    Public Sub New()
        RemoveHandler AVMatrixSwitch.CurrentMatrix.NotifyMatrixChanged, AddressOf NotifyMatrixChangedHandler
        AddHandler AVMatrixSwitch.CurrentMatrix.NotifyMatrixChanged, AddressOf NotifyMatrixChangedHandler
    End Sub
    ''' <summary>
    ''' The sender becomes the matrix that every later GetSource call in this class indexes.
    ''' </summary>
    Public Shared Sub NotifyMatrixChangedHandler(ByVal sender As AVMatrixSwitch.AVMatrixSwitchBase, ByVal e As System.EventArgs)
        matrix = sender
    End Sub


    ''' <summary>
    ''' Every failure is caught here and written to debug output, and the method then returns
    ''' Nothing. Failures include a matrix that is not yet set, a source that is not a tuner, or an
    ''' indexing error from a bad ID. The two Throw statements only route a message into that Catch,
    ''' so callers just test the result for Nothing.
    ''' </summary>
    Private Function GetSource(ByVal sourceID As Integer) As Devices.AVMatrixSwitch.AVSource_Tuner
        Try
            If Not matrix Is Nothing Then
                If matrix.Sources(sourceID).IsTunerDevice Then Return DirectCast(matrix.Sources(sourceID), Devices.AVMatrixSwitch.AVSource_Tuner)
                Throw New Exception("Unexpected Source Type: " & matrix.Sources(sourceID).SourceType.Value)
            Else
                Throw New Exception("matrix in GetSource has not been initialized.")
            End If


        Catch ex1 As Exception
            Debug.WriteLine(ex1.Message)
        End Try

        Return Nothing
    End Function


    ''' <summary>
    ''' Returns Nothing when the ID does not resolve to a tuner source. The source's type value is
    ''' converted to SourceTypeEnum to look up the capabilities for that kind of tuner.
    ''' </summary>
    Public Function TunerGetInfo(ByVal SourceID As Integer) As Remote.TunerInfo Implements iTuner.TunerGetInfo
        Dim Info As Remote.TunerInfo = Nothing

        Dim source As AVMatrixSwitch.AVSource_Tuner = GetSource(SourceID)

        If Not source Is Nothing Then

            Info = New Remote.TunerInfo

            With Info
                .Capabilities = AVMatrixSwitch.AVSource_Tuner.TunerCapabilities(CType(source.SourceType.Value, SourceTypeEnum))
                .Type = source.TunerTypesConfigured()
            End With

        End If

        Return Info

    End Function


    ''' <summary>
    ''' Returns Nothing before the application reports itself initialized, or when the source is not
    ''' a tuner. Otherwise the item is first filled from the source's live properties and then
    ''' refined from the radio database when a matching station is found.
    ''' </summary>
    Public Function TunerGetStationInfo(ByVal sourceID As Integer) As Remote.MediaItem Implements iTuner.TunerGetStationInfo
        Dim m As Remote.MediaItem = Nothing
        Dim StationInfo As RadioLibrary.Radio.RadioStation = Nothing

        If LanraLor.AppStatusNotification.NotifyAppStatus.AppInitialized Then

            Dim source As AVMatrixSwitch.AVSource_Tuner = GetSource(sourceID)

            If Not source Is Nothing Then

                m = New Remote.MediaItem
                With m
                    .Type = source.StationBand.Value

                    .Comment = source.StationChannelInfo.Value
                    .StationDescription = source.StationDescription.Value

                    .Album = source.StationAlbum.Value
                    .Artist = source.StationArtist.Value
                    .SongOrTitle = source.StationTitle.Value
                    .GenreOrCategory = source.StationCategory.Value
                    ' An empty category becomes "Other", the same text RemoteRadioPlayer gives new
                    ' stations.
                    If .GenreOrCategory.Length = 0 Then .GenreOrCategory = "Other"

                    ' The database lookup tries the setting first. The preset pair is used only
                    ' when there is no setting and both the bank and preset IDs are above zero, so
                    ' a preset ID of 0 skips the lookup.
                    If source.StationSetting.Value.Length > 0 Then

                        StationInfo = DirectCast(ApplicationGlobals.Globals.glbRadioDB, RadioLibrary.Radio.RadioDataBase).GetStationBySetting(.Type, source.StationSetting.Value)


                    ElseIf source.StationPresetBankID.Value > 0 And source.StationPresetID.Value > 0 Then

                        StationInfo = DirectCast(ApplicationGlobals.Globals.glbRadioDB, RadioLibrary.Radio.RadioDataBase).GetStationByPreset(.Type, source.StationPresetBankID.Value, source.StationPresetID.Value)

                    End If

                    ' A matched database station overrides the live description and category and
                    ' supplies the ID and favorite flag. Only a matched item is marked
                    ' FavoriteSelectable, because only a matched item has an ID that the favorite
                    ' calls can use.
                    If Not StationInfo Is Nothing Then

                        .StationSetting = source.StationSetting.Value

                        .StationDescription = StationInfo.Description
                        .StationID = StationInfo.StationID
                        .GenreOrCategory = StationInfo.Category

                        .IsFavorite = StationInfo.Favorite

                        .Features = Remote.MediaItemFeaturesEnum.FavoriteSelectable

                    ElseIf source.StationSetting.Value.Length > 0 Then

                        ' With no database match but a known setting, an empty description is
                        ' built from the band's enum member name, a colon and the setting. For
                        ' example, a setting of 98.5 gives the member name followed by ":98.5".
                        .StationSetting = source.StationSetting.Value

                        If .StationDescription.Length = 0 Then .StationDescription = [Enum].GetName(.Type.GetType, .Type) & ":" & .StationSetting

                    Else
                        ' With neither a match nor a setting, StationSetting holds a message for
                        ' display instead of a setting value.
                        .StationSetting = "No station information available"

                    End If


                End With
            End If

        End If

        Return m

    End Function


    ''' <summary>
    ''' Like the other tuner commands below, this resolves the source and does nothing when the ID
    ''' is not a tuner. Only start is passed on to the source.
    ''' </summary>
    Public Sub TunerScan(ByVal sourceID As Integer, ByVal up As Boolean, ByVal start As Boolean) Implements iTuner.TunerScan

        Dim source As AVMatrixSwitch.AVSource_Tuner = GetSource(sourceID)

        If Not source Is Nothing Then source.TunerScan(start)
    End Sub

    ''' <summary>
    ''' The direction flag goes straight to the source's seek.
    ''' </summary>
    Public Sub TunerSeek(ByVal sourceID As Integer, ByVal up As Boolean) Implements iTuner.TunerSeek

        Dim source As AVMatrixSwitch.AVSource_Tuner = GetSource(sourceID)

        If Not source Is Nothing Then source.TunerSeek(up)

    End Sub

    ''' <summary>
    ''' The station text is passed unchanged to TuneToStation, with no checking here.
    ''' </summary>
    Public Sub TunerTuneDirect(ByVal sourceID As Integer, ByVal station As String) Implements iTuner.TunerTuneDirect

        Dim source As AVMatrixSwitch.AVSource_Tuner = GetSource(sourceID)

        If Not source Is Nothing Then source.TuneToStation(station)

    End Sub

    ''' <summary>
    ''' Bank and preset IDs are forwarded as given, with no range check in this class.
    ''' </summary>
    Public Sub TunerTunePreset(ByVal sourceID As Integer, ByVal BankID As Integer, ByVal PresetID As Integer) Implements iTuner.TunerTunePreset

        Dim source As AVMatrixSwitch.AVSource_Tuner = GetSource(sourceID)

        If Not source Is Nothing Then source.TuneToPreset(BankID, PresetID)

    End Sub

    Public Sub TunerTuneStep(ByVal sourceID As Integer, ByVal Up As Boolean) Implements iTuner.TunerTuneStep

        Dim source As AVMatrixSwitch.AVSource_Tuner = GetSource(sourceID)

        If Not source Is Nothing Then source.TunerStep(Up)

    End Sub

End Class


''' <summary>
''' Exposes the radio station library to remote clients and plays its stations on matrix sources.
''' Every library call reads the global radio database, and favorites and new stations change the
''' shared StationEntries collection directly.
''' </summary>
Public Class RemoteRadioPlayer
    Inherits MarshalByRefObject
    Implements Remote.iRadioPlayer

    ''' <summary>
    ''' Shared, so subscribers hear about reloads caused through any instance. RefreshRadioLibrary
    ''' raises it.
    ''' </summary>
    Public Shared Event RadioLibraryChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    ''' <summary>
    ''' Separate from RemoteTuner's field but filled the same way, by this class's own handler.
    ''' </summary>
    Private Shared matrix As AVMatrixSwitch.AVMatrixSwitchBase

    Private Const FavStations As String = "Favorite Stations"
    Private Const AllStations As String = "All Stations"
    ''' <summary>
    ''' Category given to stations that AddStationToFavorites creates.
    ''' </summary>
    Private Const Other As String = "Other"
    ''' <summary>
    ''' One shared instance, created when the class is first used, serves SetFavorite2 for every
    ''' instance.
    ''' </summary>
    Private Shared svc2 As New SystemSvc

    Public Sub New()
        RemoveHandler AVMatrixSwitch.CurrentMatrix.NotifyMatrixChanged, AddressOf NotifyMatrixChangedHandler
        AddHandler AVMatrixSwitch.CurrentMatrix.NotifyMatrixChanged, AddressOf NotifyMatrixChangedHandler
    End Sub
    Public Shared Sub NotifyMatrixChangedHandler(ByVal sender As AVMatrixSwitch.AVMatrixSwitchBase, ByVal e As System.EventArgs)
        matrix = sender
    End Sub

    ''' <summary>
    ''' Unlike RemoteTuner's version, this returns a source of any type. An indexing failure is
    ''' logged and gives Nothing, the same as when no matrix is set.
    ''' </summary>
    Private Function GetSource(ByVal sourceID As Integer) As Devices.AVMatrixSwitch.AVSource

        Try
            If Not matrix Is Nothing Then
                Return matrix.Sources(sourceID)
            End If

        Catch ex1 As Exception
            Debug.WriteLine(ex1.Message)
        End Try

        Return Nothing
    End Function


    ''' <summary>
    ''' A known station ID only gets its Favorite flag set. An unknown ID creates and adds a new
    ''' favorite in category Other. If the global database is Nothing, Station stays Nothing and
    ''' CreateRadioLibraryItem returns Nothing to the caller.
    ''' </summary>
    Public Function AddStationToFavorites(ByVal radioType As Remote.MediaItemTypeEnum, ByVal stationID As String, ByVal stationSetting As String) As Remote.RadioLibraryItem Implements Remote.iRadioPlayer.AddStationToFavorites

        Dim Station As RadioLibrary.Radio.RadioStation = Nothing

        If Not ApplicationGlobals.Globals.glbRadioDB Is Nothing Then

            Station = RadioLibrary.Radio.RadioDataBase.StationEntries.FindByID(stationID)

            If Not Station Is Nothing Then

                Station.Favorite = True

            Else

                Station = New RadioLibrary.Radio.RadioStation

                With Station
                    .Category = Other
                    ' Only am gets an " AM" suffix; every other type, iNetRadio included, gets "
                    ' FM". For example, am with setting 1010 gives "1010 AM".
                    Select Case radioType
                        Case Remote.MediaItemTypeEnum.am
                            .Description = stationSetting & " AM"
                        Case Else
                            .Description = stationSetting & " FM"
                    End Select
                    .Favorite = True
                    .RadioType = radioType
                    ' iNetRadio stations are created without a Setting, matching
                    ' CreateRadioLibraryItem, which leaves Value unset for them.
                    If Not radioType = Remote.MediaItemTypeEnum.iNetRadio Then .Setting = stationSetting
                End With

                RadioLibrary.Radio.RadioDataBase.StationEntries.Add(Station)

            End If

        End If

        Return CreateRadioLibraryItem(Station)

    End Function

    ''' <summary>
    ''' Returns a page of at most NumberOfStations entries starting at startIndex, clipped to the
    ''' list's end. With 5 categories, start 3 and count 4, indexes 3 and 4 are returned and 5 and 6
    ''' are skipped. A start at or past the end gives an empty list. Nothing is returned only for an
    ''' unknown source type or a missing database.
    ''' </summary>
    Public Function GetCategories(ByVal SourceID As Integer, ByVal startIndex As Integer, ByVal NumberOfStations As Integer) As System.Collections.ArrayList Implements Remote.iRadioPlayer.GetCategories

        Dim tcat As ArrayList
        Dim radioType As Remote.MediaItemTypeEnum


        Dim index As Integer

        Dim RadioDB As RadioLibrary.Radio.RadioDataBase = DirectCast(ApplicationGlobals.Globals.glbRadioDB, RadioLibrary.Radio.RadioDataBase)

        Dim ReturnItems As New ArrayList

        radioType = GetRadioType(SourceID)

        If Not radioType = Remote.MediaItemTypeEnum.Unknown Then

            If Not RadioDB Is Nothing Then

                ' For an AM/FM tuner, radioType is the combined value AM Or FM, so the database
                ' receives a flag combination, not a single type.
                tcat = RadioDB.GetCategories(radioType)

                If tcat.Count > startIndex Then

                    For index = startIndex To startIndex + NumberOfStations - 1

                        If index < tcat.Count Then ReturnItems.Add(tcat(index))

                    Next

                End If

                Return ReturnItems

            End If

        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' The paging rules are the same as in GetCategories, applied to the favorite stations, with
    ''' each station converted to a library item.
    ''' </summary>
    Public Function GetFavoriteStations(ByVal SourceID As Integer, ByVal startIndex As Integer, ByVal NumberOfStations As Integer) As System.Collections.ArrayList Implements Remote.iRadioPlayer.GetFavoriteStations

        Dim index As Integer
        Dim RadioDB As RadioLibrary.Radio.RadioDataBase = DirectCast(ApplicationGlobals.Globals.glbRadioDB, RadioLibrary.Radio.RadioDataBase)
        Dim ReturnItems As New ArrayList
        Dim Stations As ArrayList
        Dim radioType As Remote.MediaItemTypeEnum


        radioType = GetRadioType(SourceID)
        If Not radioType = Remote.MediaItemTypeEnum.Unknown Then

            If Not RadioDB Is Nothing Then

                Stations = RadioDB.GetStationFavorites(radioType, True)

                If Stations.Count > startIndex Then

                    For index = startIndex To startIndex + NumberOfStations - 1

                        If index < Stations.Count Then ReturnItems.Add(CreateRadioLibraryItem(Stations(index)))

                    Next

                End If

                Return ReturnItems

            End If
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Shared paging helper for GetStations and GetStationsByCategory. It returns an empty list,
    ''' not Nothing, when the database is missing.
    ''' </summary>
    Private Function PrvGetStationsByCategory(ByVal type As Remote.MediaItemTypeEnum, ByVal category As String, ByVal startIndex As Integer, ByVal NumberOfStations As Integer) As System.Collections.ArrayList

        Dim RadioDB As RadioLibrary.Radio.RadioDataBase = DirectCast(ApplicationGlobals.Globals.glbRadioDB, RadioLibrary.Radio.RadioDataBase)
        Dim ReturnItems As New ArrayList
        Dim Stations As ArrayList


        Dim index As Integer

        If Not RadioDB Is Nothing Then

            Stations = RadioDB.GetStationsByCategory(type, category)

            If Stations.Count > startIndex Then

                For index = startIndex To startIndex + NumberOfStations - 1

                    If index < Stations.Count Then ReturnItems.Add(CreateRadioLibraryItem(Stations(index)))

                Next

            End If

        End If

        Return ReturnItems

    End Function

    ''' <summary>
    ''' Copies a database station into the remotable item type, and returns Nothing for a Nothing
    ''' station.
    ''' </summary>
    Public Function CreateRadioLibraryItem(ByVal station As RadioLibrary.Radio.RadioStation) As Remote.RadioLibraryItem

        Dim item As Remote.RadioLibraryItem = Nothing

        If Not station Is Nothing Then

            item = New Remote.RadioLibraryItem

            With station
                item.Category = .Category
                item.Description = .Description
                item.Favorite = .Favorite
                item.Hidden = .Hidden
                item.ID = .StationID
                item.Locked = .Master
                item.Deleted = .Deleted
                item.Type = .RadioType
                ' iNetRadio stations leave Value unset. Locked mirrors the station's Master flag.
                If Not .RadioType = Remote.MediaItemTypeEnum.iNetRadio Then item.Value = .Setting
            End With

        End If

        Return item

    End Function

    ''' <summary>
    ''' Passes Nothing as the category, leaving it to the database query to decide what a Nothing
    ''' category selects.
    ''' </summary>
    Public Function GetStations(ByVal SourceID As Integer, ByVal startIndex As Integer, ByVal NumberOfStations As Integer) As System.Collections.ArrayList Implements Remote.iRadioPlayer.GetStations
        Dim radioType As Remote.MediaItemTypeEnum

        radioType = GetRadioType(SourceID)

        If Not radioType = Remote.MediaItemTypeEnum.Unknown Then
            Return PrvGetStationsByCategory(radioType, Nothing, startIndex, NumberOfStations)
        End If

        Return Nothing
    End Function

    Public Function GetStationsByCategory(ByVal SourceID As Integer, ByVal category As String, ByVal startIndex As Integer, ByVal NumberOfStations As Integer) As System.Collections.ArrayList Implements Remote.iRadioPlayer.GetStationsByCategory

        Dim radioType As Remote.MediaItemTypeEnum

        radioType = GetRadioType(SourceID)

        If Not radioType = Remote.MediaItemTypeEnum.Unknown Then
            Return PrvGetStationsByCategory(radioType, category, startIndex, NumberOfStations)
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Does nothing when the database, the station or the matrix is missing. Sources is indexed
    ''' directly here, so a bad source ID raises to the remote caller instead of being logged as in
    ''' GetSource.
    ''' </summary>
    Public Sub PlayStation(ByVal sourceID As Integer, ByVal StationID As String) Implements Remote.iRadioPlayer.PlayStation

        Dim RadioDB As RadioLibrary.Radio.RadioDataBase = DirectCast(ApplicationGlobals.Globals.glbRadioDB, RadioLibrary.Radio.RadioDataBase)
        Dim Station As RadioLibrary.Radio.RadioStation

        If Not RadioDB Is Nothing Then

            Station = RadioLibrary.Radio.RadioDataBase.StationEntries.FindByID(StationID)

            If Not Station Is Nothing AndAlso Not matrix Is Nothing Then

                ' Tuner sources only tune am, fm, xm, sirius and itunes stations, and WMP
                ' sources only queue iNetRadio stations. Any other pairing, or any other source
                ' type, does nothing.
                If matrix.Sources(sourceID).IsTunerDevice Then

                    Select Case Station.RadioType
                        Case Remote.MediaItemTypeEnum.am, Remote.MediaItemTypeEnum.fm, _
                            Remote.MediaItemTypeEnum.xm, Remote.MediaItemTypeEnum.sirius, Remote.MediaItemTypeEnum.itunes
                            ' The tuner is given the station's stored Setting, not its ID.
                            DirectCast(matrix.Sources(sourceID), Devices.AVMatrixSwitch.AVSource_Tuner).TuneToStation(Station.Setting)
                    End Select

                ElseIf matrix.Sources(sourceID).IsWMPDevice Then

                    If Station.RadioType = Remote.MediaItemTypeEnum.iNetRadio Then
                        Dim msel As New Remote.MediaLibrarySelection
                        With msel
                            .MediaType = Remote.MediaItemTypeEnum.iNetRadio
                            .StationID = StationID
                        End With
                        ' The WMP player receives the StationID, not the setting.
                        DirectCast(matrix.Sources(sourceID), Devices.AVMatrixSwitch.AVSource_WMP).Player.AddToNowPlayingList(msel, False, True)
                    End If

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' An ID that is not found is ignored. Only the Favorite flag changes; the entry stays in
    ''' StationEntries.
    ''' </summary>
    Public Sub RemoveStationFromFavorites(ByVal stationID As String) Implements Remote.iRadioPlayer.RemoveStationFromFavorites

        Dim RadioDB As RadioLibrary.Radio.RadioDataBase = DirectCast(ApplicationGlobals.Globals.glbRadioDB, RadioLibrary.Radio.RadioDataBase)
        Dim Station As RadioLibrary.Radio.RadioStation

        If Not RadioDB Is Nothing Then

            Station = RadioLibrary.Radio.RadioDataBase.StationEntries.FindByID(stationID)

            If Not Station Is Nothing Then Station.Favorite = False

        End If

    End Sub

    ''' <summary>
    ''' Clearing the shared entries first means the load starts from an empty list. The event is
    ''' raised even when the database is Nothing, and then its sender is Nothing.
    ''' </summary>
    Public Sub RefreshRadioLibrary() Implements Remote.iRadioPlayer.RefreshRadioLibrary

        Dim RadioDB As RadioLibrary.Radio.RadioDataBase = DirectCast(ApplicationGlobals.Globals.glbRadioDB, RadioLibrary.Radio.RadioDataBase)

        If Not RadioDB Is Nothing Then

            RadioLibrary.Radio.RadioDataBase.StationEntries.Clear()
            RadioDB.Load()

        End If

        RaiseEvent RadioLibraryChanged(RadioDB, EventArgs.Empty)

    End Sub

    ''' <summary>
    ''' Tuner capabilities are checked in the order AM/FM, XM, Sirius, so a tuner with several of
    ''' them reports the first one. A tuner with none, and any other kind of source, gives Unknown.
    ''' Media player sources give iNetRadio, although PlayStation tests IsWMPDevice instead.
    ''' </summary>
    Private Function GetRadioType(ByVal sourceID As Integer) As Remote.MediaItemTypeEnum

        Dim source As AVMatrixSwitch.AVSource = GetSource(sourceID)

        If Not source Is Nothing Then

            If source.IsTunerDevice Then
                If DirectCast(source, AVMatrixSwitch.AVSource_Tuner).AMFM Then Return Remote.MediaItemTypeEnum.AM Or Remote.MediaItemTypeEnum.FM
                If DirectCast(source, AVMatrixSwitch.AVSource_Tuner).XM Then Return Remote.MediaItemTypeEnum.xm
                If DirectCast(source, AVMatrixSwitch.AVSource_Tuner).Sirius Then Return Remote.MediaItemTypeEnum.sirius
            ElseIf source.IsMediaPlayerDevice Then
                Return Remote.MediaItemTypeEnum.iNetRadio
            End If

        End If

        Return Remote.MediaItemTypeEnum.Unknown

    End Function


    ''' <summary>
    ''' The database is not checked for Nothing here. A category that is not in the list starts the
    ''' search at the first category itself, without advancing. The loop runs at most
    ''' Categories.Count times, so it goes round once at most and returns Nothing when every
    ''' category tried is empty.
    ''' </summary>
    Public Function SelectNextPrevCategory(ByVal radioType As Remote.MediaItemTypeEnum, ByVal Category As String, ByVal [next] As Boolean) As Remote.RadioLibraryItem Implements Remote.iRadioPlayer.SelectNextPrevCategory

        Dim ThisCat As String
        Dim CurIndex As Integer
        Dim Stations As ArrayList

        Dim RadioDB As RadioLibrary.Radio.RadioDataBase = DirectCast(ApplicationGlobals.Globals.glbRadioDB, RadioLibrary.Radio.RadioDataBase)

        Dim Categories As ArrayList = RadioDB.GetCategories(radioType)

        If Categories.Count > 0 Then

            For Tries As Integer = 1 To Categories.Count

                If Categories.Contains(Category) Then

                    CurIndex = Categories.IndexOf(Category)

                    ' Moving forward wraps past the end, and moving back wraps past the start.
                    ' With categories A, B, C and current B, next gives C; if C has no stations,
                    ' the next pass starts from C and wraps to A.
                    If [next] Then

                        CurIndex += 1

                        If CurIndex >= Categories.Count Then CurIndex = 0

                    Else

                        CurIndex -= 1

                        If CurIndex < 0 Then CurIndex = Categories.Count - 1

                    End If

                    ThisCat = Categories(CurIndex)

                Else

                    ThisCat = Categories(0)

                End If

                Stations = RadioDB.GetStationsByCategory(radioType, ThisCat)

                ' The first station of the chosen category stands for that category.
                If Stations.Count > 0 Then Return CreateRadioLibraryItem(Stations(0))

                ' When the chosen category has no stations, the search continues from it in
                ' the same direction, once round the categories at most.
                Category = ThisCat

            Next

        End If


        Return Nothing

    End Function

    ''' <summary>
    ''' If the given category has no stations, the first category's stations are used instead. The
    ''' station ID is matched without regard to case. When the ID is not in the list, the first
    ''' station is returned rather than a neighbour.
    ''' </summary>
    Public Function SelectNextPrevStationInCategory(ByVal radioType As Remote.MediaItemTypeEnum, ByVal StationID As String, ByVal Category As String, ByVal [next] As Boolean) As Remote.RadioLibraryItem Implements Remote.iRadioPlayer.SelectNextPrevStationInCategory

        Dim Index As Integer
        Dim NewIndex As Integer
        Dim Station As RadioLibrary.Radio.RadioStation
        Dim Stations As ArrayList

        Dim RadioDB As RadioLibrary.Radio.RadioDataBase = DirectCast(ApplicationGlobals.Globals.glbRadioDB, RadioLibrary.Radio.RadioDataBase)

        Station = RadioDB.GetStationByStationID(radioType, StationID)
        Stations = RadioDB.GetStationsByCategory(radioType, Category)

        If Stations.Count = 0 Then

            Dim Categories As ArrayList = RadioDB.GetCategories(radioType)

            If Categories.Count > 0 Then Stations = RadioDB.GetStationsByCategory(radioType, Categories(0))

        End If

        If Stations.Count > 0 Then

            NewIndex = -1
            For Index = 0 To Stations.Count - 1
                If String.Compare(DirectCast(Stations(Index), RadioLibrary.Radio.RadioStation).StationID, StationID, True) = 0 Then
                    NewIndex = Index
                    Exit For
                End If
            Next

            If Not NewIndex = -1 Then

                ' Wraps at both ends. With 3 stations and the current one at index 2, next gives
                ' index 0, and previous from index 0 gives index 2.
                If [next] Then

                    NewIndex += 1

                    If NewIndex >= Stations.Count Then NewIndex = 0

                Else

                    NewIndex -= 1

                    If NewIndex < 0 Then NewIndex = Stations.Count - 1

                End If

            Else
                NewIndex = 0
            End If

            Return CreateRadioLibraryItem(Stations(NewIndex))

        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Uses the same search and wrapping as SelectNextPrevStationInCategory, but over the favorites
    ''' list and with no category fallback. The global database is cast and used without a Nothing
    ''' check.
    ''' </summary>
    Public Function SelectNextPrevFavorite(ByVal radioType As Remote.MediaItemTypeEnum, ByVal StationID As String, ByVal [next] As Boolean) As Remote.RadioLibraryItem Implements Remote.iRadioPlayer.SelectNextPrevFavorite
        Dim Index As Integer
        Dim NewIndex As Integer = -1

        Dim Stations As ArrayList = DirectCast(ApplicationGlobals.Globals.glbRadioDB, RadioLibrary.Radio.RadioDataBase).GetStationFavorites(radioType, True)

        If Stations.Count > 0 Then

            For Index = 0 To Stations.Count - 1
                If String.Compare(DirectCast(Stations(Index), RadioLibrary.Radio.RadioStation).StationID, StationID, True) = 0 Then
                    NewIndex = Index
                    Exit For
                End If
            Next

            If Not NewIndex = -1 Then

                If [next] Then

                    NewIndex += 1

                    If NewIndex >= Stations.Count Then NewIndex = 0

                Else

                    NewIndex -= 1

                    If NewIndex < 0 Then NewIndex = Stations.Count - 1

                End If

            Else
                NewIndex = 0
            End If

            Return CreateRadioLibraryItem(Stations(NewIndex))

        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Sets the zone's rating to 1 for a favorite and 0 otherwise, through the shared SystemSvc
    ''' instance.
    ''' </summary>
    Public Sub SetFavorite2(ByVal ZoneID As Integer, ByVal Favorite As Boolean) Implements iRadioPlayer.SetFavorite2
        If Not svc2 Is Nothing Then
            If Favorite = True Then
                svc2.SetRating(ZoneID, 1)
            Else
                svc2.SetRating(ZoneID, 0)
            End If
        End If
    End Sub


End Class

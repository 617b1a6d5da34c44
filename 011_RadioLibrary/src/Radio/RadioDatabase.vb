' Keeps one process-wide radio station database in shared fields and fills it from XML files, a
' downloaded master list, CSV imports and a local-station lookup. It writes the database back as
' XML grouped by radio type. Every instance shares the same collections: the first constructor
' call creates them, adds the "Other" category and subscribes to station change notifications. A
' station change restarts a one-shot 60-second timer, so a burst of edits leads to a single Save,
' and Close flushes a pending save at shutdown. Queries filter the shared collection by a radio
' type bit mask, most also skipping Deleted and Hidden stations, then sort with the comparer
' classes declared below.
Imports System.Xml
Imports System.Xml.Linq
Imports System.Collections.Generic
Imports System.Timers

Imports System.Net
Imports System.IO

Imports Remote

Namespace Radio

Public Class RadioDataBase

    ''' <summary>
    ''' Shared state is created only while _StationEntries is still Nothing, so only the first
    ''' instance builds the collections and attaches the handler. Later instances reuse the same
    ''' data, and the handler is not attached a second time.
    ''' </summary>
    Public Sub New()  ' constructor

        If _StationEntries Is Nothing Then
            _StationEntries = New RadioStationCollection

            _FavoriteStations = New List(Of String)
            _StationCategories = New RadioStationCategories

            ' Every database starts with a category named "Other", stored under
            ' DefaultCategoryGUID.
            Dim DefaultCategory As New RadioCategory(DefaultCategoryGUID, "Other")
            _StationCategories.Add(DefaultCategoryGUID, DefaultCategory)

            ' The interval is 60000 ms, which is 60 seconds. With AutoReset set to False the timer
            ' fires once per Start instead of repeating.
            SaveDBTimer = New System.Timers.Timer(60000.0)
            SaveDBTimer.AutoReset = False

            AddHandler RadioStation.NotifyRadioStationChangedEvent, AddressOf RadioStationChangedEventHandler
        End If

    End Sub

    Private Shared DefaultCategoryGUID As System.Guid
    ''' <summary>
    ''' Load sets this to True while it fills the collection, so station changes made during a load
    ''' neither schedule a save nor notify the UI.
    ''' </summary>
    Private Shared IgnoreChanges As Boolean
    Private Shared DBModified As Boolean
    ''' <summary>
    ''' WithEvents is what lets SaveDBTimer_Elapsed attach to this field through its Handles clause.
    ''' </summary>
    Private Shared WithEvents SaveDBTimer As System.Timers.Timer

    ' Event that is used to tell UI that its time to update.
    Public Delegate Sub RadioDataBaseChangedEventEventHandler(ByVal Sender As RadioDataBase, ByVal e As System.EventArgs)
    ''' <summary>
    ''' The event is Shared, so subscribers hear changes from any instance. The raising instance is
    ''' passed as Sender.
    ''' </summary>
    Public Shared Event RadioDataBaseChangedEvent As RadioDataBaseChangedEventEventHandler

    ''' <summary>
    ''' Stopping and then starting the timer resets the countdown on every change, so the save runs
    ''' 60 seconds after the last change rather than the first one.
    ''' </summary>
    Public Sub RadioStationChangedEventHandler(ByVal Sender As Object, ByVal e As EventArgs)

        If Not IgnoreChanges Then
            SaveDBTimer.Stop()
            SaveDBTimer.Start()

            RaiseEvent RadioDataBaseChangedEvent(Me, EventArgs.Empty)
        End If
        DBModified = False

    End Sub

#Region " Round 2 "

    ''' <summary>
    ''' The station list, the favorites and the categories are Shared, so every RadioDataBase
    ''' instance reads and writes the same data.
    ''' </summary>
    Private Shared _StationEntries As RadioStationCollection


    Private Shared _FavoriteStations As List(Of String)


    Private Shared _StationCategories As RadioStationCategories

#End Region ' Round 2 Section

    Private Const LanraLorS3Site = "http://stations.example"
    ''' <summary>
    ''' If returns the app setting "RadioStationsURL" when it is present; when the setting is
    ''' Nothing, the built-in default location is used.
    ''' </summary>
    Private Shared ReadOnly DefaultRadioDBPath As String = If(System.Configuration.ConfigurationManager.AppSettings("RadioStationsURL"), LanraLorS3Site & "/other/radio/radiostations.xml")

    ''' <summary>
    ''' These properties return the shared objects themselves, so changes a caller makes are seen by
    ''' every instance.
    ''' </summary>
    Public Shared ReadOnly Property FavoriteStations() As List(Of String)
        Get
            Return _FavoriteStations
        End Get
    End Property

    Public Shared ReadOnly Property StationCategories() As RadioStationCategories
        Get
            Return _StationCategories
        End Get
    End Property

    Public Shared ReadOnly Property StationEntries() As RadioStationCollection
        Get
            Return _StationEntries
        End Get
    End Property

#Region " Sorting Classes "
    ''' <summary>
    ''' Puts higher ListenerPopularity first (descending). If either argument is Nothing, ret keeps
    ''' its default of 0, so that pair counts as equal.
    ''' </summary>
    Public Class SortStationsByListenerCount
        Implements IComparer

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            Dim ret As Integer

            If x IsNot Nothing And y IsNot Nothing Then
                If DirectCast(x, RadioStation).ListenerPopularity > DirectCast(y, RadioStation).ListenerPopularity Then
                    ret = -1
                ElseIf DirectCast(x, RadioStation).ListenerPopularity = DirectCast(y, RadioStation).ListenerPopularity Then
                    ret = 0
                Else
                    ret = 1
                End If
            End If

            Return ret

        End Function

    End Class

    ''' <summary>
    ''' Orders stations by their Setting read as a number, lowest first. For example, "99.5" sorts
    ''' before "101.1", although a text comparison would put "101.1" first.
    ''' </summary>
    Public Class SortStationsBySetting
        Implements IComparer

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            Dim ThisVal As Single
            Dim ThatVal As Single

            ' The assignments above convert the Setting string to Single, so a Setting that is not
            ' numeric raises an exception inside the sort.
            If x IsNot Nothing And y IsNot Nothing Then
                ThisVal = DirectCast(x, RadioStation).Setting
                ThatVal = DirectCast(y, RadioStation).Setting
                If ThisVal > ThatVal Then
                    Return 1
                ElseIf ThisVal = ThatVal Then
                    Return 0
                Else
                    Return -1
                End If
            ElseIf x IsNot Nothing Then
                Return 1
            Else
                Return -1
            End If
        End Function

    End Class

    ''' <summary>
    ''' Orders stations by Description, ignoring case. A pair with a null argument compares as equal
    ''' (0).
    ''' </summary>
    Public Class SortStations
        Implements IComparer

        Public Function Compare(ByVal x As Object, _
                                ByVal y As Object) As Integer _
                                Implements System.Collections.IComparer.Compare
            Dim ret As Integer

            If x IsNot Nothing And y IsNot Nothing Then
                ret = String.Compare(DirectCast(x, RadioStation).Description, DirectCast(y, RadioStation).Description, True)
            End If

            Return ret
        End Function

    End Class

    ''' <summary>
    ''' Used by the Intersect and Union calls in MergeLocalRadioStations. Two stations count as the
    ''' same when their Setting strings compare equal, whatever their other fields hold.
    ''' </summary>
    Private Class RadioStationComparer
        Implements IEqualityComparer(Of RadioStation)

        Public Function Equals(ByVal x As RadioStation, ByVal y As RadioStation) As Boolean Implements System.Collections.Generic.IEqualityComparer(Of RadioStation).Equals
            If x.Setting.CompareTo(y.Setting) = 0 Then
                Return True
            End If
            Return False
        End Function

        Public Function GetHashCode(ByVal obj As RadioStation) As Integer Implements System.Collections.Generic.IEqualityComparer(Of RadioStation).GetHashCode
            obj.GetHashCode()
        End Function

    End Class

#End Region ' Sorting Classes

    ''' <summary>
    ''' If the timer is running, a change is waiting to be saved, so it is stopped and the database
    ''' is written now instead of being dropped at shutdown.
    ''' </summary>
    Public Shared Sub Close()


        If Not SaveDBTimer Is Nothing Then
            If SaveDBTimer.Enabled Then
                SaveDBTimer.Stop()
                Save(False)
            End If
        End If

    End Sub

    ''' <summary>
    ''' System.Timers.Timer raises Elapsed on a thread-pool thread, so this save runs off the thread
    ''' that made the change.
    ''' </summary>
    Private Shared Sub SaveDBTimer_Elapsed(ByVal sender As System.Object, _
                                           ByVal e As System.Timers.ElapsedEventArgs) _
                                           Handles SaveDBTimer.Elapsed
        Save(False)
    End Sub

    ''' <summary>
    ''' The Boolean result of Download is discarded, so the caller cannot tell whether the refresh
    ''' succeeded.
    ''' </summary>
    Public Sub Refresh()

        Download()

    End Sub

    Public Function GetRadioPresets1(ByVal RadioType As Remote.MediaItemTypeEnum) As ArrayList


        ' With the Boolean comparisons mixed in, And works bitwise, with True taken as -1. For
        ' example, a type overlap of 2 And -1 And -1 gives 2, which is non-zero, so the station is
        ' kept; if either preset ID is 0, the False (0) makes the whole test 0. Deleted and Hidden
        ' stations are not excluded here.
        Dim Presets = From rs In _StationEntries _
                      Where ((CInt(rs.RadioType) And CInt(RadioType)) And rs.PresetID > 0 And rs.PresetBankID > 0)
        Dim results As New ArrayList

        For Each Preset In Presets
            results.Add(Preset)
        Next

        Return results

    End Function

    ''' <summary>
    ''' Both Settings are compared as numbers, so "101.1" matches "101.10". A station whose Setting
    ''' does not convert throws; the exception is logged and the loop goes on with the next station.
    ''' A null or empty Setting returns Nothing at once.
    ''' </summary>
    Public Function GetStationBySetting(ByVal type As Remote.MediaItemTypeEnum, ByVal Setting As String) As RadioStation

        If Not String.IsNullOrEmpty(Setting) Then

            For Each Station As RadioStation In _StationEntries
                If Not Station.Deleted And Not Station.Hidden Then
                    Try
                        ' The radio type is treated as a bit mask, so any overlap between the
                        ' station's type and the requested type counts as a match.
                        If (Station.RadioType And type) Then
                            If CType(Station.Setting, Single) = CType(Setting, Single) Then
                                Return Station
                            End If
                        End If
                    Catch ex As Exception
                        Debug.WriteLine("Exception in GetStationBySetting(): " & ex.Message)
                    End Try

                End If
            Next

        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Unlike the other lookups, this one needs the RadioType to be exactly equal rather than
    ''' overlapping. It also returns Deleted and Hidden stations. The first station holding the
    ''' bank/preset pair wins.
    ''' </summary>
    Public Function GetStationByPreset(ByVal RadioType As Remote.MediaItemTypeEnum, ByVal BankID As Integer, ByVal PresetID As Integer) As RadioStation


        For Each Station As RadioStation In _StationEntries
            If Station.RadioType = RadioType And Station.PresetBankID = BankID And Station.PresetID = PresetID Then
                Return Station
            End If
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' StationID is compared without regard to case. Only stations that are neither Deleted nor
    ''' Hidden are considered.
    ''' </summary>
    Public Function GetStationByStationID(ByVal type As Remote.MediaItemTypeEnum, ByVal ID As String) As RadioStation

        For Each Station As RadioStation In _StationEntries
            If Not Station.Deleted And Not Station.Hidden Then
                If (Station.RadioType And type) <> 0 And String.Compare(Station.StationID, ID, True) = 0 Then
                    Return Station
                End If
            End If
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Same as GetStationByStationID, but it matches the Description, again ignoring case.
    ''' </summary>
    Public Function GetStationByStationName(ByVal type As Remote.MediaItemTypeEnum, ByVal Name As String) As RadioStation

        For Each Station As RadioStation In _StationEntries
            If Not Station.Deleted And Not Station.Hidden Then
                If (Station.RadioType And type) <> 0 And String.Compare(Station.Description, Name, True) = 0 Then
                    Return Station
                End If
            End If
        Next

        Return Nothing


    End Function

    ''' <summary>
    ''' Steps through the favorites and presets in their sorted order, wrapping at both ends. For
    ''' example, with three entries and ID at index 2, next returns index 0, and previous from index
    ''' 0 returns index 2. When there are no favorites, every station of the type is used instead.
    ''' </summary>
    Public Function GetNextPrevStation(ByVal Type As Remote.MediaItemTypeEnum, ByVal ID As String, ByVal [next] As Boolean) As RadioStation
        Dim StationListA As ArrayList = GetStationFavorites(Type, True)
        Dim i As Integer

        If StationListA.Count = 0 Then
            StationListA = GetStationsByCategory(Type, Nothing)
        End If
        If StationListA.Count > 0 Then
            For i = 0 To StationListA.Count - 1
                ' This match on ID is case-sensitive. If ID is not in the list, the loop ends and
                ' the first entry is returned.
                If DirectCast(StationListA(i), RadioStation).StationID.CompareTo(ID) = 0 Then
                    ' We have our tunerId now get the next Favorite
                    If [next] = True Then
                        If i = StationListA.Count - 1 Then
                            Return CType(StationListA(0), RadioStation)
                        Else
                            Return CType(StationListA(i + 1), RadioStation)
                        End If
                    Else
                        If [i] = 0 Then
                            Return CType(StationListA(StationListA.Count - 1), RadioStation)
                        Else
                            Return CType(StationListA(i - 1), RadioStation)
                        End If
                    End If
                End If
            Next
            Return CType(StationListA(0), RadioStation)
        Else
            Return Nothing
        End If
    End Function


    ''' <summary>
    ''' A station is kept only when its lowercased Description contains every search word. The words
    ''' are not lowercased here, so they must already be lower case to match. An empty SearchWords
    ''' array matches every station.
    ''' </summary>
    Public Function SearchStations(ByVal Type As Remote.MediaItemTypeEnum, ByVal SearchWords As String()) As ArrayList
        Dim StationListA As ArrayList = Nothing
        Dim Matches As ArrayList = New ArrayList
        Dim NoMatch As Boolean

        ' build List
        StationListA = GetStationsByCategory(Type, Nothing)
        If Not StationListA Is Nothing Then
            For Each Station As RadioStation In StationListA
                ' NoMatch starts as True and stays True only if no search word is missing, so True
                ' here means the station is added.
                NoMatch = True
                For Each SearchWord In SearchWords
                    If Station.Description.ToLower.Contains(SearchWord) = False Then
                        NoMatch = False
                        Exit For
                    End If
                Next
                If NoMatch Then
                    Matches.Add(Station)
                End If
            Next
        End If
        Return Matches

    End Function

    ''' <summary>
    ''' Category Nothing means every category; otherwise the name is matched ignoring case. When
    ''' SortAlphabetically is True, only stations with a non-empty Setting are kept and the list is
    ''' ordered by numeric Setting. For type Unknown it is False, so every station is kept and
    ''' ordered by Description.
    ''' </summary>
    Public Function GetStationsByCategory(ByVal type As Remote.MediaItemTypeEnum, ByVal Category As String) As ArrayList
        Dim Stations As New ArrayList
        Dim SortAlphabetically As Boolean = True

        If type = MediaItemTypeEnum.Unknown Then
            SortAlphabetically = False
        End If

        For Each Station As RadioStation In _StationEntries
            If Not Station.Deleted And Not Station.Hidden Then
                If (Station.RadioType And type) Then
                    If Category IsNot Nothing Then
                        If String.Compare(Station.Category, Category, True) = 0 Then
                            If SortAlphabetically Then
                                If Not String.IsNullOrEmpty(Station.Setting) Then
                                    If Station.Setting.Length > 0 Then
                                        Stations.Add(Station)
                                    End If
                                End If
                            Else
                                Stations.Add(Station)
                            End If
                        End If
                    Else
                        If SortAlphabetically Then
                            If Not String.IsNullOrEmpty(Station.Setting) Then
                                If Station.Setting.Length > 0 Then
                                    Stations.Add(Station)
                                End If
                            End If
                        Else
                            Stations.Add(Station)
                        End If
                    End If
                End If
            End If
        Next


        If SortAlphabetically Then
            Stations.Sort(New SortStationsBySetting)
        Else
            Stations.Sort(New SortStations)
        End If
        Return Stations
    End Function

    ''' <summary>
    ''' Returns every category on one page: start index 0, with a cap of 10000 names.
    ''' </summary>
    Public Function GetCategories(ByVal type As Remote.MediaItemTypeEnum) As ArrayList

        Dim StartIndex As Integer

        Return GetCategories(type, StartIndex, 10000, Nothing)
    End Function

    ''' <summary>
    ''' Builds the sorted list of distinct categories that have visible stations of the type. It
    ''' then returns one page of at most NumItems names. StartIndex is ByRef, so the caller gets
    ''' back the start position that was chosen.
    ''' </summary>
    Public Function GetCategories(ByVal type As Remote.MediaItemTypeEnum, ByRef StartIndex As Integer, ByVal NumItems As Integer, ByVal StartWithChar As String) As ArrayList
        Dim Categories As New ArrayList
        Dim i As Integer

        For Each Station As RadioStation In _StationEntries
            If (Station.RadioType And type) Then
                If Not Station.Deleted And Not Station.Hidden Then
                    If Not Categories.Contains(Station.Category) Then
                        Categories.Add(Station.Category)
                    End If
                End If
            End If
        Next
        Categories.Sort()

        If StartWithChar IsNot Nothing Then
            ' A StartWithChar beginning with "1" jumps back to the top of the list.
            If StartWithChar.StartsWith("1") Then
                StartIndex = 0
            Else
                ' Finds the first category at or after StartWithChar, ignoring case, but stops at
                ' Count - NumItems so a full page remains. For example, with categories A to E,
                ' NumItems 2 and "c", the loop stops at i = 2 and returns C and D. With 30
                ' categories, NumItems 10 and no match, StartIndex ends at 20. When Count is less
                ' than NumItems the loop does not run, and the caller's StartIndex stays as it
                ' was.
                For i = 0 To Categories.Count - NumItems
                    StartIndex = i
                    If String.Compare(StartWithChar, CType(Categories.Item(i), String), True) <= 0 Then
                        Exit For
                    End If
                Next
            End If
        End If

        If StartIndex > 0 Then
            If Categories.Count > StartIndex Then
                Categories.RemoveRange(0, StartIndex) ' SmartList filtered list is always start index 0
            Else
                Categories.Clear()    ' We cant set the startindex = 0 since whoever is calling GetCategories() will fill up the list with the wrong data
            End If
        End If

        ' Trims the list to one page of NumItems entries.
        If Categories.Count > NumItems Then
            Categories.RemoveRange(NumItems, Categories.Count - NumItems)
        End If

        Return Categories


    End Function

    ''' <summary>
    ''' Passes every argument to GetCategories unchanged.
    ''' </summary>
    Public Function GetAllCategories(ByVal type As Remote.MediaItemTypeEnum, ByRef StartIndex As Integer, ByVal NumItems As Integer, ByVal StartWithChar As String) As ArrayList
        Return GetCategories(type, StartIndex, NumItems, StartWithChar)
    End Function

    ''' <summary>
    ''' Gathers favorite stations, filtered and sorted the same way as GetStationsByCategory. With
    ''' IncludePresets, non-favorite stations that have both a bank and a preset ID above 0 are also
    ''' added, even if their Setting is empty.
    ''' </summary>
    Public Function GetStationFavorites(ByVal Type As Remote.MediaItemTypeEnum, ByVal IncludePresets As Boolean) As ArrayList

        Dim Stations As New ArrayList
        Dim SortAlphabetically As Boolean = True

        If Type = MediaItemTypeEnum.Unknown Then
            SortAlphabetically = False
        End If


        For Each Station As RadioStation In _StationEntries
            If Not Station.Hidden And Not Station.Deleted Then
                If (Station.RadioType And Type) Then
                    If Station.Favorite Then
                        If SortAlphabetically Then
                            If Not String.IsNullOrEmpty(Station.Setting) Then
                                If Station.Setting.Length > 0 Then
                                    Stations.Add(Station)
                                End If
                            End If
                        Else
                            Stations.Add(Station)
                        End If
                    ElseIf IncludePresets Then
                        If Station.PresetBankID > 0 And Station.PresetID > 0 Then
                            Stations.Add(Station)
                        End If
                    End If
                End If
            End If
        Next

        If SortAlphabetically Then
            Stations.Sort(New SortStationsBySetting)
        Else
            Stations.Sort(New SortStations)
        End If
        Return Stations
    End Function

    ''' <summary>
    ''' IDs are matched with ArrayList.Contains, which is case-sensitive for strings. Matches are
    ''' gathered first and removed in a second loop, so _StationEntries is not changed while it is
    ''' being enumerated.
    ''' </summary>
    Public Sub DeleteStations(ByVal IDs As ArrayList)
        Dim Stations As New ArrayList

        For Each Station As RadioStation In _StationEntries
            If IDs.Contains(Station.StationID) Then
                Stations.Add(Station)
            End If
        Next

        For Each Station As RadioStation In Stations
            ' Because a Master station stays in the collection with Hidden set, it is still
            ' written out and stays out of the queries.
            If Station.Master Then
                ' This must be a master file, so just hide the station instead of removing it
                Station.Hidden = True

            Else
                _StationEntries.Remove(Station)
            End If

        Next

    End Sub

    ''' <summary>
    ''' Records that the tuner stored Station in a bank/preset slot. The station is found by
    ''' Setting, or by preset when it has no Setting. Before the slot is assigned, every station
    ''' holding the same bank/preset pair has its preset cleared, so each pair belongs to at most
    ''' one station.
    ''' </summary>
    Public Sub NotifyTunerPreset(ByVal Station As RadioStation)

        Dim DBStation As RadioStation
        Dim NewPresets As IEnumerable(Of RadioStation)

        If IsNullOrEmptyOrZeroLength(Station.Setting) Then
            DBStation = GetStationByPreset(Station.RadioType, Station.PresetBankID, Station.PresetID)
        Else
            DBStation = GetStationBySetting(Station.RadioType, Station.Setting)
        End If

        If DBStation IsNot Nothing Then
            If DBStation.PresetBankID <> Station.PresetBankID Or DBStation.PresetID <> Station.PresetID Then
                ' The query is deferred, so it runs over _StationEntries in the For Each below. It
                ' changes only preset fields, not the collection itself.
                NewPresets = From rs As RadioStation In _StationEntries Where rs.PresetBankID = Station.PresetBankID And rs.PresetID = Station.PresetID
                For Each rs As RadioStation In NewPresets
                    rs.PresetBankID = 0
                    rs.PresetID = 0
                Next
                DBStation.PresetBankID = Station.PresetBankID
                DBStation.PresetID = Station.PresetID
                If IsNullOrEmptyOrZeroLength(DBStation.Description) Then
                    DBStation.Description = Station.Description
                End If
            End If
        Else

            NewPresets = From rs As RadioStation In _StationEntries Where rs.PresetBankID = Station.PresetBankID And rs.PresetID = Station.PresetID

            For Each rs As RadioStation In NewPresets
                'We have an existing radio station with the same preset, clear the preset information 
                rs.PresetBankID = 0
                rs.PresetID = 0
            Next

            If IsNullOrEmptyOrZeroLength(Station.Description) Then
                ' The default description is the Setting plus the enum name, for example "101.1
                ' FM".
                Station.Description = Station.Setting & " " & [Enum].GetName(Station.RadioType.GetType, Station.RadioType)
            End If
            If IsNullOrEmptyOrZeroLength(Station.Category) Then
                Station.Category = "Presets"
            End If

            ' The caller's object is itself added to the database, so later changes to it show up
            ' in the stored entry.
            _StationEntries.Add(Station)

        End If


    End Sub

#Region " Serialize Methods "

    ''' <summary>
    ''' The existing file is copied to BackupPath before it is overwritten; passing Nothing skips
    ''' the backup, as Export does. Any exception is logged and False is returned. There is no
    ''' declared return type, so the Boolean comes back as Object.
    ''' </summary>
    Public Shared Function Save(ByVal NewPath As String, ByVal BackupPath As String, ByVal Master As Boolean)

        Dim status As Boolean = False

        Try

            If IO.File.Exists(NewPath) And Not BackupPath Is Nothing Then
                ' archive last good file
                IO.File.Copy(NewPath, BackupPath, True)
            End If

            Dim doc As XDocument = BuildXMLDoc(Master)

            ' BuildXMLDoc returns Nothing when it fails, and then the target file is not written.
            If doc IsNot Nothing Then
                doc.Save(NewPath)

                status = True
            End If

        Catch ex As Exception

            Debug.WriteLine("Error in Radio:Save(): " & ex.Message)

        End Try

        Return status

    End Function

    ''' <summary>
    ''' Writes RadioStations.xml in the all-users application data folder. The previous copy is kept
    ''' as RadioStation.backup.xml. CBool turns the Object result back into a Boolean.
    ''' </summary>
    Public Shared Function Save(ByVal Master As Boolean) As Boolean
        Dim path As String = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData

        Return CBool(Save(path & "\RadioStations.xml", path & "\RadioStation.backup.xml", Master))

    End Function
#End Region

#Region " Load Methods and Support "
    Public Function LocalRadioDBExists() As Boolean
        ' Checks the same file path that Save(Boolean) writes and Load() reads.
        Return IO.File.Exists(My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\RadioStations.xml")
    End Function

    Public Function Load() As Boolean

        Return Load(My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\RadioStations.xml", False)   ' Dont update local copy, otherwise we keep getting a changed time

    End Function

    ''' <summary>
    ''' Merges the file into the shared collection instead of replacing it. Stations already present
    ''' are matched by StationID. A master file overwrites only their Deleted, Setting, Description
    ''' and Category, so local Favorite, Hidden and preset values survive. Unknown stations are
    ''' added. Any exception is logged and False is returned.
    ''' </summary>
    Public Function Load(ByVal path As String, ByVal MasterFile As Boolean) As Boolean

        Dim ret As Boolean = False
        Dim SaveRequired As Boolean = False

        ' Change handling is switched off for the whole load and switched back on at the end. The
        ' Catch swallows exceptions, so the reset always runs.
        IgnoreChanges = True

        Try
            If IO.File.Exists(path) Then

                ' Descendants finds Station elements at any depth, so the per-type grouping
                ' written by BuildXMLDoc is flattened here. Missing attributes fall back to
                ' defaults: BitRate and preset IDs 0, flags False, and Persist True. The
                ' "true"/"false" text is turned into Boolean by Visual Basic's implicit
                ' conversion.
                Dim SystemConfig = XElement.Load(path)

                ' make a list of what is in the file, later we will use this list to verify what is still in the RadioStationCollection

                Dim StationsInFile As List(Of RadioStation) = ((From stn In SystemConfig.Descendants(XName.Get("Station"))
                                                                           Select New RadioStation() With _
                                                                           {.BitRate = IIf(stn.@BitRate IsNot Nothing, stn.@BitRate, 0), _
                                                                           .Category = stn.@Category, _
                                                                           .Deleted = IIf(stn.@Deleted IsNot Nothing, stn.@Deleted, False), _
                                                                           .Description = stn.@Description, _
                                                                           .Favorite = IIf(stn.@Favorite IsNot Nothing, stn.@Favorite, False), _
                                                                           .Hidden = IIf(stn.@Hidden IsNot Nothing, stn.@Hidden, False), _
                                                                           .ListenerPopularity = stn.@ListenerPopularity, _
                                                                           .Local = IIf(stn.@Local IsNot Nothing, stn.@Local, False), _
                                                                           .LogoURL = stn.@Logo, _
                                                                           .Master = IIf(stn.@Master IsNot Nothing, stn.@Master, False), _
                                                                           .Persist = IIf(stn.@Persist IsNot Nothing, stn.@Persist, True), _
                                                                           .PresetID = IIf(stn.@PresetID IsNot Nothing, stn.@PresetID, 0), _
                                                                           .PresetBankID = IIf(stn.@PresetBankID IsNot Nothing, stn.@PresetBankID, 0), _
                                                                           .RadioType = CType(CInt(stn.@RadioType), Remote.MediaItemTypeEnum), _
                                                                           .Setting = stn.@Setting, _
                                                                           .StationID = stn.@ID
                                                                           }).ToList)
                Dim CurrentStation As RadioStation

                For Each CurrentStation In StationsInFile

                    Dim DBStation As RadioStation = _StationEntries.FindByID(CurrentStation.StationID)

                    If DBStation IsNot Nothing Then
                        ' This station is already in the list

                        If MasterFile Then
                            ' we have the master list so...

                            If (DBStation.Deleted <> CurrentStation.Deleted) Or _
                               (DBStation.Setting <> CurrentStation.Setting) Or _
                               (DBStation.Description <> CurrentStation.Description) Or _
                               (DBStation.Category <> CurrentStation.Category) Then
                                DBStation.Deleted = CurrentStation.Deleted
                                DBStation.Setting = CurrentStation.Setting
                                DBStation.Description = CurrentStation.Description
                                DBStation.Category = CurrentStation.Category
                                SaveRequired = True
                            End If
                        End If

                    Else
                        _StationEntries.Add(CurrentStation)
                        ' Adding stations from a local file does not need a save, because they
                        ' came from that file.
                        If MasterFile Then   ' we only need to save if this is the master file, otherwise just use the changed timestamp to sync with other local copies
                            SaveRequired = True
                        End If
                    End If

                Next

                ' Local stations are merged only for local files, not for a downloaded master
                ' list.
                If MasterFile = False Then
                    ' Add any local radio stations that are online, but are not in DB, to the DB
                    MergeLocalRadioStations()
                End If

                If SaveRequired Then
                    ' This save runs while IgnoreChanges is still True.
                    Save(False)
                End If

                ret = True
            End If

        Catch ex As Exception

            Debug.WriteLine("Error in Radio:Load(): " & ex.Message)

        End Try

        DBModified = False
        IgnoreChanges = False

        Return ret

    End Function

#End Region ' Load Methods and Support

#Region " Local Radio Methods and Support "

    ''' <summary>
    ''' Replaces the Local stations in the database with those reported by the lookup, matched by
    ''' Setting. It returns True when the set changed. If the lookup returns Nothing, the database
    ''' is left as it was.
    ''' </summary>
    Public Function MergeLocalRadioStations() As Boolean

        Dim DBStationsByCallSign As List(Of RadioStation)
        Dim OldDBStationsByCallSign As List(Of RadioStation)
        Dim LocalStations As List(Of RadioStation)
        Dim UpdateRequired As Boolean = False

        Try

            LocalStations = RadioLibrary.MusicServices.RadioTime.GetLocalStations()

            If LocalStations IsNot Nothing Then

                ' Make a temp list of existing local stations in the DB
                OldDBStationsByCallSign = ((From stn In _StationEntries Where stn.Local = True).ToList())

                ' All Local stations are taken out first, and the merged list below is added back.
                For Each stn In OldDBStationsByCallSign
                    ' remove old local stations, since we are going to take care of them below as well
                    _StationEntries.Remove(stn)
                Next

                ' Take the intersection of the old local stations and those local stations that have answered. In theory if the number is the same
                ' as in the database, we can bail now, otherwise we have to update
                DBStationsByCallSign = OldDBStationsByCallSign.Intersect(LocalStations, New RadioStationComparer).ToList()  ' If any station has a setting that is the same,  even if the rest of the info does not match, we still intersect

                If OldDBStationsByCallSign.Count <> DBStationsByCallSign.Count Then UpdateRequired = True

                ' Now to catch any stations that may still not be on the list, take the union. At this point, if the number is the same as
                ' in the database we can bail, otherwise we still have to update

                DBStationsByCallSign = DBStationsByCallSign.Union(LocalStations, New RadioStationComparer).ToList()

                If OldDBStationsByCallSign.Count <> DBStationsByCallSign.Count Then UpdateRequired = True

                For Each stn In DBStationsByCallSign
                    ' Each stn object should now contain all the info on a local station
                    _StationEntries.Add(stn)
                Next

            End If


        Catch ex As Exception
            Debug.WriteLine("Exception in MergeLocalRadioStations(): " & ex.Message)
        End Try

        Return UpdateRequired

    End Function

#End Region 'Local Radio Methods

#Region " Import Methods "
    ''' <summary>
    ''' A ".csv" extension (any case) picks the CSV parser; anything else is loaded as XML. The
    ''' database is saved afterwards even when the import failed.
    ''' </summary>
    Public Function Import(ByVal path As String, ByVal MasterFile As Boolean) As Boolean

        Dim ret As Boolean = False

        If path.ToLower.EndsWith(".csv") Then
            ret = ParseCSVFile(path)
        Else
            ret = Load(path, MasterFile)
        End If

        Save(False)

        Return ret

    End Function

    ''' <summary>
    ''' Each line must split into exactly four comma-separated fields: Setting, Description, an
    ''' unused third field, and Category. Other lines, including quoted text that contains a comma,
    ''' are skipped. Stations are added without a StationID and without a duplicate check. Lines
    ''' read before an error stay added, but Result is then False.
    ''' </summary>
    Public Function ParseCSVFile(ByVal path As String)

        Dim Result As Boolean
        Dim fileStream As System.IO.FileStream = Nothing
        Dim reader As System.IO.StreamReader = Nothing
        Dim line As String
        Dim values As String()
        Dim Stn As RadioStation
        Dim StationType As Remote.MediaItemTypeEnum = Remote.MediaItemTypeEnum.iNetRadio

        ' The suffix checks run in this order, so "siriusxm.csv" is read as XM because
        ' it also ends with "xm.csv".
        If path.ToLower.EndsWith("xm.csv") Then
            StationType = Remote.MediaItemTypeEnum.XM
        ElseIf path.ToLower.EndsWith("sirius.csv") Then
            StationType = Remote.MediaItemTypeEnum.Sirius
        End If

        Try
            fileStream = New System.IO.FileStream(path, System.IO.FileMode.Open, System.IO.FileAccess.Read)
            If Not fileStream Is Nothing Then
                reader = New System.IO.StreamReader(fileStream)
                Do While Not reader.EndOfStream
                    line = reader.ReadLine
                    values = line.Split(",")
                    If values.Length = 4 Then
                        Stn = New RadioStation
                        With Stn
                            ' A Setting containing a dot is always treated as iNetRadio,
                            ' whatever the file name says.
                            If values(0).Contains(".") Then
                                .RadioType = Remote.MediaItemTypeEnum.iNetRadio
                            Else
                                .RadioType = StationType
                            End If
                            .Setting = values(0)
                            .Description = values(1)
                            .Category = values(3)
                        End With
                        _StationEntries.Add(Stn)
                    End If
                Loop
            End If

            Result = True

        Catch ex As Exception
            Debug.WriteLine("Error parsing .CSV file: " & ex.Message)
        Finally
            ' Closing the reader also closes the underlying stream; closing the stream again
            ' afterwards is allowed.
            If Not reader Is Nothing Then
                reader.Close()
            End If
            If Not fileStream Is Nothing Then
                fileStream.Close()
            End If
        End Try

        Return Result

    End Function

#End Region

#Region " Export Methods "
    ''' <summary>
    ''' Writes the database to any path without making a backup.
    ''' </summary>
    Public Function Export(ByVal path As String, ByVal Master As Boolean) As Boolean
        Return Save(path, Nothing, Master)

    End Function

#End Region

#Region " Download Methods and Support "
    Public Function Download() As Boolean
        Return Download(DefaultRadioDBPath)
    End Function

    ''' <summary>
    ''' Downloads into a temporary file and loads it as the master list. FileSize is used as a
    ''' Boolean, so a failed download or an empty file (size 0) returns False without loading.
    ''' </summary>
    Public Function Download(ByVal url As String) As Boolean
        Dim RadioDBPath As String = My.Computer.FileSystem.SpecialDirectories.Temp & "\CTRadioStations.xml"
        Dim FileSize As Integer

        FileSize = RadioDatabase.DownloadFile(url, RadioDBPath)

        If FileSize Then
            Return Load(RadioDBPath, True)  ' We pass True because we use the download version as the master DB version.
        Else
            Return False
        End If


    End Function

    ''' <summary>
    ''' The root RadioStations element gets one child per radio type in the fixed order below, named
    ''' by the enum name. Only stations with Persist set and a RadioType exactly equal to one of
    ''' these eight values are written. BitRate, ListenerPopularity and Persist are not written, so
    ''' after a reload they take Load's defaults.
    ''' </summary>
    Public Shared Function BuildXMLDoc(ByVal Master As Boolean) As XDocument

        Dim dec As New XDeclaration("1.0", "UTF-8", "yes")
        Dim SystemConfig As New XDocument(dec, New XElement(XName.Get("RadioStations")))

        Dim CategoryList = {Remote.MediaItemTypeEnum.AM, Remote.MediaItemTypeEnum.FM, Remote.MediaItemTypeEnum.WX, Remote.MediaItemTypeEnum.DAB, Remote.MediaItemTypeEnum.iNetRadio, _
                            Remote.MediaItemTypeEnum.Unknown, Remote.MediaItemTypeEnum.Sirius, Remote.MediaItemTypeEnum.XM}

        Try

            For Each type In CategoryList
                ' Make category node
                Dim Category = New XElement(XName.Get(System.Enum.GetName(type.GetType, type)))
                ' Add category node to root
                SystemConfig.Elements(XName.Get("RadioStations")).ElementAtOrDefault(0).Add(Category)
                ' Add radiostation nodes to category node that are part of this category
                Dim RadioStationNodes = From rs As RadioStation In _StationEntries Where rs.Persist And rs.RadioType = type _
                                        Select New XElement(XName.Get("Station"), _
                                                            New XAttribute(XName.Get("ID"), rs.StationID), _
                                                            New XAttribute(XName.Get("Description"), IIf(String.IsNullOrEmpty(rs.Description), "", rs.Description)), _
                                                            New XAttribute(XName.Get("Category"), IIf(String.IsNullOrEmpty(rs.Category), "", rs.Category)), _
                                                            New XAttribute(XName.Get("Favorite"), rs.Favorite), _
                                                            New XAttribute(XName.Get("Hidden"), rs.Hidden), _
                                                            New XAttribute(XName.Get("Deleted"), rs.Deleted), _
                                                            New XAttribute(XName.Get("Master"), rs.Master), _
                                                            New XAttribute(XName.Get("Setting"), IIf(String.IsNullOrEmpty(rs.Setting), "", rs.Setting)), _
                                                            New XAttribute(XName.Get("RadioType"), CInt(rs.RadioType)), _
                                                            New XAttribute(XName.Get("Local"), rs.Local), _
                                                            New XAttribute(XName.Get("Logo"), IIf(String.IsNullOrEmpty(rs.LogoURL), "", rs.LogoURL)), _
                                                            New XAttribute(XName.Get("PresetBankID"), rs.PresetBankID), _
                                                            New XAttribute(XName.Get("PresetID"), rs.PresetID))
                Category.Add(RadioStationNodes)

            Next

        Catch ex As Exception
            Debug.WriteLine("Exception in BuildXMLDoc(): " & ex.Message)
            ' Any failure returns Nothing, which makes Save skip writing the file.
            Return Nothing
        End Try

        Return SystemConfig

    End Function

    ''' <summary>
    ''' Returns the size in bytes of the downloaded file, or 0 when anything fails. The old
    ''' destination file is deleted first, so a stale copy cannot be taken for a fresh download.
    ''' </summary>
    Public Shared Function DownloadFile(ByVal sourceURL As String, ByVal dest As String) As Integer

        Dim webClient As New WebClient
        Dim FileSize As Integer

        Try

            'If the dest file exists.. delete it
            If IO.File.Exists(dest) Then
                IO.File.Delete(dest)
            End If

            webClient.DownloadFile(sourceURL, dest)
            FileSize = My.Computer.FileSystem.GetFileInfo(dest).Length

            Trace.WriteLine("Downloaded " & sourceURL & " (" & FileSize & " bytes)")

        Catch ex As Exception


            Trace.WriteLine("Error Downloading File: " & ex.Message)


        End Try

        Return FileSize

    End Function

#End Region

#Region " Class Support Methods  "
    ''' <summary>
    ''' Returns True for Nothing or an empty string.
    ''' </summary>
    Private Function IsNullOrEmptyOrZeroLength(ByVal Str As String) As Boolean

        If String.IsNullOrEmpty(Str) Then Return True
        If Str.Length = 0 Then Return True
        Return False
    End Function
#End Region

End Class

End Namespace

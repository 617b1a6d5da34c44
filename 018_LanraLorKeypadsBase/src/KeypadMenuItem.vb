' Builds and runs the keypad music menus. KeypadMenuItem forms a tree of menu entries, linked by
' parent, first and last child, and next and previous sibling. Each entry is registered in a
' shared list that gives it a numeric MenuID. KeypadMenuSvc gets a source's media collection from
' the music service and turns it into a root menu with generated shuffle and repeat submenus.
' GetMusicMenuItems fills deeper submenus when they are needed. When a keypad picks an entry,
' ProcessMenuSelection either plays its MediaItem with a queue behavior read from app settings or
' acts on its special ID. It then returns a MenuActionEnum that tells the caller which menu to
' show. GetMetaDataForSource separately turns now-playing display XML into text lines and reports
' whether they changed.
Imports Remote
Imports BelnoVio
Imports System.Configuration
Imports Devices
Imports Devices.AVMatrixSwitch

''' <summary>
''' A menu node. Children form a doubly linked sibling chain under the parent, appended in creation
''' order, and the parent's child count is kept in step with that chain.
''' </summary>
Public Class KeypadMenuItem
    Private _Text As String
    Private _Key As String
    Private _Parent As KeypadMenuItem
    Private _Next As KeypadMenuItem
    Private _Prev As KeypadMenuItem
    Private _FirstChild As KeypadMenuItem
    Private _LastChild As KeypadMenuItem
    Private _Tag As Object
    Private _UniqueID As Integer
    Private _Count As Integer
    Private _ExitMenusOnSelect As Boolean
    ''' <summary>
    ''' Starts True. It is cleared only for media collections or when a caller marks the node as
    ''' having a submenu.
    ''' </summary>
    Private _IsLeafNode As Boolean = True
    Private _IsChecked As Boolean = False
    Private _MediaItem As BelnoVio.MediaItem2 = Nothing
    Private _SpecialMenuID As String = Nothing
    ''' <summary>
    ''' Position set by GetMusicMenuItems. A leading [Play All] entry counts as position 0.
    ''' </summary>
    Private _ItemIndex As Integer = 0
    ''' <summary>
    ''' Shared by every menu tree. Each item's MenuID is its position in this list, and items
    ''' stay referenced here until DeleteAllMenuItems runs on a root.
    ''' </summary>
    Private Shared _keypadMenuList As New System.Collections.ArrayList
    Private Shared _svc As New BelnoVio.SystemSvc

    ''' <summary>
    ''' Unlinks this item's children. On a root it also empties the shared list for all trees,
    ''' not just this one, so MenuIDs handed out afterwards start again from 0.
    ''' </summary>
    Public Sub DeleteAllMenuItems()
        ' Only this node drops its links. The removed children keep their own Parent, Next and
        ' Previous references and their slots in the shared list unless this is a root.
        _FirstChild = Nothing
        _LastChild = Nothing
        _Count = 0
        If _Parent Is Nothing Then
            _keypadMenuList.Clear()
        End If
    End Sub

    Public Sub New(ByVal Parent As KeypadMenuItem, ByVal MenuText As String, ByVal mi As BelnoVio.MediaItem2)
        CommonNew(Parent, MenuText, mi, Nothing)
    End Sub
    Public Sub New(ByVal Parent As KeypadMenuItem, ByVal MenuText As String, ByVal SpecialMenuItemID As String)
        CommonNew(Parent, MenuText, Nothing, SpecialMenuItemID)
    End Sub

    ''' <summary>
    ''' The public constructors pass either mi or SpecialMenuItemID and leave the other Nothing.
    ''' Registration happens before linking, so even a root with no parent gets a MenuID.
    ''' </summary>
    Public Sub CommonNew(ByVal Parent As KeypadMenuItem, ByVal MenuText As String, ByVal mi As BelnoVio.MediaItem2, ByVal SpecialMenuItemID As String)
        _Text = MenuText
        _Parent = Parent    'This can be null if its the root menu...

        ' ArrayList.Add returns the index where the item was stored, so MenuID equals list
        ' position. For example, the third item created since the last root clear gets MenuID 2.
        _UniqueID = _keypadMenuList.Add(Me)
        ' Every item starts with this flag set; callers change it per item.
        _ExitMenusOnSelect = True

        _MediaItem = mi
        _SpecialMenuID = SpecialMenuItemID

        If mi IsNot Nothing Then
            'Most of the time we're setting not to be leaf nodes when they have child nodes...
            If ((_MediaItem.Flags And BelnoVio.MediaItem2FlagsEnum.MediaCollection) = BelnoVio.MediaItem2FlagsEnum.MediaCollection) Then
                _IsLeafNode = False
            End If
        End If


        ' Appends at the tail. The first child sets both ends; each later child links from the old
        ' last child. Adding A then B gives FirstChild A, LastChild B, A.Next B and B.Previous A.
        If _Parent IsNot Nothing Then
            If (_Parent._FirstChild Is Nothing) Then
                _Parent._FirstChild = Me
                _Parent._LastChild = Me
            Else
                _Prev = _Parent._LastChild
                _Parent._LastChild._Next = Me
                _Parent._LastChild = Me
            End If

            _Parent._Count += 1
        End If

    End Sub

    Public Function Add(ByVal MenuText As String, ByVal mi As BelnoVio.MediaItem2) As KeypadMenuItem
        Return New KeypadMenuItem(Me, MenuText, mi)
    End Function

    Public Function Add(ByVal MenuText As String, ByVal SpecialMenuItemID As String) As KeypadMenuItem
        Return New KeypadMenuItem(Me, MenuText, SpecialMenuItemID)
    End Function

    ''' <summary>
    ''' Reads Parent directly, so a Nothing argument raises an exception instead of returning False.
    ''' </summary>
    Public Shared Function IsRoot(ByVal kpmItem As KeypadMenuItem) As Boolean
        If kpmItem.Parent Is Nothing Then
            Return True
        End If

        Return False
    End Function

    Public Property ExitMenusOnSelect() As Boolean
        Get
            Return _ExitMenusOnSelect
        End Get
        Set(value As Boolean)
            _ExitMenusOnSelect = value
        End Set
    End Property

    Public Property IsLeafNode() As Boolean
        'Not sure I like the leafnode name...can we just use this to determine submenus are do something different instead?  This may be time intensive???
        Get
            Return _IsLeafNode
        End Get
        Set(value As Boolean)
            _IsLeafNode = value
        End Set
    End Property

    Public Property IsChecked() As Boolean
        Get
            Return _IsChecked
        End Get
        Set(value As Boolean)
            _IsChecked = value
        End Set
    End Property

    Public Property ItemIndex() As Integer
        Get
            Return _ItemIndex
        End Get
        Set(value As Integer)
            _ItemIndex = value
        End Set
    End Property

    Public Property MediaItem() As BelnoVio.MediaItem2
        Get
            Return _MediaItem
        End Get
        Set(value As BelnoVio.MediaItem2)
            _MediaItem = value
        End Set
    End Property

    ''' <summary>
    ''' AllowSelect or AllowAddToQueue makes the item playable; items without a MediaItem never
    ''' are.
    ''' </summary>
    Public ReadOnly Property Playable() As Boolean
        Get
            If _MediaItem IsNot Nothing Then
                If (_MediaItem.Flags And BelnoVio.MediaItem2FlagsEnum.AllowSelect) = BelnoVio.MediaItem2FlagsEnum.AllowSelect Or (_MediaItem.Flags And BelnoVio.MediaItem2FlagsEnum.AllowAddToQueue) = BelnoVio.MediaItem2FlagsEnum.AllowAddToQueue Then
                    Return True
                End If
            End If

            Return False
        End Get
    End Property

    ''' <summary>
    ''' Only AllowAddToQueue lets an item append. A playable item that fails this test is always
    ''' sent as ReplaceAndPlayNow.
    ''' </summary>
    Public ReadOnly Property CanAppend() As Boolean
        Get
            If _MediaItem IsNot Nothing Then
                If (_MediaItem.Flags And BelnoVio.MediaItem2FlagsEnum.AllowAddToQueue) = BelnoVio.MediaItem2FlagsEnum.AllowAddToQueue Then
                    Return True
                End If
            End If

            Return False
        End Get
    End Property


    Public ReadOnly Property SpecialMenuID() As String
        Get
            Return _SpecialMenuID
        End Get
    End Property

    Public Property Text() As String
        Get
            Return _Text
        End Get
        Set(ByVal value As String)
            _Text = value
        End Set
    End Property

    Public Property Key() As String
        Get
            Return _Key
        End Get
        Set(ByVal value As String)
            _Key = value
        End Set
    End Property

    Public Property Tag() As Object
        Get
            Return _Tag
        End Get
        Set(ByVal value As Object)
            _Tag = value
        End Set
    End Property

    Public ReadOnly Property MenuID() As Integer
        Get
            Return _UniqueID
        End Get
    End Property

    Public ReadOnly Property [Next]() As KeypadMenuItem
        Get
            Return _Next
        End Get
    End Property

    Public ReadOnly Property Previous() As KeypadMenuItem
        Get
            Return _Prev
        End Get
    End Property

    Public ReadOnly Property Parent() As KeypadMenuItem
        Get
            Return _Parent
        End Get
    End Property

    Public ReadOnly Property FirstChild() As KeypadMenuItem
        Get
            Return _FirstChild
        End Get
    End Property

    Public ReadOnly Property LastChild() As KeypadMenuItem
        Get
            Return _LastChild
        End Get
    End Property

    Public ReadOnly Property ChildCount() As Integer
        Get
            Return _Count
        End Get
    End Property

    ''' <summary>
    ''' Walks the sibling chain from the first child and returns the first one whose Text compares
    ''' equal under String.CompareTo's culture-sensitive rules. With duplicate texts the earliest
    ''' wins; with no children or no match it returns Nothing.
    ''' </summary>
    Public Function FindChild(ByVal search As String) As KeypadMenuItem
        Dim kpm As KeypadMenuItem

        kpm = FirstChild

        Do While kpm IsNot Nothing
            If kpm.Text.CompareTo(search) = 0 Then
                Return kpm
            End If
            kpm = kpm.Next
        Loop

        Return Nothing
    End Function

    ''' <summary>
    ''' Looks up any item in the shared list, whichever tree this instance belongs to. IDs outside 0
    ''' to Count-1 log a debug line and return Nothing. After a root clear, positions are reused, so
    ''' an older ID resolves to whichever item now holds that slot.
    ''' </summary>
    Public Function ItemByID(ByVal ID As Integer) As KeypadMenuItem
        If ID >= 0 And ID < _keypadMenuList.Count Then
            Return CType(Base.KeypadMenuItem._keypadMenuList(ID), KeypadMenuItem)
        End If

        Debug.WriteLine("KeypadMenuItem.ItemByID(): Out of range condition (id=" & ID & ")")
        Return Nothing
    End Function

    ''' <summary>
    ''' Zero-based: it steps childIndex times along Next from the first child. Index 2 returns the
    ''' third child, and an index past the end returns Nothing. A negative index takes no steps and
    ''' returns the first child.
    ''' </summary>
    Public Shared Function ItemByIndex(ByVal parent As KeypadMenuItem, ByVal childIndex As Integer) As KeypadMenuItem
        If parent IsNot Nothing Then
            Dim item As KeypadMenuItem = parent.FirstChild

            If item IsNot Nothing Then
                For i As Integer = 0 To (childIndex - 1)
                    item = item.Next
                    If item Is Nothing Then Return Nothing
                Next

                Return item
            End If
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Reverse of ItemByIndex, matching by reference rather than by text. Returns -1 for Nothing,
    ''' for a root, or for an item not found in its parent's chain.
    ''' </summary>
    Public Shared Function IndexOf(ByVal mItem As KeypadMenuItem) As Integer
        If mItem IsNot Nothing Then
            If mItem.Parent IsNot Nothing Then
                Dim index As Integer = 0
                Dim item As KeypadMenuItem = mItem.Parent.FirstChild

                Do While item IsNot Nothing
                    If mItem Is item Then
                        Return index
                    End If

                    index = index + 1
                    item = item.Next
                Loop
            End If
        End If

        Return -1
    End Function

End Class

''' <summary>
''' Derived classes supply DisplayStatusMessage. This class calls it to report the outcome of each
''' selection on the zone's display.
''' </summary>
Public MustInherit Class KeypadMenuSvc
    Public Enum SpecialMenuIDEnum
        ClearQueue_MenuItemID
        ShuffleMode_MenuItemID
        ShuffleMode_On_MenuItemID
        ShuffleMode_Off_MenuItemID
        RepeatMode_MenuItemID
        RepeatMode_On_MenuItemID
        RepeatMode_Once_MenuItemID
        RepeatMode_Off_MenuItemID
        Empty_MenuItemID
    End Enum

    ''' <summary>
    ''' Indexed by SpecialMenuIDEnum values, so its order must match the enum's order. These strings
    ''' are stored on generated menu items and matched again in ProcessMenuSelection to tell the
    ''' entries apart.
    ''' </summary>
    Private SpecialMenuIDs() As String = New String() { _
    "CEEDDAFE-7EAF-4663-A612-76590B3D6752", _
    "137704CD-B801-4873-8AF0-AFDD9CE93F80", _
    "0C02ACF5-1F4C-46c1-AD9D-34A785D2365F", _
    "B8EA74E1-39CC-4985-9763-CCBEDAE159AC", _
    "87FC1EDE-59A0-4111-872B-D026224520C0", _
    "ED200F5B-F85F-409b-8257-162E5C40C432", _
    "DEB68535-30DF-44a1-8CC7-58C7B8A52DD4", _
    "1EB373D8-2846-4ba0-9CAA-D58042D95A46", _
    "350442AE-496A-4b55-ABE0-257569627B24" _
    }

    ''' <summary>
    ''' Queue behavior for playable selections that can append. Items without AllowAddToQueue always
    ''' replace the queue, whatever this holds.
    ''' </summary>
    Private _KeypadDefaultBehavior As AddToQueueEnum = AddToQueueEnum.AddToQueue     'default
    Public MustOverride Sub DisplayStatusMessage(ByVal ZoneID As Integer, ByVal SourceID As Integer, ByVal Message As String, ByVal ShortMessage As String, ByVal DwellTime As StatusMessageDisplayTimeEnum)
    Private Shared _svc As New BelnoVio.SystemSvc

    ''' <summary>
    ''' Reads KeypadQueueBehavior without regard to case. A missing key or an unrecognized value
    ''' keeps AddToQueue.
    ''' </summary>
    Public Sub New()
        Dim s As String

        If ConfigurationManager.AppSettings("KeypadQueueBehavior") IsNot Nothing Then
            s = ConfigurationManager.AppSettings("KeypadQueueBehavior")

            Select Case s.ToLower()
                Case "addtoqueue"
                    _KeypadDefaultBehavior = AddToQueueEnum.AddToQueue

                Case "addandplaynow"
                    _KeypadDefaultBehavior = AddToQueueEnum.AddAndPlayNow

                Case "replaceandplaynow"
                    _KeypadDefaultBehavior = AddToQueueEnum.ReplaceAndPlayNow

            End Select
        End If

    End Sub

    ''' <summary>
    ''' Resolves the zone's current source through the matrix, then builds that source's root menu.
    ''' </summary>
    Public Function GetMusicMenuForZone(ByVal ZoneID As Integer) As KeypadMenuItem
        Dim src As AVSource

        src = GetSourceByZoneID(ZoneID)
        Return GetMusicMenuForSource(src)
    End Function

    ''' <summary>
    ''' MetaData is passed by reference. It is replaced when it was Nothing or when the new lines
    ''' differ from it, and the return value says whether it was replaced. With no current song or
    ''' no display XML the new list is empty, so a filled list is replaced by an empty one and True
    ''' is returned.
    ''' </summary>
    Public Function GetMetaDataForSource(ByRef MetaData As List(Of String), ByVal Source As AVSource) As Boolean
        Dim RetVal As Boolean = True
        Dim md As List(Of String)

        md = New List(Of String)

        Dim npMediaItem As NowPlayingMediaItem2 = _svc.GetCurrentSongBySource2(Source)
        'Parse the returned metadata into a list of strings here...

        If npMediaItem IsNot Nothing Then
            If npMediaItem.MediaItem IsNot Nothing Then
                If npMediaItem.MediaItem.DisplayXML IsNot Nothing Then
                    md = GetDisplayStrings(npMediaItem, npMediaItem.MediaItem.DisplayXML)
                End If
            End If
        End If

        'Compare the new list with the old one...
        If MetaData IsNot Nothing Then
            RetVal = Not Me.ListsMatch(MetaData, md)
        End If

        If RetVal Then
            MetaData = md
        End If

        Return RetVal
    End Function

    ''' <summary>
    ''' Collects the text of recognized child elements under every line element, in document order.
    ''' Any exception, including malformed XML, ends processing and returns the lines gathered so
    ''' far.
    ''' </summary>
    Private Function GetDisplayStrings(ByVal npi As NowPlayingMediaItem2, ByVal XmlDisplay As String) As List(Of String)
        Dim RetVal As New List(Of String)

        'Put the queue information where the description used to be...perhaps "Song # of total"...

        Try
            Dim xdoc As XDocument
            Dim x As List(Of XElement)
            Dim xBase As XElement
            Dim xCurr As IEnumerable(Of XElement)

            xdoc = XDocument.Parse(XmlDisplay)

            ' Matches line elements at any depth, but only those with no namespace.
            x = xdoc.Descendants(XName.Get("line", "")).ToList

            For Each xBase In x                          'For each xElement with the acceptable parent, get the children for each of them

                xCurr = xBase.Elements
                For Each xc As XElement In xCurr
                    ' Names are compared in lower case, so Title and TITLE both match. Other
                    ' elements are skipped.
                    Select Case xc.Name.ToString.ToLower
                        Case "station", "title", _
                             "artists", "album", _
                             "description", "genres"
                            RetVal.Add(xc.Value)
                        Case Else
                    End Select
                Next
            Next

            'Now add the queue position and size as the last item...
            If npi.QueueCount > 1 Then
                ' The queue position is shown one-based: QueueSongIndex 4 with QueueCount 12 gives
                ' "5 of 12". With four or more lines it becomes the fourth line and pushes the old
                ' fourth line down; otherwise it goes last. A queue of one song gets no position
                ' line.
                If RetVal.Count >= 4 Then
                    RetVal.Insert(3, (npi.QueueSongIndex + 1) & " of " & npi.QueueCount)
                Else
                    RetVal.Add((npi.QueueSongIndex + 1) & " of " & npi.QueueCount)
                End If
            End If
        Catch ex As Exception

        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Ordered, element-by-element comparison. A Nothing list on either side counts as a mismatch,
    ''' and two empty lists match.
    ''' </summary>
    Public Function ListsMatch(ByVal List1 As List(Of String), ByVal List2 As List(Of String)) As Boolean
        'Assumes that the individual items in the list are sorted in proper order...
        If (List1 IsNot Nothing) And (List2 IsNot Nothing) Then
            If List1.Count = List2.Count Then
                For i As Integer = 0 To List1.Count - 1
                    If List1(i) <> List2(i) Then
                        Return False
                    End If
                Next

                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Always returns a root item; if the source has no collection, the root has no children. For a
    ''' media-player source the root holds, in order: Clear All Songs when offered, the collection's
    ''' items, then the Shuffle Mode and Repeat Mode submenus.
    ''' </summary>
    Public Function GetMusicMenuForSource(ByVal Src As AVSource) As KeypadMenuItem
        Dim mc As BelnoVio.MediaItem2 = BelnoVio.SystemSvc.Music.GetMediaCollectionForSource2(Src)
        Dim RetVal As New KeypadMenuItem(Nothing, "Root", mc)   'Root menu...

        If mc IsNot Nothing Then
            If Src IsNot Nothing Then
                If Src.IsMediaPlayerDevice Then
                    ' Clearing is offered only when selections may add to an existing queue. Under
                    ' ReplaceAndPlayNow every play already replaces the queue.
                    If _KeypadDefaultBehavior <> Remote.AddToQueueEnum.ReplaceAndPlayNow Then
                        RetVal.Add("Clear All Songs", SpecialMenuIDs(SpecialMenuIDEnum.ClearQueue_MenuItemID))
                    End If
                End If
            End If

            For Each item As BelnoVio.MediaItem2 In mc.MediaItems
                RetVal.Add(item.Name, item)
            Next

            'Add the standard menu items into the list...
            If Src IsNot Nothing Then
                If Src.IsMediaPlayerDevice Then
                    ' Assumes that any source reporting IsMediaPlayerDevice is an
                    ' AVSource_AudioPlayer, because Shuffle and RepeatEx are read from it.
                    Dim mpd As AVSource_AudioPlayer = Src
                    Dim tmp, tmp2 As KeypadMenuItem

                    tmp = RetVal.Add("Shuffle Mode", SpecialMenuIDs(SpecialMenuIDEnum.ShuffleMode_MenuItemID))
                    tmp2 = tmp.Add("On", SpecialMenuIDs(SpecialMenuIDEnum.ShuffleMode_On_MenuItemID))
                    ' Check marks copy the player's shuffle and repeat state at build time.
                    ' Exactly one Shuffle child is checked, and at most one Repeat child, since
                    ' each compares against a different repeat value.
                    tmp2.IsChecked = mpd.Shuffle.Value
                    tmp2 = tmp.Add("Off", SpecialMenuIDs(SpecialMenuIDEnum.ShuffleMode_Off_MenuItemID))
                    tmp2.IsChecked = Not mpd.Shuffle.Value
                    ' These entries carry no MediaItem, so without this they would keep the
                    ' default leaf status despite having children.
                    tmp.IsLeafNode = False

                    tmp = RetVal.Add("Repeat Mode", SpecialMenuIDs(SpecialMenuIDEnum.RepeatMode_MenuItemID))
                    tmp2 = tmp.Add("On", SpecialMenuIDs(SpecialMenuIDEnum.RepeatMode_On_MenuItemID))
                    If mpd.RepeatEx.Value = Devices.AVMatrixSwitch.RepeatModeEnum.RepeatOn Then tmp2.IsChecked = True
                    tmp2 = tmp.Add("Off", SpecialMenuIDs(SpecialMenuIDEnum.RepeatMode_Off_MenuItemID))
                    If mpd.RepeatEx.Value = Devices.AVMatrixSwitch.RepeatModeEnum.RepeatOff Then
                        tmp2.IsChecked = True
                    End If
                    tmp2 = tmp.Add("Once", SpecialMenuIDs(SpecialMenuIDEnum.RepeatMode_Once_MenuItemID))
                    If mpd.RepeatEx.Value = Devices.AVMatrixSwitch.RepeatModeEnum.RepeatOnceOnly Then tmp2.IsChecked = True
                    tmp.IsLeafNode = False
                End If
            End If

        End If

        Return RetVal
    End Function

    ''' <summary>
    ''' Fills ParentKeypadMenu with one child per item of MediaItem's collection, fetched from the
    ''' service by MediaItem.ID, and returns the same parent object. Existing children are dropped
    ''' first so repeat visits don't duplicate entries. A Nothing MediaItem leaves the parent
    ''' unchanged.
    ''' </summary>
    Public Function GetMusicMenuItems(ByVal ParentKeypadMenu As KeypadMenuItem, ByVal MediaItem As BelnoVio.MediaItem2) As KeypadMenuItem
        If MediaItem IsNot Nothing Then
            Dim mitem As BelnoVio.MediaItem2
            Dim mc As BelnoVio.MediaItem2
            Dim mt As KeypadMenuItem
            Dim i As Integer

            If ParentKeypadMenu.FirstChild IsNot Nothing Then
                'This shouldn't happen anymore if we're garbage collecting properly...
                ParentKeypadMenu.DeleteAllMenuItems()
            End If

            mc = _svc.GetMediaCollection2(MediaItem.ID, 0, 10000, Nothing)

            If mc IsNot Nothing Then
                If mc.MediaItems IsNot Nothing Then
                    i = 0

                    ' A collection that can be queued gets a leading [Play All] entry that carries
                    ' the collection's own MediaItem, so picking it plays the whole collection. It
                    ' is forced back to leaf because the MediaCollection flag would otherwise make
                    ' it a submenu.
                    If (MediaItem.Flags And BelnoVio.MediaItem2FlagsEnum.AllowAddToQueue) = BelnoVio.MediaItem2FlagsEnum.AllowAddToQueue Then
                        mt = ParentKeypadMenu.Add("[Play All]", MediaItem)
                        mt.IsLeafNode = True
                        ' The counter numbers children in order. With [Play All] present it gets 0
                        ' and the first real item 1; without it the first real item gets 0.
                        mt.ItemIndex = i
                        i += 1
                    End If
                    'This is used to display the categories in the genre...
                    For Each mitem In mc.MediaItems
                        mt = ParentKeypadMenu.Add(mitem.Name, mitem)
                        mt.ItemIndex = i
                        i += 1
                    Next

                Else
                    ' When the collection has no item list, a placeholder with the Empty ID is
                    ' added. The constructor links it to the parent, so the local is not used
                    ' afterwards.
                    Dim empty As New KeypadMenuItem(ParentKeypadMenu, "No items available", SpecialMenuIDs(SpecialMenuIDEnum.Empty_MenuItemID))
                End If
            End If
        End If

        Return ParentKeypadMenu
    End Function

    ''' <summary>
    ''' Takes the source number currently routed to the zone and uses it to index the matrix's
    ''' source list. Returns Nothing when there is no matrix.
    ''' </summary>
    Private Function GetSourceByZoneID(ByVal ZoneID As Integer) As AVSource
        Dim matrix As AVMatrixSwitchBase

        matrix = MatrixInfo.GetMatrix
        If matrix IsNot Nothing Then

            Dim sID As Integer

            sID = matrix.Zones(ZoneID).Source.Value
            Return matrix.Sources(sID)

        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Passes zone -1 to the status messages when only the source is known.
    ''' </summary>
    Public Function ProcessMenuSelection(ByVal Source As AVSource, ByVal kpmItem As KeypadMenuItem) As MenuActionEnum
        Return ProcessMenuSelection(-1, Source.SourceID.Value, kpmItem)
    End Function

    ''' <summary>
    ''' Playable items go to PlaySelection2; anything else is matched by its SpecialMenuID. HideMenu
    ''' is returned for a Nothing item, an unrecognized ID, or any exception, such as a missing
    ''' matrix.
    ''' </summary>
    Public Function ProcessMenuSelection(ByVal ZoneID As Integer, ByVal SourceID As Integer, ByVal kpmItem As KeypadMenuItem) As MenuActionEnum
        Dim RetValue As MenuActionEnum = MenuActionEnum.HideMenu
        Dim Src As AVSource
        Dim beh As Remote.AddToQueueEnum
        Dim ct As Integer
        Dim shuffleMsg, repeatMsg As String

        Try
            Src = MatrixInfo.GetMatrix.Sources(SourceID)
            If kpmItem IsNot Nothing Then
                If kpmItem.Playable Then
                    beh = _KeypadDefaultBehavior
                    ' Items without AllowAddToQueue override the configured behavior and always
                    ' replace the queue.
                    If Not kpmItem.CanAppend Then
                        beh = Remote.AddToQueueEnum.ReplaceAndPlayNow
                    End If

                    ct = BelnoVio.SystemSvc.Music.PlaySelection2(Src, kpmItem.MediaItem.ID, Nothing, beh)

                    ' The returned count picks the message. 0 means nothing was added. 1 with an
                    ' appendable item means one track, and 1 otherwise means a station tune. Any
                    ' other count reports the total: 25 gives "Added 25 tracks".
                    Select Case ct
                        Case 0
                            Me.DisplayStatusMessage(ZoneID, SourceID, "No music added", "No music selected", StatusMessageDisplayTimeEnum.Short)
                        Case 1
                            If kpmItem.CanAppend Then   'Example of breakdown here...appendable item (a single track) was selected...
                                Me.DisplayStatusMessage(ZoneID, SourceID, "One track added", "Added one track", StatusMessageDisplayTimeEnum.Short)
                            Else                        'Presumably only order item I know that might return one track and would not append...Mood Station...
                                Me.DisplayStatusMessage(ZoneID, SourceID, "Tuning...", "Tuning to station", StatusMessageDisplayTimeEnum.Short)
                            End If
                        Case Else
                            Me.DisplayStatusMessage(ZoneID, SourceID, "All songs added", "Added " & ct & " tracks", StatusMessageDisplayTimeEnum.Short)
                    End Select

                    'The [Play All] one should return back to the calling menu, which is the parent menu...not the previous menu...
                    If kpmItem.Text = "[Play All]" Then
                        RetValue = MenuActionEnum.DisplayParentMenu
                    Else
                        RetValue = MenuActionEnum.DisplayLastMenu
                    End If
                Else
                    'Handle special case menu items here.  Make certain it doesn't call playselection with these...

                    Select Case kpmItem.SpecialMenuID
                        Case SpecialMenuIDs(SpecialMenuIDEnum.ClearQueue_MenuItemID)
                            _svc.DeleteQueue(Src)
                            Me.DisplayStatusMessage(ZoneID, SourceID, "Songs Cleared", "All Songs Cleared", StatusMessageDisplayTimeEnum.Short)
                            RetValue = MenuActionEnum.DisplayLastMenu

                        ' Works like a radio group: all siblings are unchecked and then the picked
                        ' one is checked, so the open menu shows the new mode without a rebuild.
                        ' On or off is decided by the item's Text, not its ID.
                        Case SpecialMenuIDs(SpecialMenuIDEnum.ShuffleMode_On_MenuItemID), SpecialMenuIDs(SpecialMenuIDEnum.ShuffleMode_Off_MenuItemID)
                            ResetCheckedItems(kpmItem.Parent)
                            kpmItem.IsChecked = True

                            If kpmItem.Text.CompareTo("On") = 0 Then
                                _svc.SetQueueShuffleMode(Src, True)
                                shuffleMsg = "Shuffle On"
                            Else
                                _svc.SetQueueShuffleMode(Src, False)
                                shuffleMsg = "Shuffle Off"
                            End If

                            Me.DisplayStatusMessage(ZoneID, SourceID, shuffleMsg, shuffleMsg, StatusMessageDisplayTimeEnum.Short)
                            RetValue = MenuActionEnum.DisplayParentMenu

                        Case SpecialMenuIDs(SpecialMenuIDEnum.RepeatMode_On_MenuItemID), SpecialMenuIDs(SpecialMenuIDEnum.RepeatMode_Off_MenuItemID), SpecialMenuIDs(SpecialMenuIDEnum.RepeatMode_Once_MenuItemID)
                            ResetCheckedItems(kpmItem.Parent)
                            kpmItem.IsChecked = True

                            ' Any text other than On or Once turns repeat off.
                            Select Case kpmItem.Text
                                Case "On"
                                    _svc.SetQueueRepeatMode(Src, BelnoVio.RepeatModeEnum.RepeatOn)
                                    repeatMsg = "Repeat On"
                                Case "Once"
                                    _svc.SetQueueRepeatMode(Src, BelnoVio.RepeatModeEnum.RepeatOnceOnly)
                                    repeatMsg = "Repeat Once"
                                Case Else
                                    _svc.SetQueueRepeatMode(Src, BelnoVio.RepeatModeEnum.RepeatOff)
                                    repeatMsg = "Repeat Off"
                            End Select

                            Me.DisplayStatusMessage(ZoneID, SourceID, repeatMsg, repeatMsg, StatusMessageDisplayTimeEnum.Short)
                            RetValue = MenuActionEnum.DisplayParentMenu

                        ' The placeholder has no action and only returns to the previous menu.
                        Case SpecialMenuIDs(SpecialMenuIDEnum.Empty_MenuItemID)

                            RetValue = MenuActionEnum.DisplayLastMenu

                    End Select
                End If
            End If
        Catch ex As Exception
            'Can't display anything...It existed although the pointer likely didn't point to anything
        End Try

        Return RetValue
    End Function

    ''' <summary>
    ''' Clears IsChecked on each direct child of parent; grandchildren are left as they are.
    ''' </summary>
    Private Sub ResetCheckedItems(ByVal parent As KeypadMenuItem)
        Dim k As KeypadMenuItem
        k = parent.FirstChild

        Do While k IsNot Nothing
            k.IsChecked = False
            k = k.Next
        Loop


    End Sub

End Class

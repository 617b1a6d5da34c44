' Browses a remote media library page by page, by album, artist, genre, playlist, song or radio
' station, letting the user drill from one level into the next and back again. Each request runs
' in a fixed order: RaisePostBackEvent turns a clicked tab, row, paging button or changed filter
' into new ViewState values. The PreRender handler then computes the layout and fetches one page
' of items, usually with one extra, plus the matching album details for song views, from the
' remote iMediaLibrary object. Render writes nested HTML tables whose client scripts post back to
' this control. The selection lives in ViewState, and each drill-down first pushes a snapshot onto
' a ViewState stack that the back button pops, while row and column counts are plain fields that
' CalculateLayout rebuilds from the stored screen size on every request.
Imports System
Imports Remote
Imports System.Web
Imports System.Web.UI
Imports System.ComponentModel
Imports System.Web.UI.WebControls
Imports System.Collections
Imports System.Configuration

''' <summary>
''' Implements IPostBackEventHandler, so every client script built with
''' GetPostBackEventReference(Me, argument) in Render, and the search box's own __doPostBack call
''' with ClientID, comes back to RaisePostBackEvent carrying that argument string. All output goes
''' through HtmlTextWriter, where attributes added with AddAttribute or AddStyleAttribute attach to
''' the next RenderBeginTag, so each attribute block must sit directly before the tag it belongs to.
''' </summary>
<ToolboxData("<{0}:SelectMusicControl runat=server></{0}:SelectMusicControl>")> _
Public Class SelectMusicControl
    Inherits System.Web.UI.Control
    Implements IPostBackEventHandler

    ''' <summary>
    ''' Chosen in Render from SelectionType and NoCoverArt: ByImages for the three album views when
    ''' covers are shown, ByRows for name and song lists and for album views without covers, and
    ''' None for any other view, which then draws no list at all.
    ''' </summary>
    Public Enum SelectionViewEnum
        ByImages
        ByRows
        None
    End Enum

    ''' <summary>
    ''' The size codes AlbumImageSize takes: 0 to 3 draw covers of 62, 102, 127 and 152 pixels.
    ''' </summary>
    Public Enum imageSizeEnum
        xsmall
        small
        medium
        large
    End Enum

    ''' <summary>
    ''' Raised from RaisePostBackEvent before UpdateSelection runs, so a handler still sees the
    ''' view, album, artist and other ViewState values of the list that was clicked, not the one it
    ''' leads to.
    ''' </summary>
    Public Event Click(ByVal sender As Object, ByVal e As SelectMusicEventArgs)

    ''' <summary>
    ''' PageDown and PageUp are raised before FirstRowIndex is moved, so their handlers still see
    ''' the old first row.
    ''' </summary>
    Public Event PageDown As EventHandler

    Public Event PageUp As EventHandler

    ''' <summary>
    ''' Raised after the back stack has been popped; its arguments carry ReturnToHomePage = True
    ''' only when the stack was already empty, leaving the handler to decide where to go.
    ''' </summary>
    Public Event PageBack(ByVal sender As Object, ByVal e As SelectMusicEventArgs)

    ''' <summary>
    ''' MusicTabSelected carries the chosen letter and FilterTextChanged the new filter text, each
    ''' in a SelectMusicEventArgs built in RaisePostBackEvent.
    ''' </summary>
    Public Event MusicTabSelected(ByVal sender As Object, ByVal e As SelectMusicEventArgs)

    Public Event FilterTextChanged(ByVal sender As Object, ByVal e As SelectMusicEventArgs)

    ''' <summary>
    ''' Button visibility flags; Render overwrites all three on every pass from FirstRowIndex, the
    ''' size of DisplayList and the back stack, so values set elsewhere only last until then.
    ''' </summary>
    Private PageBackVisible As Boolean
    Private PageUpVisible As Boolean
    Private PageDownVisible As Boolean
    ''' <summary>
    ''' Page geometry, not kept in ViewState: these are zero on a new request until CalculateLayout
    ''' fills them, which is why both RaisePostBackEvent and the PreRender handler call it before
    ''' using them.
    ''' </summary>
    Private MaxRows As Integer
    Private MaxImagesPerRow As Integer
    Private MaxImageRows As Integer

    ''' <summary>
    ''' Port and host of the remote media library; the constructor may replace both from
    ''' appSettings, and PlayItems, PlayStation and the PreRender handler join them into the
    ''' remoting URL.
    ''' </summary>
    Private httpChannel As Integer = 7007
    Private machineName As String = "localhost"
    ''' <summary>
    ''' Plain field, False for every new control instance and set from configuration only in the
    ''' PreRender handler.
    ''' </summary>
    Private NoCoverArt As Boolean = False

    ''' <summary>
    ''' Reads httpChannel and machineName from appSettings when present; CType converts the port
    ''' text to Integer, so a value that is not a number throws while the control is being built.
    ''' The host name is then passed through ConvertMachineName.
    ''' </summary>
    Sub New()
        If System.Configuration.ConfigurationManager.AppSettings("httpChannel") IsNot Nothing Then
            httpChannel = CType(System.Configuration.ConfigurationManager.AppSettings("httpChannel"), Integer)
        End If

        If System.Configuration.ConfigurationManager.AppSettings("machineName") IsNot Nothing Then
            machineName = CType(System.Configuration.ConfigurationManager.AppSettings("machineName"), String)
        End If

        machineName = ConvertMachineName(machineName)
    End Sub

    ''' <summary>
    ''' Case-insensitive match, so "localhost" or "LocalHost" both become this computer's name from
    ''' My.Computer.Name; any other name, and Nothing, is returned unchanged.
    ''' </summary>
    Private Function ConvertMachineName(ByVal name As String) As String
        If String.Compare(name, "localhost", True) = 0 Then
            Return My.Computer.Name
        Else
            Return name
        End If
    End Function

    ''' <summary>
    ''' Starting letter from a tab click; it lives only for the current request, so it reaches
    ''' GetMediaLibraryItems in the same request's PreRender handler and is gone on the next
    ''' postback.
    ''' </summary>
    Dim _StartWithChar As String

    ''' <summary>
    ''' MaxItems and DisplayList are filled by the PreRender handler and read by Render; they are
    ''' not in ViewState, so they hold nothing before PreRender on each request.
    ''' </summary>
    Private _MaxItems As Integer
    Private _DisplayList As ArrayList
    ''' <summary>
    ''' Starts True on each request; the PreRender handler turns it off for the song detail view,
    ''' for radio or narrowed lists, and when MaxItems is zero.
    ''' </summary>
    Private _EnableSearch As Boolean = True

    ''' <summary>
    ''' Album details for the entries of DisplayList, fetched only when HasAlbumInfo is true; Render
    ''' reads it at the same positions as DisplayList.
    ''' </summary>
    Private _albumList As System.Collections.ArrayList

    ''' <summary>
    ''' Back stack of SMState snapshots kept in ViewState under "SavedState", created empty on first
    ''' use so callers get a stack rather than Nothing; the 4 is only the starting capacity, not a
    ''' limit.
    ''' </summary>
    <Browsable(False)> _
    Private ReadOnly Property SavedStateStack() As Stack
        Get
            Dim o As Object = ViewState("SavedState")
            If o Is Nothing Then
                Dim S As New Stack(4)
                ViewState.Add("SavedState", S)
                Return S
            End If
            Return CType(o, Stack)
        End Get
    End Property

    ''' <summary>
    ''' Pushes a snapshot of every selection value, FirstRowIndex included, so a later RestoreState
    ''' brings back the exact page the user left. UpdateSelection calls it before each drill-down.
    ''' </summary>
    Public Sub SaveState()
        Dim S As Stack = SavedStateStack
        If Not S Is Nothing Then
            Dim mls As New SMState
            With mls
                .Album = Album
                .Artist = Artist
                .Filter = Filter
                .FirstRowIndex = FirstRowIndex
                .Genre = Genre
                .Playlist = Playlist
                .SelectionType = SelectionType
                .MediaLibraryID = MediaLibraryID
            End With
            S.Push(mls)
        Else
            Throw New Exception("SaveState Internal Error: Stack returned nothing")
        End If
    End Sub

    ''' <summary>
    ''' Pops the newest snapshot and writes each value back through its property, so ViewState
    ''' describes the earlier view again. It throws on an empty stack; RaisePostBackEvent checks the
    ''' count before calling it, while UpdateSelection relies on its own SaveState call just before.
    ''' </summary>
    Public Sub RestoreState()
        Dim mls As SMState
        Dim S As Stack = SavedStateStack
        If S IsNot Nothing Then
            If S.Count > 0 Then
                mls = CType(S.Pop(), SMState)
                With mls
                    Album = .Album
                    Artist = .Artist
                    Filter = .Filter
                    FirstRowIndex = .FirstRowIndex
                    Genre = .Genre
                    Playlist = .Playlist
                    SelectionType = .SelectionType
                    MediaLibraryID = .MediaLibraryID
                End With
            Else
                Throw New Exception("RestoreState Internal Error: No elements available on Stack")
            End If
        Else
            Throw New Exception("RestoreState Internal Error: Stack returned nothing")
        End If
    End Sub


    ''' <summary>
    ''' Empties the back stack; the View setter uses it so a new top-level view starts without
    ''' history, and the back button disappears because Render shows it only while IsStateAvailable
    ''' is true.
    ''' </summary>
    Public Sub ClearState()
        Dim S As Stack = SavedStateStack
        S.Clear()
    End Sub

    ''' <summary>
    ''' True when at least one snapshot is on the back stack; Render uses it to decide whether the
    ''' back button is drawn.
    ''' </summary>
    Public Function IsStateAvailable() As Boolean
        Dim S As Stack = SavedStateStack
        If S.Count > 0 Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' No default: returns Nothing until set, and that value is passed on to the remote library in
    ''' every selection built here.
    ''' </summary>
    <Browsable(False)> _
    Public Property MediaLibraryID() As String
        Get
            Dim o As Object = ViewState("MediaLibraryID")
            Return CType(o, String)
        End Get
        Set(ByVal Value As String)
            ViewState("MediaLibraryID") = Value
        End Set
    End Property

    ''' <summary>
    ''' Current list type; with no stored value the control opens on the album list (ByAlbum).
    ''' UpdateSelection and RestoreState change it directly, while the View setter changes it and
    ''' also resets everything else.
    ''' </summary>
    <Browsable(False)> _
Public Property SelectionType() As MediaLibrarySelectionEnum
        Get
            Dim o As Object = ViewState("SelectionType")
            If o Is Nothing Then
                Return MediaLibrarySelectionEnum.ByAlbum
            End If
            Return CType(o, MediaLibrarySelectionEnum)
        End Get
        Set(ByVal Value As MediaLibrarySelectionEnum)
            ViewState("SelectionType") = Value
        End Set
    End Property

    ''' <summary>
    ''' Reading View is the same as reading SelectionType, but setting it starts a fresh browse:
    ''' first row, filter, album, artist, genre and playlist are cleared and the back stack is
    ''' emptied.
    ''' </summary>
    <Browsable(False)> _
    Public Property View() As MediaLibrarySelectionEnum
        Get
            Return SelectionType
        End Get
        Set(ByVal Value As MediaLibrarySelectionEnum)
            SelectionType = Value
            FirstRowIndex = 0
            Filter = Nothing
            Album = Nothing
            Artist = Nothing
            Genre = Nothing
            Playlist = Nothing
            ClearState()
        End Set
    End Property

    ''' <summary>
    ''' Media kind as a flag value; HasAlbumInfo, isRadio and the PreRender handler test it with And
    ''' against MediaItemTypeEnum.AllRadio, so any radio bit counts as radio. Unset, it reads as
    ''' Unknown.
    ''' </summary>
    <Browsable(False)> _
    Public Property MediaType() As MediaItemTypeEnum
        Get
            Dim o As Object = ViewState("SM_MediaType")
            If o Is Nothing Then
                Return MediaItemTypeEnum.Unknown
            End If
            Return CType(o, MediaItemTypeEnum)
        End Get
        Set(ByVal Value As MediaItemTypeEnum)
            ViewState("SM_MediaType") = Value
        End Set
    End Property

    ''' <summary>
    ''' Album, Playlist, Filter, Artist and Genre read as Nothing until set; Nothing means no
    ''' narrowing on that field, and several checks below test for it.
    ''' </summary>
    <Browsable(False)> _
Public Property Album() As String
        Get
            Return CType(ViewState("Album"), String)
        End Get
        Set(ByVal Value As String)
            ViewState("Album") = Value
        End Set
    End Property

    <Browsable(False)> _
Public Property Playlist() As String
        Get
            Return CType(ViewState("Playlist"), String)
        End Get
        Set(ByVal Value As String)
            ViewState("Playlist") = Value
        End Set
    End Property

    <Browsable(False)> _
    Public Property Filter() As String
        Get
            Return CType(ViewState("Filter"), String)
        End Get
        Set(ByVal Value As String)
            ViewState("Filter") = Value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the selection properties around it, this is backed by a plain field, not ViewState.
    ''' </summary>
    <Browsable(False)> _
    Public Property StartWithChar() As String
        Get
            Return _StartWithChar
        End Get
        Set(ByVal Value As String)
            _StartWithChar = Value
        End Set
    End Property

    <Browsable(False)> _
Public Property Artist() As String
        Get
            Return CType(ViewState("Artist"), String)
        End Get
        Set(ByVal Value As String)
            ViewState("Artist") = Value
        End Set
    End Property

    <Browsable(False)> _
Public Property Genre() As String
        Get
            Return CType(ViewState("Genre"), String)
        End Get
        Set(ByVal Value As String)
            ViewState("Genre") = Value
        End Set
    End Property


    ''' <summary>
    ''' Player target that PlayStation passes to the remote library; PlayNow and AddToQueue take
    ''' their own source ID instead. Defaults to 0.
    ''' </summary>
    <Browsable(False)> _
Public Property SourceID() As Integer
        Get
            Dim o As Object = ViewState("SourceID")
            If o Is Nothing Then
                Return 0
            End If
            Return CType(o, Int32)
        End Get
        Set(ByVal Value As Integer)
            ViewState("SourceID") = Value
        End Set
    End Property

    ''' <summary>
    ''' Absolute index of the first item on the current page of the remote list, 0 when unset. In
    ''' the song detail view it is the index of the one song shown, built by adding the clicked row
    ''' to the page start.
    ''' </summary>
    <Browsable(False)> _
Public Property FirstRowIndex() As Integer
        Get
            Dim o As Object = ViewState("FirstRowIndex")
            If o Is Nothing Then
                Return 0
            End If
            Return CType(o, Int32)
        End Get
        Set(ByVal Value As Integer)
            ViewState("FirstRowIndex") = Value
        End Set
    End Property

    ''' <summary>
    ''' Size code read by Render and CalculateLayout: 0, 1 and 2 pick the smaller sizes, and
    ''' anything else, including the unset default 150, falls to the Case Else branch and the
    ''' 152-pixel large size.
    ''' </summary>
    <Browsable(True)> _
Public Property AlbumImageSize() As Integer
        Get
            Dim o As Object = ViewState("AlbumImageSize")
            If o Is Nothing Then
                Return 150
            End If
            Return CType(o, Int32)


        End Get
        Set(ByVal Value As Integer)
            ViewState("AlbumImageSize") = Value
        End Set
    End Property

    ''' <summary>
    ''' Pixel size of the cover in the album and song headers, 200 when unset; CalculateLayout also
    ''' uses it as the least height kept for the header.
    ''' </summary>
    <Browsable(True)> _
Public Property AlbumHeaderImageSize() As Integer
        Get
            Dim o As Object = ViewState("AlbumHeaderImageSize")
            If o Is Nothing Then
                Return 200
            End If
            Return CType(o, Int32)


        End Get
        Set(ByVal Value As Integer)
            ViewState("AlbumHeaderImageSize") = Value
        End Set
    End Property


    ''' <summary>
    ''' Screen size supplied by the host page and kept in ViewState; CalculateLayout derives all row
    ''' and column counts from ScreenWidth and ScreenHeight, and with the default 0 the counts come
    ''' out zero or negative, so no rows are drawn.
    ''' </summary>
    <Browsable(False)> _
Public Property ScreenWidth() As Integer
        Get
            Dim o As Object = ViewState("ScreenWidth")
            If o Is Nothing Then
                Return 0
            End If
            Return CType(o, Int32)
        End Get
        Set(ByVal Value As Integer)
            ViewState("ScreenWidth") = Value
        End Set
    End Property

    <Browsable(False)> _
Public Property ScreenHeight() As Integer
        Get
            Dim o As Object = ViewState("ScreenHeight")
            If o Is Nothing Then
                Return 0
            End If
            Return CType(o, Int32)
        End Get
        Set(ByVal Value As Integer)
            ViewState("ScreenHeight") = Value
        End Set
    End Property


    ''' <summary>
    ''' When true, Render adds mcfocusable, R, C and tabIndex attributes plus focus and blur
    ''' handlers to tabs, items and buttons, and moves hover styling from mouse events to focus
    ''' events; False when unset.
    ''' </summary>
    <Browsable(False)> _
Public Property isMCERunning() As Boolean
        Get
            Dim o As Object = ViewState("MCERunning")
            If o Is Nothing Then
                Return False
            End If
            Return CType(o, Int32)
        End Get
        Set(ByVal Value As Boolean)
            ViewState("MCERunning") = Value
        End Set
    End Property


    <Browsable(False)> _
Public Property ControlTop() As Integer
        Get
            Dim o As Object = ViewState("ControlTop")
            If o Is Nothing Then
                Return 0
            End If
            Return CType(o, Int32)
        End Get
        Set(ByVal Value As Integer)
            ViewState("ControlTop") = Value
        End Set
    End Property

    <Browsable(False)> _
Public Property ControlLeft() As Integer
        Get
            Dim o As Object = ViewState("ControlLeft")
            If o Is Nothing Then
                Return 0
            End If
            Return CType(o, Int32)
        End Get
        Set(ByVal Value As Integer)
            ViewState("ControlLeft") = Value
        End Set
    End Property

    ''' <summary>
    ''' Tells the PreRender handler whether to fetch AlbumList. Radio media types never get album
    ''' details, whatever the view, because that test comes first.
    ''' </summary>
    Public Function HasAlbumInfo() As Boolean
        If (MediaType And MediaItemTypeEnum.AllRadio) Then
            Return False
        End If

        ' Only the song list (ByItem) and the single-song view (ByItemDetail) load AlbumList.
        If SelectionType = MediaLibrarySelectionEnum.ByItemDetail Or SelectionType = MediaLibrarySelectionEnum.ByItem Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Builds the album summary line: 12 tracks and a Duration of 2710 seconds give "12 tracks,
    ''' 45:10", followed by ", " and Released when that text is not empty. A track count of 0
    ''' converts to False and drops the track part.
    ''' </summary>
    Public Function GetAlbumInfoAsString(ByVal ai As AlbumItem)
        Dim sTemp As String = ""
        If ai.Tracks Then
            sTemp = ai.Tracks & " tracks, "
        End If

        sTemp &= (CalcTime(ai.Duration))

        If ai.Released IsNot Nothing Then
            If ai.Released.Length > 0 Then
                sTemp &= ", " & ai.Released
            End If
        End If

        Return sTemp
    End Function

    ''' <summary>
    ''' Joins a list of names for display: a single entry comes back as it is, without quotes; two
    ''' or more become "'A', 'B'", and an empty list gives an empty string. Longer joins are cut to
    ''' NumChars - 3 characters plus "...", so with NumChars 60 a 75-character join becomes 57
    ''' characters and the dots, 60 in all.
    ''' </summary>
    Public Function ConvertMultiValueToString(ByVal al As ArrayList, ByVal NumChars As Integer)
        Dim sRet As String = ""

        If al.Count = 1 Then
            Return al(0)
        End If

        For x As Integer = 0 To al.Count - 1
            If x = 0 Then
                sRet &= "'" & al(x) & "'"
            Else
                sRet &= ", '" & al(x) & "'"
            End If
        Next

        If sRet.Length > NumChars Then
            sRet = sRet.Substring(0, NumChars - 3) & "..."
        End If

        Return sRet

    End Function

    ''' <summary>
    ''' Escapes text for a single-quoted JavaScript literal inside an event attribute. Backslashes
    ''' are doubled first so the backslashes added for line breaks and quotes are not doubled again;
    ''' "Rock 'n' Roll" becomes "Rock \'n\' Roll". Nothing becomes an empty string.
    ''' </summary>
    Public Function MakeJavaScriptString(ByVal s As String) As String
        If s Is Nothing Then
            Return String.Empty
        End If

        s = s.Replace("\", "\\")
        s = s.Replace(vbCr, "\r").Replace(vbLf, "\n")
        Return s.Replace("'", "\'")
    End Function

    ''' <summary>
    ''' Only puts a backslash before each single quote; used on container names sent as postback
    ''' arguments, and UpdateSelection strips backslashes from the argument it receives.
    ''' </summary>
    Public Function MakeHTMLString(ByVal s As String) As String
        If s Is Nothing Then
            Return String.Empty
        End If

        Return s.Replace("'", "\'")
    End Function

    ''' <summary>
    ''' URL-encodes a cover-art ID for the AlbumImage query value, then escapes the result for the
    ''' single-quoted script strings where the same URL is also written.
    ''' </summary>
    Public Function MakeHTMLFileName(ByVal s As String) As String
        Return MakeJavaScriptString(HttpUtility.UrlEncode(s))
    End Function

    ''' <summary>
    ''' Letter tabs appear only on top-level name lists. Views not listed here, such as
    ''' ByFavorites, fall through and return False.
    ''' </summary>
    Public Function DisplayStartWithMenu() As Boolean
        Select Case SelectionType
            Case MediaLibrarySelectionEnum.ByAlbum
                Return True
            Case MediaLibrarySelectionEnum.ByArtist
                Return True
            Case MediaLibrarySelectionEnum.ByGenre
                Return True
            Case MediaLibrarySelectionEnum.ByGenre
                Return True
            Case MediaLibrarySelectionEnum.AlbumsByArtist
                Return False
            Case MediaLibrarySelectionEnum.AlbumsByGenre
                Return False
            Case MediaLibrarySelectionEnum.ByItemDetail
                Return False
            Case MediaLibrarySelectionEnum.ByItemDetailForPlaylist
                Return False
            Case MediaLibrarySelectionEnum.ByItem
                ' A ByItem view counts as top level only when nothing narrows it.
                If Artist Is Nothing And Album Is Nothing And Genre Is Nothing And Playlist Is Nothing Then
                    Return True
                End If
                Return False
            Case MediaLibrarySelectionEnum.ByPlaylist
                Return False
        End Select

    End Function

    ''' <summary>
    ''' True when any AllRadio bit is set in MediaType; Render, CalculateLayout and UpdateSelection
    ''' switch to station layouts and actions on it.
    ''' </summary>
    Public Function isRadio() As Boolean
        If (MediaType And MediaItemTypeEnum.AllRadio) Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Writes the letter tabs A to Z as one table row holding its own nested table, so the caller
    ''' must have a table open for this row. Each tab posts back "ScrollTo_" plus its letter, which
    ''' RaisePostBackEvent turns into StartWithChar.
    ''' </summary>
    Public Sub RenderMusicTabs(ByVal output As HtmlTextWriter)
        Dim cs As ClientScriptManager = Page.ClientScript

        Dim artistSort() As String = New String() {"A", "B", "C", "D", "E", "F", "G", "H", "I", "J", "K", "L", "M", _
        "N", "O", "P", "Q", "R", "S", "T", "U", "V", "W", "X", "Y", "Z"} ' create an array
        Dim i As Integer
        Dim str As String

        output.RenderBeginTag("tr") 'row
        output.AddAttribute("class", "selectMusicTabsTD")
        output.RenderBeginTag("td")

        output.AddAttribute("cellpadding", "0")
        output.AddAttribute("cellspacing", "0")
        output.AddAttribute("border", "0")
        output.AddAttribute("class", "selectMusicTable")
        output.RenderBeginTag("table")

        output.RenderBeginTag("tr")

        ' Tab ids run tab1 to tab26, one past the array index; under isMCERunning R is fixed at 9
        ' and C runs from 1 to 26 with the same offset.
        For i = 0 To artistSort.Length - 1
            str = "tab" & i + 1
            output.AddAttribute("id", str)
            output.AddAttribute("class", "selectMusicTabs")

            If isMCERunning Then
                output.AddAttribute("R", "9")
                output.AddAttribute("C", CType(1 + i, String))
                output.AddAttribute("mcfocusable", "true")
                output.AddAttribute("onmouseover", "this.focus()")
                output.AddAttribute("onmouseout", "this.blur()")
                output.AddAttribute("onfocus", "this.className='selectMusicTabs_Hover';setFocus(this)")
                output.AddAttribute("onblur", "this.className='selectMusicTabs'")
            Else
                output.AddAttribute("onmouseover", "this.className='selectMusicTabs_Hover'")
                output.AddAttribute("onmouseout", "this.className='selectMusicTabs'")
            End If
            ' For the letter M this posts back "ScrollTo_M".
            output.AddAttribute("onclick", cs.GetPostBackEventReference(Me, "ScrollTo_" + artistSort(i)))

            output.RenderBeginTag("td")
            output.Write(artistSort(i))
            output.RenderEndTag()
        Next
        ' Closes, in order, the inner row, the inner table, the cell and the outer row opened
        ' above.
        output.RenderEndTag()
        output.RenderEndTag()
        output.RenderEndTag()
        output.RenderEndTag()

    End Sub


    ''' <summary>
    ''' Writes one div with the given class and optional id; the text is HTML-encoded here, so
    ''' callers pass raw values. Header div ids written through it must match the ids the client
    ''' handlers in Render update.
    ''' </summary>
    Private Sub RenderDivElement(ByVal output As HtmlTextWriter, _
                                 ByVal CssClass As String, ByVal Text As String, _
                                 Optional ByVal DivID As String = Nothing)
        output.AddAttribute("class", CssClass)
        If (DivID IsNot Nothing) Then
            output.AddAttribute("id", DivID)
        End If
        output.RenderBeginTag("div")
        output.Write(HttpUtility.HtmlEncode(Text))
        output.RenderEndTag()
        output.WriteLine()

    End Sub

    ''' <summary>
    ''' Song detail view: reads the first entry of DisplayList as the MediaItem and the first entry
    ''' of AlbumList, so both lists need at least one entry. The PreRender handler requests exactly
    ''' one item for this view; if none comes back, the index throws and Render's catch ends the
    ''' output.
    ''' </summary>
    Private Sub RenderMediaItemDetail(ByVal output As HtmlTextWriter)

        ' use this routine to renderdetails of a single song
        Dim mi As MediaItem = DirectCast(DisplayList(0), MediaItem)
        Dim theAlbum As AlbumItem = DirectCast(AlbumList(0), AlbumItem)

        Dim trackDisplay As String
        Dim rcDisplay As String

        Dim sAlbumArt As String = Page.TemplateSourceDirectory & "/GetAlbumCoverArt.aspx?Target=MusicLibrary"
        Dim RadioStationImage As String = Page.TemplateSourceDirectory & "/Images/iNetRadio.png"

        ' An empty track text is replaced by a readable note; a YearReleased containing "Unknown"
        ' is likewise shown as "Not available".
        trackDisplay = mi.Track
        If trackDisplay.Length = 0 Then
            trackDisplay = "track number not available"
        End If

        rcDisplay = mi.YearReleased
        If rcDisplay.Contains("Unknown") Then
            rcDisplay = "Not available"
        End If

        ' The four text lines are written before the choice between the plain and cover layouts,
        ' so both layouts show title, duration, track and release.
        RenderDivElement(output, "songDetailsTitle", mi.SongOrTitle)
        RenderDivElement(output, "songDetailsInfo", "Duration: " & CalcTime(mi.Duration))
        RenderDivElement(output, "songDetailsInfo", "Track: " & trackDisplay)
        RenderDivElement(output, "songDetailsReleaseDate", "Released: " & rcDisplay)

        ' select coverart or no coverart layouts
        If NoCoverArt Then
            ' Without covers, album and artist are plain text lines under the details.
            RenderDivElement(output, "selectSongArtist", mi.Album)
            RenderDivElement(output, "selectSongArtist", mi.Artist)
        Else

            ' Cover layout: an outer one-row table whose single cell holds an inner table with the
            ' image in a 25% cell and the album and artist text in a 75% cell.
            output.AddAttribute("cellpadding", "0")
            output.AddAttribute("cellspacing", "0")
            output.AddAttribute("border", "0")
            output.AddAttribute("width", "100%")
            output.AddAttribute("height", "43%")
            output.RenderBeginTag("table")
            output.RenderBeginTag("tr") ' row
            output.AddAttribute("width", "100%")
            output.AddAttribute("class", "albumTD")
            output.RenderBeginTag("td")
            output.WriteLine()

            'start displaying album on the right hand side
            output.AddAttribute("cellpadding", "0")
            output.AddAttribute("cellspacing", "0")
            output.AddAttribute("border", "0")
            output.AddAttribute("width", "100%")
            output.RenderBeginTag("table")
            output.RenderBeginTag("tr")
            output.WriteLine()
            output.AddAttribute("width", "25%")
            output.RenderBeginTag("td")

            output.AddAttribute("align", "center")
            output.RenderBeginTag("p")

            ' Width and height both use AlbumHeaderImageSize, so with the default 200 the image is
            ' 200px square.
            output.AddAttribute("width", CType(AlbumHeaderImageSize, String) + "px")
            output.AddAttribute("height", CType(AlbumHeaderImageSize, String) + "px")

            output.AddAttribute("border", "0")

            ' is this a song or a radio station? if radio, 
            If (mi.Type = MediaItemTypeEnum.iNetRadio) Then

                ' a radio station must show the station icon
                output.AddAttribute("src", RadioStationImage)
            Else
                ' Songs take their cover from GetAlbumCoverArt.aspx with the URL-encoded cover ID
                ' as AlbumImage; with no ID the page is requested without it.
                If mi.AlbumCoverArtID IsNot Nothing Then
                    output.AddAttribute("src", sAlbumArt & "&AlbumImage=" & MakeHTMLFileName(mi.AlbumCoverArtID))
                Else
                    output.AddAttribute("src", sAlbumArt)
                End If
            End If

            output.AddAttribute("class", "albumArt")
            output.AddStyleAttribute("margin", "10px")

            output.RenderBeginTag("img")
            output.RenderEndTag()


            output.RenderEndTag()
            output.RenderEndTag() ' end of td
            output.WriteLine()
            output.AddAttribute("width", "75%")

            output.RenderBeginTag("td")
            output.WriteLine()

            ' is this a song or a radio station?
            If (mi.Type = MediaItemTypeEnum.iNetRadio) Then
                ' Stations show their description and genre or category in the places a song uses
                ' for album and artist.
                RenderDivElement(output, "songDetailsAlbum", mi.StationDescription)
                RenderDivElement(output, "songDetailsArtist", mi.GenreOrCategory)
            Else
                RenderDivElement(output, "songDetailsAlbum", mi.Album)
                RenderDivElement(output, "songDetailsArtist", mi.Artist)
            End If

            ' These six closes match, inside out, the inner td, tr and table and then the outer
            ' td, tr and table.
            output.RenderEndTag()
            output.RenderEndTag()
            output.RenderEndTag()
            output.WriteLine()
            output.RenderEndTag()
            output.RenderEndTag()
            output.RenderEndTag()
            output.WriteLine()
        End If
    End Sub


    ''' <summary>
    ''' Writes the two text lines with ids albumTitle and albumArtist; Render calls it with single
    ''' spaces as placeholders so the elements exist for the row hover and focus scripts, which call
    ''' UpdateFieldOnFocus with these ids.
    ''' </summary>
    Public Sub RenderTitleAndSubTitleHeader(ByVal output As HtmlTextWriter, _
                                ByVal Title As String, ByVal SubTitle As String)

        output.AddAttribute("class", "selectSongTitle")
        output.AddStyleAttribute("textAlign", "right")
        output.AddAttribute("id", "albumTitle")
        output.RenderBeginTag("div")
        output.Write(HttpUtility.HtmlEncode(Title))
        output.RenderEndTag()
        output.WriteLine()

        output.AddAttribute("class", "selectSongArtist")
        output.AddStyleAttribute("textAlign", "right")
        output.AddAttribute("id", "albumArtist")
        output.RenderBeginTag("div")
        output.Write(HttpUtility.HtmlEncode(SubTitle))
        output.RenderEndTag()
        output.WriteLine()
    End Sub

    ''' <summary>
    ''' Album header for the song list: cover image with id albumImage on the left and divs
    ''' albumTitle, albumArtist and albumInfo on the right, all from the first AlbumList entry. The
    ''' song-row scripts in Render update these four ids when another row is hovered or focused.
    ''' </summary>
    Public Sub RenderAlbumCoverAsHeader(ByVal output As HtmlTextWriter)

        Dim sAlbumArt As String = Page.TemplateSourceDirectory & "/GetAlbumCoverArt.aspx?Target=MusicLibrary"
        Dim theAlbum As AlbumItem = DirectCast(AlbumList(0), AlbumItem)

        output.AddAttribute("cellpadding", "0")
        output.AddAttribute("cellspacing", "0")
        output.AddAttribute("border", "0")
        output.AddAttribute("width", "100%")
        output.AddAttribute("height", "43%")
        output.AddAttribute("id", ClientID + "_Summary")
        output.RenderBeginTag("table")
        output.RenderBeginTag("tr") ' row
        output.WriteLine()

        'start displaying album on the right hand side
        output.AddAttribute("width", "25%")
        output.AddAttribute("class", "albumTD")

        output.RenderBeginTag("td")
        output.AddAttribute("align", "center")
        output.RenderBeginTag("p")
        output.AddAttribute("width", CType(AlbumHeaderImageSize, String) + "px")
        output.AddAttribute("height", CType(AlbumHeaderImageSize, String) + "px")

        output.AddAttribute("border", "0")

        If theAlbum.AlbumCoverArtID IsNot Nothing Then
            output.AddAttribute("src", sAlbumArt & "&AlbumImage=" & MakeHTMLFileName(theAlbum.AlbumCoverArtID))
        Else
            output.AddAttribute("src", sAlbumArt)
        End If

        output.AddAttribute("class", "albumArt")
        output.AddStyleAttribute("margin", "10px")
        output.AddAttribute("id", "albumImage")


        output.RenderBeginTag("img")
        output.RenderEndTag()
        output.RenderEndTag()
        output.RenderEndTag()
        output.WriteLine()


        output.AddAttribute("width", "75%")
        output.AddAttribute("class", "albumInfo")


        output.RenderBeginTag("td")
        output.WriteLine()

        RenderDivElement(output, "albumTitle", theAlbum.Name, "albumTitle")
        ' Artists are joined and cut to 60 characters, the same limit the row scripts use when
        ' they refill this div.
        RenderDivElement(output, "albumArtist", ConvertMultiValueToString(theAlbum.Artists, 60), "albumArtist")
        RenderDivElement(output, "albumInfo", GetAlbumInfoAsString(theAlbum), "albumInfo")

        output.RenderEndTag()
        output.RenderEndTag()
        output.RenderEndTag()
        output.WriteLine()

    End Sub
    ''' <summary>
    ''' Writes a single cell with the message "No items found." in place of the list when
    ''' DisplayList is empty.
    ''' </summary>
    Public Sub RenderNoItemsAvaiable(ByVal output As HtmlTextWriter)
        output.AddAttribute("width", "100%")
        output.AddAttribute("height", "100px")
        output.AddAttribute("class", "selectMusicTable")
        output.RenderBeginTag("td")
        output.AddAttribute("class", "noItems")
        output.RenderBeginTag("div")
        output.Write("No items found.")
        output.RenderEndTag()
        output.RenderEndTag()
    End Sub

    ''' <summary>
    ''' Writes the whole control as nested tables in three parts: a header chosen by media type and
    ''' view, the list drawn as an image grid or as rows, and a footer with the search box and the
    ''' paging and back buttons. It only reads state prepared by the PreRender handler: DisplayList,
    ''' AlbumList, MaxItems, NoCoverArt and the layout counts.
    ''' </summary>
    Protected Overrides Sub Render(ByVal output As HtmlTextWriter)
        Dim cs As ClientScriptManager = Page.ClientScript

        ' Any exception from here on ends rendering and is only written to the page trace; tags
        ' already written stay in the output.
        Try

            ' debugging, write control id in case ViewState has not yet been initialized
            output.AddAttribute("id", ClientID)
            output.AddAttribute("cellspacing", "0")
            output.AddAttribute("cellpadding", "0")
            output.AddAttribute("width", "100%")
            output.AddAttribute("height", "100%")
            output.AddAttribute("runat", "server")

            output.RenderBeginTag("table")


            ' Ids built from ClientID plus "_Row", "_Cell", "_Wrapper" and "_Summary" give client
            ' script fixed handles on parts of this control.
            output.AddAttribute("id", ClientID + "_Row")
            output.RenderBeginTag("tr")
            output.AddAttribute("valign", "top")
            output.AddAttribute("width", "100%")

            output.AddAttribute("id", ClientID + "_Cell")

            output.RenderBeginTag("td")
            output.WriteLine()

            ' Radio lists get a blank text header so the station row scripts have albumTitle and
            ' albumArtist elements to fill; the genre list is the one radio view without it.
            If isRadio() Then

                ' Music radio stations do not currently support coverArt
                ' So show just a text layout

                If SelectionType <> MediaLibrarySelectionEnum.ByGenre AND _
                    SelectionType <> MediaLibrarySelectionEnum.ByGenre Then
                    RenderTitleAndSubTitleHeader(output, " ", " ")

                End If
            Else

                ' Album views get a blank text header; the song list gets the cover header, or a
                ' text header without covers, only when AlbumList has entries; the song detail
                ' view draws its own details; other views have no header.
                Select Case SelectionType
                    Case MediaLibrarySelectionEnum.ByAlbum, MediaLibrarySelectionEnum.AlbumsByArtist, MediaLibrarySelectionEnum.AlbumsByGenre
                        RenderTitleAndSubTitleHeader(output, " ", " ")

                    Case MediaLibrarySelectionEnum.ByItem
                        ' The PreRender handler fills AlbumList for ByItem because HasAlbumInfo is
                        ' true there whenever the media is not radio, and this branch is reached
                        ' only for non-radio media.
                        If AlbumList.Count > 0 Then
                            If NoCoverArt Then
                                RenderTitleAndSubTitleHeader(output, " ", " ")
                            Else
                                RenderAlbumCoverAsHeader(output)
                            End If
                        End If
                    Case MediaLibrarySelectionEnum.ByItemDetail
                        RenderMediaItemDetail(output)
                End Select
            End If

            ' Wrapper table around the list; its cell holds either the no-items message or one of
            ' the two list layouts.
            output.AddAttribute("cellspacing", "0")
            output.AddAttribute("cellpadding", "0")
            output.AddAttribute("width", "100%")
            output.AddAttribute("id", ClientID + "_Wrapper")
            output.RenderBeginTag("table")


            output.RenderBeginTag("tr") ' row
            output.RenderBeginTag("td")
            output.WriteLine()


            If DisplayList.Count = 0 Then
                RenderNoItemsAvaiable(output)
            Else


                ' Views not matched below, such as ByItemDetail and ByItemDetailForPlaylist, stay None
                ' and render no list.
                Dim sv As SelectionViewEnum = SelectionViewEnum.None

                ' Maps the view to a layout; for example AlbumsByArtist with covers shown becomes
                ' ByImages, and ByPlaylist becomes ByRows.
                Select Case SelectionType
                    Case MediaLibrarySelectionEnum.ByAlbum, MediaLibrarySelectionEnum.AlbumsByArtist, MediaLibrarySelectionEnum.AlbumsByGenre
                        If NoCoverArt Then
                            sv = SelectionViewEnum.ByRows
                        Else
                            sv = SelectionViewEnum.ByImages
                        End If
                    Case MediaLibrarySelectionEnum.ByArtist, MediaLibrarySelectionEnum.ByGenre, MediaLibrarySelectionEnum.ByGenre, MediaLibrarySelectionEnum.ByItem, MediaLibrarySelectionEnum.ByPlaylist, MediaLibrarySelectionEnum.ByFavorites
                        sv = SelectionViewEnum.ByRows
                End Select

                Select Case sv
                    Case SelectionViewEnum.ByImages

                        Dim sAlbumArt As String = Page.TemplateSourceDirectory & "/GetAlbumCoverArt.aspx?Target=MusicLibrary"
                        Dim theAlbum As AlbumItem
                        Dim ri As Integer
                        Dim ci As Integer
                        Dim sString As String
                        Dim SelectClass As String
                        Dim ImageSize As String
                        ' Size code to class names and pixel size; for code 1 the cell class is
                        ' albumSmall, the image class selectMusicAlbumSmall, and the spacer 102
                        ' pixels square.
                        Select Case AlbumImageSize
                            Case 0
                                SelectClass = "selectMusicAlbumXSmall"
                                sString = "albumXSmall"
                                ImageSize = "62"

                            Case 1
                                SelectClass = "selectMusicAlbumSmall"
                                sString = "albumSmall"
                                ImageSize = "102"

                            Case 2
                                SelectClass = "selectMusicAlbumMedium"
                                sString = "albumMedium"
                                ImageSize = "127"
                            Case Else
                                SelectClass = "selectMusicAlbumLarge"
                                sString = "albumLarge"
                                ImageSize = "152"
                        End Select

                        ' Outer table for the grid: the optional letter-tab row comes first, then
                        ' a row whose cell holds the image table.
                        output.AddAttribute("cellpadding", "0")
                        output.AddAttribute("cellspacing", "0")
                        output.AddAttribute("border", "0")
                        output.AddAttribute("class", "selectMusicTable")
                        output.RenderBeginTag("table") 'start of left tabs and image section
                        If DisplayStartWithMenu() Then
                            RenderMusicTabs(output) 'left tab column
                        End If

                        output.RenderBeginTag("tr") 'row
                        output.RenderBeginTag("td")    ' Image Column
                        output.AddAttribute("cellpadding", "0")
                        output.AddAttribute("cellspacing", "0")
                        output.AddAttribute("border", "0")
                        output.AddAttribute("align", "center")
                        output.RenderBeginTag("table")

                        ' Fills MaxImageRows rows of MaxImagesPerRow cells, item index ri *
                        ' MaxImagesPerRow + ci. With 6 per row and 14 items, rows 0 and 1 show
                        ' items 0 to 11, row 2 shows items 12 and 13 and four spacer cells, and
                        ' any later row stays empty. DisplayList may hold one item more than the
                        ' grid, fetched only to tell whether a next page exists; it is never
                        ' drawn.
                        For ri = 0 To MaxImageRows - 1
                            output.RenderBeginTag("tr")

                            If ri * MaxImagesPerRow < DisplayList.Count Then

                                For ci = 0 To MaxImagesPerRow - 1
                                    If ri * MaxImagesPerRow + ci < DisplayList.Count Then

                                        output.RenderBeginTag("td")

                                        'line below does something useful, it adds space between the images
                                        output.AddAttribute("src", "images/spacer.gif")
                                        ' A spacer image the size of the cover comes first in each
                                        ' cell, ahead of the clickable div.
                                        output.AddAttribute("border", "0")
                                        output.AddAttribute("width", ImageSize)
                                        output.AddAttribute("height", ImageSize)
                                        output.RenderBeginTag("img")
                                        output.RenderEndTag()

                                        ' get the next album
                                        theAlbum = CType(DisplayList(ri * MaxImagesPerRow + ci), AlbumItem)

                                        output.AddAttribute("class", sString)
                                        ' Ids share the item index: cell div ITEM8 holds image
                                        ' Album8 for the ninth album, and the scripts below find
                                        ' the image by that Album id to switch its class.
                                        output.AddAttribute("id", "ITEM" + (ri * MaxImagesPerRow + ci).ToString)

                                        ' Under isMCERunning, R is 10 + ri, C is 1 + ci and
                                        ' tabIndex 1000 + index, so item 8 in a six-wide grid gets
                                        ' R 11, C 3 and tabIndex 1008; hover moves focus, and the
                                        ' focus handler does the highlighting and header updates.
                                        If isMCERunning Then
                                            output.AddAttribute("R", CType(10 + ri, String))
                                            output.AddAttribute("C", CType(1 + ci, String))
                                            output.AddAttribute("tabIndex", CType(ri * MaxImagesPerRow + ci + 1000, String))
                                            output.AddAttribute("mcfocusable", "true")
                                            output.AddAttribute("onmouseover", "this.focus()")
                                            output.AddAttribute("onmouseout", "this.blur()")
                                            output.AddAttribute("onfocus", "setFocus(this);$get('Album" + (ri * MaxImagesPerRow + ci).ToString + "').className='" + SelectClass + "_Hover'; this.className='" + sString + "_Hover';UpdateFieldOnFocus('albumTitle','" + MakeJavaScriptString(theAlbum.Name) + "');UpdateFieldOnFocus('albumArtist','" + MakeJavaScriptString(ConvertMultiValueToString(theAlbum.Artists, 60)) + "')")
                                            output.AddAttribute("onblur", "$get('Album" + (ri * MaxImagesPerRow + ci).ToString + "').className='" + SelectClass + "'; this.className='" + sString + "'")
                                        Else
                                            ' Without isMCERunning the same highlighting and
                                            ' header text updates run on mouse over, and mouse out
                                            ' restores both class names.
                                            output.AddAttribute("onmouseover", "$get('Album" + (ri * MaxImagesPerRow + ci).ToString + "').className='" + SelectClass + "_Hover';this.className='" + sString + "_Hover';UpdateFieldOnFocus('albumTitle','" + MakeJavaScriptString(theAlbum.Name) + "');UpdateFieldOnFocus('albumArtist','" + MakeJavaScriptString(ConvertMultiValueToString(theAlbum.Artists, 60)) + "')")
                                            output.AddAttribute("onmouseout", "$get('Album" + (ri * MaxImagesPerRow + ci).ToString + "').className='" + SelectClass + "'; this.className='" + sString + "'")
                                        End If
                                        ' Clicking marks the image active and posts back the
                                        ' album's AlbumKey, which UpdateSelection stores as the
                                        ' album whose songs are listed next.
                                        output.AddAttribute("onclick", "$get('Album" + (ri * MaxImagesPerRow + ci).ToString + "').className='" + SelectClass + "_Active'; this.className='" + sString + "_Hover';" + cs.GetPostBackEventReference(Me, theAlbum.AlbumKey))
                                        output.RenderBeginTag("div")
                                        ' Cover URL as in the headers: GetAlbumCoverArt.aspx, with
                                        ' AlbumImage only when the album has a cover ID.
                                        If theAlbum.AlbumCoverArtID IsNot Nothing Then
                                            output.AddAttribute("src", sAlbumArt & "&AlbumImage=" & MakeHTMLFileName(theAlbum.AlbumCoverArtID))
                                        Else
                                            output.AddAttribute("src", sAlbumArt)
                                        End If

                                        output.AddAttribute("class", SelectClass)
                                        output.AddAttribute("border", "0")
                                        output.AddAttribute("id", "Album" + (ri * MaxImagesPerRow + ci).ToString)
                                        output.RenderBeginTag("img")
                                        output.RenderEndTag()
                                        output.RenderEndTag()

                                        output.RenderEndTag()
                                    Else
                                        ' Cells past the end of the list in a partly filled row
                                        ' get only a spacer, keeping the row width.
                                        output.RenderBeginTag("td")
                                        output.AddAttribute("src", "images/spacer.gif")
                                        output.AddAttribute("border", "0")
                                        output.AddAttribute("width", ImageSize)
                                        output.AddAttribute("height", ImageSize)
                                        output.RenderBeginTag("img")
                                        output.RenderEndTag()
                                        output.RenderEndTag()
                                    End If
                                    output.WriteLine()

                                Next ci

                            End If
                            ' Closes the grid row; rows with no items still emit an empty tr.
                            output.RenderEndTag()
                            output.WriteLine()

                        Next ri

                        output.RenderEndTag() 'finish off the table with the answer
                        output.RenderEndTag() 'end the table
                        output.RenderEndTag() 'end the td

                    ' Row layout: one table row per item up to MaxRows, with the letter tabs on
                    ' top when DisplayStartWithMenu allows. What a click posts back depends on the
                    ' view: a row position for songs, an AlbumKey for albums, a StationID for
                    ' stations and a name for the other lists.
                    Case SelectionViewEnum.ByRows
                        Dim sAlbumArt As String = Page.TemplateSourceDirectory & "/GetAlbumCoverArt.aspx?Target=MusicLibrary"
                        output.AddAttribute("cellpadding", "2")
                        output.AddAttribute("cellspacing", "1")
                        output.AddAttribute("border", "0")
                        output.AddAttribute("class", "albumViewTable")
                        output.AddAttribute("id", "musicInfoArea")

                        output.RenderBeginTag("table") 'start of left tabs and image section
                        If DisplayStartWithMenu() Then
                            RenderMusicTabs(output) 'left tab column
                        End If

                        ' Only rows that have an item are written, so DisplayList's look-ahead
                        ' item at index MaxRows is never shown.
                        For rowIndex As Integer = 0 To MaxRows - 1
                            ' Extra focus call added to mouse-over scripts under isMCERunning;
                            ' empty otherwise.
                            Dim sMCERunningjavascript As String = ""

                            If rowIndex < DisplayList.Count Then
                                output.RenderBeginTag("tr")
                                output.AddAttribute("class", "albumViewTD")
                                ' Row ids ITEM0, ITEM1 and so on follow the position on the page,
                                ' not the absolute index.
                                output.AddAttribute("id", "ITEM" + rowIndex.ToString)

                                ' Under isMCERunning a row gets R 10 + rowIndex, C 1 and tabIndex
                                ' 1000 + rowIndex, so row 3 gets R 13 and tabIndex 1003.
                                If isMCERunning Then
                                    sMCERunningjavascript = "setFocus(this);"
                                    output.AddAttribute("R", CType(10 + rowIndex, String))
                                    output.AddAttribute("C", CType(1, String))
                                    output.AddAttribute("tabIndex", CType(1000 + rowIndex, String))
                                    output.AddAttribute("mcfocusable", "true")
                                    output.AddAttribute("onmouseout", "this.className='albumViewTD';this.blur()")
                                    output.AddAttribute("onblur", "this.className='albumViewTD'")
                                Else
                                    output.AddAttribute("onmouseout", "this.className='albumViewTD'")
                                End If


                                ' Music radio item colors are different
                                If isRadio() Then
                                    ' Radio lists: the genre list posts back the container name,
                                    ' which UpdateSelection stores as Genre before switching to
                                    ' the station list; the other radio views post back the
                                    ' station's StationID, which UpdateSelection hands to
                                    ' PlayStation in the station list and favorites.
                                    Select Case View
                                        Case MediaLibrarySelectionEnum.ByGenre, MediaLibrarySelectionEnum.ByGenre
                                            output.AddAttribute("onmouseover", "this.className='albumViewTD_Hover';" + sMCERunningjavascript)
                                            If isMCERunning Then
                                                output.AddAttribute("onfocus", "this.className='albumViewTD_Hover';")
                                            End If
                                            output.AddAttribute("onclick", "this.className='albumViewTD_Active';" + cs.GetPostBackEventReference(Me, (CType(DisplayList(rowIndex), MediaLibraryContainer).Name)))
                                        Case Else
                                            ' display radio stations with filter sort
                                            If isMCERunning Then
                                                ' Station rows fill the blank header with the
                                                ' station description and genre or category, on
                                                ' focus under isMCERunning and on mouse over
                                                ' otherwise.
                                                output.AddAttribute("onmouseover", "this.focus()")
                                                output.AddAttribute("onfocus", "this.className='albumViewTD_Hover';" + _
                                                            "UpdateFieldOnFocus('albumTitle','" + _
                                                                    MakeJavaScriptString(CType(DisplayList(rowIndex), MediaItem).StationDescription) + "');" + _
                                                            "UpdateFieldOnFocus('albumArtist','" + _
                                                                MakeJavaScriptString(CType(DisplayList(rowIndex), MediaItem).GenreOrCategory) + "');")
                                            Else
                                                output.AddAttribute("onmouseover", "this.className='albumViewTD_Hover';" + _
                                                            "UpdateFieldOnFocus('albumTitle','" + _
                                                                    MakeJavaScriptString(CType(DisplayList(rowIndex), MediaItem).StationDescription) + "');" + _
                                                            "UpdateFieldOnFocus('albumArtist','" + _
                                                                MakeJavaScriptString(CType(DisplayList(rowIndex), MediaItem).GenreOrCategory) + "');" _
                                                        )
                                            End If


                                            output.AddAttribute("onclick", "this.className='albumViewTD_Active';" + cs.GetPostBackEventReference(Me, (CType(DisplayList(rowIndex), MediaItem).StationID)))
                                    End Select
                                Else
                                    ' Non-radio lists choose their click argument and header
                                    ' updates by the current view.
                                    Select Case SelectionType
                                        Case MediaLibrarySelectionEnum.ByItem, MediaLibrarySelectionEnum.ByItemDetail

                                            ' Song rows post back their position on the page as
                                            ' text; UpdateSelection adds it to FirstRowIndex to
                                            ' find the song.
                                            output.AddAttribute("onclick", "this.className='albumViewTD_Active';" + cs.GetPostBackEventReference(Me, CStr(rowIndex)))

                                            ' When an album is already chosen and covers are
                                            ' shown, the header already describes that album, so
                                            ' rows only change their own style. Otherwise each row
                                            ' refreshes the header from its own AlbumList entry.
                                            If Album IsNot Nothing And NoCoverArt = False Then
                                                output.AddAttribute("onmouseover", "this.className='albumViewTD_Hover';" + sMCERunningjavascript)
                                                If isMCERunning Then
                                                    output.AddAttribute("onfocus", "this.className='albumViewTD_Hover';")
                                                End If

                                            Else
                                                Dim theAlbum As AlbumItem
                                                If NoCoverArt Then
                                                    ' AlbumList is read at the row's own position, so it
                                                    ' must line up entry for entry with DisplayList, as
                                                    ' the PreRender handler builds it from that list.
                                                    theAlbum = CType(AlbumList(rowIndex), AlbumItem)
                                                    If isMCERunning Then
                                                        output.AddAttribute("onmouseover", "this.className='albumViewTD_Hover';" + sMCERunningjavascript)

                                                        output.AddAttribute("onfocus", "this.className='albumViewTD_Hover';" + _
                                         "UpdateFieldOnFocus('albumTitle','" + MakeJavaScriptString(theAlbum.Name) + "');" + _
                                         "UpdateFieldOnFocus('albumArtist','" + MakeJavaScriptString(ConvertMultiValueToString(theAlbum.Artists, 60)) + "')" _
                                         )


                                                    Else
                                                        output.AddAttribute("onmouseover", "this.className='albumViewTD_Hover';" + _
                                                            "UpdateFieldOnFocus('albumTitle','" + MakeJavaScriptString(theAlbum.Name) + "');" + _
                                                            "UpdateFieldOnFocus('albumArtist','" + MakeJavaScriptString(ConvertMultiValueToString(theAlbum.Artists, 60)) + "')" _
                                                                            )
                                                    End If
                                                Else
                                                    ' With covers, the row also swaps the header image
                                                    ' and the album info line, giving four updates:
                                                    ' title, artists, info text and image URL.
                                                    theAlbum = CType(AlbumList(rowIndex), AlbumItem)

                                                    Dim albumImage As String
                                                    If theAlbum.AlbumCoverArtID IsNot Nothing Then
                                                        albumImage = sAlbumArt & "&AlbumImage=" & MakeHTMLFileName(theAlbum.AlbumCoverArtID)
                                                    Else
                                                        albumImage = sAlbumArt
                                                    End If

                                                    If isMCERunning Then
                                                        output.AddAttribute("onmouseover", "this.className='albumViewTD_Hover';" + sMCERunningjavascript)

                                                        output.AddAttribute("onfocus", "this.className='albumViewTD_Hover';" + _
                                         "UpdateFieldOnFocus('albumTitle','" + MakeJavaScriptString(theAlbum.Name) + "'); " + _
                                         "UpdateFieldOnFocus('albumArtist','" + MakeJavaScriptString(ConvertMultiValueToString(theAlbum.Artists, 60)) + "'); " + _
                                         "UpdateFieldOnFocus('albumInfo','" & MakeJavaScriptString(GetAlbumInfoAsString(theAlbum)) & "'); " & _
                                         "UpdateImageOnFocus('albumImage','" & albumImage & "')" _
                                         )

                                                    Else
                                                        output.AddAttribute("onmouseover", "this.className='albumViewTD_Hover';" + _
                                                            "UpdateFieldOnFocus('albumTitle','" + MakeJavaScriptString(theAlbum.Name) + "'); " + _
                                                            "UpdateFieldOnFocus('albumArtist','" + MakeJavaScriptString(ConvertMultiValueToString(theAlbum.Artists, 60)) + "'); " + _
                                                            "UpdateFieldOnFocus('albumInfo','" & MakeJavaScriptString(GetAlbumInfoAsString(theAlbum)) & "'); " & _
                                                            "UpdateImageOnFocus('albumImage','" & albumImage & "')" _
                                                            )

                                                    End If
                                                End If
                                            End If

                                        ' Album rows post back the AlbumKey and put the album name
                                        ' and up to 60 characters of artists into the header.
                                        Case MediaLibrarySelectionEnum.ByAlbum, MediaLibrarySelectionEnum.AlbumsByArtist, MediaLibrarySelectionEnum.AlbumsByGenre
                                            output.AddAttribute("onclick", "this.className='albumViewTD_Active';" + cs.GetPostBackEventReference(Me, (CType(DisplayList(rowIndex), AlbumItem).AlbumKey)))

                                            If isMCERunning Then
                                                output.AddAttribute("onmouseover", "this.className='albumViewTD_Hover';" + sMCERunningjavascript)
                                                output.AddAttribute("onfocus", "this.className='albumViewTD_Hover';" + _
                                                    "UpdateFieldOnFocus('albumTitle','" + MakeJavaScriptString(CType(DisplayList(rowIndex), AlbumItem).Name) + "');" + _
                                                    "UpdateFieldOnFocus('albumArtist','" + MakeJavaScriptString(ConvertMultiValueToString(CType(DisplayList(rowIndex), AlbumItem).Artists, 60)) + "')" _
                                                    )
                                            Else
                                                output.AddAttribute("onmouseover", "this.className='albumViewTD_Hover';" + _
                                                "UpdateFieldOnFocus('albumTitle','" + MakeJavaScriptString(CType(DisplayList(rowIndex), AlbumItem).Name) + "');" + _
                                                "UpdateFieldOnFocus('albumArtist','" + MakeJavaScriptString(ConvertMultiValueToString(CType(DisplayList(rowIndex), AlbumItem).Artists, 60)) + "')" _
                                                )
                                            End If

                                        Case Else
                                            ' Other lists, such as artists, genres and playlists,
                                            ' post back the container name with quotes escaped by
                                            ' MakeHTMLString; UpdateSelection removes the
                                            ' backslashes again.
                                            output.AddAttribute("onclick", "this.className='albumViewTD_Active';" + cs.GetPostBackEventReference(Me, MakeHTMLString((CType(DisplayList(rowIndex), MediaLibraryContainer).Name))))

                                            If isMCERunning Then
                                                output.AddAttribute("onmouseover", "this.className='albumViewTD_Hover';" + sMCERunningjavascript)
                                                output.AddAttribute("onfocus", "this.className='albumViewTD_Hover';")
                                            Else
                                                output.AddAttribute("onmouseover", "this.className='albumViewTD_Hover';")
                                            End If


                                    End Select
                                End If

                                ' Each row's text sits in a div fixed at 22 pixels high with
                                ' overflow hidden, so long names are clipped instead of making the
                                ' row taller; CalculateLayout counts 27 pixels per row.
                                output.RenderBeginTag("td")
                                output.AddStyleAttribute("height", "22px")
                                output.AddStyleAttribute("overflow", "hidden")
                                output.RenderBeginTag("div")


                                ' The item type in DisplayList must match the view: AlbumItem for
                                ' album views, MediaItem for songs and favorites, and
                                ' MediaLibraryContainer for the rest; a mismatch throws
                                ' InvalidCastException and ends rendering through the catch below.
                                Select Case SelectionType
                                    Case MediaLibrarySelectionEnum.ByAlbum, MediaLibrarySelectionEnum.AlbumsByArtist, MediaLibrarySelectionEnum.AlbumsByGenre
                                        output.Write(HttpUtility.HtmlEncode(DirectCast(DisplayList(rowIndex), AlbumItem).Name))
                                    Case MediaLibrarySelectionEnum.ByItem, MediaLibrarySelectionEnum.ByFavorites
                                        output.Write(HttpUtility.HtmlEncode(DirectCast(DisplayList(rowIndex), MediaItem).SongOrTitle))
                                    Case Else
                                        output.Write(HttpUtility.HtmlEncode(DirectCast(DisplayList(rowIndex), MediaLibraryContainer).Name))
                                End Select

                                output.RenderEndTag()
                                output.RenderEndTag()
                                output.RenderEndTag()
                                output.WriteLine()
                            End If
                        Next
                End Select
            End If

            ' No page-up in detail views or on the first page. Page-down appears when more items
            ' came back than MaxItems, which can happen because the PreRender handler asks for
            ' MaxItems + 1: with MaxItems 20, a 21st item means a next page exists.
            If SelectionType = MediaLibrarySelectionEnum.ByItemDetail Or _
               SelectionType = MediaLibrarySelectionEnum.ByItemDetailForPlaylist Or _
                FirstRowIndex = 0 Then
                PageUpVisible = False
            Else
                PageUpVisible = True
            End If
            If DisplayList.Count > MaxItems Then
                PageDownVisible = True
            Else
                PageDownVisible = False
            End If

            ' Back appears exactly when the stack holds a snapshot.
            PageBackVisible = IsStateAvailable()


            ' The footer row is written only if at least one button or the search box is wanted.
            If PageDownVisible Or PageUpVisible Or PageBackVisible Or EnableSearch Then

                output.AddAttribute("cellpadding", "0")
                output.AddAttribute("cellspacing", "0")
                output.AddAttribute("border", "0")
                output.AddAttribute("width", "100%")
                output.RenderBeginTag("table") ' start of last row table
                output.RenderBeginTag("tr") ' start table row
                ' Search cell: a spacer, the text box and, when configuration enables it, the
                ' virtual keyboard icon, each in its own cell of a small table.
                If EnableSearch Then
                    output.AddAttribute("class", "searchTab")
                    output.RenderBeginTag("td")
                    output.AddAttribute("cellspacing", "0")
                    output.AddAttribute("cellpadding", "0")
                    output.AddAttribute("border", "0")
                    output.AddAttribute("id", "searchFooter")
                    output.RenderBeginTag("table")
                    output.RenderBeginTag("tr")
                    output.RenderBeginTag("td")
                    output.AddAttribute("src", "images/spacer.gif")
                    output.AddAttribute("width", "116")
                    output.AddAttribute("height", "25")
                    output.AddAttribute("border", "0")
                    output.RenderBeginTag("img")
                    output.RenderEndTag()

                    output.RenderEndTag() ' td
                    output.RenderBeginTag("td")

                    ' The box shows the current Filter, or empty text when there is none.
                    output.AddAttribute("tabIndex", "200")
                    output.AddAttribute("type", "text")
                    output.AddAttribute("id", "searchInput")
                    output.AddAttribute("class", "search")
                    If Filter IsNot Nothing Then
                        output.AddAttribute("value", Filter)
                    Else
                        output.AddAttribute("value", "")
                    End If

                    output.AddAttribute("onfocus", "setFocus(this)")
                    ' Changing the text posts back "FilterChanged=" plus the new value to this
                    ' control; RaisePostBackEvent takes the text after the first '=' as the filter
                    ' and restarts at the first row.
                    output.AddAttribute("onchange", "__doPostBack('" + ClientID + "','FilterChanged=' + this.value)")
                    output.RenderBeginTag("input")

                    output.RenderEndTag() ' input
                    output.RenderEndTag() ' td

                    ' Should we turn on virtual keyboard support.
                    If System.Configuration.ConfigurationManager.AppSettings("enableVirtualKeyboard") IsNot Nothing AndAlso _
                        CType(System.Configuration.ConfigurationManager.AppSettings("enableVirtualKeyboard"), Boolean) Then

                        ' Keyboard icon, drawn only when appSettings enableVirtualKeyboard
                        ' converts to True; its click calls showVirtualKeyboard with this icon's
                        ' own id, ClientID plus "_Keyboard".
                        output.RenderBeginTag("td")

                        output.AddAttribute("id", ClientID + "_Keyboard")
                        output.AddAttribute("class", "searchKeybdIcon")

                        If isMCERunning Then

                            output.AddAttribute("mcfocusable", "true")
                            output.AddAttribute("R", "90")
                            output.AddAttribute("C", "1")
                            output.AddAttribute("tabIndex", "201")
                            output.AddAttribute("onmouseover", "this.className='searchKeybdIcon_Hover';this.focus();")
                            output.AddAttribute("onmouseout", "this.className='searchKeybdIcon'; this.blur();")
                            output.AddAttribute("onfocus", "this.className='searchKeybdIcon_Hover';")
                            output.AddAttribute("onblur", "this.className='searchKeybdIcon'")

                        Else
                            output.AddAttribute("onmouseover", "this.className='searchKeybdIcon_Hover'")
                            output.AddAttribute("onmouseout", "this.className='searchKeybdIcon'")
                        End If

                        output.AddAttribute("onclick", "this.className='searchKeybdIcon_Active';showVirtualKeyboard('" & ClientID + "_Keyboard" & "',20,'keyboardInput');")

                        output.RenderBeginTag("div")
                        output.RenderEndTag() ' div
                        output.RenderEndTag() ' td
                    End If
                    output.RenderEndTag() ' tr
                    output.RenderEndTag() ' table
                    output.RenderEndTag() ' td
                End If


                ' Right-aligned cell for the buttons, written in the order page down, page up,
                ' back; under isMCERunning their tabIndex values run the other way, 204, 203 and
                ' 202, and C runs 3, 2, 1.
                output.RenderBeginTag("td")

                output.AddStyleAttribute("text-align", "right")
                output.RenderBeginTag("div")


                If PageDownVisible Then
                    output.AddAttribute("id", "PageDownCmd")
                    output.AddAttribute("class", "pageDown")

                    If isMCERunning Then
                        output.AddAttribute("mcfocusable", "true")
                        output.AddAttribute("R", "91")
                        output.AddAttribute("C", "3")
                        output.AddAttribute("tabIndex", "204")
                        output.AddAttribute("onmouseover", "this.className='pageDown_Hover';this.focus();")
                        output.AddAttribute("onmouseout", "this.className='pageDown';this.blur();")
                        output.AddAttribute("onfocus", "this.className='pageDown_Hover';")
                        output.AddAttribute("onblur", "this.className='pageDown';")
                    Else
                        output.AddAttribute("onmouseover", "this.className='pageDown_Hover';")
                        output.AddAttribute("onmouseout", "this.className='pageDown';")
                    End If

                    ' Posts back "PageDown", which advances FirstRowIndex by one page in
                    ' RaisePostBackEvent.
                    output.AddAttribute("onclick", "this.className='pageDown_Active';" + cs.GetPostBackEventReference(Me, "PageDown"))
                    output.RenderBeginTag("div")
                    output.RenderEndTag()
                End If

                If PageUpVisible Then
                    output.AddAttribute("id", "PageUpCmd")
                    output.AddAttribute("class", "pageUp")
                    If isMCERunning Then
                        output.AddAttribute("mcfocusable", "true")
                        output.AddAttribute("R", "91")
                        output.AddAttribute("C", "2")
                        output.AddAttribute("tabIndex", "203")
                        output.AddAttribute("onmouseover", "this.className='pageUp_Hover';this.focus();")
                        output.AddAttribute("onmouseout", "this.className='pageUp';this.blur();")
                        output.AddAttribute("onfocus", "this.className='pageUp_Hover';")
                        output.AddAttribute("onblur", "this.className='pageUp';")
                    Else
                        output.AddAttribute("onmouseover", "this.className='pageUp_Hover';")
                        output.AddAttribute("onmouseout", "this.className='pageUp';")
                    End If

                    ' Posts back "PageUp"; RaisePostBackEvent moves back one page and stops at 0.
                    output.AddAttribute("onclick", "this.className='pageUp_Active';" + cs.GetPostBackEventReference(Me, "PageUp"))
                    output.RenderBeginTag("div")
                    output.RenderEndTag()
                End If

                If PageBackVisible Then
                    output.AddAttribute("id", "PageBackCmd")
                    output.AddAttribute("class", "previousScreen")
                    If isMCERunning Then

                        output.AddAttribute("mcfocusable", "true")
                        output.AddAttribute("R", "91")
                        output.AddAttribute("C", "1")
                        output.AddAttribute("tabIndex", "202")
                        output.AddAttribute("onmouseover", "this.className='previousScreen_Hover';this.focus();")
                        output.AddAttribute("onmouseout", "this.className='previousScreen';this.blur();")
                        output.AddAttribute("onfocus", "this.className='previousScreen_Hover';")
                        output.AddAttribute("onblur", "this.className='previousScreen';")
                    Else
                        output.AddAttribute("onmouseover", "this.className='previousScreen_Hover';")
                        output.AddAttribute("onmouseout", "this.className='previousScreen';")
                    End If

                    ' Posts back "PageBack", which pops the back stack or, when it is empty, tells
                    ' the page to go home.
                    output.AddAttribute("onclick", "this.className='previousScreen_Active';" + cs.GetPostBackEventReference(Me, "PageBack"))
                    output.RenderBeginTag("div")
                    output.RenderEndTag()
                End If
                output.RenderEndTag() ' div

                output.RenderEndTag() ' td
                output.RenderEndTag() ' tr

                output.RenderEndTag() ' last row table
            End If
            output.RenderEndTag() ' td
            output.RenderEndTag() ' tr
            output.RenderEndTag() ' table

            output.RenderEndTag() ' td
            output.RenderEndTag() ' tr
            output.RenderEndTag() ' table
        Catch ex As Exception
            ' Errors are reported through the ASP.NET trace only; the user sees whatever markup
            ' was written before the failure.
            HttpContext.Current.Trace.Warn("SelectMusicControl", "Error in Render", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same back action as the back button from server code, including the layout
    ''' recalculation and the PageBack event.
    ''' </summary>
    Public Sub SubmitPageBack()
        RaisePostBackEvent("PageBack")
    End Sub

    ''' <summary>
    ''' PlayNow and AddToQueue both send the whole current selection through PlayItems, differing
    ''' only in the AddToQueue flag, and return its result, 0 on failure.
    ''' </summary>
    Public Function PlayNow(ByVal sourceID As Integer) As Integer
        Return PlayItems(sourceID, False)
    End Function

    Public Function AddToQueue(ByVal sourceID As Integer) As Integer
        Return PlayItems(sourceID, True)
    End Function

    ' PlayItems
    Private Function PlayItems(ByVal SourceID As Integer, ByVal AddToQueue As Boolean) As Integer
        ' Sends the current view as a selection to the remote PlaySelections call and returns its
        ' result; any exception, from the connection or the call, is swallowed and gives 0.
        Try

            Dim MediaSel As New MediaLibrarySelection
            Dim obj As iMediaLibrary = DirectCast(Activator.GetObject(GetType(iMediaLibrary), "http://" + machineName + ":" + httpChannel.ToString + "/RemoteMediaLibraryObject.soap"), iMediaLibrary)
            With MediaSel
                .Album = Album
                .Artist = Artist
                .Genre = Genre
                .Playlist = Playlist
                .Filter = Filter

                ' ItemIndex carries FirstRowIndex, which in the song detail view is the absolute
                ' index of the chosen song.
                .ItemIndex = FirstRowIndex
                .MediaType = MediaType
                .MediaLibraryID = MediaLibraryID

                ' A song list or song detail view inside a playlist is sent as ByPlaylist or
                ' ByItemDetailForPlaylist, so the remote side is told the songs come from
                ' Playlist; other views are sent unchanged.
                Select Case SelectionType
                    Case MediaLibrarySelectionEnum.ByItemDetail
                        If Playlist IsNot Nothing Then
                            .SelectionType = MediaLibrarySelectionEnum.ByItemDetailForPlaylist
                        Else
                            .SelectionType = MediaLibrarySelectionEnum.ByItemDetail
                        End If
                    Case MediaLibrarySelectionEnum.ByItem
                        If Playlist IsNot Nothing Then
                            .SelectionType = MediaLibrarySelectionEnum.ByPlaylist
                        Else
                            .SelectionType = MediaLibrarySelectionEnum.ByItem
                        End If
                    Case Else
                        .SelectionType = SelectionType
                End Select
            End With
            Return obj.PlaySelections(SourceID, MediaSel, AddToQueue)
        Catch e As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Handles every postback argument Render writes: PageUp, PageDown, PageBack, ScrollTo_ plus a
    ''' letter, FilterChanged= plus text, and otherwise a row or item value passed to
    ''' UpdateSelection. It runs before the PreRender handler, which then fetches the list for the
    ''' new state.
    ''' </summary>
    Public Sub RaisePostBackEvent(ByVal eventArgument As String) _
         Implements IPostBackEventHandler.RaisePostBackEvent


        ' MaxRows, MaxImageRows and MaxImagesPerRow are not persisted, so they are rebuilt from
        ' ViewState before the page sizes below use them.
        CalculateLayout()
        Select Case eventArgument
            Case "PageUp"
                OnPageUp(EventArgs.Empty)
                ' The page size matches what the PreRender handler fetches: rows for lists, or
                ' rows times columns for the album image grid, for example 3 × 6 = 18 albums.
                Select Case SelectionType
                    Case MediaLibrarySelectionEnum.ByAlbum, MediaLibrarySelectionEnum.AlbumsByArtist, MediaLibrarySelectionEnum.AlbumsByGenre
                        If NoCoverArt Then
                            FirstRowIndex = FirstRowIndex - MaxRows
                        Else
                            FirstRowIndex = FirstRowIndex - MaxImageRows * MaxImagesPerRow
                        End If
                    Case Else
                        FirstRowIndex = FirstRowIndex - MaxRows
                End Select
                ' Clamped so that paging up from a short first page returns to index 0 instead of
                ' a negative one.
                If FirstRowIndex < 0 Then
                    FirstRowIndex = 0
                End If
            ' Page-down adds a full page with no upper check; the button is only drawn when a next
            ' item exists.
            Case "PageDown"
                OnPageDown(EventArgs.Empty)
                Select Case SelectionType
                    Case MediaLibrarySelectionEnum.ByAlbum, MediaLibrarySelectionEnum.AlbumsByArtist, MediaLibrarySelectionEnum.AlbumsByGenre
                        If NoCoverArt Then
                            FirstRowIndex = FirstRowIndex + MaxRows
                        Else
                            FirstRowIndex = FirstRowIndex + MaxImageRows * MaxImagesPerRow
                        End If

                    Case Else
                        FirstRowIndex = FirstRowIndex + MaxRows
                End Select

            Case "PageBack"
                Dim SMCEventArgs As New SelectMusicEventArgs(Nothing)
                ' With history, RestoreState puts the previous view back; with none, the handler
                ' is told through ReturnToHomePage.
                If SavedStateStack.Count > 0 Then
                    RestoreState()
                Else
                    SMCEventArgs.ReturnToHomePage = True
                End If
                OnPageBack(SMCEventArgs)

            Case Else
                If (eventArgument.StartsWith("ScrollTo_")) Then
                    ' For "ScrollTo_M" this sets StartWithChar to "M" and drops the text filter,
                    ' so only the letter goes to GetMediaLibraryItems; FirstRowIndex is left as it
                    ' is.
                    StartWithChar = eventArgument.Substring("ScrollTo_".Length)
                    Filter = Nothing
                    Dim tabEventArgs As New SelectMusicEventArgs(StartWithChar)
                    OnMusicTabSelected(tabEventArgs)

                ElseIf eventArgument.StartsWith("FilterChanged") Then
                    Try
                        ' Text after the first '=' becomes the filter, so "FilterChanged=a=b"
                        ' gives "a=b"; paging restarts at the first row.
                        Filter = eventArgument.Substring(eventArgument.IndexOf("="c) + 1)
                        FirstRowIndex = 0
                        Dim smce As New SelectMusicEventArgs(Filter)
                        OnFilterTextChanged(smce)
                    Catch ex As Exception
                        ' On any failure the filter falls back to an empty string.
                        Filter = ""
                    End Try

                Else

                    ' Any other argument is an item click: handlers are told first, then
                    ' UpdateSelection saves the current state and drills into the item.
                    OnClick(New SelectMusicEventArgs(Nothing))
                    PageBackVisible = True
                    UpdateSelection(eventArgument)
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Turns the screen size kept in ViewState into row and column counts. Example: at 1280x1000,
    ''' the width left is 980 and the height left is CInt(700) = 700, so titleHeight = Max(200, 301)
    ''' = 301. In ByAlbum, atHeight is 140, so MaxRows = 560 \ 27 = 20, MaxImageRows = 560
    ''' \ 152 = 3, and MaxImagesPerRow = 980 \ 152 = 6.
    ''' </summary>
    Public Sub CalculateLayout()
        'need to adjust for the numbers across the top/left side inc 300 pixels
        Dim screenWidthAvailable As Integer = ScreenWidth - 300
        Dim screenHeightAvailable As Integer = CInt(ScreenHeight * 70 / 100)

        ' Header height is 43% of the available height but never less than AlbumHeaderImageSize;
        ' Math.Max returns a Double here and CInt rounds it.
        Dim titleHeight As Integer = CInt(Math.Max(Me.AlbumHeaderImageSize, screenHeightAvailable * 43 / 100))

        Dim imageheight As Integer
        ' Pixel step per image, matching the sizes Render uses for the same AlbumImageSize code.
        Select Case AlbumImageSize
            Case 0
                imageheight = 62
            Case 1
                imageheight = 102
            Case 2
                imageheight = 127
            Case Else
                imageheight = 152
        End Select

        Dim atHeight As Integer
        ' atHeight is the space kept apart from the list for each view; views not listed, such as
        ' ByItemDetail, keep 0 and get the full available height.
        Select Case SelectionType
            Case MediaLibrarySelectionEnum.ByAlbum, MediaLibrarySelectionEnum.AlbumsByArtist, MediaLibrarySelectionEnum.AlbumsByGenre
                atHeight = 140
            Case MediaLibrarySelectionEnum.ByPlaylist
                atHeight = 37
            Case MediaLibrarySelectionEnum.ByArtist, MediaLibrarySelectionEnum.ByGenre, MediaLibrarySelectionEnum.ByGenre
                If isRadio() Then
                    atHeight = 37
                Else
                    atHeight = 80
                End If

            Case MediaLibrarySelectionEnum.ByFavorites
                atHeight = 97
            Case MediaLibrarySelectionEnum.ByItem

                ' A song list not narrowed to an album or playlist.
                If Album Is Nothing And Playlist Is Nothing Then
                    ' different display size for radio stations
                    ' They cannot have coverart and need more room 
                    ' so the text only title layout, and extra space for all the subcategories.
                    If isRadio() Then
                        atHeight = 97
                    Else
                        ' if not displaying coverart then only need room for:
                        ' text only track, artist
                        If NoCoverArt Then
                            atHeight = 140 ' 3 lines high
                        Else
                            ' only normal albumViewTable, no radio
                            atHeight = titleHeight + 43 + 37 + 12
                        End If

                    End If

                Else
                    If NoCoverArt Then
                        atHeight = 97
                    Else
                        ' Song list of one album or playlist with covers: with titleHeight 301
                        ' this keeps 301 + 37 + 12 = 350 pixels, leaving (700 - 350) \ 27 = 12
                        ' rows on a 1000-pixel-high screen. The unnarrowed song list with covers
                        ' keeps 43 more, 393, leaving 11.
                        atHeight = titleHeight + 37 + 12
                    End If
                End If
        End Select

        ' Integer division: 27 pixels per row and imageheight per grid row or column, any
        ' remainder left empty; a negative space gives zero or negative counts, which the drawing
        ' loops treat as no rows.
        MaxRows = CInt((screenHeightAvailable - atHeight) \ 27)
        MaxImageRows = CInt((screenHeightAvailable - atHeight) \ imageheight)
        MaxImagesPerRow = CInt(screenWidthAvailable \ imageheight)
    End Sub

    ''' <summary>
    ''' Each On method only raises the matching event and is Overridable, so a subclass can act
    ''' before or instead of the event.
    ''' </summary>
    Protected Overridable Sub OnClick(ByVal e As SelectMusicEventArgs)
        RaiseEvent Click(Me, e)
    End Sub

    Protected Overridable Sub OnPageDown(ByVal e As EventArgs)
        RaiseEvent PageDown(Me, e)
    End Sub

    Protected Overridable Sub OnPageUp(ByVal e As EventArgs)
        RaiseEvent PageUp(Me, e)
    End Sub

    Protected Overridable Sub OnPageBack(ByVal e As SelectMusicEventArgs)
        RaiseEvent PageBack(Me, e)
    End Sub

    Protected Overridable Sub OnFilterTextChanged(ByVal e As SelectMusicEventArgs)
        RaiseEvent FilterTextChanged(Me, e)
    End Sub

    Protected Overridable Sub OnMusicTabSelected(ByVal e As SelectMusicEventArgs)
        RaiseEvent MusicTabSelected(Me, e)
    End Sub

    ''' <summary>
    ''' Asks the remote library to play one station by ID on SourceID. Unlike PlayItems there is no
    ''' catch here, so a failed remoting call throws out of RaisePostBackEvent.
    ''' </summary>
    Public Sub PlayStation(ByVal stationID As String)

        Dim MediaSel As New MediaLibrarySelection
        Dim obj As iMediaLibrary

        MediaSel.MediaType = MediaType
        MediaSel.SelectionType = MediaLibrarySelectionEnum.ByItem 'any value will do when playing stations
        MediaSel.StationID = stationID
        obj = DirectCast(Activator.GetObject(GetType(iMediaLibrary), "http://" + machineName + ":" + httpChannel.ToString + "/RemoteMediaLibraryObject.soap"), iMediaLibrary)
        obj.PlaySelections(SourceID, MediaSel, False)
    End Sub

    ''' <summary>
    ''' Moves one level deeper from the clicked item after recording the old state: album to its
    ''' songs, artist to their albums, genre to albums or stations, playlist to its songs, song to
    ''' its detail view. Favorites and radio stations start playback instead.
    ''' </summary>
    Public Sub UpdateSelection(ByVal eventArgument As String)
        SaveState()
        Select Case SelectionType
            ' Leaving an album list for the album's songs clears artist and genre, so the song
            ' list is narrowed by the album alone.
            Case MediaLibrarySelectionEnum.AlbumsByArtist, MediaLibrarySelectionEnum.AlbumsByGenre, MediaLibrarySelectionEnum.ByAlbum
                SelectionType = MediaLibrarySelectionEnum.ByItem
                Artist = Nothing
                Genre = Nothing
                FirstRowIndex = 0
                ' Backslashes are removed from every posted name stored here; for container names
                ' this undoes the quote escaping added by MakeHTMLString.
                Album = eventArgument.Replace("\", "")
            ' Artist keeps any Genre already set, since only album selections clear it.
            Case MediaLibrarySelectionEnum.ByArtist
                FirstRowIndex = 0
                SelectionType = MediaLibrarySelectionEnum.AlbumsByArtist
                Artist = eventArgument.Replace("\", "")
            ' Favorites play the clicked station and leave the view unchanged, though SaveState
            ' above has still pushed a snapshot of it.
            Case MediaLibrarySelectionEnum.ByFavorites
                FirstRowIndex = 0
                PlayStation(eventArgument)
            ' Radio genres lead straight to the station list (ByItem with Genre set); music genres
            ' lead to that genre's albums.
            Case MediaLibrarySelectionEnum.ByGenre, MediaLibrarySelectionEnum.ByGenre
                FirstRowIndex = 0
                Genre = eventArgument.Replace("\", "")
                If isRadio() Then
                    SelectionType = MediaLibrarySelectionEnum.ByItem
                Else
                    SelectionType = MediaLibrarySelectionEnum.AlbumsByGenre
                End If

            Case MediaLibrarySelectionEnum.ByItem
                If isRadio() Then
                    ' if doing nextpage then it will have gobbled up the current selection 
                    ' restore it so we select the radio station
                    RestoreState()
                    ' The station ID is the posted value, as written by the station rows in
                    ' Render.
                    PlayStation(eventArgument)
                Else
                    SelectionType = MediaLibrarySelectionEnum.ByItemDetail
                    ' The posted row position is added to the page start: FirstRowIndex 40 and row
                    ' 3 give song 43, which the detail view then fetches alone.
                    FirstRowIndex = FirstRowIndex + CInt(eventArgument)
                End If
            ' Playlists open as a song list narrowed by Playlist; PlayItems later sends it as
            ' ByPlaylist.
            Case MediaLibrarySelectionEnum.ByPlaylist
                FirstRowIndex = 0
                SelectionType = MediaLibrarySelectionEnum.ByItem
                Playlist = eventArgument.Replace("\", "")
        End Select


        ' The letter jump is always dropped after a drill-down, and so is the filter except in the
        ' song detail view, where the PreRender handler needs the same Filter to find the song at
        ' FirstRowIndex again.
        StartWithChar = Nothing
        If SelectionType <> MediaLibrarySelectionEnum.ByItemDetail Then
            Filter = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Formats a length in seconds: 185 gives "3:05", 3725 gives "1:02:05". Days are folded into
    ''' the hours, so 90000 seconds gives "25:00:00".
    ''' </summary>
    Public Function CalcTime(ByVal time As Integer) As String
        Dim ts As New TimeSpan(CType(time, Long) * 10000000)
        Dim sTime As String
        Dim hours As Integer
        Dim minutes As Integer
        Dim seconds As Integer

        hours = ts.Days * 24 + ts.Hours
        minutes = ts.Minutes
        seconds = ts.Seconds

        If hours <> 0 Then
            sTime = CStr(hours) + ":" + minutes.ToString("00") + ":" + seconds.ToString("00")
        Else
            sTime = CStr(minutes) + ":" + seconds.ToString("00")
        End If
        Return sTime
    End Function

    ''' <summary>
    ''' Items per page, set by the PreRender handler from the layout; Render compares the size of
    ''' DisplayList with it to show page-down.
    ''' </summary>
    Public Property MaxItems() As Integer
        Get
            Return _MaxItems
        End Get
        Set(ByVal Value As Integer)
            _MaxItems = Value
        End Set
    End Property

    ''' <summary>
    ''' Current page of items from the remote library, possibly one longer than MaxItems; the
    ''' element type depends on the view.
    ''' </summary>
    Public Property DisplayList() As ArrayList
        Get
            Return _DisplayList
        End Get
        Set(ByVal Value As ArrayList)
            _DisplayList = Value
        End Set
    End Property

    Public Property EnableSearch() As Boolean
        Get
            Return _EnableSearch
        End Get
        Set(ByVal Value As Boolean)
            _EnableSearch = Value
        End Set
    End Property

    ''' <summary>
    ''' Assigned only when HasAlbumInfo is true; otherwise it keeps its earlier value, which on a
    ''' new control instance is Nothing.
    ''' </summary>
    Public Property AlbumList() As ArrayList
        Get
            Return _albumList
        End Get
        Set(ByVal Value As ArrayList)
            _albumList = Value
        End Set
    End Property

    ' Store NoCoverArt in default state=false
    Private Sub SelectMusicControl_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' Cover art is turned off by appSettings NoCoverArt when present; otherwise only iPod
        ' media with iPodNoCoverArt set to True turns it off. This runs before CalculateLayout and
        ' the fetch below, which both depend on it.
        If ConfigurationManager.AppSettings("NoCoverArt") IsNot Nothing Then
            NoCoverArt = CType(ConfigurationManager.AppSettings("NoCoverArt"), Boolean)
        Else
            Dim MyMediaType As MediaItemTypeEnum = MediaType
            If MyMediaType = MediaItemTypeEnum.iPod Then
                If ConfigurationManager.AppSettings("iPodNoCoverArt") IsNot Nothing Then
                    If CType(ConfigurationManager.AppSettings("iPodNoCoverArt"), Boolean) Then
                        NoCoverArt = True
                    End If
                End If

            End If

        End If

        ' Layout is recomputed here because RaisePostBackEvent may have changed the view since its
        ' own calculation.
        CalculateLayout()

        Dim obj As iMediaLibrary
        ' Selection sent to GetMediaLibraryItems, built from the ViewState values; SelectionType
        ' is filled per view below.
        Dim ms As New MediaLibrarySelection

        With ms
            .Album = Album
            .Artist = Artist
            .Filter = Filter
            .Genre = Genre
            .ItemIndex = FirstRowIndex
            .Playlist = Playlist
            .MediaType = MediaType

            .MediaLibraryID = MediaLibraryID
        End With

        ' Same remoting proxy URL as in PlayItems and PlayStation.
        obj = DirectCast(Activator.GetObject(GetType(iMediaLibrary), "http://" + machineName + ":" + httpChannel.ToString + "/RemoteMediaLibraryObject.soap"), iMediaLibrary)

        Select Case SelectionType
            Case MediaLibrarySelectionEnum.ByAlbum, MediaLibrarySelectionEnum.AlbumsByArtist, MediaLibrarySelectionEnum.AlbumsByGenre
                If NoCoverArt Then
                    MaxItems = MaxRows
                Else
                    MaxItems = MaxImagesPerRow * MaxImageRows
                End If
                ' All three album views are requested as ByAlbum, with the Artist or Genre already
                ' in the selection narrowing the albums; MaxItems + 1 items are asked for so
                ' Render can tell whether another page follows.
                ms.SelectionType = MediaLibrarySelectionEnum.ByAlbum
                DisplayList = obj.GetMediaLibraryItems(ms, FirstRowIndex, MaxItems + 1, StartWithChar)
            Case MediaLibrarySelectionEnum.ByItemDetail
                ' The detail view shows one song and no search box.
                EnableSearch = False
                MaxItems = 1
                ms.SelectionType = MediaLibrarySelectionEnum.ByItem
                ' In song view, FirstRowIndex is the absolute index of one song. It is fetched
                ' from the same list with the ByItem selection and the kept Filter, so exactly
                ' one item is requested.
                DisplayList = obj.GetMediaLibraryItems(ms, FirstRowIndex, 1, Nothing)
            Case Else
                Dim MyMediaType As MediaItemTypeEnum = MediaType
                ' Search stays only for unnarrowed music lists; radio lists and lists narrowed by
                ' genre, artist, album or playlist lose it.
                If (MyMediaType And MediaItemTypeEnum.AllRadio) = 0 AndAlso _
                     Genre Is Nothing AndAlso Artist Is Nothing AndAlso Album Is Nothing AndAlso Playlist Is Nothing Then
                    ' dont disable search if browsing music/album whatever by genre...
                Else
                    ' In this specific case we must make search invisible
                    EnableSearch = False
                End If

                ' Row lists get one page of MaxRows plus the look-ahead item.
                MaxItems = MaxRows
                ms.SelectionType = SelectionType
                DisplayList = obj.GetMediaLibraryItems(ms, FirstRowIndex, MaxItems + 1, StartWithChar)
        End Select
        ' No room for any row also hides the search box.
        If MaxItems = 0 Then
            EnableSearch = False
        End If
        ' If it is a music control then get the AlbumInfo
        If HasAlbumInfo() Then
            'only rows displayed
            AlbumList = obj.GetAlbumInfoForMediaLibraryItems(DisplayList, ms.MediaLibraryID, ms.MediaType)
        End If
    End Sub

End Class

Imports DordaLix
Imports PrireMex
Imports Remote
Imports System.Web.UI.WebControls

Partial Class SelectMusicPage
    Inherits LanraLorPage
    Implements System.Web.SessionState.IRequiresSessionState

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Dim srcInfo As SourceInfo = Sources.Item(SelectedSource)
            Dim svc1 As LanraLorSvc1 = New LanraLorSvc1()
            Dim currentMT As MediaItemTypeEnum

            ' The window size is passed on only when the page holds a value for it.
            If Not Me.BrowserWindowHeight = Nothing Then
                SelectMusicCtl.ScreenHeight = Me.BrowserWindowHeight
            End If

            If Not Me.BrowserWindowWidth = Nothing Then
                SelectMusicCtl.ScreenWidth = Me.BrowserWindowWidth
            End If

            SelectMusicCtl.isMCERunning = IsMCERunning
            'if the page is reloading because of a postback, let the control handle it.
            If Not IsPostBack Then

                'Setting default images' sizes
                SelectMusicCtl.AlbumImageSize = DordaLix.SelectMusicControl.imageSizeEnum.medium
                ' An unrecognised albumImageSize value keeps the medium default set above.
                If Me.BrowserAppSettings("albumImageSize") IsNot Nothing Then
                    Select Case CType(Me.BrowserAppSettings("albumImageSize"), String).ToLower
                        Case "xsmall"
                            SelectMusicCtl.AlbumImageSize = DordaLix.SelectMusicControl.imageSizeEnum.xsmall
                        Case "small"
                            SelectMusicCtl.AlbumImageSize = DordaLix.SelectMusicControl.imageSizeEnum.small
                        Case "large"
                            SelectMusicCtl.AlbumImageSize = DordaLix.SelectMusicControl.imageSizeEnum.large
                        Case Else
                    End Select
                End If

                ' This is the default header size. Unknown or missing albumHeaderSize values keep
                ' it: xsmall gives 100, small 150, large 300.
                SelectMusicCtl.AlbumHeaderImageSize = 200
                If Me.BrowserAppSettings("albumHeaderSize") IsNot Nothing Then
                    Select Case CType(Me.BrowserAppSettings("albumHeaderSize"), String).ToLower
                        Case "xsmall"
                            SelectMusicCtl.AlbumHeaderImageSize = 100
                        Case "small"
                            SelectMusicCtl.AlbumHeaderImageSize = 150
                        Case "large"
                            SelectMusicCtl.AlbumHeaderImageSize = 300
                        Case Else
                    End Select
                End If
                'Loading Media Type / Genre lists into drop-down lists.
                Dim strMusicGenre As String = Nothing

                Select Case srcInfo.SourceType
                    Case SourceTypeEnum.WindowsMediaPlayer, SourceTypeEnum.BarixEstreamerPlayer

                        For Each mediaLibrary As MediaLibraryType In svc1.GetMediaLibraryTypes
                            Me.miMediaTypeBy.AddSpinnerItem(mediaLibrary.Name, mediaLibrary.Type)
                        Next
                        Dim currentSong As MediaItem
                        currentSong = svc1.GetCurrentSong(srcInfo.ID)
                        If currentSong IsNot Nothing Then
                            currentMT = currentSong.Type
                        ElseIf srcInfo.isInternetRadioMode Then
                            currentMT = MediaItemTypeEnum.iNetRadio
                        Else
                            ' This needs at least one library type from the service. An empty list
                            ' fails here, and the error is handled by the Catch below.
                            currentMT = CType(Me.miMediaTypeBy.SpinnerItems(0), SpinnerItem).Value
                        End If
                    Case SourceTypeEnum.RussoundAMFMTuner, SourceTypeEnum.RussoundXMTuner, SourceTypeEnum.NuvoAMFMTuner, SourceTypeEnum.NuvoXMTuner, SourceTypeEnum.RussoundSiriusTuner, SourceTypeEnum.NuvoAMFM_T2SR, SourceTypeEnum.NuvoSirius_T2SR, SourceTypeEnum.Onkyo_T4555_Tuner, SourceTypeEnum.NuvoT2DAB, SourceTypeEnum.ArcamT32, SourceTypeEnum.Cambridge650T
                        ' For tuner sources, the starting type is the
                        ' source's selected tuner type. The spinner lookup below then selects it.
                        currentMT = srcInfo.TunerTypeSelected

                        ' TunerTypesConfigured is a bit mask tested against each tuner
                        ' MediaItemTypeEnum value, and any non-zero result counts as True. The
                        ' spinner order is fixed as AM, DAB, FM, Sirius, XM, whatever bits are
                        ' set.
                        If srcInfo.TunerTypesConfigured And CInt(MediaItemTypeEnum.AM) Then
                            Me.miMediaTypeBy.AddSpinnerItem("AM Radio", CType(MediaItemTypeEnum.AM, Integer))
                        End If

                        If srcInfo.TunerTypesConfigured And CInt(MediaItemTypeEnum.DAB) Then
                            Me.miMediaTypeBy.AddSpinnerItem("DAB Radio", CType(MediaItemTypeEnum.DAB, Integer))
                        End If

                        If srcInfo.TunerTypesConfigured And CInt(MediaItemTypeEnum.FM) Then
                            Me.miMediaTypeBy.AddSpinnerItem("FM Radio", CType(MediaItemTypeEnum.FM, Integer))
                        End If

                        If srcInfo.TunerTypesConfigured And CInt(MediaItemTypeEnum.Sirius) Then
                            Me.miMediaTypeBy.AddSpinnerItem("Sirius Radio", CType(MediaItemTypeEnum.Sirius, Integer))
                        End If

                        If srcInfo.TunerTypesConfigured And CInt(MediaItemTypeEnum.XM) Then
                            Me.miMediaTypeBy.AddSpinnerItem("XM Radio", CType(MediaItemTypeEnum.XM, Integer))
                        End If


                End Select

                SelectMusicCtl.MediaType = currentMT

                ' The index counted here is also passed to GetMediaLibraryTypeByIndex. That only
                ' works because, for music sources, the spinner was filled from
                ' GetMediaLibraryTypes in the same order. If currentMT matches no item,
                ' SelectedIndex and MediaLibraryID are left unchanged.
                Dim index As Integer = 0
                For Each sli As SpinnerItem In Me.miMediaTypeBy.SpinnerItems
                    If sli.Value = currentMT Then
                        Me.miMediaTypeBy.SelectedIndex = index
                        Select Case srcInfo.SourceType
                            Case SourceTypeEnum.BarixEstreamerPlayer, SourceTypeEnum.WindowsMediaPlayer
                                SelectMusicCtl.MediaLibraryID = svc1.GetMediaLibraryTypeByIndex(index).ID

                        End Select
                        Exit For
                    End If
                    index += 1
                Next
                ' This must run after MediaType is set, because it picks the view list by
                ' MediaType. It also clears and refills miSelectMusicBy, so the saved view index
                ' can only be applied after it.
                SetupSelectMusicControl()

                ' The saved view index is reused only when the media type matches the last visit
                ' and the index is still within the rebuilt list. Otherwise the default from
                ' SetupSelectMusicControl stays.
                If (Session("prevMediaType") IsNot Nothing) Then
                    If Session("prevMediaType") = SelectMusicCtl.MediaType Then
                        If (Session("SelectBy") IsNot Nothing) Then
                            If (Session("SelectBy") >= 0 And Session("SelectBy") < Me.miSelectMusicBy.SpinnerItems.Count) Then
                                Me.miSelectMusicBy.SelectedIndex = Session("SelectBy")
                                SelectMusicCtl.View = CInt(Me.miSelectMusicBy.SelectedValue)
                            End If
                        End If
                    End If
                End If

                ' With a NowPlaying query value, the page opens on the current song's album. An
                ' internet radio channel, or no current song, leaves the view unchanged.
                If Not Request.QueryString("NowPlaying") Is Nothing Then
                    Dim currSong As MediaItem = svc1.GetCurrentSong(srcInfo.ID)
                    If Not currSong Is Nothing Then
                        Select Case currSong.Type
                            Case MediaItemTypeEnum.iNetRadio
                            Case MediaItemTypeEnum.Video, MediaItemTypeEnum.WM, MediaItemTypeEnum.iTunes, MediaItemTypeEnum.iPod
                                ' Index 1 is the Album entry that SetupSelectMusicControl adds for
                                ' these media types.
                                Me.miSelectMusicBy.SelectedIndex = 1
                                With Me.SelectMusicCtl
                                    ' SaveState is called before Album and SelectionType are
                                    ' changed.
                                    .SaveState()
                                    .Album = currSong.Album
                                    .SelectionType = MediaLibrarySelectionEnum.ByItem
                                End With
                        End Select

                    End If

                End If

                ' This is stored after the NowPlaying change, so the next visit with the same
                ' media type restores the view actually shown.
                Session("prevMediaType") = SelectMusicCtl.MediaType
                Session("SelectBy") = Me.miSelectMusicBy.SelectedIndex
                SelectMusicCtl.SourceID = Me.SelectedSource
                Me.pageSubTitle.InnerText = Me.Source(SelectedSource).Name

                Me.cursorFocusHF.Value = "miMainPage"
                SetSelectViewDetails()
                If (BrowserAppSettings("enableVirtualKeyboard")) IsNot Nothing Then
                    ' The item value is converted late-bound to Boolean.
                    Me.virtualKeyboardOuterDiv.Visible = BrowserAppSettings("enableVirtualKeyboard")
                End If

            End If

        Catch ex As Exception
            ' Any failure during the first load is stored in the session and shown on the error
            ' page instead of a partial page.
            Me.Session("LastError") = ex
            Server.Transfer("CTError.Aspx")

        End Try

    End Sub

    Protected Sub SelectMusicCtl_Click(ByVal sender As Object, ByVal e As DordaLix.SelectMusicEventArgs) Handles SelectMusicCtl.Click
        SetSelectViewDetails()
        'If we select a song, we want to highlight the play now button so the user can pause or stop the current song
        'Otherwise, highlight the main menu
        Select Case Me.SelectMusicCtl.MediaType
            ' Radio types have no Play Now button, so focus returns to the main menu. In the songs
            ' view a station was chosen, so a tuning notice pops up.
            Case MediaItemTypeEnum.Sirius, MediaItemTypeEnum.XM, MediaItemTypeEnum.FM, MediaItemTypeEnum.AM, MediaItemTypeEnum.FM, MediaItemTypeEnum.iNetRadio
                Me.cursorFocusHF.Value = "miMainPage"
                If Me.SelectMusicCtl.View = MediaLibrarySelectionEnum.ByItem Then
                    Me.HFPopupAlert.Value = "Tuning to radio station..."
                End If
            Case Else
                Me.cursorFocusHF.Value = "miPlayNow"
        End Select

    End Sub
    Protected Sub SelectMusicCtl_FilterTextChanged(ByVal sender As Object, ByVal e As DordaLix.SelectMusicEventArgs) Handles SelectMusicCtl.FilterTextChanged
        ' After the list content changes, the focus target is reset to ITEM0.
        Me.cursorFocusHF.Value = "ITEM0"

        SetSelectViewDetails()
    End Sub
    Protected Sub SelectMusicCtl_MusicTabSelected(ByVal sender As Object, ByVal e As DordaLix.SelectMusicEventArgs) Handles SelectMusicCtl.MusicTabSelected
        Me.cursorFocusHF.Value = "ITEM0"
        SetSelectViewDetails()


    End Sub

    Protected Sub SelectMusicCtl_PageBack(ByVal sender As Object, ByVal e As DordaLix.SelectMusicEventArgs) Handles SelectMusicCtl.PageBack
        ' Response.Redirect ends the request, so the lines below run only when the home page is
        ' not requested.
        If e.ReturnToHomePage Then Response.Redirect("Default.aspx")

        Me.cursorFocusHF.Value = "ITEM0"
        SetSelectViewDetails()

    End Sub

    Public Sub SetupSelectMusicControl()
        Dim srcInfo As SourceInfo = Me.Source(SelectedSource)
        ' The list is cleared first so that switching media type does not stack old entries.
        If Me.miSelectMusicBy.SpinnerItems IsNot Nothing Then Me.miSelectMusicBy.SpinnerItems.Clear()

        'Load dropdown list based on the current source's media type.
        Select Case srcInfo.SourceType
            Case SourceTypeEnum.WindowsMediaPlayer, SourceTypeEnum.BarixEstreamerPlayer
                Select Case SelectMusicCtl.MediaType
                    Case MediaItemTypeEnum.iNetRadio
                        miSelectMusicBy.AddSpinnerItem("All Genres", MediaLibrarySelectionEnum.ByAllGenres)
                        Me.miSelectMusicBy.AddSpinnerItem("Select Genres", MediaLibrarySelectionEnum.ByGenre)
                        Me.miSelectMusicBy.AddSpinnerItem("Favorites", MediaLibrarySelectionEnum.ByFavorites)
                        ' For internet radio this selects Select Genres, and for the library it
                        ' selects Album. The control's View always follows the selected item's
                        ' value.
                        miSelectMusicBy.SelectedIndex = 1
                        SelectMusicCtl.View = CInt(Me.miSelectMusicBy.SelectedValue)
                    Case Else
                        Me.miSelectMusicBy.AddSpinnerItem("Song Title", MediaLibrarySelectionEnum.ByItem)
                        Me.miSelectMusicBy.AddSpinnerItem("Album", MediaLibrarySelectionEnum.ByAlbum)
                        Me.miSelectMusicBy.AddSpinnerItem("Artist", MediaLibrarySelectionEnum.ByArtist)
                        Me.miSelectMusicBy.AddSpinnerItem("Genre", MediaLibrarySelectionEnum.ByGenre)
                        Me.miSelectMusicBy.AddSpinnerItem("Playlist", MediaLibrarySelectionEnum.ByPlaylist)
                        miSelectMusicBy.SelectedIndex = 1
                        SelectMusicCtl.View = CInt(Me.miSelectMusicBy.SelectedValue)
                End Select

                Exit Select

            Case Else
                Me.miSelectMusicBy.AddSpinnerItem("Category", MediaLibrarySelectionEnum.ByGenre)
                Me.miSelectMusicBy.AddSpinnerItem("All Stations", MediaLibrarySelectionEnum.ByItem)
                Me.miSelectMusicBy.AddSpinnerItem("Favorites", MediaLibrarySelectionEnum.ByFavorites)
                ' For tuner sources the first entry, Category, is the default view.
                miSelectMusicBy.SelectedIndex = 0
                SelectMusicCtl.View = CInt(Me.miSelectMusicBy.SelectedValue)
                Exit Select

        End Select
    End Sub
    Protected Sub miSelectMusicBy_SpinnerIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles miSelectMusicBy.SpinnerIndexChanged
        'Determines which media library list to show.
        SelectMusicCtl.View = CInt(Me.miSelectMusicBy.SelectedValue)
        ' This index is read back in Page_Load on the next first load with the same media type.
        Session("SelectBy") = Me.miSelectMusicBy.SelectedIndex
        SetSelectViewDetails()

    End Sub
    ''' <summary>
    ''' This has to run after anything that changes MediaType or View. Media types not listed here
    ''' keep whatever visibility they already had.
    ''' </summary>
    Public Sub SetSelectViewDetails()
        'Determines which menu items to show for the current media type.
        Dim viewing As MediaLibrarySelectionEnum = SelectMusicCtl.View
        Dim currType As MediaItemTypeEnum = SelectMusicCtl.MediaType
        Select Case currType
            Case MediaItemTypeEnum.AM, MediaItemTypeEnum.FM
                Me.miMediaTypeBy.Show = True
                Me.miSelectMusicBy.Show = True
                Me.DisplayControl(Me.miViewQueue_Container, False)
                Me.DisplayControl(Me.miAddToQueue_Container, False)
                Me.DisplayControl(Me.miPlayNow_Container, False)
                Me.DisplayControl(Me.miRebuildLibrary_Container, True)

            Case MediaItemTypeEnum.iNetRadio
                Me.miMediaTypeBy.Show = True
                Me.miSelectMusicBy.Show = True
                Me.DisplayControl(Me.miViewQueue_Container, False)
                Me.DisplayControl(Me.miAddToQueue_Container, False)
                Me.DisplayControl(Me.miPlayNow_Container, False)
                Me.DisplayControl(Me.miRebuildLibrary_Container, True)

            Case MediaItemTypeEnum.XM, MediaItemTypeEnum.Sirius

                ' XM and Sirius hide the media type spinner. The view spinner stays visible.
                Me.miMediaTypeBy.Show = False
                Me.miSelectMusicBy.Show = True
                Me.DisplayControl(Me.miViewQueue_Container, False)
                Me.DisplayControl(Me.miAddToQueue_Container, False)
                Me.DisplayControl(Me.miPlayNow_Container, False)
                Me.DisplayControl(Me.miRebuildLibrary_Container, True)
            Case MediaItemTypeEnum.Video, MediaItemTypeEnum.WM, MediaItemTypeEnum.iTunes, MediaItemTypeEnum.iPod
                Me.miMediaTypeBy.Show = True
                Me.miSelectMusicBy.Show = True
                Me.DisplayControl(Me.miViewQueue_Container, True)
                Me.DisplayControl(Me.miAddToQueue_Container, True)
                Me.DisplayControl(Me.miPlayNow_Container, True)
                Me.DisplayControl(Me.miRebuildLibrary_Container, True)

                Select Case viewing
                    Case MediaLibrarySelectionEnum.ByItem
                        Me.pageTitle.InnerText = "View Songs"
                        ' A set Album, Artist, Genre or Playlist means the song list is filtered.
                        If (Me.SelectMusicCtl.Album IsNot Nothing) Or (Me.SelectMusicCtl.Artist IsNot Nothing) Or (Me.SelectMusicCtl.Genre IsNot Nothing) Or (Me.SelectMusicCtl.Playlist IsNot Nothing) Then
                            'We are viewing songs in an album, artist, genre or playlist, so don't show the media library selection spinner
                            Me.miSelectMusicBy.Show = False
                        End If
                    Case MediaLibrarySelectionEnum.ByItemDetail
                        'viewing a specific song.
                        Me.miSelectMusicBy.Show = False
                        Me.pageTitle.InnerText = "View Song Details"

                End Select

        End Select

        ' The configuration overrides are applied last, so they hide these rows for every media
        ' type. The item is compared late-bound with False.
        If (Me.BrowserAppSettings("showViewQueue")) IsNot Nothing Then
            If (Me.BrowserAppSettings("showViewQueue") = False) Then Me.DisplayControl(Me.miViewQueue_Container, False)
        End If

        If (Me.BrowserAppSettings("showRefreshLibrary")) IsNot Nothing Then
            If (Me.BrowserAppSettings("showRefreshLibrary") = False) Then Me.DisplayControl(Me.miRebuildLibrary_Container, False)
        End If

    End Sub

    Protected Sub miAddToQueue_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miAddToQueue.Click
        Dim numAdded As Integer = SelectMusicCtl.AddToQueue(SelectedSource)
        ' A count of zero shows no popup.
        If (numAdded <> 0) Then
            If numAdded = 1 Then
                Me.HFPopupAlert.Value = "Added one song to the queue."
            Else
                Me.HFPopupAlert.Value = "Added " & numAdded & " songs to the queue."
            End If
        End If
        Me.cursorFocusHF.Value = "miAddToQueue"
    End Sub

    Protected Sub miPlayNow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miPlayNow.Click
        'play now button should clear out the queue.
        Dim numAdded As Integer = SelectMusicCtl.PlayNow(SelectedSource)
        If (numAdded <> 0) Then
            If numAdded = 1 Then
                Me.HFPopupAlert.Value = "Added one song to the queue."
            Else
                Me.HFPopupAlert.Value = "Added " & numAdded & "  songs to the queue."
            End If
        End If

        Me.cursorFocusHF.Value = "miPlayNow"

    End Sub

    Protected Sub miRebuildLibrary_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miRebuildLibrary.Click
        Try
            Dim svc1 As LanraLorSvc1 = New LanraLorSvc1()
            ' The rebuild targets the media type currently shown. The wait page then returns to
            ' this page.
            svc1.RebuildMediaLibrary(SelectMusicCtl.MediaType)
            Response.Redirect("~/Wait.aspx?NextPage=SelectMusic.aspx")
            Me.cursorFocusHF.Value = "miRebuildLibrary"
        Catch ex As Exception

        End Try
    End Sub

    Protected Sub miViewQueue_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miViewQueue.Click
        Response.Redirect("~/ViewMusicQueue.aspx")

    End Sub

    Protected Sub miMainPage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miMainPage.Click
        Response.Redirect("~/Default.aspx")
    End Sub

    Protected Sub miMediaTypeBy_SpinnerIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles miMediaTypeBy.SpinnerIndexChanged
        'determines the type of media in the list to be displayed, and the selection criteria.
        'e.g.: Playlist, Movie, Genre, Artist, name of the media
        Dim svc As LanraLorSvc1 = New LanraLorSvc1()
        ' MediaType is set first because SetupSelectMusicControl and SetSelectViewDetails both
        ' read it.
        SelectMusicCtl.MediaType = CInt(miMediaTypeBy.SelectedValue)

        Dim srcInfo As SourceInfo = Sources.Item(SelectedSource)
        If srcInfo IsNot Nothing Then
            Select Case srcInfo.SourceType

                Case SourceTypeEnum.BarixEstreamerPlayer, SourceTypeEnum.WindowsMediaPlayer
                    'Make sure the media library ID is set whenever we switch to another media type within the music source.
                    Select Case SelectMusicCtl.MediaType
                        Case CType(MediaItemTypeEnum.Video, MediaItemTypeEnum), CType(MediaItemTypeEnum.WM, MediaItemTypeEnum), CType(MediaItemTypeEnum.iTunes, MediaItemTypeEnum), CType(MediaItemTypeEnum.iPod, MediaItemTypeEnum)
                            Dim mlt As MediaLibraryType
                            ' The spinner index maps to the library type because the spinner was
                            ' built from GetMediaLibraryTypes in the same order. If the lookup
                            ' returns Nothing, the previous MediaLibraryID is kept.
                            mlt = svc.GetMediaLibraryTypeByIndex(miMediaTypeBy.SelectedIndex)
                            If mlt IsNot Nothing Then SelectMusicCtl.MediaLibraryID = mlt.ID
                        Case Else


                    End Select

            End Select
        End If
        Me.SetupSelectMusicControl()
        SetSelectViewDetails()
        ' This is saved after the view list is rebuilt, so Page_Load can restore this pair on a
        ' later visit.
        Session("prevMediaType") = SelectMusicCtl.MediaType
        Session("SelectBy") = Me.miSelectMusicBy.SelectedIndex
    End Sub

    Protected Sub SelectMusicCtl_PageDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles SelectMusicCtl.PageDown
        cursorFocusHF.Value = "ITEM0"

    End Sub

    Protected Sub SelectMusicCtl_PageUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles SelectMusicCtl.PageUp
        cursorFocusHF.Value = "ITEM0"
    End Sub

End Class

' ViewMusicQueue hosts a music queue control and switches between a queue list and a single-song
' detail view. Page_Load passes the window height and MCE state to the control on every request,
' and the source on every request too. On the first load it also sets item-level selection and the
' album header size. SetSelectViewDetails sets the title and the visible menu items from the
' control's SelectionType. Each handler performs its action, then writes to cursorFocusHF the
' element ID that should receive focus next.
Imports PrireMex

Partial Public Class ViewMusicQueue
    Inherits LanraLorPage

#Region "Page Events"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' These values sit outside the IsPostBack test, so postbacks also carry current
            ' values.
            Me.MusicQueueCtl.ScreenHeight = Me.BrowserWindowHeight
            Me.MusicQueueCtl.isMCERunning = Me.IsMCERunning
            If Not IsPostBack Then
                Me.FocusElementID = "miMainPage"
                Me.MusicQueueCtl.SelectionType = Remote.MediaLibrarySelectionEnum.ByItem
                ' 200 is the fallback: a missing or unknown albumHeaderSize keeps it, and "Large"
                ' lowercases to "large" and gives 300.
                Me.MusicQueueCtl.AlbumHeaderImageSize = 200
                If Me.BrowserAppSettings("albumHeaderSize") IsNot Nothing Then
                    Select Case CType(Me.BrowserAppSettings("albumHeaderSize"), String).ToLower()
                        Case "xsmall"
                            Me.MusicQueueCtl.AlbumHeaderImageSize = 100
                        Case "small"
                            Me.MusicQueueCtl.AlbumHeaderImageSize = 150
                        Case "medium"
                            Me.MusicQueueCtl.AlbumHeaderImageSize = 200
                        Case "large"
                            Me.MusicQueueCtl.AlbumHeaderImageSize = 300
                    End Select
                End If
            End If
            'Set the SourceID to the current source.  This can change and can not be kept in session.
            Me.MusicQueueCtl.SourceID = Me.SelectedSource
            ' If the selected source does not resolve, the subtitle keeps whatever text it already
            ' has.
            If Me.Source(Me.SelectedSource) IsNot Nothing Then Me.pageSubTitle.InnerText = Me.Source(Me.SelectedSource).Name
            Me.SetSelectViewDetails()
        Catch ex As Exception
            ' Load errors are only traced, so the page still renders with whatever state was set
            ' before the failure.
            System.Diagnostics.Trace.TraceError(ex.ToString())
        End Try
    End Sub
    ''' <summary>
    ''' SetSelectViewDetails runs on load and again after the control's click and page-back events,
    ''' since those can change SelectionType.
    ''' </summary>
    Public Sub SetSelectViewDetails()
        Select Case Me.MusicQueueCtl.SelectionType
            Case Remote.MediaLibrarySelectionEnum.ByItem : Me.pageTitle.InnerText = "view queue"
            Case Remote.MediaLibrarySelectionEnum.ByItemDetail : Me.pageTitle.InnerText = "song details"
            Case Else
        End Select
        ' UpdateMenus runs even when the title was left unchanged.
        Me.UpdateMenus()
    End Sub
    Protected Sub MusicQueueCtl_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MusicQueueCtl.Click
        Me.SetSelectViewDetails()
        Me.cursorFocusHF.Value = "miPlayNow"
    End Sub
    Protected Sub MusicQueueCtl_PageBack(ByVal sender As Object, ByVal e As DordaLix.MusicControlEventArgs) Handles MusicQueueCtl.PageBack
        ' Response.Redirect(String) ends the response by default, so the lines below run only when
        ' not returning home.
        If e.ReturnToHomePage Then Response.Redirect("Default.aspx")
        Me.SetSelectViewDetails()
        ' Focus IDs are one-based. "+" binds tighter than "&", so a DetailedItemIndex of 0 gives
        ' "QI_1".
        Me.cursorFocusHF.Value = "QI_" & Me.MusicQueueCtl.DetailedItemIndex + 1
    End Sub
    ''' <summary>
    ''' The two menu sets are exclusive: the list view shows clear, reshuffle and select music, and
    ''' the detail view shows delete and play now. Any other type leaves visibility as it was.
    ''' </summary>
    Protected Sub UpdateMenus()
        Select Case Me.MusicQueueCtl.SelectionType
            Case Remote.MediaLibrarySelectionEnum.ByItem
                DisplayControl(Me.miDelete_Container, False)
                DisplayControl(Me.miPlayNow_Container, False)
                DisplayControl(Me.miClearQueue_Container, True)
                DisplayControl(Me.miReShuffle_Container, True)
                DisplayControl(Me.miSelectMusic_Container, True)
            Case Remote.MediaLibrarySelectionEnum.ByItemDetail
                DisplayControl(Me.miDelete_Container, True)
                DisplayControl(Me.miPlayNow_Container, True)
                DisplayControl(Me.miClearQueue_Container, False)
                DisplayControl(Me.miReShuffle_Container, False)
                DisplayControl(Me.miSelectMusic_Container, False)
            Case Else
        End Select
    End Sub
#End Region

#Region "Controls Events"
    Protected Sub miReShuffle_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miReShuffle.Click
        Try
            Sys.ReShuffle(Me.SelectedSource)
            Me.cursorFocusHF.Value = "miReShuffle"
        Catch ex As Exception
            ' The exception is rethrown unchanged, so the focus value above is set only after a
            ' successful reshuffle.
            Throw
        End Try
    End Sub
    Protected Sub miDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miDelete.Click
        Me.MusicQueueCtl.DeleteItem()
        Me.cursorFocusHF.Value = "miDelete"
    End Sub
    Protected Sub miPlayNow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miPlayNow.Click
        Me.MusicQueueCtl.PlayItem()
        Me.cursorFocusHF.Value = "miMainPage"
    End Sub
    Protected Sub miClearQueue_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miClearQueue.Click
        Me.MusicQueueCtl.DeleteAllItems()
        Me.cursorFocusHF.Value = "miClearQueue"
    End Sub
    Protected Sub MusicQueueCtl_PageDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MusicQueueCtl.PageDown
        ' This uses the same one-based mapping from the first visible row: FirstRowIndex 10
        ' focuses "QI_11".
        Me.cursorFocusHF.Value = "QI_" & Me.MusicQueueCtl.FirstRowIndex + 1
    End Sub
    Protected Sub MusicQueueCtl_PageUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles MusicQueueCtl.PageUp
        Me.cursorFocusHF.Value = "QI_" & Me.MusicQueueCtl.FirstRowIndex + 1
    End Sub
    Protected Sub miMainPage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miMainPage.Click
        ' "~/" resolves against the application root rather than the current folder.
        Response.Redirect("~/Default.aspx")
    End Sub
    Protected Sub miSelectMusic_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miSelectMusic.Click
        Response.Redirect("~/SelectMusic2.aspx")
    End Sub
#End Region

End Class

Imports Remote
Imports Xunit

' The web UI's controls, driven the way the page posts back to them (no service needed).
Public Class WebControlsTests

    <Fact>
    Public Sub SelectMusic_BackReturnsToTheListClickedIn_ThenAsksForTheHomePage()
        Dim ctl As New DordaLix.SelectMusicControl
        ctl.View = MediaLibrarySelectionEnum.ByArtist
        Dim backs As New List(Of DordaLix.SelectMusicEventArgs)
        AddHandler ctl.PageBack, Sub(s, e) backs.Add(e)

        ' An artist's name as the argument moves the control from the artist list into that
        ' artist's albums and records the name in Artist.
        ctl.RaisePostBackEvent("Abba")
        Assert.Equal(MediaLibrarySelectionEnum.AlbumsByArtist, ctl.SelectionType)
        Assert.Equal("Abba", ctl.Artist)

        ' The first PageBack returns to the list the name was clicked in and clears Artist, and
        ' the handler sees ReturnToHomePage False.
        ctl.RaisePostBackEvent("PageBack")
        Assert.Equal(MediaLibrarySelectionEnum.ByArtist, ctl.SelectionType)
        Assert.Null(ctl.Artist)
        Assert.False(backs(0).ReturnToHomePage)

        ' A second PageBack from the top list is raised with ReturnToHomePage True, so the handler
        ' has now recorded two events in order.
        ctl.RaisePostBackEvent("PageBack")
        Assert.True(backs(1).ReturnToHomePage)
    End Sub

    <Fact>
    Public Sub Spinner_WrapsAtBothEndsAndReportsEachChange()
        ' Before any item is added, SpinnerItems is Nothing rather than an empty list.
        Dim sp As New PrireMex.Spinner
        Assert.Null(sp.SpinnerItems)
        sp.AddSpinnerItem("Kitchen", 3)
        sp.AddSpinnerItem("Den", 5)
        Dim changes As Integer = 0
        AddHandler sp.SpinnerIndexChanged, Sub(s, e) changes += 1

        ' With two items, "prev" from the first item wraps to the last one (index 1, value 5), and
        ' "next" then wraps past the end back to value 3; each move raises SpinnerIndexChanged
        ' once, giving 2.
        sp.RaisePostBackEvent("prev")
        Assert.Equal(1, sp.SelectedIndex)
        Assert.Equal(5, sp.SelectedValue)
        sp.RaisePostBackEvent("next")
        Assert.Equal(3, sp.SelectedValue)
        Assert.Equal(2, changes)
    End Sub

    <Fact>
    Public Sub Dialog_GivesItsScriptTheButtonThatEnterClicks()
        ' in a domain of its own: the script's serializer takes over the domain's configuration
        Dim domain As AppDomain = AppDomain.CreateDomain("DialogScript", Nothing, AppDomain.CurrentDomain.SetupInformation)
        ' The Finally unloads the domain even when the assertion fails, so the changed
        ' configuration stays out of later tests.
        Try
            domain.DoCallBack(AddressOf WriteDialogScript)
            ' The script crosses the domain boundary as a string through SetData and GetData, and
            ' the $create call must carry default button index 1, which is the second button.
            Assert.Contains("""defaultButtonIndex"":1", CStr(domain.GetData("script")))
        Finally
            AppDomain.Unload(domain)
        End Try
    End Sub

    ''' <summary>
    ''' This runs inside the other domain and is Shared, so the delegate carries no test instance
    ''' across.
    ''' </summary>
    Private Shared Sub WriteDialogScript()
        ' The dialog is declared As Object so the calls below bind late, and GetScript, which is
        ' non-public, is reached by reflection.
        Dim dlg As Object = New PrireMex.Dialog With {.ID = "dlg", .Buttons = "OK,Cancel", .DeafultButtonIndex = 1}
        ' Single fails unless the dialog yields exactly one descriptor.
        Dim sd As Object = Enumerable.Single(dlg.GetScriptDescriptors())
        ' the $create call the page sends, as ScriptManager writes it
        AppDomain.CurrentDomain.SetData("script", sd.GetType().GetMethod("GetScript", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(sd, Nothing))
    End Sub

End Class

Imports Xunit

''' <summary>
''' Runs the Radio_Manager save-on-exit dialog and start-up directly, checking the PromptSaveOnExit
''' user setting each time.
''' </summary>
Public Class RadioManagerTests
    ' Tests.vbproj has no System.Windows.Forms reference, so the form is driven late-bound.
    <Fact>
    Public Sub DoNotPromptAndOKCloseTheDialogAndKeepThePromptOffAfterARestart()
        ' This is the shared default settings instance that the dialog changes. The Finally block
        ' puts PromptSaveOnExit back to True so later runs start from the default.
        Dim settings = Global.Radio_Manager.My.MySettings.Default
        Try
            ' The dialog is held as Object, so Show, Controls and PerformClick are resolved at run
            ' time.
            Dim dialog As Object = Activator.CreateInstance(GetType(Radio_Manager.SaveOnExit))
            dialog.Show()
            ' Controls are looked up by name, so these strings must match the designer names of
            ' the check box and the OK button.
            dialog.Controls("DontPromptCB").Checked = True
            dialog.Controls("OK_Button").PerformClick()
            Assert.Equal("OK", dialog.DialogResult.ToString())
            Assert.False(dialog.Visible)
            Assert.False(settings.PromptSaveOnExit)
            settings.Save()
            ' A new MySettings instance reads the stored value, so this shows that the saved
            ' setting is off, not just the value held in memory.
            Assert.False(New Global.Radio_Manager.My.MySettings().PromptSaveOnExit)
        Finally
            settings.PromptSaveOnExit = True
            settings.Save()
        End Try
    End Sub

    <Fact>
    Public Sub WithThePromptOffTheStartShowsNoDialogAndTheDialogShowsTheBoxTicked()
        Dim settings = Global.Radio_Manager.My.MySettings.Default
        Try
            settings.PromptSaveOnExit = False
            ' the program's start returns at once, without running a form
            Dim start As New Threading.Thread(Sub() CObj(New Global.Radio_Manager.My.MyApplication()).Run(New String() {})) With {.IsBackground = True}
            start.Start()
            Assert.True(start.Join(10000))
            Dim dialog As Object = Activator.CreateInstance(GetType(Radio_Manager.SaveOnExit))
            dialog.Show()
            Assert.True(dialog.Controls("DontPromptCB").Checked)
            dialog.Close()
        Finally
            ' Only the in-memory value is restored here; this test never saves the setting.
            settings.PromptSaveOnExit = True
        End Try
    End Sub
End Class

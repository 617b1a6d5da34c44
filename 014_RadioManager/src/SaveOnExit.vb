''' <summary>
''' Dialog that reports OK or Cancel through DialogResult, with a checkbox that stores the inverse
''' of the PromptSaveOnExit setting whenever it is toggled.
''' </summary>
Public Class SaveOnExit

    Private Sub SaveOnExit_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Setting Checked may raise CheckedChanged, which writes back the same value, so loading
        ' leaves the setting unchanged.
        DontPromptCB.Checked = Not My.Settings.PromptSaveOnExit
    End Sub

    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub DontPromptCB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DontPromptCB.CheckedChanged
        ' Applies at once, so closing with Cancel does not undo this choice.
        My.Settings.PromptSaveOnExit = Not DontPromptCB.Checked

    End Sub
End Class

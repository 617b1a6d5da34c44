''' <summary>
''' Modal confirmation dialog whose OK and cancel buttons each set the matching DialogResult and
''' then close the form, returning that choice to the caller.
''' </summary>
Public Class PromptOnCancel

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click

        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub



End Class

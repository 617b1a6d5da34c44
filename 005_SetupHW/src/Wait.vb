' Waits while LanraLor initializes. A background worker polls LanraLorInterface once a second and
' passes each AppStatus to the UI through progress reports. The loop ends when the status reports
' Initialized, which sets DialogResult to OK, or when the cancel button requests cancellation.
Imports System.ComponentModel

Public Class Wait

    'Create a new reference to the status class to get access to initialization properties
    Private status As Remote.AppStatus
    Private CT As New LanraLorInterface

    Private Sub Wait_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Run the worker asynchronously
        BackgroundWait.RunWorkerAsync()

    End Sub

    Private Sub BackgroundWait_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWait.DoWork

        Do
            'Sleep for a second
            System.Threading.Thread.Sleep(1000)
            ' A Nothing status skips the cycle and polling continues.
            status = CT.GetLanraLorStatus
            If Not status Is Nothing Then
                'Check the status until LanraLor is initialized
                BackgroundWait.ReportProgress(status.InitProgress, status)
                If status.Initialized Then
                    ' Requesting cancellation here is what makes the Loop Until condition end the
                    ' loop after success.
                    BackgroundWait.CancelAsync()
                    Me.DialogResult = Windows.Forms.DialogResult.OK
                End If
            End If
        Loop Until BackgroundWait.CancellationPending


    End Sub

    Private Sub WaitCancelBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WaitCancelBtn.Click
        'Cancel the background process

        BackgroundWait.CancelAsync()

    End Sub

    Private Sub BackgroundWait_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWait.ProgressChanged

        Dim reported As Remote.AppStatus = CType(e.UserState, Remote.AppStatus)
        StatusLbl.Text = reported.InitPhase
        ' InitProgress must fall within the progress bar's range, or setting Value throws.
        StatusPB.Value = reported.InitProgress

    End Sub

    Private Sub BackgroundWait_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWait.RunWorkerCompleted
        ' Runs after either exit path, so the form closes on both success and cancel.
        Me.Close()
    End Sub
End Class

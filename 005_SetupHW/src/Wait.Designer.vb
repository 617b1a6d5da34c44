<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Wait
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Wait))
        Me.Label1 = New System.Windows.Forms.Label
        Me.StatusLbl = New System.Windows.Forms.Label
        Me.StatusPB = New System.Windows.Forms.ProgressBar
        Me.WaitCancelBtn = New System.Windows.Forms.Button
        Me.BackgroundWait = New System.ComponentModel.BackgroundWorker
        Me.Label2 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(15, 30)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(52, 17)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Status:"
        '
        'StatusLbl
        '
        Me.StatusLbl.AutoSize = True
        Me.StatusLbl.Location = New System.Drawing.Point(77, 30)
        Me.StatusLbl.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.StatusLbl.Name = "StatusLbl"
        Me.StatusLbl.Size = New System.Drawing.Size(0, 17)
        Me.StatusLbl.TabIndex = 1
        '
        'StatusPB
        '
        Me.StatusPB.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StatusPB.Location = New System.Drawing.Point(18, 48)
        Me.StatusPB.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.StatusPB.Name = "StatusPB"
        Me.StatusPB.Size = New System.Drawing.Size(380, 18)
        Me.StatusPB.Step = 1
        Me.StatusPB.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.StatusPB.TabIndex = 2
        '
        'WaitCancelBtn
        '
        Me.WaitCancelBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WaitCancelBtn.AutoSize = True
        Me.WaitCancelBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.WaitCancelBtn.Location = New System.Drawing.Point(327, 78)
        Me.WaitCancelBtn.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.WaitCancelBtn.MinimumSize = New System.Drawing.Size(71, 0)
        Me.WaitCancelBtn.Name = "WaitCancelBtn"
        Me.WaitCancelBtn.Size = New System.Drawing.Size(71, 27)
        Me.WaitCancelBtn.TabIndex = 3
        Me.WaitCancelBtn.Text = "Cancel"
        Me.WaitCancelBtn.UseVisualStyleBackColor = True
        '
        'BackgroundWait
        '
        Me.BackgroundWait.WorkerReportsProgress = True
        Me.BackgroundWait.WorkerSupportsCancellation = True
        '
        'Label2
        '
        Me.Label2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(15, 7)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(306, 17)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Please wait for LanraLor to finish initializing..."
        '
        'Wait
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.CancelButton = Me.WaitCancelBtn
        Me.ClientSize = New System.Drawing.Size(411, 116)
        Me.ControlBox = False
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.WaitCancelBtn)
        Me.Controls.Add(Me.StatusPB)
        Me.Controls.Add(Me.StatusLbl)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Name = "Wait"
        Me.Text = "LanraLor Startup Status"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents StatusLbl As System.Windows.Forms.Label
    Friend WithEvents StatusPB As System.Windows.Forms.ProgressBar
    Friend WithEvents WaitCancelBtn As System.Windows.Forms.Button
    Friend WithEvents BackgroundWait As System.ComponentModel.BackgroundWorker
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class

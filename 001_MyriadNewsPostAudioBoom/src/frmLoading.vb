''' <summary>
''' Shown by frmMain while it starts; closed when the main form is shown or the sign-in dialog
''' opens.
''' </summary>
Public Class frmLoading
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblLoading As System.Windows.Forms.Label

    Public Sub New()
        Me.lblLoading = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        Me.lblLoading.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblLoading.Name = "lblLoading"
        Me.lblLoading.Text = "Loading, please wait..."
        Me.lblLoading.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ClientSize = New System.Drawing.Size(240, 60)
        Me.Controls.Add(Me.lblLoading)
        Me.ControlBox = False
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "frmLoading"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "audioBoom Publisher"
        Me.ResumeLayout(False)
    End Sub

End Class

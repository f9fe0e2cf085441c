<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmMain
   Inherits System.Windows.Forms.Form

   'Form overrides dispose to clean up the component list.
   <System.Diagnostics.DebuggerNonUserCode()>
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
   <System.Diagnostics.DebuggerStepThrough()>
   Private Sub InitializeComponent()
      Me.components = New System.ComponentModel.Container()
      Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
      Me.lblTweetText = New System.Windows.Forms.Label()
      Me.rtfTweetText = New System.Windows.Forms.RichTextBox()
      Me.cmsRTF = New System.Windows.Forms.ContextMenuStrip(Me.components)
      Me.mnuRTFCut = New System.Windows.Forms.ToolStripMenuItem()
      Me.mnuRTFCopy = New System.Windows.Forms.ToolStripMenuItem()
      Me.mnuRTFPaste = New System.Windows.Forms.ToolStripMenuItem()
      Me.lblCharCount = New System.Windows.Forms.Label()
      Me.btnTweet = New System.Windows.Forms.Button()
      Me.tmrAuthorise = New System.Windows.Forms.Timer(Me.components)
      Me.lblAuth = New System.Windows.Forms.Label()
      Me.pnlBanner = New System.Windows.Forms.Panel()
      Me.Label5 = New System.Windows.Forms.Label()
      Me.PictureBox2 = New System.Windows.Forms.PictureBox()
      Me.picLogo = New System.Windows.Forms.PictureBox()
      Me.cmsRTF.SuspendLayout()
      Me.pnlBanner.SuspendLayout()
      CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
      CType(Me.picLogo, System.ComponentModel.ISupportInitialize).BeginInit()
      Me.SuspendLayout()
      '
      'lblTweetText
      '
      Me.lblTweetText.AutoSize = True
      Me.lblTweetText.Location = New System.Drawing.Point(7, 70)
      Me.lblTweetText.Name = "lblTweetText"
      Me.lblTweetText.Size = New System.Drawing.Size(60, 13)
      Me.lblTweetText.TabIndex = 0
      Me.lblTweetText.Text = "Tweet text:"
      '
      'rtfTweetText
      '
      Me.rtfTweetText.Location = New System.Drawing.Point(10, 86)
      Me.rtfTweetText.Name = "rtfTweetText"
      Me.rtfTweetText.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
      Me.rtfTweetText.Size = New System.Drawing.Size(331, 103)
      Me.rtfTweetText.TabIndex = 2
      Me.rtfTweetText.Text = ""
      '
      'cmsRTF
      '
      Me.cmsRTF.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuRTFCut, Me.mnuRTFCopy, Me.mnuRTFPaste})
      Me.cmsRTF.Name = "cmdRTF"
      Me.cmsRTF.Size = New System.Drawing.Size(145, 70)
      '
      'mnuRTFCut
      '
      Me.mnuRTFCut.Image = CType(resources.GetObject("mnuRTFCut.Image"), System.Drawing.Image)
      Me.mnuRTFCut.Name = "mnuRTFCut"
      Me.mnuRTFCut.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.X), System.Windows.Forms.Keys)
      Me.mnuRTFCut.Size = New System.Drawing.Size(144, 22)
      Me.mnuRTFCut.Text = "Cu&t"
      '
      'mnuRTFCopy
      '
      Me.mnuRTFCopy.Image = CType(resources.GetObject("mnuRTFCopy.Image"), System.Drawing.Image)
      Me.mnuRTFCopy.Name = "mnuRTFCopy"
      Me.mnuRTFCopy.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
      Me.mnuRTFCopy.Size = New System.Drawing.Size(144, 22)
      Me.mnuRTFCopy.Text = "Copy"
      '
      'mnuRTFPaste
      '
      Me.mnuRTFPaste.Image = CType(resources.GetObject("mnuRTFPaste.Image"), System.Drawing.Image)
      Me.mnuRTFPaste.Name = "mnuRTFPaste"
      Me.mnuRTFPaste.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.V), System.Windows.Forms.Keys)
      Me.mnuRTFPaste.Size = New System.Drawing.Size(144, 22)
      Me.mnuRTFPaste.Text = "Paste"
      '
      'lblCharCount
      '
      Me.lblCharCount.AutoSize = True
      Me.lblCharCount.Location = New System.Drawing.Point(77, 70)
      Me.lblCharCount.Name = "lblCharCount"
      Me.lblCharCount.Size = New System.Drawing.Size(14, 13)
      Me.lblCharCount.TabIndex = 3
      Me.lblCharCount.Text = "#"
      '
      'btnTweet
      '
      Me.btnTweet.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.btnTweet.Enabled = False
      Me.btnTweet.Image = CType(resources.GetObject("btnTweet.Image"), System.Drawing.Image)
      Me.btnTweet.ImageAlign = System.Drawing.ContentAlignment.TopCenter
      Me.btnTweet.Location = New System.Drawing.Point(259, 201)
      Me.btnTweet.Name = "btnTweet"
      Me.btnTweet.Size = New System.Drawing.Size(82, 36)
      Me.btnTweet.TabIndex = 5
      Me.btnTweet.Text = "Tweet"
      Me.btnTweet.TextAlign = System.Drawing.ContentAlignment.BottomCenter
      Me.btnTweet.UseMnemonic = False
      Me.btnTweet.UseVisualStyleBackColor = True
      '
      'tmrAuthorise
      '
      Me.tmrAuthorise.Interval = 1000
      '
      'lblAuth
      '
      Me.lblAuth.AutoSize = True
      Me.lblAuth.Location = New System.Drawing.Point(7, 210)
      Me.lblAuth.Name = "lblAuth"
      Me.lblAuth.Size = New System.Drawing.Size(68, 13)
      Me.lblAuth.TabIndex = 9
      Me.lblAuth.Text = "Authorising..."
      '
      'pnlBanner
      '
      Me.pnlBanner.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                  Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.pnlBanner.BackColor = System.Drawing.Color.White
      Me.pnlBanner.Controls.Add(Me.Label5)
      Me.pnlBanner.Controls.Add(Me.PictureBox2)
      Me.pnlBanner.Controls.Add(Me.picLogo)
      Me.pnlBanner.Location = New System.Drawing.Point(0, 0)
      Me.pnlBanner.Name = "pnlBanner"
      Me.pnlBanner.Size = New System.Drawing.Size(353, 60)
      Me.pnlBanner.TabIndex = 14
      '
      'Label5
      '
      Me.Label5.AutoSize = True
      Me.Label5.BackColor = System.Drawing.Color.Transparent
      Me.Label5.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.Label5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(172, Byte), Integer), CType(CType(237, Byte), Integer))
      Me.Label5.Location = New System.Drawing.Point(61, 23)
      Me.Label5.Name = "Label5"
      Me.Label5.Size = New System.Drawing.Size(154, 23)
      Me.Label5.TabIndex = 20
      Me.Label5.Text = "Post to Twitter"
      '
      'PictureBox2
      '
      Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
      Me.PictureBox2.Location = New System.Drawing.Point(14, 14)
      Me.PictureBox2.Name = "PictureBox2"
      Me.PictureBox2.Size = New System.Drawing.Size(32, 32)
      Me.PictureBox2.TabIndex = 19
      Me.PictureBox2.TabStop = False
      '
      'picLogo
      '
      Me.picLogo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.picLogo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
      Me.picLogo.Image = CType(resources.GetObject("picLogo.Image"), System.Drawing.Image)
      Me.picLogo.Location = New System.Drawing.Point(298, 6)
      Me.picLogo.Name = "picLogo"
      Me.picLogo.Size = New System.Drawing.Size(48, 48)
      Me.picLogo.TabIndex = 0
      Me.picLogo.TabStop = False
      '
      'frmMain
      '
      Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
      Me.ClientSize = New System.Drawing.Size(353, 249)
      Me.Controls.Add(Me.pnlBanner)
      Me.Controls.Add(Me.lblAuth)
      Me.Controls.Add(Me.lblCharCount)
      Me.Controls.Add(Me.rtfTweetText)
      Me.Controls.Add(Me.lblTweetText)
      Me.Controls.Add(Me.btnTweet)
      Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
      Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
      Me.MaximizeBox = False
      Me.MaximumSize = New System.Drawing.Size(640, 480)
      Me.MinimumSize = New System.Drawing.Size(320, 212)
      Me.Name = "frmMain"
      Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
      Me.Text = "Myriad News Twitter Publisher"
      Me.cmsRTF.ResumeLayout(False)
      Me.pnlBanner.ResumeLayout(False)
      Me.pnlBanner.PerformLayout()
      CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
      CType(Me.picLogo, System.ComponentModel.ISupportInitialize).EndInit()
      Me.ResumeLayout(False)
      Me.PerformLayout()

   End Sub

   Friend WithEvents lblTweetText As Label
   Friend WithEvents rtfTweetText As RichTextBox
   Friend WithEvents lblCharCount As Label
   Friend WithEvents cmsRTF As ContextMenuStrip
   Friend WithEvents mnuRTFCut As ToolStripMenuItem
   Friend WithEvents mnuRTFCopy As ToolStripMenuItem
   Friend WithEvents btnTweet As Button
   Friend WithEvents mnuRTFPaste As ToolStripMenuItem
   Friend WithEvents tmrAuthorise As Timer
   Friend WithEvents lblAuth As Label
   Friend WithEvents pnlBanner As Panel
   Friend WithEvents Label5 As Label
   Friend WithEvents PictureBox2 As PictureBox
   Friend WithEvents picLogo As PictureBox
End Class

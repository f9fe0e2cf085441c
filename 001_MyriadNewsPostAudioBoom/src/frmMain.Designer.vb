<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.btnPublish = New System.Windows.Forms.Button()
        Me.comboCategory = New System.Windows.Forms.ComboBox()
        Me.fraDetails = New System.Windows.Forms.GroupBox()
        Me.txtCommandLine = New System.Windows.Forms.TextBox()
        Me.picExclamation = New System.Windows.Forms.PictureBox()
        Me.lblUnsupported = New System.Windows.Forms.Label()
        Me.lblTags = New System.Windows.Forms.Label()
        Me.picImage = New System.Windows.Forms.PictureBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.fraTags = New System.Windows.Forms.GroupBox()
        Me.btnRemoveTag = New System.Windows.Forms.Button()
        Me.btnAddTag = New System.Windows.Forms.Button()
        Me.txtTag = New System.Windows.Forms.TextBox()
        Me.lstTags = New System.Windows.Forms.ListBox()
        Me.fraLocation = New System.Windows.Forms.GroupBox()
        Me.TextBox4 = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.chkPublicLocation = New System.Windows.Forms.CheckBox()
        Me.txtTitle = New System.Windows.Forms.TextBox()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.lblAudioFile = New System.Windows.Forms.Label()
        Me.lblAudioFileText = New System.Windows.Forms.Label()
        Me.lblCategory = New System.Windows.Forms.Label()
        Me.tmrGetCategories = New System.Windows.Forms.Timer(Me.components)
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.pnlBanner = New System.Windows.Forms.Panel()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.picLogo = New System.Windows.Forms.PictureBox()
        Me.fraDetails.SuspendLayout()
        CType(Me.picExclamation, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picImage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraTags.SuspendLayout()
        Me.fraLocation.SuspendLayout()
        Me.pnlBanner.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnPublish
        '
        Me.btnPublish.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPublish.Enabled = False
        Me.btnPublish.Image = CType(resources.GetObject("btnPublish.Image"), System.Drawing.Image)
        Me.btnPublish.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btnPublish.Location = New System.Drawing.Point(281, 459)
        Me.btnPublish.Name = "btnPublish"
        Me.btnPublish.Size = New System.Drawing.Size(96, 24)
        Me.btnPublish.TabIndex = 6
        Me.btnPublish.Text = "      Publish"
        Me.btnPublish.UseVisualStyleBackColor = True
        '
        'comboCategory
        '
        Me.comboCategory.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboCategory.Enabled = False
        Me.comboCategory.FormattingEnabled = True
        Me.comboCategory.Location = New System.Drawing.Point(87, 56)
        Me.comboCategory.Name = "comboCategory"
        Me.comboCategory.Size = New System.Drawing.Size(260, 21)
        Me.comboCategory.TabIndex = 1
        '
        'fraDetails
        '
        Me.fraDetails.Controls.Add(Me.txtCommandLine)
        Me.fraDetails.Controls.Add(Me.picExclamation)
        Me.fraDetails.Controls.Add(Me.lblUnsupported)
        Me.fraDetails.Controls.Add(Me.lblTags)
        Me.fraDetails.Controls.Add(Me.picImage)
        Me.fraDetails.Controls.Add(Me.Label4)
        Me.fraDetails.Controls.Add(Me.fraTags)
        Me.fraDetails.Controls.Add(Me.txtTitle)
        Me.fraDetails.Controls.Add(Me.lblTitle)
        Me.fraDetails.Controls.Add(Me.lblAudioFile)
        Me.fraDetails.Controls.Add(Me.lblAudioFileText)
        Me.fraDetails.Controls.Add(Me.lblCategory)
        Me.fraDetails.Controls.Add(Me.comboCategory)
        Me.fraDetails.Location = New System.Drawing.Point(12, 70)
        Me.fraDetails.Name = "fraDetails"
        Me.fraDetails.Size = New System.Drawing.Size(363, 375)
        Me.fraDetails.TabIndex = 4
        Me.fraDetails.TabStop = False
        Me.fraDetails.Text = "Item Details"
        '
        'txtCommandLine
        '
        Me.txtCommandLine.Location = New System.Drawing.Point(13, 321)
        Me.txtCommandLine.Multiline = True
        Me.txtCommandLine.Name = "txtCommandLine"
        Me.txtCommandLine.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtCommandLine.Size = New System.Drawing.Size(64, 36)
        Me.txtCommandLine.TabIndex = 19
        Me.txtCommandLine.Visible = False
        '
        'picExclamation
        '
        Me.picExclamation.Image = CType(resources.GetObject("picExclamation.Image"), System.Drawing.Image)
        Me.picExclamation.Location = New System.Drawing.Point(167, 109)
        Me.picExclamation.Name = "picExclamation"
        Me.picExclamation.Size = New System.Drawing.Size(21, 20)
        Me.picExclamation.TabIndex = 18
        Me.picExclamation.TabStop = False
        Me.picExclamation.Visible = False
        '
        'lblUnsupported
        '
        Me.lblUnsupported.AutoSize = True
        Me.lblUnsupported.Location = New System.Drawing.Point(164, 132)
        Me.lblUnsupported.Name = "lblUnsupported"
        Me.lblUnsupported.Size = New System.Drawing.Size(187, 13)
        Me.lblUnsupported.TabIndex = 17
        Me.lblUnsupported.Text = "Unsupported audioBoom image format"
        Me.lblUnsupported.Visible = False
        '
        'lblTags
        '
        Me.lblTags.AutoSize = True
        Me.lblTags.Location = New System.Drawing.Point(44, 190)
        Me.lblTags.Name = "lblTags"
        Me.lblTags.Size = New System.Drawing.Size(34, 13)
        Me.lblTags.TabIndex = 16
        Me.lblTags.Text = "Tags:"
        '
        'picImage
        '
        Me.picImage.BackColor = System.Drawing.SystemColors.Window
        Me.picImage.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picImage.Image = CType(resources.GetObject("picImage.Image"), System.Drawing.Image)
        Me.picImage.Location = New System.Drawing.Point(87, 109)
        Me.picImage.Name = "picImage"
        Me.picImage.Size = New System.Drawing.Size(65, 65)
        Me.picImage.TabIndex = 15
        Me.picImage.TabStop = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(37, 109)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(39, 13)
        Me.Label4.TabIndex = 14
        Me.Label4.Text = "Image:"
        '
        'fraTags
        '
        Me.fraTags.Controls.Add(Me.btnRemoveTag)
        Me.fraTags.Controls.Add(Me.btnAddTag)
        Me.fraTags.Controls.Add(Me.txtTag)
        Me.fraTags.Controls.Add(Me.lstTags)
        Me.fraTags.Controls.Add(Me.fraLocation)
        Me.fraTags.Location = New System.Drawing.Point(87, 186)
        Me.fraTags.Name = "fraTags"
        Me.fraTags.Size = New System.Drawing.Size(260, 172)
        Me.fraTags.TabIndex = 12
        Me.fraTags.TabStop = False
        '
        'btnRemoveTag
        '
        Me.btnRemoveTag.Enabled = False
        Me.btnRemoveTag.Location = New System.Drawing.Point(194, 45)
        Me.btnRemoveTag.Name = "btnRemoveTag"
        Me.btnRemoveTag.Size = New System.Drawing.Size(58, 24)
        Me.btnRemoveTag.TabIndex = 5
        Me.btnRemoveTag.Text = "Remove"
        Me.btnRemoveTag.UseVisualStyleBackColor = True
        '
        'btnAddTag
        '
        Me.btnAddTag.Location = New System.Drawing.Point(194, 17)
        Me.btnAddTag.Name = "btnAddTag"
        Me.btnAddTag.Size = New System.Drawing.Size(58, 24)
        Me.btnAddTag.TabIndex = 3
        Me.btnAddTag.Text = "Add"
        Me.btnAddTag.UseVisualStyleBackColor = True
        '
        'txtTag
        '
        Me.txtTag.Location = New System.Drawing.Point(6, 19)
        Me.txtTag.MaxLength = 20
        Me.txtTag.Name = "txtTag"
        Me.txtTag.Size = New System.Drawing.Size(181, 20)
        Me.txtTag.TabIndex = 2
        '
        'lstTags
        '
        Me.lstTags.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lstTags.FormattingEnabled = True
        Me.lstTags.IntegralHeight = False
        Me.lstTags.Location = New System.Drawing.Point(6, 45)
        Me.lstTags.Name = "lstTags"
        Me.lstTags.Size = New System.Drawing.Size(181, 121)
        Me.lstTags.TabIndex = 4
        '
        'fraLocation
        '
        Me.fraLocation.Controls.Add(Me.TextBox4)
        Me.fraLocation.Controls.Add(Me.Label3)
        Me.fraLocation.Controls.Add(Me.TextBox3)
        Me.fraLocation.Controls.Add(Me.TextBox2)
        Me.fraLocation.Controls.Add(Me.Label2)
        Me.fraLocation.Controls.Add(Me.Label1)
        Me.fraLocation.Controls.Add(Me.chkPublicLocation)
        Me.fraLocation.Location = New System.Drawing.Point(211, 93)
        Me.fraLocation.Name = "fraLocation"
        Me.fraLocation.Size = New System.Drawing.Size(260, 145)
        Me.fraLocation.TabIndex = 13
        Me.fraLocation.TabStop = False
        Me.fraLocation.Text = "Location"
        Me.fraLocation.Visible = False
        '
        'TextBox4
        '
        Me.TextBox4.Location = New System.Drawing.Point(106, 110)
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Size = New System.Drawing.Size(116, 20)
        Me.TextBox4.TabIndex = 6
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(45, 113)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(55, 13)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Accuracy:"
        '
        'TextBox3
        '
        Me.TextBox3.Location = New System.Drawing.Point(106, 81)
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Size = New System.Drawing.Size(116, 20)
        Me.TextBox3.TabIndex = 4
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(106, 52)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(116, 20)
        Me.TextBox2.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(42, 84)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(57, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Longitude:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(50, 55)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(48, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Latitude:"
        '
        'chkPublicLocation
        '
        Me.chkPublicLocation.AutoSize = True
        Me.chkPublicLocation.Location = New System.Drawing.Point(26, 24)
        Me.chkPublicLocation.Name = "chkPublicLocation"
        Me.chkPublicLocation.Size = New System.Drawing.Size(124, 17)
        Me.chkPublicLocation.TabIndex = 0
        Me.chkPublicLocation.Text = "Make location public"
        Me.chkPublicLocation.UseVisualStyleBackColor = True
        '
        'txtTitle
        '
        Me.txtTitle.Location = New System.Drawing.Point(87, 30)
        Me.txtTitle.Name = "txtTitle"
        Me.txtTitle.Size = New System.Drawing.Size(260, 20)
        Me.txtTitle.TabIndex = 0
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Location = New System.Drawing.Point(50, 33)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(30, 13)
        Me.lblTitle.TabIndex = 5
        Me.lblTitle.Text = "Title:"
        '
        'lblAudioFile
        '
        Me.lblAudioFile.AutoSize = True
        Me.lblAudioFile.Location = New System.Drawing.Point(87, 85)
        Me.lblAudioFile.Name = "lblAudioFile"
        Me.lblAudioFile.Size = New System.Drawing.Size(14, 13)
        Me.lblAudioFile.TabIndex = 6
        Me.lblAudioFile.Text = "#"
        '
        'lblAudioFileText
        '
        Me.lblAudioFileText.AutoSize = True
        Me.lblAudioFileText.Location = New System.Drawing.Point(24, 85)
        Me.lblAudioFileText.Name = "lblAudioFileText"
        Me.lblAudioFileText.Size = New System.Drawing.Size(56, 13)
        Me.lblAudioFileText.TabIndex = 5
        Me.lblAudioFileText.Text = "Audio File:"
        '
        'lblCategory
        '
        Me.lblCategory.AutoSize = True
        Me.lblCategory.Location = New System.Drawing.Point(25, 59)
        Me.lblCategory.Name = "lblCategory"
        Me.lblCategory.Size = New System.Drawing.Size(52, 13)
        Me.lblCategory.TabIndex = 4
        Me.lblCategory.Text = "Category:"
        '
        'tmrGetCategories
        '
        Me.tmrGetCategories.Interval = 750
        '
        'lblStatus
        '
        Me.lblStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(12, 465)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(162, 13)
        Me.lblStatus.TabIndex = 12
        Me.lblStatus.Text = "Loading categories please wait..."
        Me.lblStatus.Visible = False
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
        Me.pnlBanner.Size = New System.Drawing.Size(389, 60)
        Me.pnlBanner.TabIndex = 13
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(176, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(110, Byte), Integer))
        Me.Label5.Location = New System.Drawing.Point(61, 23)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(192, 23)
        Me.Label5.TabIndex = 20
        Me.Label5.Text = "Post to audioBoom"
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
        Me.picLogo.Location = New System.Drawing.Point(335, 6)
        Me.picLogo.Name = "picLogo"
        Me.picLogo.Size = New System.Drawing.Size(48, 48)
        Me.picLogo.TabIndex = 0
        Me.picLogo.TabStop = False
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(389, 495)
        Me.Controls.Add(Me.pnlBanner)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.fraDetails)
        Me.Controls.Add(Me.btnPublish)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "audioBoom Publisher"
        Me.fraDetails.ResumeLayout(False)
        Me.fraDetails.PerformLayout()
        CType(Me.picExclamation, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picImage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraTags.ResumeLayout(False)
        Me.fraTags.PerformLayout()
        Me.fraLocation.ResumeLayout(False)
        Me.fraLocation.PerformLayout()
        Me.pnlBanner.ResumeLayout(False)
        Me.pnlBanner.PerformLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnPublish As System.Windows.Forms.Button
    Friend WithEvents comboCategory As System.Windows.Forms.ComboBox
    Friend WithEvents fraDetails As System.Windows.Forms.GroupBox
    Friend WithEvents txtTitle As System.Windows.Forms.TextBox
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents lblAudioFile As System.Windows.Forms.Label
    Friend WithEvents lblAudioFileText As System.Windows.Forms.Label
    Friend WithEvents lblCategory As System.Windows.Forms.Label
    Friend WithEvents tmrGetCategories As System.Windows.Forms.Timer
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents fraLocation As System.Windows.Forms.GroupBox
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents chkPublicLocation As System.Windows.Forms.CheckBox
    Friend WithEvents fraTags As System.Windows.Forms.GroupBox
    Friend WithEvents btnRemoveTag As System.Windows.Forms.Button
    Friend WithEvents btnAddTag As System.Windows.Forms.Button
    Friend WithEvents txtTag As System.Windows.Forms.TextBox
    Friend WithEvents lstTags As System.Windows.Forms.ListBox
    Friend WithEvents picImage As System.Windows.Forms.PictureBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblTags As System.Windows.Forms.Label
    Friend WithEvents picExclamation As System.Windows.Forms.PictureBox
    Friend WithEvents lblUnsupported As System.Windows.Forms.Label
    Friend WithEvents pnlBanner As System.Windows.Forms.Panel
    Friend WithEvents picLogo As System.Windows.Forms.PictureBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents txtCommandLine As System.Windows.Forms.TextBox

End Class

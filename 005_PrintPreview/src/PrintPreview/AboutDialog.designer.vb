Namespace PrintPreview
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class AboutDialog
        Inherits System.Windows.Forms.Form

        'Form overrides dispose to clean up the component list.
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        Private Sub InitializeComponent()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AboutDialog))
            Me.LinkLabel = New System.Windows.Forms.LinkLabel
            Me.TitleLabel = New System.Windows.Forms.Label
            Me.Logo = New System.Windows.Forms.PictureBox
            Me.OkButton = New System.Windows.Forms.Button
            Me.SubtitleLabel = New System.Windows.Forms.Label
            Me.NoteLabel = New System.Windows.Forms.Label
            Me.Panel = New System.Windows.Forms.Panel
            Me.Banner = New System.Windows.Forms.PictureBox
            Me.DetailLabel = New System.Windows.Forms.Label
            CType(Me.Logo, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.Panel.SuspendLayout()
            CType(Me.Banner, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'LinkLabel
            '
            Me.LinkLabel.BackColor = System.Drawing.Color.Transparent
            Me.LinkLabel.Font = New System.Drawing.Font(Global.My.Resources.Strings.font_Tahoma, 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.LinkLabel.LinkArea = New System.Windows.Forms.LinkArea(0, 28)
            Me.LinkLabel.Location = New System.Drawing.Point(98, 292)
            Me.LinkLabel.Name = Global.My.Resources.Strings.IDS_StringAboutLabel8
            Me.LinkLabel.Size = New System.Drawing.Size(192, 18)
            Me.LinkLabel.TabIndex = 3
            Me.LinkLabel.TabStop = True
            Me.LinkLabel.Text = Global.My.Resources.Strings.Web_site_name
            Me.LinkLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            Me.LinkLabel.UseCompatibleTextRendering = True
            '
            'TitleLabel
            '
            Me.TitleLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.TitleLabel.BackColor = System.Drawing.Color.Transparent
            Me.TitleLabel.Font = New System.Drawing.Font(Global.My.Resources.Strings.font_Tahoma, 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.TitleLabel.ForeColor = System.Drawing.Color.Black
            Me.TitleLabel.Location = New System.Drawing.Point(31, 64)
            Me.TitleLabel.Name = Global.My.Resources.Strings.IDS_StringAboutLabel10
            Me.TitleLabel.Size = New System.Drawing.Size(323, 170)
            Me.TitleLabel.TabIndex = 4
            Me.TitleLabel.Text = resources.GetString(Global.My.Resources.Strings.Unregister)
            Me.TitleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            '
            'Logo
            '
            Me.Logo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.Logo.BackColor = System.Drawing.Color.Transparent
            Me.Logo.Image = Resources2.GetPrintBitmap()
            Me.Logo.Location = New System.Drawing.Point(0, 0)
            Me.Logo.Margin = New System.Windows.Forms.Padding(0)
            Me.Logo.Name = Global.My.Resources.Strings.IDS_StringAboutPictureBox
            Me.Logo.Size = New System.Drawing.Size(500, 48)
            Me.Logo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
            Me.Logo.TabIndex = 77
            Me.Logo.TabStop = False
            '
            'OkButton
            '
            Me.OkButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.OkButton.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.OkButton.Location = New System.Drawing.Point(161, 325)
            Me.OkButton.Name = Global.My.Resources.Strings.IDS_StringAboutButton
            Me.OkButton.Size = New System.Drawing.Size(67, 26)
            Me.OkButton.TabIndex = 5
            Me.OkButton.Text = Global.My.Resources.Strings.OK
            '
            'SubtitleLabel
            '
            Me.SubtitleLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.SubtitleLabel.BackColor = System.Drawing.Color.Transparent
            Me.SubtitleLabel.Cursor = System.Windows.Forms.Cursors.Default
            Me.SubtitleLabel.Font = New System.Drawing.Font(Global.My.Resources.Strings.font_Tahoma, 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.SubtitleLabel.ForeColor = System.Drawing.Color.DimGray
            Me.SubtitleLabel.Location = New System.Drawing.Point(8, 251)
            Me.SubtitleLabel.Margin = New System.Windows.Forms.Padding(3, 3, 3, 1)
            Me.SubtitleLabel.Name = Global.My.Resources.Strings.IDS_StringAboutLabel4
            Me.SubtitleLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.SubtitleLabel.Size = New System.Drawing.Size(373, 17)
            Me.SubtitleLabel.TabIndex = 0
            Me.SubtitleLabel.Text = Global.My.Resources.Strings.IDS_StringAboutLabel4
            Me.SubtitleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            '
            'NoteLabel
            '
            Me.NoteLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.NoteLabel.BackColor = System.Drawing.Color.Transparent
            Me.NoteLabel.Cursor = System.Windows.Forms.Cursors.Default
            Me.NoteLabel.Font = New System.Drawing.Font(Global.My.Resources.Strings.font_Tahoma, 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.NoteLabel.ForeColor = System.Drawing.Color.DimGray
            Me.NoteLabel.Location = New System.Drawing.Point(12, 269)
            Me.NoteLabel.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
            Me.NoteLabel.Name = Global.My.Resources.Strings.IDS_StringAboutLabel3
            Me.NoteLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.NoteLabel.Size = New System.Drawing.Size(364, 20)
            Me.NoteLabel.TabIndex = 1
            Me.NoteLabel.Text = "Info"
            Me.NoteLabel.TextAlign = System.Drawing.ContentAlignment.TopCenter
            '
            'Panel
            '
            Me.Panel.BackColor = System.Drawing.Color.White
            Me.Panel.Controls.Add(Me.DetailLabel)
            Me.Panel.Controls.Add(Me.SubtitleLabel)
            Me.Panel.Controls.Add(Me.NoteLabel)
            Me.Panel.Controls.Add(Me.Banner)
            Me.Panel.Controls.Add(Me.OkButton)
            Me.Panel.Controls.Add(Me.LinkLabel)
            Me.Panel.Controls.Add(Me.TitleLabel)
            Me.Panel.Controls.Add(Me.Logo)
            Me.Panel.Dock = System.Windows.Forms.DockStyle.Fill
            Me.Panel.Font = New System.Drawing.Font(Global.My.Resources.Strings.font_Tahoma, 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.Panel.Location = New System.Drawing.Point(0, 0)
            Me.Panel.Name = Global.My.Resources.Strings.IDS_StringAboutPanel
            Me.Panel.Size = New System.Drawing.Size(388, 363)
            Me.Panel.TabIndex = 0
            '
            'Banner
            '
            Me.Banner.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.Banner.BackColor = System.Drawing.Color.LightGray
            Me.Banner.Location = New System.Drawing.Point(-2, 317)
            Me.Banner.Name = Global.My.Resources.Strings.IDS_StringAboutPictureBox2
            Me.Banner.Size = New System.Drawing.Size(392, 1)
            Me.Banner.TabIndex = 134
            Me.Banner.TabStop = False
            '
            'DetailLabel
            '
            Me.DetailLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.DetailLabel.AutoSize = True
            Me.DetailLabel.BackColor = System.Drawing.Color.Transparent
            Me.DetailLabel.Cursor = System.Windows.Forms.Cursors.Default
            Me.DetailLabel.Font = New System.Drawing.Font(Global.My.Resources.Strings.font_Tahoma, 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.DetailLabel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
            Me.DetailLabel.Location = New System.Drawing.Point(148, 49)
            Me.DetailLabel.Margin = New System.Windows.Forms.Padding(3, 1, 3, 3)
            Me.DetailLabel.Name = Global.My.Resources.Strings.IDS_StringAboutLabel1
            Me.DetailLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.DetailLabel.Size = New System.Drawing.Size(93, 15)
            Me.DetailLabel.TabIndex = 135
            Me.DetailLabel.Text = Global.My.Resources.Strings.ProductName
            Me.DetailLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'AboutDialog
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.BackgroundImage = CType(Resources2.GetPageBitmap(), System.Drawing.Image)
            Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Me.ClientSize = New System.Drawing.Size(388, 363)
            Me.ControlBox = False
            Me.Controls.Add(Me.Panel)
            Me.DoubleBuffered = True
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
            Me.Icon = CType(resources.GetObject(Global.My.Resources.Strings.resource_Icon), System.Drawing.Icon)
            Me.Name = Global.My.Resources.Strings.IDS_StringAboutForm
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            Me.TopMost = True
            CType(Me.Logo, System.ComponentModel.ISupportInitialize).EndInit()
            Me.Panel.ResumeLayout(False)
            Me.Panel.PerformLayout()
            CType(Me.Banner, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)

        End Sub
        Friend WithEvents LinkLabel As System.Windows.Forms.LinkLabel
        Friend WithEvents TitleLabel As System.Windows.Forms.Label
        Friend WithEvents Logo As System.Windows.Forms.PictureBox
        Friend WithEvents OkButton As System.Windows.Forms.Button
        Friend WithEvents SubtitleLabel As System.Windows.Forms.Label
        Friend WithEvents NoteLabel As System.Windows.Forms.Label
        Friend WithEvents Panel As System.Windows.Forms.Panel
        Friend WithEvents Banner As System.Windows.Forms.PictureBox
        Friend WithEvents DetailLabel As System.Windows.Forms.Label
    End Class
End Namespace

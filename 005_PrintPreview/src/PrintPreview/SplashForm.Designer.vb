Namespace PrintPreview
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
    Partial Class SplashForm
        Inherits System.Windows.Forms.Form

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            Try
                If disposing AndAlso components IsNot Nothing Then
                    components.Dispose()
                End If
            Finally
                MyBase.Dispose(disposing)
            End Try
        End Sub

        Private components As System.ComponentModel.IContainer

        Private Sub InitializeComponent()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SplashForm))
            Me.TitleLabel = New System.Windows.Forms.Label()
            Me.SubtitleLabel = New System.Windows.Forms.Label()
            Me.LogoPictureBox = New System.Windows.Forms.PictureBox()
            Me.IconPictureBox = New System.Windows.Forms.PictureBox()
            CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'TitleLabel
            '
            Me.TitleLabel.BackColor = System.Drawing.Color.Transparent
            Me.TitleLabel.ForeColor = System.Drawing.Color.White
            Me.TitleLabel.Location = New System.Drawing.Point(12, 56)
            Me.TitleLabel.Name = "TitleLabel"
            Me.TitleLabel.Size = New System.Drawing.Size(352, 71)
            Me.TitleLabel.TabIndex = 0
            Me.TitleLabel.Text = ""
            Me.TitleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            Me.TitleLabel.UseWaitCursor = True
            '
            'SubtitleLabel
            '
            Me.SubtitleLabel.BackColor = System.Drawing.Color.Transparent
            Me.SubtitleLabel.ForeColor = System.Drawing.Color.White
            Me.SubtitleLabel.Location = New System.Drawing.Point(15, 127)
            Me.SubtitleLabel.Name = "SubtitleLabel"
            Me.SubtitleLabel.Size = New System.Drawing.Size(349, 16)
            Me.SubtitleLabel.TabIndex = 79
            Me.SubtitleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            Me.SubtitleLabel.UseWaitCursor = True
            '
            'LogoPictureBox
            '
            Me.LogoPictureBox.BackColor = System.Drawing.Color.Transparent
            Me.LogoPictureBox.Dock = System.Windows.Forms.DockStyle.Top
            Me.LogoPictureBox.Image = Resources2.GetPrintBitmap()
            Me.LogoPictureBox.Location = New System.Drawing.Point(0, 0)
            Me.LogoPictureBox.Margin = New System.Windows.Forms.Padding(0)
            Me.LogoPictureBox.Name = "LogoPictureBox"
            Me.LogoPictureBox.Size = New System.Drawing.Size(381, 48)
            Me.LogoPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
            Me.LogoPictureBox.TabIndex = 78
            Me.LogoPictureBox.TabStop = False
            Me.LogoPictureBox.UseWaitCursor = True
            '
            'IconPictureBox
            '
            Me.IconPictureBox.Image = CType(resources.GetObject("IconPictureBox.Image"), System.Drawing.Image)
            Me.IconPictureBox.Location = New System.Drawing.Point(340, 12)
            Me.IconPictureBox.Name = "IconPictureBox"
            Me.IconPictureBox.Size = New System.Drawing.Size(24, 24)
            Me.IconPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
            Me.IconPictureBox.TabIndex = 82
            Me.IconPictureBox.TabStop = False
            '
            'SplashForm
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0F, 13.0F)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.BackgroundImage = Resources2.GetPageBitmap()
            Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
            Me.ClientSize = New System.Drawing.Size(381, 152)
            Me.ControlBox = False
            Me.Controls.Add(Me.IconPictureBox)
            Me.Controls.Add(Me.SubtitleLabel)
            Me.Controls.Add(Me.LogoPictureBox)
            Me.Controls.Add(Me.TitleLabel)
            Me.DoubleBuffered = True
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
            Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
            Me.Name = "SplashForm"
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            Me.TopMost = True
            Me.UseWaitCursor = True
            CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)
            Me.PerformLayout()
        End Sub

        Friend WithEvents TitleLabel As System.Windows.Forms.Label
        Friend WithEvents LogoPictureBox As System.Windows.Forms.PictureBox
        Friend WithEvents SubtitleLabel As System.Windows.Forms.Label
        Friend WithEvents IconPictureBox As System.Windows.Forms.PictureBox
    End Class
End Namespace

Option Compare Text

Namespace PrintPreview

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend NotInheritable Class CodeTreeForm
    Inherits System.Windows.Forms.Form

    Private treeView As CheckableTreeView

    Friend WithEvents ContentPanel As System.Windows.Forms.Panel
    Friend WithEvents InputBox As System.Windows.Forms.TextBox
    Friend WithEvents TitleLabel As System.Windows.Forms.Label
    Friend WithEvents BannerBox As System.Windows.Forms.PictureBox
    Friend WithEvents LogoBox As System.Windows.Forms.PictureBox
    ''' <summary>
    ''' Both image lists are created inside components, so Dispose releases them along with it.
    ''' </summary>
    Friend WithEvents IconList As System.Windows.Forms.ImageList
    Friend WithEvents ThumbList As System.Windows.Forms.ImageList

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>Override of dispose function</summary>
    ''' <remarks></remarks>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Managed components are disposed only on an explicit Dispose call, never from the
            ' finalizer.
            If disposing Then
                If Not components Is Nothing Then
                    components.Dispose()
                End If
            End If
        Finally
            ' Runs in Finally so the base form still releases its handle even when disposing the
            ' components throws.
            MyBase.Dispose(disposing)

        End Try

    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CodeTreeForm))
        Me.IconList = New System.Windows.Forms.ImageList(Me.components)
        Me.ThumbList = New System.Windows.Forms.ImageList(Me.components)
        Me.ContentPanel = New System.Windows.Forms.Panel()
        Me.LogoBox = New System.Windows.Forms.PictureBox()
        Me.TitleLabel = New System.Windows.Forms.Label()
        Me.InputBox = New System.Windows.Forms.TextBox()
        Me.BannerBox = New System.Windows.Forms.PictureBox()
        Me.ContentPanel.SuspendLayout()
        CType(Me.LogoBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BannerBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'IconList
        '
        Me.IconList.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.IconList.TransparentColor = System.Drawing.Color.Transparent
        Me.IconList.Images.SetKeyName(0, "")
        Me.IconList.Images.SetKeyName(1, "")
        Me.IconList.Images.SetKeyName(2, "")
        Me.IconList.Images.SetKeyName(3, "")
        Me.IconList.Images.SetKeyName(4, "")
        Me.IconList.Images.SetKeyName(5, "")
        Me.IconList.Images.SetKeyName(6, "")
        Me.IconList.Images.SetKeyName(7, "")
        Me.IconList.Images.SetKeyName(8, "")
        Me.IconList.Images.SetKeyName(9, "")
        Me.IconList.Images.SetKeyName(10, "tasking.ico")
        Me.IconList.Images.SetKeyName(11, "")
        Me.IconList.Images.SetKeyName(12, "")
        Me.IconList.Images.SetKeyName(13, "")
        Me.IconList.Images.SetKeyName(14, "")
        Me.IconList.Images.SetKeyName(15, "")
        Me.IconList.Images.SetKeyName(16, "")
        Me.IconList.Images.SetKeyName(17, "lock")
        Me.IconList.Images.SetKeyName(18, "")
        Me.IconList.Images.SetKeyName(19, "")
        Me.IconList.Images.SetKeyName(20, "")
        '
        'ThumbList
        '
        Me.ThumbList.ImageStream = CType(resources.GetObject("ImageList2.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ThumbList.TransparentColor = System.Drawing.Color.Red
        Me.ThumbList.Images.SetKeyName(0, "")
        Me.ThumbList.Images.SetKeyName(1, "")
        Me.ThumbList.Images.SetKeyName(2, "")
        Me.ThumbList.Images.SetKeyName(3, "")
        '
        'ContentPanel
        '
        Me.ContentPanel.BackColor = VSNETcodePrint2010.ColorEventArgs.PickColor(743, 736)
        Me.ContentPanel.BackgroundImage = Resources2.GetPageBitmap()
        Me.ContentPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ContentPanel.Controls.Add(Me.BannerBox)
        Me.ContentPanel.Controls.Add(Me.LogoBox)
        Me.ContentPanel.Controls.Add(Me.TitleLabel)
        Me.ContentPanel.Controls.Add(Me.InputBox)
        Me.ContentPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContentPanel.ForeColor = OutlineFormatter.GetColor(634, 583)
        Me.ContentPanel.Location = New System.Drawing.Point(0, 0)
        Me.ContentPanel.Name = "Panel1"
        Me.ContentPanel.Size = New System.Drawing.Size(387, 180)
        Me.ContentPanel.TabIndex = 0
        Me.ContentPanel.UseWaitCursor = True
        '
        'LogoBox
        '
        Me.LogoBox.BackColor = VSNETcodePrint2010.ColorEventArgs.PickColor(972, 971)
        Me.LogoBox.Dock = System.Windows.Forms.DockStyle.Top
        Me.LogoBox.Image = Resources2.GetPrintBitmap()
        Me.LogoBox.Location = New System.Drawing.Point(0, 0)
        Me.LogoBox.Margin = New System.Windows.Forms.Padding(0)
        Me.LogoBox.Name = "PictureBox2"
        Me.LogoBox.Size = New System.Drawing.Size(385, 48)
        Me.LogoBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.LogoBox.TabIndex = 79
        Me.LogoBox.TabStop = False
        Me.LogoBox.UseWaitCursor = True
        '
        'TitleLabel
        '
        Me.TitleLabel.BackColor = VSNETcodePrint2010.ColorEventArgs.PickColor(693, 690)
        Me.TitleLabel.ForeColor = TraceLogger2.GetNamedColor(214, 241)
        Me.TitleLabel.Location = New System.Drawing.Point(22, 90)
        Me.TitleLabel.Name = "Label1"
        Me.TitleLabel.Size = New System.Drawing.Size(342, 70)
        Me.TitleLabel.TabIndex = 0
        Me.TitleLabel.UseWaitCursor = True
        '
        'InputBox
        '
        Me.InputBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.InputBox.BackColor = System.Drawing.Color.White
        Me.InputBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.InputBox.ForeColor = System.Drawing.Color.Navy
        Me.InputBox.Location = New System.Drawing.Point(22, 62)
        Me.InputBox.Margin = New System.Windows.Forms.Padding(3, 1, 3, 3)
        Me.InputBox.Name = "TextBox1"
        Me.InputBox.Size = New System.Drawing.Size(342, 13)
        Me.InputBox.TabIndex = 2
        Me.InputBox.TabStop = False
        Me.InputBox.UseWaitCursor = True
        '
        'BannerBox
        '
        Me.BannerBox.Image = CType(resources.GetObject("imgPadLock.Image"), System.Drawing.Image)
        Me.BannerBox.Location = New System.Drawing.Point(350, 11)
        Me.BannerBox.Name = "imgPadLock"
        Me.BannerBox.Size = New System.Drawing.Size(24, 24)
        Me.BannerBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.BannerBox.TabIndex = 81
        Me.BannerBox.TabStop = False
        '
        'CodeTreeForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(387, 180)
        Me.ControlBox = False
        Me.Controls.Add(Me.ContentPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTagForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.TopMost = True
        Me.ContentPanel.ResumeLayout(False)
        Me.ContentPanel.PerformLayout()
        CType(Me.LogoBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BannerBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class

End Namespace

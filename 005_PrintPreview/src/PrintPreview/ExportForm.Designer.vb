Namespace PrintPreview

    Partial Class ExportForm
        Inherits System.Windows.Forms.Form

        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If (disposing) Then
                If (Not components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        Private components As System.ComponentModel.IContainer
        Friend WithEvents ContentPanel As System.Windows.Forms.Panel
        Friend WithEvents IconList As System.Windows.Forms.ImageList
        Friend WithEvents SaveDialog As System.Windows.Forms.SaveFileDialog
        Friend WithEvents OpenDialog As System.Windows.Forms.OpenFileDialog
        Friend WithEvents Tips As System.Windows.Forms.ToolTip
        Friend WithEvents ExportButton As System.Windows.Forms.ToolBarButton
        Friend WithEvents ClearButton As System.Windows.Forms.ToolBarButton
        Friend WithEvents RefreshButton As System.Windows.Forms.ToolBarButton
        Friend WithEvents ExportItemButton As System.Windows.Forms.ToolBarButton
        Friend WithEvents MainToolBar As System.Windows.Forms.ToolBar
        Friend WithEvents PrintButton As System.Windows.Forms.ToolBarButton
        Friend WithEvents CommandToolBar As System.Windows.Forms.ToolBar
        Friend WithEvents CloseButton As System.Windows.Forms.ToolBarButton

        Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ExportForm))
            Me.IconList = New System.Windows.Forms.ImageList(Me.components)
            Me.SaveDialog = New System.Windows.Forms.SaveFileDialog
            Me.OpenDialog = New System.Windows.Forms.OpenFileDialog
            Me.Tips = New System.Windows.Forms.ToolTip(Me.components)
            Me.ExportButton = New System.Windows.Forms.ToolBarButton
            Me.ClearButton = New System.Windows.Forms.ToolBarButton
            Me.RefreshButton = New System.Windows.Forms.ToolBarButton
            Me.ExportItemButton = New System.Windows.Forms.ToolBarButton
            Me.MainToolBar = New System.Windows.Forms.ToolBar
            Me.PrintButton = New System.Windows.Forms.ToolBarButton
            Me.CommandToolBar = New System.Windows.Forms.ToolBar
            Me.CloseButton = New System.Windows.Forms.ToolBarButton
            Me.ContentPanel = New System.Windows.Forms.Panel
            Me.SuspendLayout()
            '
            'IconList
            '
            Me.IconList.ImageStream = CType(resources.GetObject("mImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
            Me.IconList.TransparentColor = System.Drawing.Color.Transparent
            Me.IconList.Images.SetKeyName(0, "")
            Me.IconList.Images.SetKeyName(1, "")
            Me.IconList.Images.SetKeyName(2, "")
            Me.IconList.Images.SetKeyName(3, "")
            Me.IconList.Images.SetKeyName(4, "")
            Me.IconList.Images.SetKeyName(5, "")
            '
            'SaveDialog
            '
            Me.SaveDialog.FileName = "doc1"
            '
            'ExportButton
            '
            Me.ExportButton.ImageIndex = 2
            Me.ExportButton.Name = "mSaveToolBarbutton"
            Me.ExportButton.Tag = "Save"
            Me.ExportButton.Text = ""
            Me.ExportButton.ToolTipText = "Save Tree"
            '
            'ClearButton
            '
            Me.ClearButton.ImageIndex = 3
            Me.ClearButton.Name = "mOpenToolBarbutton"
            Me.ClearButton.Tag = "Open"
            Me.ClearButton.Text = ""
            Me.ClearButton.ToolTipText = "Open"
            '
            'RefreshButton
            '
            Me.RefreshButton.ImageIndex = 1
            Me.RefreshButton.Name = ""
            Me.RefreshButton.Tag = ""
            Me.RefreshButton.Text = ""
            Me.RefreshButton.ToolTipText = ""
            '
            'ExportItemButton
            '
            Me.ExportItemButton.ImageIndex = 4
            Me.ExportItemButton.Name = "mToolBarbutton"
            Me.ExportItemButton.Tag = "Preview Config"
            Me.ExportItemButton.Text = ""
            Me.ExportItemButton.ToolTipText = "Preview Report Configuration"
            '
            'MainToolBar
            '
            Me.MainToolBar.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
            Me.MainToolBar.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Me.MainToolBar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.ExportItemButton, Me.ClearButton, Me.ExportButton})
            Me.MainToolBar.Dock = System.Windows.Forms.DockStyle.Bottom
            Me.MainToolBar.DropDownArrows = True
            Me.MainToolBar.ImageList = Me.IconList
            Me.MainToolBar.Location = New System.Drawing.Point(0, 379)
            Me.MainToolBar.Name = "mToolBar"
            Me.MainToolBar.ShowToolTips = True
            Me.MainToolBar.Size = New System.Drawing.Size(472, 45)
            Me.MainToolBar.TabIndex = 2
            '
            'PrintButton
            '
            Me.PrintButton.ImageIndex = 5
            Me.PrintButton.Name = ""
            Me.PrintButton.Tag = ""
            Me.PrintButton.Text = ""
            Me.PrintButton.ToolTipText = ""
            '
            'CommandToolBar
            '
            Me.CommandToolBar.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
            Me.CommandToolBar.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Me.CommandToolBar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.PrintButton, Me.CloseButton, Me.RefreshButton})
            Me.CommandToolBar.DropDownArrows = True
            Me.CommandToolBar.ImageList = Me.IconList
            Me.CommandToolBar.Location = New System.Drawing.Point(0, 0)
            Me.CommandToolBar.Name = ""
            Me.CommandToolBar.ShowToolTips = True
            Me.CommandToolBar.Size = New System.Drawing.Size(472, 45)
            Me.CommandToolBar.TabIndex = 0
            '
            'CloseButton
            '
            Me.CloseButton.ImageIndex = 0
            Me.CloseButton.Name = ""
            Me.CloseButton.Tag = ""
            Me.CloseButton.Text = ""
            Me.CloseButton.ToolTipText = ""
            '
            'ContentPanel
            '
            Me.ContentPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.ContentPanel.Location = New System.Drawing.Point(0, 41)
            Me.ContentPanel.Name = "mPanel"
            Me.ContentPanel.Size = New System.Drawing.Size(472, 334)
            Me.ContentPanel.TabIndex = 3
            '
            'ExportForm
            '
            Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
            Me.ClientSize = New System.Drawing.Size(472, 424)
            Me.Controls.Add(Me.ContentPanel)
            Me.Controls.Add(Me.MainToolBar)
            Me.Controls.Add(Me.CommandToolBar)
            Me.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
            Me.Name = "Connect"
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            Me.Text = "Connect"
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub

    End Class
End Namespace

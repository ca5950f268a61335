Namespace S1PrintPreviewControl
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Public Class S1PrintPreviewControl
        Inherits System.Windows.Forms.UserControl

        'UserControl overrides dispose to clean up the component list.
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

        Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(S1PrintPreviewControl))
            Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
            Me.PrintPreviewTool2 = New C1.Win.C1Preview.C1PrintPreviewControl
            CType(Me.PrintPreviewTool2, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.PrintPreviewTool2.SuspendLayout()
            Me.SuspendLayout()
            '
            'ImageList1
            '
            Me.ImageList1.ImageStream = CType(resources.GetObject(S1RenderArea.DecodeString(1481738044, 3L, 6)), System.Windows.Forms.ImageListStreamer)
            Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
            Me.ImageList1.Images.SetKeyName(0, S1RenderArea.DecodeString(1481738204, 7L, 1))
            Me.ImageList1.Images.SetKeyName(1, S1RenderArea.DecodeString(1481738222, 1L, 0))
            '
            'PrintPreviewTool2
            '
            Me.PrintPreviewTool2.AvailablePreviewActions = CType(1920466719, C1.Win.C1Preview.C1PreviewActionFlags)
            Me.PrintPreviewTool2.Dock = System.Windows.Forms.DockStyle.Fill
            Me.PrintPreviewTool2.Location = New System.Drawing.Point(0, 0)
            Me.PrintPreviewTool2.Name = S1RenderArea.DecodeString(1481738123, 11L, 6)
            '
            'PrintPreviewTool2.OutlineView
            '
            Me.PrintPreviewTool2.PreviewOutlineView.Dock = System.Windows.Forms.DockStyle.Fill
            Me.PrintPreviewTool2.PreviewOutlineView.Location = New System.Drawing.Point(0, 0)
            Me.PrintPreviewTool2.PreviewOutlineView.Name = S1RenderArea.DecodeString(1481738141, 11L, 8)
            Me.PrintPreviewTool2.PreviewOutlineView.Size = New System.Drawing.Size(165, 427)
            Me.PrintPreviewTool2.PreviewOutlineView.TabIndex = 0
            '
            'PrintPreviewTool2.PreviewPane
            '
            Me.PrintPreviewTool2.PreviewPane.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            App.Rendering.AppHelpers.ApplyPreviewPaneOptions(Me.PrintPreviewTool2.PreviewPane, True, 180, 244)
            App.Rendering.AppHelpers.SetPagesFillColor(Me.PrintPreviewTool2.PreviewPane, System.Drawing.Color.Transparent, ChrW(479), 480)
            S1RenderSourceCode.SetPrintOption(Me.PrintPreviewTool2.PreviewPane.PrintOptions, True, ChrW(825), 852)
            App.Rendering.AppHelpers.ApplyPreviewPaneOptions(Me.PrintPreviewTool2.PreviewPane, False, 974, 911)
            Me.PrintPreviewTool2.PreviewPane.TabIndex = 0
            Me.PrintPreviewTool2.PreviewPane.ZoomFactor = 0.316783577169519
            Me.PrintPreviewTool2.PreviewPane.ZoomMode = CType(4, C1.Win.C1Preview.ZoomModeEnum)
            '
            'PrintPreviewTool2.PreviewTextSearchPanel
            '
            Me.PrintPreviewTool2.PreviewTextSearchPanel.Dock = System.Windows.Forms.DockStyle.Right
            Me.PrintPreviewTool2.PreviewTextSearchPanel.Location = New System.Drawing.Point(530, 0)
            Me.PrintPreviewTool2.PreviewTextSearchPanel.MinimumSize = New System.Drawing.Size(200, 240)
            Me.PrintPreviewTool2.PreviewTextSearchPanel.Name = S1RenderArea.DecodeString(1481738153, 7L, 2)
            Me.PrintPreviewTool2.PreviewTextSearchPanel.Size = New System.Drawing.Size(200, 453)
            Me.PrintPreviewTool2.PreviewTextSearchPanel.TabIndex = 0
            Me.PrintPreviewTool2.PreviewTextSearchPanel.Visible = False
            '
            'PrintPreviewTool2.ThumbnailView
            '
            Me.PrintPreviewTool2.PreviewThumbnailView.Dock = System.Windows.Forms.DockStyle.Fill
            Me.PrintPreviewTool2.PreviewThumbnailView.Location = New System.Drawing.Point(0, 0)
            Me.PrintPreviewTool2.PreviewThumbnailView.Name = S1RenderArea.DecodeString(1481738170, 5L, 8)
            Me.PrintPreviewTool2.PreviewThumbnailView.Size = New System.Drawing.Size(165, 380)
            Me.PrintPreviewTool2.PreviewThumbnailView.TabIndex = 0
            Me.PrintPreviewTool2.PreviewThumbnailView.UseImageAsThumbnail = False
            Me.PrintPreviewTool2.Size = New System.Drawing.Size(777, 453)
            Me.PrintPreviewTool2.TabIndex = 0
            Me.PrintPreviewTool2.Text = "PreviewPane"
            '
            'PrintPreviewTool2.ToolBars.Zoom
            '
            Me.PrintPreviewTool2.ToolBars.Zoom.ToolTipZoomFactor = Nothing
            Me.PrintPreviewTool2.ToolBars.Zoom.ZoomTool.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PrintPreviewTool2.ToolBars.Zoom.ZoomInTool, Me.PrintPreviewTool2.ToolBars.Zoom.ZoomOutTool})
            Me.PrintPreviewTool2.ToolBars.Zoom.ZoomTool.Image = CType(resources.GetObject("PrintPreviewTool2.ToolBars.Zoom.ZoomTool.Image"), System.Drawing.Image)
            Me.PrintPreviewTool2.ToolBars.Zoom.ZoomTool.ImageTransparentColor = System.Drawing.Color.Magenta
            Me.PrintPreviewTool2.ToolBars.Zoom.ZoomTool.Name = "ZoomTool"
            Me.PrintPreviewTool2.ToolBars.Zoom.ZoomTool.Size = New System.Drawing.Size(32, 22)
            Me.PrintPreviewTool2.ToolBars.Zoom.ZoomTool.Tag = "Zoom"
            Me.PrintPreviewTool2.ToolBars.Zoom.ZoomTool.ToolTipText = "Zoom"
            Me.PrintPreviewTool2.ToolBars.Zoom.ZoomTool.Visible = False
            '
            'S1PrintPreviewControl
            '
            Me.Controls.Add(Me.PrintPreviewTool2)
            Me.Name = "S1PrintPreviewControl"
            Me.Size = New System.Drawing.Size(777, 453)
            CType(Me.PrintPreviewTool2, System.ComponentModel.ISupportInitialize).EndInit()
            Me.PrintPreviewTool2.ResumeLayout(False)
            Me.PrintPreviewTool2.PerformLayout()
            Me.ResumeLayout(False)

        End Sub
        Friend WithEvents PageSetupDialog1 As System.Windows.Forms.PageSetupDialog
        Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
        Friend WithEvents PrintPreviewTool2 As C1.Win.C1Preview.C1PrintPreviewControl

    End Class
End Namespace

' Stand-in for ComponentOne's C1.Win.C1Preview controls (see README): a preview control with a
' tool bar, a navigation panel and a pane that paints the pages of its document.
Imports C1.C1Preview

Namespace C1.Win.C1Preview

    Public Enum ZoomModeEnum
        Custom = 0
        PageWidth = 3
        WholePage = 4
    End Enum

    Public Enum MouseModeEnum
        Pan = 1
    End Enum

    <Flags()>
    Public Enum C1PreviewActionFlags
        None = 0
    End Enum

    ''' <summary>Shows the pages one below the other, scaled by the zoom.</summary>
    Public Class C1PreviewPane
        Inherits Panel
        Private Const Gap As Integer = 10
        Private _document As Object
        Private _zoomMode As ZoomModeEnum
        Private _zoomFactor As Double = 1
        Public Property MouseMode As MouseModeEnum
        Public Property ShowPrintableArea As Boolean
        Public Property IntegrateExternalTools As Boolean
        Public Property ShowPageOutline As Boolean
        Public Property PagesFillColor As Color = Color.Transparent
        Public ReadOnly Property PrintOptions As New C1PrintOptions()

        Public Sub New()
            AutoScroll = True
            DoubleBuffered = True
            BackColor = SystemColors.AppWorkspace
        End Sub

        Friend Property Document() As Object
            Get
                Return _document
            End Get
            Set(ByVal value As Object)
                _document = value
                UpdateLayout()
            End Set
        End Property

        ''' <summary>The pages of the document shown, generated if need be.</summary>
        Public ReadOnly Property Pages() As List(Of Page)
            Get
                Return If(_document Is Nothing, New List(Of Page), Page.PagesOf(_document))
            End Get
        End Property

        Public Property ZoomMode() As ZoomModeEnum
            Get
                Return _zoomMode
            End Get
            Set(ByVal value As ZoomModeEnum)
                _zoomMode = value
                UpdateLayout()
            End Set
        End Property

        Public Property ZoomFactor() As Double
            Get
                Return Zoom()
            End Get
            Set(ByVal value As Double)
                _zoomFactor = value
                UpdateLayout()
            End Set
        End Property

        Private Function Dpi() As Single
            Using g As Graphics = CreateGraphics()
                Return g.DpiX
            End Using
        End Function

        ''' <summary>Screen pixels a point of paper takes.</summary>
        Private Function Zoom() As Double
            Dim pages As List(Of Page) = Me.Pages
            If pages.Count = 0 OrElse _zoomMode = ZoomModeEnum.Custom Then Return _zoomFactor
            Dim px As Double = Dpi() / 72
            Dim fitWidth As Double = (ClientSize.Width - 2 * Gap - SystemInformation.VerticalScrollBarWidth) / (pages(0).Width * px)
            If _zoomMode = ZoomModeEnum.WholePage Then fitWidth = Math.Min(fitWidth, (ClientSize.Height - 2 * Gap) / (pages(0).Height * px))
            Return Math.Max(fitWidth, 0.05)
        End Function

        ''' <summary>Where each page sits, in pixels of the unscrolled pane.</summary>
        Private Function PageRects() As List(Of Rectangle)
            Dim rects As New List(Of Rectangle)
            Dim scale As Double = Zoom() * Dpi() / 72
            Dim pages As List(Of Page) = Me.Pages
            Dim maxWidth As Integer = If(pages.Count = 0, 0, CInt(pages.Max(Function(p) p.Width) * scale))
            Dim y As Integer = Gap
            For Each p As Page In pages
                Dim w As Integer = CInt(p.Width * scale)
                rects.Add(New Rectangle(Gap + Math.Max((Math.Max(ClientSize.Width - 2 * Gap, maxWidth) - w) \ 2, 0), y, w, CInt(p.Height * scale)))
                y += rects(rects.Count - 1).Height + Gap
            Next
            Return rects
        End Function

        Private Sub UpdateLayout()
            Dim rects As List(Of Rectangle) = PageRects()
            AutoScrollMinSize = If(rects.Count = 0, Size.Empty, New Size(rects.Max(Function(r) r.Width) + 2 * Gap, rects(rects.Count - 1).Bottom + Gap))
            Invalidate()
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            If _document IsNot Nothing Then UpdateLayout()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim pages As List(Of Page) = Me.Pages
            Dim rects As List(Of Rectangle) = PageRects()
            Dim zoom As Double = Me.Zoom()
            For i As Integer = 0 To pages.Count - 1
                Dim r As Rectangle = rects(i)
                r.Offset(AutoScrollPosition)
                If Not r.IntersectsWith(e.ClipRectangle) Then Continue For
                Dim state As Drawing2D.GraphicsState = e.Graphics.Save()
                e.Graphics.PageUnit = GraphicsUnit.Point
                e.Graphics.TranslateTransform(CSng(r.X * 72 / e.Graphics.DpiX), CSng(r.Y * 72 / e.Graphics.DpiY))
                e.Graphics.ScaleTransform(CSng(zoom), CSng(zoom))
                pages(i).Draw(e.Graphics)
                e.Graphics.Restore(state)
                If PagesFillColor.A > 0 Then
                    Using br As New SolidBrush(PagesFillColor)
                        e.Graphics.FillRectangle(br, r)
                    End Using
                End If
                e.Graphics.DrawRectangle(Pens.Black, r)
            Next
            MyBase.OnPaint(e)
        End Sub

        ''' <summary>A rectangle given in pixels of a page at zoom 1, in the pane's client pixels.</summary>
        Public Function DocumentToClient(ByVal pageIndex As Integer, ByVal rect As RectangleF) As RectangleF
            Dim page As Rectangle = PageRects()(pageIndex)
            Dim zoom As Single = CSng(Me.Zoom())
            Return New RectangleF(page.X + AutoScrollPosition.X + rect.X * zoom, page.Y + AutoScrollPosition.Y + rect.Y * zoom, rect.Width * zoom, rect.Height * zoom)
        End Function
    End Class

    Public Class C1PreviewOutlineView
        Inherits TreeView
    End Class

    Public Class C1PreviewThumbnailView
        Inherits Panel
        Public Property UseImageAsThumbnail As Boolean
    End Class

    Public Class C1PreviewTextSearchPanel
        Inherits Panel
    End Class

    Public Class C1PrintPreviewControl
        Inherits UserControl
        Implements System.ComponentModel.ISupportInitialize
        Private ReadOnly _pane As New C1PreviewPane() With {.Dock = DockStyle.Fill}
        Private ReadOnly _navigation As New TabControl() With {.Dock = DockStyle.Left, .Width = 180}
        Private ReadOnly _toolStrip As New ToolStrip() With {.Dock = DockStyle.Top}
        Public ReadOnly Property PreviewOutlineView As New C1PreviewOutlineView()
        Public ReadOnly Property PreviewThumbnailView As New C1PreviewThumbnailView()
        Public ReadOnly Property PreviewTextSearchPanel As New C1PreviewTextSearchPanel()
        Public ReadOnly Property ToolBars As New PreviewToolBars()
        Public Property AvailablePreviewActions As C1PreviewActionFlags

        Public Sub New()
            _navigation.TabPages.Add(New TabPage("Pages"))
            _navigation.TabPages.Add(New TabPage("Outline"))
            _navigation.TabPages(0).Controls.Add(PreviewThumbnailView)
            _navigation.TabPages(1).Controls.Add(PreviewOutlineView)
            _toolStrip.Items.AddRange(New ToolStripItem() {ToolBars.File.Print, ToolBars.File.Save, ToolBars.Zoom.ZoomTool})
            Controls.AddRange(New Control() {_pane, PreviewTextSearchPanel, _navigation, _toolStrip})
        End Sub

        ''' <summary>The C1PrintDocument or C1MultiDocument shown.</summary>
        Public Property Document() As Object
            Get
                Return _pane.Document
            End Get
            Set(ByVal value As Object)
                _pane.Document = value
            End Set
        End Property

        Public ReadOnly Property PreviewPane() As C1PreviewPane
            Get
                Return _pane
            End Get
        End Property

        Public ReadOnly Property PreviewNavigationPanel() As TabControl
            Get
                Return _navigation
            End Get
        End Property

        Public Property NavigationPanelVisible() As Boolean
            Get
                Return _navigation.Visible
            End Get
            Set(ByVal value As Boolean)
                _navigation.Visible = value
            End Set
        End Property

        Public Property TopToolStripPanelVisible() As Boolean
            Get
                Return _toolStrip.Visible
            End Get
            Set(ByVal value As Boolean)
                _toolStrip.Visible = value
            End Set
        End Property

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
            SuspendLayout()
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
            ResumeLayout()
        End Sub

        Public Class PreviewToolBars
            Public ReadOnly Property File As New FileTools()
            Public ReadOnly Property Zoom As New ZoomTools()
        End Class

        Public Class FileTools
            Public ReadOnly Property Print As New ToolStripButton("Print")
            Public ReadOnly Property Save As New ToolStripButton("Save")
        End Class

        Public Class ZoomTools
            Public ReadOnly Property ZoomTool As New ToolStripSplitButton("Zoom")
            Public ReadOnly Property ZoomInTool As New ToolStripMenuItem("Zoom in")
            Public ReadOnly Property ZoomOutTool As New ToolStripMenuItem("Zoom out")
            Public Property ToolTipZoomFactor As String
        End Class
    End Class

End Namespace

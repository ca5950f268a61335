' Stand-in for ComponentOne's C1.C1Preview documents (see README): a document holds its render
' objects and style tree; Generate lays the objects out top to bottom into pages of the page
' settings' size; a multi-document joins the pages of its documents and prints them.
Imports System.Collections.ObjectModel
Imports System.Drawing.Printing

Namespace C1.C1Preview

    Public Class C1PageSettings
        Public Property PaperKind As PaperKind = PaperKind.Letter
        Public Property LeftMargin As New Unit(1, UnitTypeEnum.Inch)
        Public Property TopMargin As New Unit(1, UnitTypeEnum.Inch)
        Public Property RightMargin As New Unit(1, UnitTypeEnum.Inch)
        Public Property BottomMargin As New Unit(1, UnitTypeEnum.Inch)
        Public Property Landscape As Boolean
        Public Property Color As Boolean = True

        ''' <summary>The paper size in points, turned for landscape.</summary>
        Friend ReadOnly Property Size() As SizeF
            Get
                Dim s As SizeF
                Select Case PaperKind
                    Case PaperKind.A3 : s = New SizeF(842, 1191)
                    Case PaperKind.A4 : s = New SizeF(595, 842)
                    Case PaperKind.A5 : s = New SizeF(420, 595)
                    Case PaperKind.Legal : s = New SizeF(612, 1008)
                    Case Else : s = New SizeF(612, 792)
                End Select
                Return If(Landscape, New SizeF(s.Height, s.Width), s)
            End Get
        End Property

        ''' <summary>The width of the paper.</summary>
        Public ReadOnly Property Width() As Unit
            Get
                Return New Unit(Size.Width, UnitTypeEnum.Point)
            End Get
        End Property

        Friend Function Clone() As C1PageSettings
            Return CType(MemberwiseClone(), C1PageSettings)
        End Function
    End Class

    ''' <summary>Page settings, header, footer and what is drawn under and over each page.</summary>
    Public Class PageLayout
        Public Property PageSettings As C1PageSettings
        Public Property PageHeader As RenderObject
        Public Property PageFooter As RenderObject
        Public Property Overlay As RenderObject
        Public Property Watermark As RenderObject
    End Class

    Public Class PageLayouts
        Public ReadOnly Property [Default] As New PageLayout() With {.PageSettings = New C1PageSettings()}
        Public Property PrintHeaderOnFirstPage As Boolean = True
        Public Property PrintFooterOnFirstPage As Boolean = True
    End Class

    ''' <summary>Makes the object that holds it use another page layout from there on.</summary>
    Public MustInherit Class LayoutChangeBase
        Public Property PageLayout As PageLayout

        Protected Sub New(ByVal layout As PageLayout)
            PageLayout = layout
        End Sub
    End Class

    ''' <summary>A layout change that starts a new page.</summary>
    Public Class LayoutChangeNewPage
        Inherits LayoutChangeBase
        ''' <summary>Kept as the caller sets it; the new page starts the same way either way.</summary>
        Public Property Nested As Boolean

        Public Sub New(ByVal layout As PageLayout)
            MyBase.New(layout)
        End Sub
    End Class

    Public Class DictionaryItem
        Public ReadOnly Property Name As String

        Public Sub New(ByVal name As String)
            Me.Name = name
        End Sub
    End Class

    Public Class DictionaryImage
        Inherits DictionaryItem
        Public ReadOnly Property Image As Image

        Public Sub New(ByVal name As String, ByVal image As Image)
            MyBase.New(name)
            Me.Image = image
        End Sub
    End Class

    ''' <summary>Named items (images) a document's objects refer to.</summary>
    Public Class Dictionary
        Inherits Collection(Of DictionaryItem)

        Public Function IndexByName(ByVal name As String) As Integer
            For i As Integer = 0 To Count - 1
                If Item(i).Name = name Then Return i
            Next
            Return -1
        End Function

        Public Function IndexOfName(ByVal name As String) As Integer
            Return IndexByName(name)
        End Function

        Friend Function Find(ByVal name As String) As Image
            Dim i As Integer = IndexByName(name)
            Return If(i < 0, Nothing, TryCast(Item(i), DictionaryImage)?.Image)
        End Function
    End Class

    Public Class DocumentBody
        Public ReadOnly Property Children As RenderObjectCollection

        Friend Sub New(ByVal owner As C1PrintDocument)
            Children = New RenderObjectCollection(owner)
        End Sub
    End Class

    ''' <summary>A laid-out page: boxes in points from the paper's top left corner.</summary>
    Public Class Page
        Friend Width, Height As Double
        Friend Index As Integer
        Friend Document As C1PrintDocument
        Friend ReadOnly Boxes As New List(Of Box)
        Friend ReadOnly Over As New List(Of Box)
        ''' <summary>Page numbers (1-based) of the anchors of the whole run of pages.</summary>
        Friend AnchorPages As Dictionary(Of String, Integer)

        ''' <summary>The text drawn by a box, with page references filled in.</summary>
        Friend Function TextOf(ByVal b As Box) As String
            If b.PageRefs Is Nothing Then Return b.Text
            Return String.Join(", ", b.PageRefs.Where(Function(r) AnchorPages.ContainsKey(r)).Select(Function(r) AnchorPages(r).ToString()).Distinct())
        End Function

        ''' <summary>The texts of the page, top to bottom.</summary>
        Friend Function Texts() As IEnumerable(Of Box)
            Return Boxes.Concat(Over).Where(Function(b) b.Text IsNot Nothing).OrderBy(Function(b) Math.Round(b.Y, 1)).ThenBy(Function(b) b.X)
        End Function

        ''' <summary>Draws the page on a surface whose unit is the point.</summary>
        Friend Sub Draw(ByVal g As Graphics)
            g.FillRectangle(Brushes.White, 0, 0, CSng(Width), CSng(Height))
            For Each b As Box In Boxes.Concat(Over)
                Dim r As New RectangleF(CSng(b.X), CSng(b.Y), CSng(b.W), CSng(b.H))
                If b.Fill Then
                    Using br As New SolidBrush(b.Color)
                        g.FillRectangle(br, r)
                    End Using
                ElseIf b.Frame IsNot Nothing Then
                    Using p As New Pen(b.Frame.Color, CSng(Math.Max(b.Frame.Width.Points, 0.1)))
                        g.DrawRectangle(p, r.X, r.Y, r.Width, r.Height)
                    End Using
                ElseIf b.Image IsNot Nothing Then
                    g.DrawImage(b.Image, r)
                ElseIf b.Text IsNot Nothing Then
                    ' The font is sized in the surface's own units, as the boxes are: Mono draws a
                    ' font given in points a third larger than the points it places boxes in.
                    Using br As New SolidBrush(b.Color), f As New Font(b.Font.FontFamily, b.Font.SizeInPoints, b.Font.Style, GraphicsUnit.World)
                        g.DrawString(TextOf(b), f, br, r.X, r.Y, Measure.Format)
                    End Using
                End If
            Next
        End Sub

        ''' <summary>The pages of a generated document or multi-document; it is generated first if need be.</summary>
        Friend Shared Function PagesOf(ByVal document As Object) As List(Of Page)
            Dim multi As C1MultiDocument = TryCast(document, C1MultiDocument)
            Dim doc As C1PrintDocument = TryCast(document, C1PrintDocument)
            If multi IsNot Nothing AndAlso multi.Pages.Count = 0 Then multi.Generate()
            If doc IsNot Nothing AndAlso doc.Pages.Count = 0 Then doc.Generate()
            Return If(multi?.Pages, If(doc?.Pages, New List(Of Page)))
        End Function
    End Class

    Public Class C1PrintDocument
        Inherits System.ComponentModel.Component
        Private ReadOnly _body As DocumentBody
        Public ReadOnly Property Style As New Style()
        Public ReadOnly Property PageLayouts As New PageLayouts()
        Public ReadOnly Property Dictionary As New Dictionary()
        Public Property DefaultUnit As UnitTypeEnum
        Public Property ResolvedUnit As UnitTypeEnum
        Public Property AllowNonReflowableDocs As Boolean
        Public Property TagOpenParen As String
        Public Property TagCloseParen As String
        Public Property Busy As BusyStateEnum
        Public Shared Property UsePrinterForDefaultPageSettings As Boolean
        Public Shared Property MeasurementDevice As MeasurementDeviceEnum
        ''' <summary>The pages made by the last Generate.</summary>
        Public ReadOnly Property Pages As New List(Of Page)

        Public Sub New()
            _body = New DocumentBody(Me)
        End Sub

        Public ReadOnly Property Body() As DocumentBody
            Get
                Return _body
            End Get
        End Property

        Public ReadOnly Property PageLayout() As PageLayout
            Get
                Return PageLayouts.Default
            End Get
        End Property

        ''' <summary>Starts the document anew: the body is emptied.</summary>
        Public Function StartDoc() As Boolean
            Body.Children.Clear()
            Return True
        End Function

        ''' <summary>Ends the document: it is laid out into pages.</summary>
        Public Function EndDoc() As Boolean
            Generate()
            Return True
        End Function

        Public Sub Generate()
            Pages.Clear()
            Paginate(Pages, New Dictionary(Of String, Integer))
        End Sub

        ''' <summary>Lays out the body onto new pages added to the list; anchors record their page.</summary>
        Friend Sub Paginate(ByVal pages As List(Of Page), ByVal anchors As Dictionary(Of String, Integer))
            Busy = BusyStateEnum.Busy
            Dim layout As PageLayout = PageLayout
            Dim page As Page = Nothing
            Dim y, top, bottom As Double
            Dim pending As Boolean = False
            Dim seen As New HashSet(Of RenderObject)
            For Each ro As RenderObject In Body.Children
                If ro.LayoutChangeBefore IsNot Nothing Then layout = ro.LayoutChangeBefore.PageLayout
                Dim settings As C1PageSettings = If(layout.PageSettings, PageLayout.PageSettings)
                Dim width As Double = settings.Size.Width - settings.LeftMargin.Points - settings.RightMargin.Points
                For Each band As Band In ro.Arrange(width, Me, Style)
                    If band.LayoutChange IsNot Nothing Then
                        layout = band.LayoutChange.PageLayout
                        pending = pending Or TypeOf band.LayoutChange Is LayoutChangeNewPage
                    End If
                    If page Is Nothing OrElse pending OrElse band.BreakBefore OrElse (y + band.Height > bottom AndAlso y > top) Then
                        page = NewPage(pages, layout, anchors)
                        top = StartOfContent(page, layout, bottom)
                        y = top
                        pending = False
                    End If
                    Place(page, band, settings.LeftMargin.Points, y, width, seen, anchors)
                    y += band.Height
                    pending = band.BreakAfter
                Next
            Next
            If page Is Nothing Then
                page = NewPage(pages, layout, anchors)
                StartOfContent(page, layout, bottom)
            End If
            Busy = BusyStateEnum.Ready
        End Sub

        Private Function NewPage(ByVal pages As List(Of Page), ByVal layout As PageLayout, ByVal anchors As Dictionary(Of String, Integer)) As Page
            Dim s As SizeF = If(layout.PageSettings, PageLayout.PageSettings).Size
            Dim p As New Page() With {.Width = s.Width, .Height = s.Height, .Index = pages.Count, .Document = Me, .AnchorPages = anchors}
            pages.Add(p)
            Return p
        End Function

        ''' <summary>Puts watermark, header, footer and overlay on a new page; returns where its
        ''' content starts, and sets bottom to where it must end.</summary>
        Private Function StartOfContent(ByVal page As Page, ByVal layout As PageLayout, ByRef bottom As Double) As Double
            Dim settings As C1PageSettings = If(layout.PageSettings, PageLayout.PageSettings)
            Dim left As Double = settings.LeftMargin.Points
            Dim top As Double = settings.TopMargin.Points
            Dim width As Double = page.Width - left - settings.RightMargin.Points
            bottom = page.Height - settings.BottomMargin.Points
            Dim first As Boolean = page.Index = 0 OrElse page.Document IsNot Me
            Dim part = Function(ro As RenderObject) If(ro Is Nothing, Nothing, Band.Merge(ro.Arrange(width, Me, Style)))
            Dim watermark As Band = part(If(layout.Watermark, PageLayout.Watermark))
            If watermark IsNot Nothing Then page.Boxes.AddRange(watermark.Boxes.Select(Function(b) b.Moved(left, top)))
            Dim header As Band = part(If(layout.PageHeader, PageLayout.PageHeader))
            If header IsNot Nothing AndAlso (PageLayouts.PrintHeaderOnFirstPage OrElse page.Index > 0) Then
                page.Boxes.AddRange(header.Boxes.Select(Function(b) b.Moved(left, top)))
                top += header.Height
            End If
            Dim footer As Band = part(If(layout.PageFooter, PageLayout.PageFooter))
            If footer IsNot Nothing AndAlso (PageLayouts.PrintFooterOnFirstPage OrElse page.Index > 0) Then
                Dim footerTop As Double = bottom - footer.Height
                page.Boxes.AddRange(footer.Boxes.Select(Function(b) b.Moved(left, footerTop)))
                bottom = footerTop
            End If
            Dim overlay As Band = part(If(layout.Overlay, PageLayout.Overlay))
            If overlay IsNot Nothing Then page.Over.AddRange(overlay.Boxes.Select(Function(b) b.Moved(left, settings.TopMargin.Points)))
            Return top
        End Function

        ''' <summary>Puts a band on the page and records where its objects and anchors landed.</summary>
        Private Sub Place(ByVal page As Page, ByVal band As Band, ByVal x As Double, ByVal y As Double, ByVal width As Double, ByVal seen As HashSet(Of RenderObject), ByVal anchors As Dictionary(Of String, Integer))
            page.Boxes.AddRange(band.Boxes.Select(Function(b) b.Moved(x, y)))
            Dim r As New RectangleD(x, y, width, band.Height)
            For Each ro As RenderObject In band.Owners
                If seen.Add(ro) Then ro.Fragments.Clear()
                Dim f As RenderFragment = ro.Fragments.FirstOrDefault(Function(q) q.PageIndex = page.Index)
                If f Is Nothing Then
                    ro.Fragments.Add(New RenderFragment() With {.Bounds = r, .PageIndex = page.Index, .Document = Me})
                Else
                    f.Bounds = New RectangleD(f.Bounds.X, f.Bounds.Y, f.Bounds.Width, y + band.Height - f.Bounds.Y)
                End If
                For Each a As C1Anchor In ro.Anchors
                    If Not anchors.ContainsKey(a.Name) Then anchors(a.Name) = page.Index + 1
                Next
            Next
        End Sub
    End Class

    ''' <summary>Several documents shown, printed and exported as one run of pages.</summary>
    Public Class C1MultiDocument
        Inherits System.ComponentModel.Component
        Public ReadOnly Property Items As New Collection(Of C1PrintDocument)
        Public ReadOnly Property Pages As New List(Of Page)
        Public Property BusyState As BusyStateEnum
        Private _storage As StorageType

        Public Event LongOperation(ByVal sender As Object, ByVal e As LongOperationEventArgs)
        Public Event BusyStateChanged(ByVal sender As Object, ByVal e As EventArgs)

        ''' <summary>Where generated pages are kept; they are kept in memory either way.</summary>
        Public Sub SetStorage(ByVal storage As StorageType)
            _storage = storage
        End Sub

        ''' <summary>Lays out every document, one after the other; a listener may cancel between documents.</summary>
        Public Sub Generate()
            Pages.Clear()
            BusyState = BusyStateEnum.Busy
            RaiseEvent BusyStateChanged(Me, EventArgs.Empty)
            Dim anchors As New Dictionary(Of String, Integer)
            For i As Integer = 0 To Items.Count - 1
                Items(i).Paginate(Pages, anchors)
                Dim e As New LongOperationEventArgs((i + 1) / Items.Count)
                RaiseEvent LongOperation(Me, e)
                If e.Cancel Then Exit For
            Next
            BusyState = BusyStateEnum.Ready
            RaiseEvent BusyStateChanged(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Prints the pages (those the settings' range asks for) on the settings' printer.</summary>
        Public Function Print(ByVal settings As PrinterSettings, ByVal showProgress As Boolean) As Boolean
            Dim pages As List(Of Page) = Page.PagesOf(Me)
            Using pd As New PrintDocument()
                If settings IsNot Nothing Then pd.PrinterSettings = settings
                Dim i As Integer = If(pd.PrinterSettings.PrintRange = PrintRange.SomePages, Math.Max(pd.PrinterSettings.FromPage - 1, 0), 0)
                Dim last As Integer = If(pd.PrinterSettings.PrintRange = PrintRange.SomePages, Math.Min(pd.PrinterSettings.ToPage, pages.Count), pages.Count) - 1
                AddHandler pd.QueryPageSettings, Sub(s, e) e.PageSettings.Landscape = pages(i).Width > pages(i).Height
                AddHandler pd.PrintPage,
                    Sub(s, e)
                        e.Graphics.PageUnit = GraphicsUnit.Point
                        pages(i).Draw(e.Graphics)
                        i += 1
                        e.HasMorePages = i <= last
                    End Sub
                pd.Print()
            End Using
            Return True
        End Function

        ''' <summary>Lets the user choose printer and pages, then prints.</summary>
        Public Function PrintDialog(ByVal settings As PrinterSettings, ByVal owner As IWin32Window, ByVal showProgress As Boolean) As Boolean
            Using dlg As New System.Windows.Forms.PrintDialog() With {.AllowSomePages = True, .UseEXDialog = True}
                dlg.PrinterSettings = If(settings, New PrinterSettings())
                If dlg.ShowDialog(owner) <> DialogResult.OK Then Return False
                Return Print(dlg.PrinterSettings, showProgress)
            End Using
        End Function
    End Class

    ''' <summary>Options for printing from the preview.</summary>
    Public Class C1PrintOptions
        Public Property PrintBackground As Boolean
    End Class

End Namespace

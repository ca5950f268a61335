' Stand-in for ComponentOne's C1.C1Preview render objects (see README). Each object lays itself
' out into bands: horizontal slices, in points, that the document stacks onto pages.
Imports System.Collections.ObjectModel

Namespace C1.C1Preview

    Public Interface ISplitBehaviorObject
    End Interface

    Public Interface IOwnedCollectionItem
    End Interface

    Public Interface IDictionaryItemLinkOwner
    End Interface

    ''' <summary>One thing drawn on a page: text, an image, a filled rectangle or a frame.</summary>
    Friend Class Box
        Friend X, Y, W, H As Double
        Friend Text As String
        Friend Font As Font
        Friend Color As Color
        Friend Fill As Boolean
        Friend Frame As LineDef
        Friend Image As Image
        ''' <summary>Anchor names whose page numbers, joined by ", ", replace Text when drawn.</summary>
        Friend PageRefs As List(Of String)

        Friend Function Moved(ByVal dx As Double, ByVal dy As Double) As Box
            Dim b As Box = CType(MemberwiseClone(), Box)
            b.X += dx : b.Y += dy
            Return b
        End Function
    End Class

    ''' <summary>A slice of content that is never split over two pages.</summary>
    Friend Class Band
        Friend Height As Double
        Friend Boxes As New List(Of Box)
        Friend Owners As New List(Of RenderObject)
        Friend BreakBefore, BreakAfter As Boolean
        Friend LayoutChange As LayoutChangeBase

        Friend Sub Add(ByVal b As Band, ByVal dx As Double, ByVal dy As Double)
            For Each x As Box In b.Boxes
                Boxes.Add(x.Moved(dx, dy))
            Next
            Owners.AddRange(b.Owners.Except(Owners).ToList())
            Height = Math.Max(Height, dy + b.Height)
        End Sub

        ''' <summary>All the bands stacked into one.</summary>
        Friend Shared Function Merge(ByVal bands As List(Of Band)) As Band
            Dim m As New Band()
            Dim y As Double = 0
            For Each b As Band In bands
                m.Add(b, 0, y)
                y += b.Height
                m.Height = y
                m.BreakBefore = m.BreakBefore Or b.BreakBefore
                m.BreakAfter = m.BreakAfter Or b.BreakAfter
                If m.LayoutChange Is Nothing Then m.LayoutChange = b.LayoutChange
            Next
            Return m
        End Function
    End Class

    ''' <summary>Measures text in points (measured in pixels, which every GDI+ gives alike).</summary>
    Friend Module Measure
        Private ReadOnly Surface As Graphics = CreateSurface()
        Friend ReadOnly Format As StringFormat = CreateFormat()

        Private Function CreateSurface() As Graphics
            Return Graphics.FromImage(New Bitmap(1, 1))
        End Function

        Private Function CreateFormat() As StringFormat
            Dim f As StringFormat = CType(StringFormat.GenericTypographic.Clone(), StringFormat)
            f.FormatFlags = f.FormatFlags Or StringFormatFlags.MeasureTrailingSpaces Or StringFormatFlags.NoWrap
            Return f
        End Function

        Friend Function TextWidth(ByVal text As String, ByVal font As Font) As Double
            SyncLock Surface
                Return Surface.MeasureString(text, font, PointF.Empty, Format).Width * 72 / Surface.DpiX
            End SyncLock
        End Function

        ''' <summary>The text's lines, broken at spaces (or anywhere) to fit the width when wrap is on.</summary>
        Friend Function WrapLines(ByVal text As String, ByVal font As Font, ByVal width As Double, ByVal wrap As Boolean) As List(Of String)
            Dim result As New List(Of String)
            For Each line As String In If(text, "").Replace(vbCrLf, vbLf).Split(ChrW(10), ChrW(13))
                Do While wrap AndAlso line.Length > 1 AndAlso TextWidth(line, font) > width
                    Dim n As Integer = line.Length - 1
                    Do While n > 1 AndAlso TextWidth(line.Substring(0, n), font) > width
                        n -= 1
                    Loop
                    Dim space As Integer = line.LastIndexOf(" "c, n - 1, n - 1)
                    If space > 0 Then n = space + 1
                    result.Add(line.Substring(0, n))
                    line = line.Substring(n)
                Loop
                result.Add(line)
            Next
            Return result
        End Function
    End Module

    Public Class RenderObject
        Implements ISplitBehaviorObject
        Private ReadOnly _style As New Style()
        Private ReadOnly _anchors As New C1AnchorCollection()
        Private ReadOnly _fragments As New RenderFragmentCollection()
        ''' <summary>The render object, document body or table that holds this one.</summary>
        Friend Owner As Object
        Public Property X As Unit
        Public Property Y As Unit
        Public Property Width As Unit
        Public Property Height As Unit
        Public Property BreakBefore As BreakEnum
        Public Property BreakAfter As BreakEnum
        Public Property LayoutChangeBefore As LayoutChangeBase

        Public ReadOnly Property Style() As Style
            Get
                Return _style
            End Get
        End Property

        Public ReadOnly Property Anchors() As C1AnchorCollection
            Get
                Return _anchors
            End Get
        End Property

        ''' <summary>Where the object landed, one fragment a page, after the document was generated.</summary>
        Public ReadOnly Property Fragments() As RenderFragmentCollection
            Get
                Return _fragments
            End Get
        End Property

        Public ReadOnly Property Document() As C1PrintDocument
            Get
                Dim o As Object = Owner
                Do While TypeOf o Is RenderObject
                    o = CType(o, RenderObject).Owner
                Loop
                Return TryCast(o, C1PrintDocument)
            End Get
        End Property

        ''' <summary>The content in bands of the given width, without padding and frame.</summary>
        Friend Overridable Function LayoutContent(ByVal width As Double, ByVal doc As C1PrintDocument) As List(Of Band)
            Return New List(Of Band)
        End Function

        ''' <summary>The width the content needs when nothing sets it; by default all there is.</summary>
        Friend Overridable Function NaturalWidth(ByVal width As Double) As Double
            Return width
        End Function

        ''' <summary>Lays the object out in the given width inside the container's style.</summary>
        Friend Function Arrange(ByVal space As Double, ByVal doc As C1PrintDocument, ByVal container As Style) As List(Of Band)
            Style.Container = container
            Dim pad As Offsets = Style.Padding
            Dim w As Double = If(Not Width.IsAuto, Width.Points, If(X.IsAuto, space, NaturalWidth(space - pad.Left.Points - pad.Right.Points) + pad.Left.Points + pad.Right.Points))
            Dim bands As List(Of Band) = LayoutContent(Math.Max(w - pad.Left.Points - pad.Right.Points, 1), doc)
            If Not Height.IsAuto Then bands = New List(Of Band) From {Band.Merge(bands)}
            If bands.Count = 0 AndAlso (Not Height.IsAuto OrElse Style.BackColor.A > 0) Then bands.Add(New Band())
            Dim dx As Double = If(X.IsAuto, 0, X.Points)
            If X.IsAuto AndAlso w < space AndAlso Style.FlowAlign <> FlowAlignEnum.Near Then dx = (space - w) / If(Style.FlowAlign = FlowAlignEnum.Center, 2, 1)
            Dim result As New List(Of Band)
            For i As Integer = 0 To bands.Count - 1
                Dim b As New Band() With {.BreakBefore = bands(i).BreakBefore, .BreakAfter = bands(i).BreakAfter, .LayoutChange = bands(i).LayoutChange}
                Dim top As Double = If(i = 0, pad.Top.Points + Style.Spacing.Top.Points, 0)
                Dim h As Double = top + If(Height.IsAuto, bands(i).Height, Height.Points) + If(i = bands.Count - 1, pad.Bottom.Points + Style.Spacing.Bottom.Points, 0)
                If Style.BackColor.A > 0 Then b.Boxes.Add(New Box() With {.X = dx, .W = w, .H = h, .Fill = True, .Color = Style.BackColor})
                b.Add(bands(i), dx + pad.Left.Points, top)
                If Style.Borders.All IsNot Nothing Then b.Boxes.Add(New Box() With {.X = dx, .W = w, .H = h, .Frame = Style.Borders.All})
                b.Height = h
                b.Owners.Add(Me)
                result.Add(b)
            Next
            If result.Count > 0 Then
                result(0).BreakBefore = result(0).BreakBefore Or BreakBefore = BreakEnum.Page
                If LayoutChangeBefore IsNot Nothing Then result(0).LayoutChange = LayoutChangeBefore
                result(result.Count - 1).BreakAfter = result(result.Count - 1).BreakAfter Or BreakAfter = BreakEnum.Page
            End If
            Return result
        End Function
    End Class

    Public Class RenderObjectCollection
        Inherits Collection(Of RenderObject)
        Private ReadOnly _owner As Object

        Friend Sub New(ByVal owner As Object)
            _owner = owner
        End Sub

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As RenderObject)
            item.Owner = _owner
            MyBase.InsertItem(index, item)
        End Sub
    End Class

    Public Class RenderEmpty
        Inherits RenderObject
    End Class

    ''' <summary>Stacks its children top to bottom; a child with its Y set is placed there instead.</summary>
    Public Class RenderArea
        Inherits RenderObject
        Private ReadOnly _children As RenderObjectCollection

        Public Sub New()
            _children = New RenderObjectCollection(Me)
        End Sub

        Public ReadOnly Property Children() As RenderObjectCollection
            Get
                Return _children
            End Get
        End Property

        Friend Overrides Function LayoutContent(ByVal width As Double, ByVal doc As C1PrintDocument) As List(Of Band)
            Dim flow As New List(Of Band)
            Dim placed As New Band()
            For Each c As RenderObject In Children
                Dim bands As List(Of Band) = c.Arrange(width, doc, Style)
                If c.Y.IsAuto Then
                    flow.AddRange(bands)
                Else
                    placed.Add(Band.Merge(bands), 0, c.Y.Points)
                End If
            Next
            If placed.Boxes.Count > 0 Then flow.Insert(0, placed)
            Return flow
        End Function

        Friend Overrides Function NaturalWidth(ByVal width As Double) As Double
            Return If(Children.Count = 0, 0, Children.Max(Function(c) If(c.X.IsAuto, 0, c.X.Points) + c.NaturalWidth(width)))
        End Function
    End Class

    Public Class RenderTextBase
        Inherits RenderObject
        Public Property Text As String = ""

        Friend Overrides Function LayoutContent(ByVal width As Double, ByVal doc As C1PrintDocument) As List(Of Band)
            Dim result As New List(Of Band)
            Dim font As Font = Style.Font
            For Each line As String In WrapLines(Text, font, width, Style.WordWrap)
                Dim b As New Band() With {.Height = font.GetHeight(72)}
                Dim lw As Double = TextWidth(line, font)
                Dim x As Double = 0
                Select Case Style.TextAlignHorz
                    Case AlignHorzEnum.Center : x = (width - lw) / 2
                    Case AlignHorzEnum.Right : x = width - lw
                End Select
                b.Boxes.Add(New Box() With {.X = Math.Max(x, 0), .W = lw, .H = b.Height, .Text = line, .Font = font, .Color = Style.TextColor})
                result.Add(b)
            Next
            Return result
        End Function

        Friend Overrides Function NaturalWidth(ByVal width As Double) As Double
            Dim font As Font = Style.Font
            Return WrapLines(Text, font, width, False).Max(Function(l) TextWidth(l, font))
        End Function
    End Class

    Public Class RenderText
        Inherits RenderTextBase

        Public Sub New()
        End Sub

        Public Sub New(ByVal text As String)
            Me.Text = text
        End Sub

        ''' <summary>Text whose looks come from the given style.</summary>
        Public Sub New(ByVal text As String, ByVal style As Style)
            Me.Text = text
            Me.Style.Parent = style
        End Sub
    End Class

    Public Class RenderParagraph
        Inherits RenderTextBase
    End Class

    ''' <summary>Rich text, shown as its plain text.</summary>
    Public Class RenderRichText
        Inherits RenderTextBase

        Public Sub New(ByVal rtf As String)
            Using box As New RichTextBox()
                box.Rtf = rtf
                Text = box.Text
            End Using
        End Sub
    End Class

    Public Class RenderPolygon
        Inherits RenderObject
    End Class

    Public Class RenderImage
        Inherits RenderObject
        Public Property Image As Image
        ''' <summary>Name of an image in the document's dictionary, used when Image is not set.</summary>
        Public Property ImageName As String

        Friend Overrides Function LayoutContent(ByVal width As Double, ByVal doc As C1PrintDocument) As List(Of Band)
            Dim img As Image = If(Image, doc?.Dictionary.Find(ImageName))
            If img Is Nothing Then Return New List(Of Band)
            Dim w As Double = img.Width * 72 / img.HorizontalResolution
            Dim h As Double = img.Height * 72 / img.VerticalResolution
            Dim scale As Double = Math.Min(1, If(Height.IsAuto, width / w, Math.Min(width / w, Height.Points / h)))
            Dim b As New Band() With {.Height = h * scale}
            b.Boxes.Add(New Box() With {.W = w * scale, .H = h * scale, .Image = img})
            Return New List(Of Band) From {b}
        End Function
    End Class

    Public Class C1Anchor
        Public ReadOnly Property Name As String

        Public Sub New(ByVal name As String)
            Me.Name = name
        End Sub
    End Class

    Public Class C1AnchorCollection
        Inherits Collection(Of C1Anchor)
    End Class

    Public MustInherit Class C1LinkTarget
    End Class

    Public Class C1LinkTargetAnchor
        Inherits C1LinkTarget
        Public ReadOnly Property AnchorName As String

        Public Sub New(ByVal anchorName As String)
            Me.AnchorName = anchorName
        End Sub
    End Class

    Public Class C1Hyperlink
        Public ReadOnly Property LinkTarget As C1LinkTarget

        Public Sub New(ByVal linkTarget As C1LinkTarget)
            Me.LinkTarget = linkTarget
        End Sub
    End Class

    ''' <summary>The part of a render object that landed on one page; bounds in points.</summary>
    Public Class RenderFragment
        Public Property Bounds As RectangleD
        Public Property PageIndex As Integer
        Public Property Document As C1PrintDocument
    End Class

    Public Class RenderFragmentCollection
        Inherits Collection(Of RenderFragment)
    End Class

    ''' <summary>An entry of the preview's outline.</summary>
    Public Class OutlineNode
        Implements IOwnedCollectionItem
        Public Property Location As Object
    End Class

End Namespace

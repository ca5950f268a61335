' Stand-in for ComponentOne's C1.C1Preview tables, table of contents and index (see README).
Imports System.Collections.ObjectModel

Namespace C1.C1Preview

    Public Class TableCell
        Private ReadOnly _style As New Style()
        Private _renderObject As RenderObject
        Friend Table As RenderTable
        Public Property SpanCols As Integer = 1

        Public ReadOnly Property Style() As Style
            Get
                Return _style
            End Get
        End Property

        ''' <summary>The same style as Style: the looks of the cell and of its content.</summary>
        Public ReadOnly Property CellStyle() As Style
            Get
                Return _style
            End Get
        End Property

        Public Property RenderObject() As RenderObject
            Get
                Return _renderObject
            End Get
            Set(ByVal value As RenderObject)
                _renderObject = value
                If value IsNot Nothing Then value.Owner = Table
            End Set
        End Property

        ''' <summary>The text of the cell's text object; setting it puts a new text object in the cell.</summary>
        Public Property Text() As String
            Get
                Dim t As RenderTextBase = TryCast(_renderObject, RenderTextBase)
                Return If(t Is Nothing, "", t.Text)
            End Get
            Set(ByVal value As String)
                RenderObject = New RenderText(value)
            End Set
        End Property
    End Class

    Public Class TableRow
        Public ReadOnly Property Style As New Style()
        Public Property SplitBehavior As SplitBehaviorEnum
        Friend ReadOnly Cells As New List(Of TableCell)
    End Class

    Public Class TableCol
        Public ReadOnly Property Style As New Style()
        Public Property Width As Unit
        Public Property SizingMode As TableSizingModeEnum
    End Class

    ''' <summary>A style shared by a run of rows.</summary>
    Public Class TableRowGroup
        Public ReadOnly Property Style As New Style()
        Friend First, Count As Integer
    End Class

    Public Class TableRowCollection
        Inherits Collection(Of TableRow)

        ''' <summary>Inserts count empty rows before index.</summary>
        Public Overloads Sub Insert(ByVal index As Integer, ByVal count As Integer)
            For i As Integer = 1 To count
                MyBase.Insert(Math.Max(0, Math.Min(index, Me.Count)), New TableRow())
            Next
        End Sub
    End Class

    Public Class TableColCollection
        Inherits Collection(Of TableCol)

        ''' <summary>The column at index; columns up to it are made as needed.</summary>
        Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As TableCol
            Get
                Do While Count <= index
                    Add(New TableCol())
                Loop
                Return MyBase.Item(index)
            End Get
        End Property
    End Class

    Public Class TableCellCollection
        Private ReadOnly _table As RenderTable

        Friend Sub New(ByVal table As RenderTable)
            _table = table
        End Sub

        ''' <summary>The cell at row and column; rows and columns up to it are made as needed.</summary>
        Default Public ReadOnly Property Item(ByVal row As Integer, ByVal col As Integer) As TableCell
            Get
                Do While _table.Rows.Count <= row
                    _table.Rows.Add(New TableRow())
                Loop
                Dim r As TableRow = _table.Rows(row)
                Dim unused As TableCol = _table.Cols(col)
                Do While r.Cells.Count <= col
                    r.Cells.Add(New TableCell() With {.Table = _table})
                Loop
                Return r.Cells(col)
            End Get
        End Property
    End Class

    ''' <summary>Rows of cells; each row is kept whole on one page.</summary>
    Public Class RenderTable
        Inherits RenderObject
        Private ReadOnly _rows As New TableRowCollection()
        Private ReadOnly _cols As New TableColCollection()
        Private ReadOnly _groups As New List(Of TableRowGroup)
        Private ReadOnly _cells As TableCellCollection
        Public Property ColumnSizingMode As TableSizingModeEnum

        Public Sub New()
            _cells = New TableCellCollection(Me)
        End Sub

        Public ReadOnly Property Cells() As TableCellCollection
            Get
                Return _cells
            End Get
        End Property

        Public ReadOnly Property Rows() As TableRowCollection
            Get
                Return _rows
            End Get
        End Property

        Public ReadOnly Property Cols() As TableColCollection
            Get
                Return _cols
            End Get
        End Property

        Public ReadOnly Property RowGroups(ByVal first As Integer, ByVal count As Integer) As TableRowGroup
            Get
                Dim g As TableRowGroup = _groups.FirstOrDefault(Function(x) x.First = first AndAlso x.Count = count)
                If g Is Nothing Then
                    g = New TableRowGroup() With {.First = first, .Count = count}
                    _groups.Add(g)
                End If
                Return g
            End Get
        End Property

        ''' <summary>Column widths: those set are kept, the others share what is left.</summary>
        Private Function ColumnWidths(ByVal width As Double) As Double()
            Dim w(Cols.Count - 1) As Double
            Dim fixed As Double = Cols.Where(Function(c) Not c.Width.IsAuto).Sum(Function(c) c.Width.Points)
            Dim autoCount As Integer = Cols.Where(Function(c) c.Width.IsAuto).Count()
            For i As Integer = 0 To Cols.Count - 1
                w(i) = If(Cols(i).Width.IsAuto, Math.Max(width - fixed, 0) / autoCount, Cols(i).Width.Points)
            Next
            Return w
        End Function

        Friend Overrides Function LayoutContent(ByVal width As Double, ByVal doc As C1PrintDocument) As List(Of Band)
            Dim result As New List(Of Band)
            Dim widths As Double() = ColumnWidths(width)
            For r As Integer = 0 To Rows.Count - 1
                Dim row As TableRow = Rows(r)
                Dim group As TableRowGroup = _groups.LastOrDefault(Function(g) r >= g.First AndAlso r < g.First + g.Count)
                If group IsNot Nothing Then group.Style.Container = Style
                row.Style.Container = If(group Is Nothing, Style, group.Style)
                Dim cellBands As New List(Of Tuple(Of TableCell, Band, Double, Double))
                Dim rowHeight As Double = 0
                Dim x As Double = 0
                Dim c As Integer = 0
                Do While c < row.Cells.Count AndAlso c < widths.Length
                    Dim cell As TableCell = row.Cells(c)
                    Dim span As Integer = Math.Max(1, Math.Min(cell.SpanCols, widths.Length - c))
                    Dim cw As Double = widths.Skip(c).Take(span).Sum()
                    Cols(c).Style.Container = row.Style
                    cell.Style.Container = Cols(c).Style
                    Dim content As New Band()
                    If cell.RenderObject IsNot Nothing Then content = Band.Merge(cell.RenderObject.Arrange(cw, doc, cell.Style))
                    cellBands.Add(Tuple.Create(cell, content, x, cw))
                    rowHeight = Math.Max(rowHeight, content.Height)
                    x += cw
                    c += span
                Loop
                ' Each cell's content is aligned in the height of the row.
                Dim rowBand As New Band() With {.Height = rowHeight}
                For Each t In cellBands
                    Dim free As Double = rowHeight - t.Item2.Height
                    Dim dy As Double = If(t.Item1.Style.TextAlignVert = AlignVertEnum.Bottom, free, If(t.Item1.Style.TextAlignVert = AlignVertEnum.Center, free / 2, 0))
                    If t.Item1.Style.BackColor.A > 0 Then rowBand.Boxes.Add(New Box() With {.X = t.Item3, .W = t.Item4, .H = rowHeight, .Fill = True, .Color = t.Item1.Style.BackColor})
                    rowBand.Add(t.Item2, t.Item3, dy)
                Next
                result.Add(rowBand)
            Next
            Return result
        End Function
    End Class

    ''' <summary>A table of contents: one line an item, with the page of its link's anchor.</summary>
    Public Class RenderToc
        Inherits RenderObject
        Private ReadOnly _items As New List(Of Tuple(Of String, C1Hyperlink, Integer))
        Public Property LevelSpacing As Unit

        Public Sub AddItem(ByVal text As String, ByVal link As C1Hyperlink, ByVal level As Integer)
            _items.Add(Tuple.Create(text, link, level))
        End Sub

        Friend Overrides Function LayoutContent(ByVal width As Double, ByVal doc As C1PrintDocument) As List(Of Band)
            Dim result As New List(Of Band)
            Dim font As Font = Style.Font
            Dim indent As Double = If(LevelSpacing.IsAuto, 12, LevelSpacing.Points)
            For Each item In _items
                result.Add(PageRefLine(item.Item1, (item.Item3 - 1) * indent, {item.Item2?.LinkTarget}, font, Style.TextColor, width, True))
            Next
            Return result
        End Function

        ''' <summary>A line of text followed by the pages of the targets' anchors.</summary>
        Friend Shared Function PageRefLine(ByVal text As String, ByVal indent As Double, ByVal targets As IEnumerable(Of C1LinkTarget), ByVal font As Font, ByVal color As Color, ByVal width As Double, ByVal atRight As Boolean) As Band
            Dim b As New Band() With {.Height = font.GetHeight(72)}
            Dim tw As Double = TextWidth(text, font)
            b.Boxes.Add(New Box() With {.X = indent, .W = tw, .H = b.Height, .Text = text, .Font = font, .Color = color})
            Dim refs As List(Of String) = targets.OfType(Of C1LinkTargetAnchor)().Select(Function(t) t.AnchorName).ToList()
            Dim nw As Double = TextWidth("0000", font)
            b.Boxes.Add(New Box() With {.X = If(atRight, width - nw, indent + tw + TextWidth("  ", font)), .W = nw, .H = b.Height, .Text = "", .Font = font, .Color = color, .PageRefs = refs})
            Return b
        End Function
    End Class

    Public Class IndexEntryOccurrence
        Public ReadOnly Property Target As C1LinkTarget

        Public Sub New(ByVal target As C1LinkTarget)
            Me.Target = target
        End Sub
    End Class

    Public Class IndexEntry
        Public ReadOnly Property Caption As String
        Public ReadOnly Property Occurrences As New Collection(Of IndexEntryOccurrence)

        Public Sub New(ByVal caption As String)
            Me.Caption = caption
        End Sub

        Public ReadOnly Property HasOccurrences() As Boolean
            Get
                Return Occurrences.Count > 0
            End Get
        End Property
    End Class

    ''' <summary>The styles of the index entries by level; levels are made as needed.</summary>
    Public Class IndexEntryStyles
        Private ReadOnly _styles As New List(Of Style)

        Default Public ReadOnly Property Item(ByVal level As Integer) As Style
            Get
                Do While _styles.Count <= level
                    _styles.Add(New Style())
                Loop
                Return _styles(level)
            End Get
        End Property
    End Class

    ''' <summary>An alphabetical index: a heading for each first letter, then the entries with their pages.</summary>
    Public Class RenderIndex
        Inherits RenderObject
        Public ReadOnly Property Entries As New Collection(Of IndexEntry)
        Public ReadOnly Property EntryStyles As New IndexEntryStyles()
        ''' <summary>The style of the letter headings, the index's own.</summary>
        Public ReadOnly Property HeadingStyle As New Style()
        Public Property RunIn As Boolean
        Public Property PageNumbersAtRight As Boolean
        Public Property FillChar As Char

        Friend Overrides Function LayoutContent(ByVal width As Double, ByVal doc As C1PrintDocument) As List(Of Band)
            Dim result As New List(Of Band)
            Dim letter As String = Nothing
            EntryStyles(0).Container = Style
            For Each e As IndexEntry In Entries.OrderBy(Function(x) x.Caption, StringComparer.CurrentCultureIgnoreCase)
                Dim first As String = If(e.Caption, " ").PadRight(1).Substring(0, 1).ToUpper()
                If first <> letter Then
                    Dim heading As New RenderText(first, HeadingStyle)
                    result.AddRange(heading.Arrange(width, doc, Style))
                End If
                letter = first
                result.Add(RenderToc.PageRefLine(e.Caption, 0, e.Occurrences.Select(Function(o) o.Target), EntryStyles(0).Font, EntryStyles(0).TextColor, width, PageNumbersAtRight))
            Next
            Return result
        End Function
    End Class

End Namespace

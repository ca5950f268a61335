Imports C1.C1Preview
Imports System.Drawing.Printing

Namespace S1PrintPreviewControl
    Public Class S1RenderGrid
        Inherits RenderTable

        Private itsColumnSeparator As Char
        Private itsCurrentColIndex As Integer
        ''' <summary>
        ''' Index of the row that cell methods write to. ColumnHeadings sets it to 1 and InsertRow
        ''' sets it to Rows.Count.
        ''' </summary>
        Private itsCurrentRowIndex As Integer
        Private itsHeaderStyle As Style
        Private CellSeparator As Char
        Private Shared resolverRegistered As Boolean

        Private myS1MultiDoc As New S1MultiDocument.DocumentHolder()

        ''' <summary>
        ''' Runs once before the type is first used, so the resolver is hooked before any grid is
        ''' built.
        ''' </summary>
        Shared Sub New()
            RegisterResourceResolver()
        End Sub

        ''' <summary>
        ''' Leaves OutputCanvas, HeaderStyle and TextStyle unset, and both separators keep the
        ''' default Char value. Header and text styling need those set before use.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            myS1MultiDoc.StyleName = S1RenderArea.DecodeString(1481738668, 6L, 4)
        End Sub

        Public Sub New(ByVal objOutputCanvas As S1RenderArea)
            MyBase.New()
            myS1MultiDoc.StyleName = S1RenderArea.DecodeString(1481738664, 5L, 0)

            myS1MultiDoc.OutputCanvas = objOutputCanvas
            ' Rows in FillCells data are split on a line feed unless RowSeparator is changed.
            Me.CellSeparator = ControlChars.Lf
            ' ColumnSeparator is used to join and split headings and to join appended text.
            Me.itsColumnSeparator = "|"c
            Me.itsCurrentColIndex = 0
            Me.itsCurrentRowIndex = 0
            ' Both styles are new children of the document's root style, so they inherit
            ' document-wide settings but stay independent of each other.
            Me.itsHeaderStyle = myS1MultiDoc.OutputCanvas.S1PrintDocument.Style.Children.Add()
            Me.myS1MultiDoc.TextStyle = myS1MultiDoc.OutputCanvas.S1PrintDocument.Style.Children.Add()
        End Sub

#Region "*** Methods ***"

        ''' <summary>
        ''' Returns a RenderText object. Used to set text values to the cells in the grid.
        ''' </summary>
        ''' <param name="Text">Text of the RenderText object to create.</param>
        ''' <returns>RenderText object.</returns>
        Public Function CellText(ByVal Text As String) As RenderObject
            Dim ro As RenderTextBase
            ro = New RenderText(Text)
            ' Replaces whatever the current cell held and does not move the column index.
            Me.Cells(Me.itsCurrentRowIndex, Me.itsCurrentColIndex).RenderObject = TryCast(ro, RenderText)
            Return TryCast(ro, RenderText)
        End Function

        ''' <summary>
        ''' Returns a RenderText object. Used to set text values to the cells in the grid.
        ''' </summary>
        ''' <param name="col">Index of the column in the current row.</param>
        ''' <param name="Text">Text of the RenderText object to create.</param>
        ''' <returns>RenderText object.</returns>
        Public Function CellText(ByVal col As Integer, ByVal Text As String) As RenderObject
            Dim ro As RenderTextBase
            ro = New RenderText(Text)
            ' Uses the current row with an explicit column. The column index is not changed.
            Me.Cells(Me.itsCurrentRowIndex, col).RenderObject = TryCast(ro, RenderText)
            Return TryCast(ro, RenderText)
        End Function

        ''' <summary>
        ''' Places the object passed as parameter in the current cell and moves to the next column.
        ''' </summary>
        ''' <param name="ro">Render object.</param>
        Public Sub AppendCellObject(ByVal ro As RenderObject)
            ' Moves the column on with no upper bound, unlike MoveToNextCell.
            Me.Cells(Me.CurrentRowIndex, Me.CurrentColumnIndex).RenderObject = ro
            Me.CurrentColumnIndex = Me.CurrentColumnIndex + 1
        End Sub

        ''' <summary>
        ''' Adds text to consecutive cells of the current row, starting at the current column.
        ''' </summary>
        ''' <param name="Texts">Texts to be added; each part separated by a vertical bar goes into its own cell.</param>
        ''' <returns>The last RenderText object added.</returns>
        Public Function AppendCellText(ByVal ParamArray Texts() As String) As RenderObject
            Dim testString As String
            Dim tempString2() As String
            Dim i As Integer
            Dim ro As RenderObject

            testString = S1RenderArea.DecodeString(1481736265, 8L, 4)
            ro = Nothing

            For Each testString2 As String In Texts
                If testString <> S1RenderArea.DecodeString(1481736270, 5L, 3) Then
                    testString = testString & CStr(Me.itsColumnSeparator) & testString2
                Else
                    testString = testString2
                End If
            Next

            ' Splits on a literal vertical bar rather than ColumnSeparator, so a bar inside any
            ' text also starts a new cell.
            tempString2 = testString.Split("|"c)

            For i = 0 To tempString2.Length - 1
                ro = New RenderText(tempString2(i), TextStyle)
                ' Padding is decided by the alignment of the cell being filled, before the column
                ' index moves on. Centred and justified cells get none.
                If Me.Cells(Me.CurrentRowIndex, Me.CurrentColumnIndex).CellStyle.TextAlignHorz = AlignHorzEnum.Left Then
                    ro.Style.Padding.Left = S1RenderArea.DecodeString(1481738681, 13L, 0)
                ElseIf Me.Cells(Me.CurrentRowIndex, Me.CurrentColumnIndex).CellStyle.TextAlignHorz = AlignHorzEnum.Right Then
                    ro.Style.Padding.Right = S1RenderArea.DecodeString(1481738680, 13L, 1)
                End If

                Me.Cells(Me.CurrentRowIndex, Me.CurrentColumnIndex).RenderObject = TryCast(ro, RenderText)
                ' Every row touched here may break across pages.
                Me.Rows(Me.CurrentRowIndex).SplitBehavior = SplitBehaviorEnum.SplitIfNeeded
                Me.CurrentColumnIndex = Me.CurrentColumnIndex + 1

            Next
            ' String.Split always returns at least one element, so at least one cell is written
            ' and this never returns Nothing.
            Return TryCast(ro, RenderText)

        End Function

        ''' <summary>
        ''' Set background for the cell.
        ''' </summary>
        ''' <param name="Column">Index of the column.</param>
        ''' <param name="clr">Color of the background.</param>
        Public Sub CellBackColor(ByVal Column As Integer, ByVal clr As System.Drawing.Color)
            Me.Cells(Me.itsCurrentRowIndex, Column).CellStyle.BackColor = clr
        End Sub


        ''' <summary>
        ''' Defines the number of columns spanned by the cell.
        ''' </summary>
        ''' <param name="Column">The number of the column that holds the objects.</param>
        ''' <param name="SpanCount">the span value of the column</param>
        Public Sub CellSpan(ByVal Column As Integer, ByVal SpanCount As Integer)
            Me.Cells(Me.itsCurrentRowIndex, Column).SpanCols = SpanCount
        End Sub

        ''' <summary>
        ''' Sets the text alignment inside of the cell.
        ''' </summary>
        ''' <param name="Column">The column index.</param>
        ''' <param name="Alignment">A value from the AlignHorzEnum enumeration.</param>
        Public Sub CellTextAlignHorz(ByVal Column As Integer, ByVal Alignment As AlignHorzEnum)
            Me.Cells(Me.itsCurrentRowIndex, Column).CellStyle.TextAlignHorz = Alignment
        End Sub
        ''' <summary>
        ''' Sets the word wrapping inside of the cell.
        ''' </summary>
        ''' <param name="Column">The column index.</param>
        ''' <param name="WordWrap">define if the WordWrap is active or not</param>
        Public Sub CellWordWrap(ByVal Column As Integer, ByVal WordWrap As Boolean)
            Me.Cells(Me.itsCurrentRowIndex, Column).CellStyle.WordWrap = WordWrap
        End Sub

        ''' <summary>
        ''' Joins the given format strings and applies them as column formats.
        ''' </summary>
        ''' <param name="args">Column format strings.</param>
        Public Sub ColumnFormats(ByVal ParamArray args() As String)
            Dim columnFormat As String = S1RenderArea.DecodeString(1481736271, 1L, 2)
            For Each s As String In args
                If columnFormat <> S1RenderArea.DecodeString(1481736261, 1L, 8) Then
                    columnFormat = columnFormat & S1RenderArea.DecodeString(1481736346, 13L, 3) & s
                Else
                    columnFormat = s
                End If
            Next s
            ' A call with a single string binds to the String overload directly, so this form runs
            ' only for zero or several arguments or an explicit array.
            ColumnFormats(columnFormat)
        End Sub
        ''' <summary>
        ''' Inserts a header row and sets alignment and width for each column.
        ''' The formats are separated by the column separator. Each format consists of
        ''' alignment characters (&lt; ^ &gt; = for horizontal alignment, + _ for vertical
        ''' alignment, : for rotated text, ~ for no word wrap) and the column width.</summary>
        ''' <param name="ColumnFormat">Column formats separated by the column separator.</param>
        Public Sub ColumnFormats(ByVal ColumnFormat As String)
            Dim cols() As String
            Dim i As Integer
            Dim tempString As String
            Dim columnStyle As Style
            Dim formatChar As Char
            Dim width As String
            Dim isSingleString As Boolean = False

            ' A format keeps its column's place by position. The header row inserted below takes
            ' row 0, and every existing row shifts down by one.
            cols = ColumnFormat.Split(Me.itsColumnSeparator)
            width = S1RenderArea.DecodeString(1481736264, 2L, 5)
            ' Each call inserts another row at the top, so calling ColumnFormats twice leaves two
            ' header rows.
            Me.Rows.Insert(0, 1)
            ' The header row takes HeaderStyle as its parent style. If HeaderStyle is later
            ' replaced with a different Style object, this row keeps the earlier one.
            Me.RowGroups(0, 1).Style.Parents = Me.HeaderStyle
            Me.RowGroups(0, 1).Style.Parents = Me.HeaderStyle

            For i = 0 To cols.Length - 1
                tempString = cols(i)
                columnStyle = Me.Cols(i).Style
                ' Reset for every column, so width characters from one format never carry into the
                ' next.
                width = S1RenderArea.DecodeString(1481736265, 12L, 4)

                ' Characters are read left to right. Any character not listed below is added to
                ' the width text in order, so "^12~" gives centred, no wrap and width characters
                ' "12".
                For Each formatChar In tempString
                    Select Case formatChar
                        Case "<"c
                            columnStyle.TextAlignHorz = AlignHorzEnum.Left

                        Case "^"c
                            columnStyle.TextAlignHorz = AlignHorzEnum.Center

                        Case ">"c
                            columnStyle.TextAlignHorz = AlignHorzEnum.Right

                        Case "="c
                            columnStyle.TextAlignHorz = AlignHorzEnum.Justify

                        Case "+"c
                            columnStyle.TextAlignVert = AlignVertEnum.Center

                        Case "_"c
                            columnStyle.TextAlignVert = AlignVertEnum.Bottom

                        ' Also sets horizontal alignment, so a horizontal character placed later
                        ' in the same format wins.
                        Case ":"c
                            columnStyle.TextAlignHorz = AlignHorzEnum.Center
                            columnStyle.TextAngle = 90

                        Case "~"c
                            columnStyle.WordWrap = False

                        Case "!"c
                            isSingleString = True

                        Case Else
                            width = width & CStr(formatChar)

                    End Select
                Next

                columnStyle.TextAlignVert = AlignVertEnum.Top
                If Not width.EndsWith(S1RenderArea.DecodeString(1481737409, 15L, 2)) Then
                    width = width & S1RenderArea.DecodeString(1481737413, 1L, 6)
                End If
                Me.Cols(i).Width = width
            Next i

        End Sub

        ''' <summary>
        ''' Defines the header (column title) for each column in the row.
        ''' For example, ColumnHeadings("Receipts","Earnings","Student")
        ''' </summary>
        ''' <param name="args">Set of column titles as a string array.</param>
        Public Sub ColumnHeadings(ByVal ParamArray args() As String)
            Dim columnFormat As String = S1RenderArea.DecodeString(1481736265, 6L, 4)
            For Each s As String In args
                ' The joined headings reach the String overload, which splits them again on
                ' ColumnSeparator.
                If columnFormat <> S1RenderArea.DecodeString(1481736265, 12L, 4) Then
                    columnFormat = columnFormat & CStr(Me.itsColumnSeparator) & s
                Else
                    columnFormat = s
                End If
            Next s

            ColumnHeadings(columnFormat)
        End Sub

        ''' <summary>
        ''' Defines the header (column title) for each column in the first row. Each column
        ''' heading is separated by the column separator. For example,
        ''' ColumnHeadings("Receipts|Earnings|Students")
        ''' </summary>
        ''' <param name="ColumnColumnHeadings">A string of column headings separated by the column separator.</param>
        Public Sub ColumnHeadings(ByVal ColumnColumnHeadings As String)

            Dim Headings() As String
            Dim i As Integer
            Dim tempStr As String
            Dim rt As RenderTextBase
            Dim Continuation As Boolean = False

            tempStr = S1RenderArea.DecodeString(1481736261, 5L, 8)
            ' Column widths are computed automatically from content once headings are placed.
            Me.ColumnSizingMode = TableSizingModeEnum.Auto

            ' Split on the same separator used by the ParamArray overload, so both overloads give
            ' the same columns.
            Headings = ColumnColumnHeadings.Split(Me.ColumnSeparator)

            For i = 0 To Headings.Length - 1
                tempStr = Headings(i)
                Continuation = False
                ' A marked heading loses its first two characters and is drawn rotated 90 degrees,
                ' left-aligned and vertically centred.
                If tempStr.StartsWith(S1RenderArea.DecodeString(1481738673, 1L, 6)) Then
                    tempStr = tempStr.Substring(2)
                    Continuation = True
                End If

                rt = New RenderText(tempStr, Me.HeaderStyle)
                ' Unmarked headings sit at the bottom, so headings of different heights line up
                ' over the data.
                Me.Cells(0, i).CellStyle.TextAlignVert = AlignVertEnum.Bottom

                If Continuation Then
                    rt.Style.TextAngle = 90
                    Me.Cells(0, i).CellStyle.TextAlignHorz = AlignHorzEnum.Left
                    Me.Cells(0, i).CellStyle.TextAlignVert = AlignVertEnum.Center
                End If

                ' Only left- or right-aligned headings get padding. Centred and justified headings
                ' get none.
                If Me.Cells(0, i).Style.TextAlignHorz = AlignHorzEnum.Left Then
                    rt.Style.Padding.Left = S1RenderArea.DecodeString(1481738685, 4L, 4)
                ElseIf Me.Cells(0, i).Style.TextAlignHorz = AlignHorzEnum.Right Then
                    rt.Style.Padding.Right = S1RenderArea.DecodeString(1481738681, 1L, 0)
                End If
                Me.Cells(0, i).RenderObject = TryCast(rt, RenderText)
            Next i

            ' The first data row goes directly below the header. The column index is left as it
            ' was.
            Me.itsCurrentRowIndex = 1
        End Sub

        ''' <summary>
        ''' Add text to the cells in the currently active row.
        ''' The row and column pointers are incremented.
        ''' </summary>
        ''' <param name="args"> An array of strings that represent the cell values.</param>
        Public Sub FillCells(ByVal ParamArray args() As String)
            Dim cell As String = S1RenderArea.DecodeString(1481736271, 5L, 2)

            For Each s As String In args
                If cell <> S1RenderArea.DecodeString(1481736264, 3L, 5) Then
                    cell = cell & CStr(Me.itsColumnSeparator) & s
                Else
                    cell = s
                End If
            Next s

            FillCells(cell)
        End Sub

        ''' <summary>
        ''' Add text to the cells in the currently active row.
        ''' The row and column pointers are incremented.
        ''' </summary>
        ''' <param name="Data">Data to be added to the cell. When
        ''' specifying multiple cell values separate each
        ''' value with a vertical bar.</param>
        Public Sub FillCells(ByVal Data As String)
            Dim Lines() As String
            Dim Values() As String
            Dim first As Integer
            Dim k As Integer
            Dim j As Integer
            Dim ro As RenderTextBase

            ' Rows are split on RowSeparator, a line feed by default, while cell values are split
            ' on a literal vertical bar.
            Lines = Data.Split(Me.CellSeparator)

            ' Writing always starts in a new row after the last existing one, not at
            ' CurrentRowIndex.
            first = Me.Rows.Count

            For k = first To first + Lines.Length - 1
                Values = Lines(k - first).Split("|"c)

                ' Columns before CurrentColumnIndex are left untouched. If CurrentColumnIndex is
                ' already at or past the number of values, nothing is written.
                For j = Me.CurrentColumnIndex To Values.Length - 1
                    ro = New RenderText(Values(j), TextStyle)
                    If Me.Cells(k, j).CellStyle.TextAlignHorz = AlignHorzEnum.Left Then
                        ro.Style.Padding.Left = S1RenderArea.DecodeString(1481738687, 2L, 6)
                    ElseIf Me.Cells(k, j).CellStyle.TextAlignHorz = AlignHorzEnum.Right Then
                        ro.Style.Padding.Right = S1RenderArea.DecodeString(1481738681, 6L, 0)
                    End If

                    Me.Cells(k, j).RenderObject = TryCast(ro, RenderText)
                Next

                ' After a completed For loop, j is one past its end value. Starting at column 0
                ' with three values writes cells 0 to 2 and leaves the index at 3.
                Me.CurrentColumnIndex = j
                Me.CurrentRowIndex = k
            Next
        End Sub

        ''' <summary>
        ''' Add a table row to the grid.
        ''' </summary>
        Public Sub InsertRow()
            Dim x As Integer

            ' The new row goes in before the current last row, so that row stays last.
            x = Me.Rows.Count - 1

            Me.Rows.Insert(x, 1)

            Me.Rows(x).SplitBehavior = SplitBehaviorEnum.SplitIfNeeded
            ' Points one past the last existing row, and the next append starts at column 0.
            Me.itsCurrentRowIndex = Me.Rows.Count

            Me.itsCurrentColIndex = 0
        End Sub

        ''' <summary>
        ''' Adds a row after the last one for each line of the data, split on RowSeparator, with the
        ''' line's values, split on the column separator, in its cells.
        ''' </summary>
        Public Sub AddRows(ByVal Data As String)
            For Each line As String In Data.Split(Me.CellSeparator)
                Me.itsCurrentRowIndex = Me.Rows.Count
                Me.Rows.Insert(Me.itsCurrentRowIndex, 1)
                Dim values() As String = line.Split(Me.itsColumnSeparator)
                For j As Integer = 0 To values.Length - 1
                    CellText(j, values(j))
                Next
            Next
        End Sub

        ''' <summary>
        ''' Moves to the next cell to the right of the current cell. Sets the currentColumn
        ''' pointer to the next column unless it already is at or past the last column.
        ''' </summary>
        Public Sub MoveToNextCell()
            ' The index can reach Cols.Count, one past the last column, but never goes beyond it.
            If Me.itsCurrentColIndex >= Me.Cols.Count Then
                Exit Sub
            End If
            Me.itsCurrentColIndex = Me.itsCurrentColIndex + 1
        End Sub

#End Region

#Region "*** Properties ***"
        ''' <summary>
        ''' Gets the column at the specified index.
        ''' </summary>
        Default Public ReadOnly Property Column(ByVal index As Integer) As TableCol
            Get
                Return Me.Cols(index)
            End Get
        End Property
        ''' <summary>
        ''' Character used to separate column headings and format values.
        ''' </summary>
        ''' <value>Character used as column separator.</value>
        ''' <returns>Character used as column separator.</returns>
        Public Property ColumnSeparator() As Char
            Get
                Return Me.itsColumnSeparator
            End Get
            Set(ByVal Value As Char)
                Me.itsColumnSeparator = Value
            End Set
        End Property

        ''' <summary>
        ''' A reference to the TableCell object at the current
        ''' row and column position in the table grid.
        ''' </summary>
        Public ReadOnly Property CurrentCell() As TableCell
            Get
                CurrentCell = Me.Cells(Me.itsCurrentRowIndex, Me.itsCurrentColIndex)
            End Get
        End Property

        ''' <summary>
        ''' Gets the Style object of the cell left of the current column index.
        ''' </summary>
        Public ReadOnly Property CurrentCellStyle() As Style
            Get
                ' Reads the cell before the current column, meant for use right after an append
                ' has moved the index on. At column 0 the index is -1.
                Return Me.Cells(Me.CurrentRowIndex, Me.CurrentColumnIndex - 1).Style
            End Get
        End Property

        ''' <summary>
        ''' Specifies the 0-based index for the current cell to be appended.
        ''' </summary>
        ''' <value>Index to be set for the current column.</value>
        ''' <returns>Index of the current column.</returns>
        Public Property CurrentColumnIndex() As Integer
            Get
                Return Me.itsCurrentColIndex
            End Get
            Set(ByVal Value As Integer)
                Me.itsCurrentColIndex = Value
            End Set
        End Property

        ''' <summary>
        ''' Specifies a reference to the TableRow object at
        ''' the current row in the table grid.
        ''' </summary>
        ''' <value>The current row of the grid.</value>
        ''' <returns>The current row of the grid.</returns>
        Public ReadOnly Property CurrentRow() As TableRow
            Get
                Return Me.Rows(Me.itsCurrentRowIndex)
            End Get
        End Property


        ''' <summary>
        ''' Specifies the 0-based index for the current row of the
        ''' grid to be affected by methods such as AppendCellText,
        ''' FillCells, InsertRow.
        ''' </summary>
        ''' <value>Index of the current row.</value>
        ''' <returns>Index of the current row.</returns>
        Public Property CurrentRowIndex() As Integer
            Get
                Return Me.itsCurrentRowIndex
            End Get
            Set(ByVal Value As Integer)
                Me.itsCurrentRowIndex = Value
            End Set
        End Property

        ''' <summary>
        ''' Character used to separate the rows in the data
        ''' passed to FillCells.
        ''' </summary>
        ''' <value>Row separator.</value>
        ''' <returns>Row separator.</returns>
        Public Property RowSeparator() As Char
            Get
                Return Me.CellSeparator
            End Get
            Set(ByVal Value As Char)
                Me.CellSeparator = Value
            End Set
        End Property

        ''' <summary>
        ''' Gets the number of columns in the grid.
        ''' </summary>
        Public ReadOnly Property CellCount() As Integer
            Get
                Return Me.Cols.Count
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the Style value used for the header row of the grid.
        ''' </summary>
        ''' <value>HeaderStyle's Style value.</value>
        ''' <returns>Style value of the object.</returns>
        Public Property HeaderStyle() As Style
            Get
                Return Me.itsHeaderStyle
            End Get
            Set(ByVal Value As Style)
                Me.itsHeaderStyle = Value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the Style value used for the text of the cells.
        ''' </summary>
        ''' <value>TextStyle's Style value</value>
        ''' <returns>TextStyle's Style value</returns>
        Public Property TextStyle() As Style
            Get
                Return Me.myS1MultiDoc.TextStyle
            End Get
            Set(ByVal Value As Style)
                myS1MultiDoc.TextStyle = Value
            End Set
        End Property
#End Region

#Region "*** Helpers ***"

        Friend Shared Sub RegisterResourceResolver()
            If Not resolverRegistered Then
                ' Checked again inside the lock, so two threads arriving together add the handler
                ' only once. The flag is set first, so a repeat call never adds a second handler.
                SyncLock GetType(S1RenderGrid)
                    If Not resolverRegistered Then
                        resolverRegistered = True
                        ' The handler stays attached to the AppDomain for its lifetime and is
                        ' never removed here.
                        AddHandler AppDomain.CurrentDomain.ResourceResolve, AddressOf clsFonts.ResolveEmbeddedAssembly
                    End If
                End SyncLock
            End If
        End Sub

        Friend Shared Function FormatDateValue(ByVal value As DateTime, ByVal key1 As Char, ByVal key2 As Short) As String
            Return CStr(value)
        End Function

        Friend Shared Sub DisposeListener(Of T0 As TraceListener)(ByVal listener As T0, ByVal key1 As Short, ByVal key2 As Short)
            listener.Dispose()
        End Sub

        Friend Shared Function GetInstalledPrinters(ByVal key1 As Char, ByVal key2 As Integer) As PrinterSettings.StringCollection
            ' Lists printers installed on this machine. The collection is empty when none are
            ' installed.
            Return PrinterSettings.InstalledPrinters
        End Function

        Friend Shared Function ToUnit(ByVal value As Integer, ByVal key1 As Integer, ByVal key2 As Char) As Unit
            Return CType(value, Unit)
        End Function

        Friend Shared Sub SetPrinterName(Of T0 As PrinterSettings, T1 As Class)(ByVal settings As T0, ByVal name As T1, ByVal key1 As Char, ByVal key2 As Integer)
            ' DirectCast throws InvalidCastException when name is not a String. Nothing passes
            ' through.
            settings.PrinterName = DirectCast(CObj(name), String)
        End Sub

        Friend Shared Sub SetCellRenderObject(Of T0 As TableCell, T1 As RenderObject)(ByVal cell As T0, ByVal renderObject As T1, ByVal key1 As Short, ByVal key2 As Char)
            cell.RenderObject = renderObject
        End Sub

        Friend Shared Function GetCursor(ByVal value As Integer, ByVal key As Char) As System.Windows.Forms.Cursor
            ' (value Xor character code of key) minus 46 picks the cursor. For example, 44 with
            ' ChrW(3) gives 47, minus 46 is 1, which is IBeam. Any result other than 0, 1 or 2
            ' returns Nothing, which callers must handle.
            Select Case (value Xor AscW(key)) - 46
                Case 0
                    Return System.Windows.Forms.Cursors.Default
                Case 1
                    Return System.Windows.Forms.Cursors.IBeam
                Case 2
                    Return System.Windows.Forms.Cursors.WaitCursor
                Case Else
                    Return Nothing
            End Select
        End Function

        Friend Shared Sub SetControlLocation(Of T0 As System.Windows.Forms.Control)(ByVal control As T0, ByVal location As System.Drawing.Point, ByVal key1 As Short, ByVal key2 As Short)
            control.Location = location
        End Sub

        Friend Shared Sub SetControlName(Of T0 As System.Windows.Forms.Control, T1 As Class)(ByVal control As T0, ByVal name As T1, ByVal key1 As Short, ByVal key2 As Integer)
            ' Same rule as SetPrinterName: name must be a String or Nothing.
            control.Name = DirectCast(CObj(name), String)
        End Sub

        Friend Shared Sub SetTextBoxMultiline(Of T0 As System.Windows.Forms.TextBox)(ByVal textBox As T0, ByVal value As Boolean, ByVal key1 As Short, ByVal key2 As Char)
            ' Same Xor pattern with an offset of 67. A result of 0 sets AcceptsReturn and 1 sets
            ' Multiline. Any other result changes nothing.
            Select Case (key1 Xor AscW(key2)) - 67
                Case 0
                    textBox.AcceptsReturn = value
                Case 1
                    textBox.Multiline = value
            End Select
        End Sub

        Friend Shared Function GetTypographicFormat(ByVal value As Integer, ByVal key As Short) As System.Drawing.StringFormat
            Return System.Drawing.StringFormat.GenericTypographic
        End Function

        Friend Shared Function GetPrintOptions(Of T0 As C1.Win.C1Preview.C1PreviewPane)(ByVal pane As T0, ByVal key1 As Char, ByVal key2 As Short) As C1PrintOptions
            Return pane.PrintOptions
        End Function

        Friend Shared Function GetTextSearchPanel(Of T0 As C1.Win.C1Preview.C1PrintPreviewControl)(ByVal previewControl As T0, ByVal key1 As Integer, ByVal key2 As Integer) As C1.Win.C1Preview.C1PreviewTextSearchPanel
            Return previewControl.PreviewTextSearchPanel
        End Function

        Friend Shared Sub SetVisible(Of T0 As System.Windows.Forms.Control)(ByVal control As T0, ByVal value As Boolean, ByVal key1 As Integer, ByVal key2 As Char)
            control.Visible = value
        End Sub

        Friend Shared Function GetTextBoxText(Of T0 As System.Windows.Forms.TextBox)(ByVal textBox As T0, ByVal key1 As Short, ByVal key2 As Char) As String
            Return textBox.Text
        End Function

        Friend Shared Function GetPreviewDocument(Of T0 As C1.Win.C1Preview.C1PrintPreviewControl)(ByVal previewControl As T0, ByVal key1 As Short, ByVal key2 As Char) As Object
            Return previewControl.Document
        End Function

#End Region

        ''' <summary>
        ''' Holds references only. The constructor creates no controls, so every field is Nothing
        ''' until assigned.
        ''' </summary>
        Friend NotInheritable Class DialogControls
            Friend Components As System.ComponentModel.IContainer
            Friend ButtonPanel As System.Windows.Forms.Panel
            Friend InputTextBox As System.Windows.Forms.TextBox
            Friend FirstLabel As System.Windows.Forms.Label
            Friend SecondLabel As System.Windows.Forms.Label
            Friend OkButton As System.Windows.Forms.Button
            Friend CancelButton As System.Windows.Forms.Button

            Friend Sub New()
            End Sub
        End Class

    End Class

End Namespace

' Converts source lines into styled render objects for a print preview. RenderElement is the
' per-line entry point: it wraps the line, may hold it in state.Entries while a multi-line block
' stays open, finds the line's outline node by page number, tokenizes it through
' OutlineWriter2.WriteEntry into an item list, then walks that list and picks a style for each
' item kind. FlushEntries replays held lines back through RenderElement with isFlushing set, so a
' replayed line is never held again. ProcessCaption and TryExtractValue build state.Caption across
' successive lines. Option Compare Text makes every = and <> string test in this file
' case-insensitive.
Option Compare Text

Namespace PrintPreview
    ''' <summary>
    ''' Holds all per-document rendering state in the state structure plus a few fields, so one
    ''' instance is expected to render the lines of one document in order; the shared formatter
    ''' keeps tokenizer state between calls.
    ''' </summary>
    Friend NotInheritable Class PagePreviewRenderer
        Inherits OutlineRenderer
        Implements IDisposable

#Region "Variables"
        ''' <summary>
        ''' Set to False by the constructor and not changed by any code in this class.
        ''' </summary>
        Private isNewReport As Boolean
        Private sortedItems As SortedList
        ''' <summary>
        ''' One-based column of the first character on the current line that differs from the indent
        ''' character; indentCount - 1 is the number of leading indent characters.
        ''' </summary>
        Private indentCount As Integer
        Private indexBuilder As PrintIndexBuilder
        ''' <summary>
        ''' Tokenizer shared across all lines rendered normally; buffered blocks use a fresh
        ''' OutlineWriter2 so this one's state is not disturbed.
        ''' </summary>
        Private formatter As OutlineWriter2
        ''' <summary>
        ''' Previous item seen in the render loop; reset to Nothing at the start of each line's walk
        ''' and read by the TypeName case.
        ''' </summary>
        Private lastElement As CodeExtractor.CodeElement2
        Private session As ParseSession
        Private disposed As Boolean
        ''' <summary>
        ''' Carries the entry buffer, caption, current style, outline node, page-index list and
        ''' target area that RenderElement and its helpers share.
        ''' </summary>
        Private state As VSNETcodePrint2010.ColorEventArgs.RenderState
#End Region

        ''' <summary>
        ''' The ByRef parameters are only read here, so callers see no change to their variables.
        ''' </summary>
        Friend Sub New(layout As ResourceLookup, ByRef sourceCode As S1PrintPreviewControl.S1RenderSourceCode, ByRef items As SortedList, ByRef builder As PrintIndexBuilder, ByRef area As S1PrintPreviewControl.S1RenderArea, ByRef outlines As SortedList)
            MyBase.New(sourceCode, layout)
            With Me
                ' Entries must exist before the first RenderElement call, because both buffering
                ' branches append to it without a null check.
                .state.Entries = New ArrayList
                .state.Lines = New ArrayList
            End With
            sortedItems = New SortedList
            Me.state.Layout = layout
            Me.state.SourceCode = sourceCode
            sortedItems = items
            indexBuilder = builder
            Me.state.Area = area
            Me.state.SortedIndex = outlines
            isNewReport = False
            ' Starting with IsEnabled False means the first line is held only if it matches the
            ' opening pattern itself.
            Me.state.IsEnabled = False
            formatter = New OutlineWriter2
            session = New ParseSession
        End Sub

        ''' <summary>
        ''' Returns True and sets e to the text after a separator, or returns False and leaves e as
        ''' it was. The depth count runs on the raw input c, while the separator search runs on
        ''' cleaned, the copy after four replacement passes. Depth is counted only when c matches
        ''' the pattern; otherwise depth stays 0 and that test passes.
        ''' </summary>
        Private Function TryExtractValue(c As String, ByRef e As String) As Boolean
            Dim result As Boolean
            Dim chars As Char()
            Dim index, depth, position, last As Integer
            Dim cleaned As String = TextHelpers.ReplaceText(Of String, String, String)(TextHelpers.ReplaceText(Of String, String, String)(TextHelpers.ReplaceText(Of String, String, String)(TextHelpers.ReplaceText(Of String, String, String)(c, OutlinePrinter.DecodeString(7, c, 2027932063), ResourceLookup.GetText(Nothing, Nothing, 1348464060, 8), "M"c, "1"c), Tokenizer.ReadTableString(6, 8849777, c, 5), ResourceLookup.GetText(Nothing, Nothing, 1348464048, 4), ChrW(&H33F), ChrW(&H313)), OutlinePrinter.DecodeString(1, Nothing, 2027932065), ResourceLookup.GetText(Nothing, Nothing, 1348464055, 3), "ρ"c, "ν"c), OutlinePrinter.DecodeString(4, Nothing, 2027931958), ResourceLookup.GetText(Nothing, Nothing, 1348464060, 8), "ʃ"c, ChrW(&H2FF))
            chars = CharBuffer.ToChars(Of String)(c, 178, 159)
            depth = 0
            result = True
            ' Each character equal to the first lookup string adds one to depth and each equal to
            ' the second subtracts one; for example two openers and one closer leave depth 1 and
            ' the function returns False.
            If TraceLogger2.MatchText(Of String, String)(c, StringDecryptor.LookupString(6, GetType(CodeExtractor.StateEntry), 272579187), 809, 837) Then
                last = chars.Length - 1
                For index = 0 To last
                    If PreviewPresenter.CompareStrings(Of String, String)(TraceLogger.ConvertToString(chars(index), 622, "ɝ"c), TokenParser.DecodeCachedString(3, 667825108, Nothing), True, 874, 809) = 0 Then
                        depth += 1
                    ElseIf PreviewPresenter.CompareStrings(Of String, String)(TraceLogger.ConvertToString(chars(index), 843, ChrW(&H378)), PreviewPresenter.LookupString(1270822055, 7, ChrW(&H94)), True, 174, 237) = 0 Then
                        depth -= 1
                    End If
                Next
            End If
            If depth <> 0 Then
                Return False
            End If
            ' The separator must sit at index 1 or later; a match at index 0 fails the same way as
            ' no match.
            position = ParseSession.FindIndex(Of String, String)(cleaned, PreviewPresenter.LookupString(1270822050, 2, ChrW(&H8E)), 488, 436)
            If position > 0 Then
                ' For a cleaned length of 10 and position 4, e becomes the last 5 characters; with
                ' position 9 nothing follows the separator, so e gets the resource text instead.
                If position + 1 < cleaned.Length Then
                    e = cleaned.Substring(position + 1)
                Else
                    e = ResourceLookup.GetText(Nothing, Nothing, 1348464060, 8)
                End If
            Else
                result = False
            End If
            Return result
        End Function

        ''' <summary>
        ''' Empties the held-line buffer. Lines are replayed only when isFinal is True; otherwise
        ''' they are discarded unrendered. colorKind is cleared whenever any entries were present,
        ''' so a pending colour mark is not applied again later.
        ''' </summary>
        Private Sub FlushEntries(forceNew As Boolean, ByRef entries As ArrayList, ByRef colorKind As CodeExtractor.ColorItemKind, isFinal As Boolean)
            Dim errorContext As String = ResourceLookup.GetText(Nothing, Nothing, 1348464060, 8)
            Try
                CodeExtractor.Logger.Write(OutlinePrinter.DecodeString(8, Nothing, 2027932192), SourceCodeRenderer.LookupString(1345251905, 8L, 6), ResourceLookup.GetText(Nothing, Nothing, 1348464050, 6))
                Dim flushing As Boolean = True
                Dim skipOutline As Boolean = False
                Dim inString As Boolean = False
                Dim inComment As Boolean = False
                Dim text As String = ResourceLookup.GetText(Nothing, Nothing, 1348464050, 6)
                ' Each replayed line temporarily sets CodeExtractor.PageCount to its own stored
                ' page number; the saved value is restored after the loop so the caller's page
                ' count survives the replay.
                Dim savedPageCount As Integer = CodeExtractor.PageCount
                If isFinal Then
                    For index As Integer = 0 To CodeTreeForm.GetListCount(Of ArrayList)(entries, 119, 16) - 1
                        ' Each stored entry is split on a lookup separator: field 0 is the page
                        ' number, field 1 the element kind, field 2 the token kind, and field 3
                        ' the text, which gets a lookup string appended.
                        Dim parts As String() = TraceLogger.SplitText(Of String, String)(My.MyApplication.ToStringValue(Of Object)(SplashForm.GetListItem(Of ArrayList)(entries, index, 348, "œ"c), 837, 846), OutlinePrinter.DecodeString(3, Nothing, 2027932067), -1, CompareMethod.Text, 761, 653)
                        Dim element As EnvDTE.vsCMElement = CType(PreviewForm.ParseInteger(Of String)(parts(1), "å"c, 168), EnvDTE.vsCMElement)
                        Dim kind As TokenParser.KeyBeta = CType(PreviewForm.ParseInteger(Of String)(parts(2), "Ș"c, 597), TokenParser.KeyBeta)
                        text = PrintOptionsForm.JoinStrings(Of String, String)(parts(3), OutlinePrinter.DecodeString(0, Nothing, 2027932064), ChrW(&H311), 865)
                        Dim pageNumber As Integer = PreviewForm.ParseInteger(Of String)(parts(0), "ň"c, 261)
                        CodeExtractor.PageCount = pageNumber
                        ' isFlushing is True here, so RenderElement skips its buffering branch and
                        ' renders the line directly, which also prevents recursion back into
                        ' FlushEntries.
                        RenderElement(kind, pageNumber, text, element, ResourceLookup.GetText(Nothing, Nothing, 1348464060, 8), inComment, inString, skipOutline, flushing, True, colorKind, isFinal)
                    Next
                End If
                CodeExtractor.PageCount = savedPageCount
                If entries.Count > 0 Then
                    colorKind = CodeExtractor.ColorItemKind.None
                End If
                entries.Clear()
            Catch ex As Exception
                CodeExtractor.ShowError(ex, errorContext)
            End Try
        End Sub

        ''' <summary>
        ''' Updates state.Caption from one line's text, either accumulating text across lines or
        ''' resetting the caption once a complete value can be extracted. The incoming text is first
        ''' normalized through a separator table, three replacements and NormalizeText.
        ''' </summary>
        Private Sub ProcessCaption(captionText As String)
            Dim e As String = ResourceLookup.GetText(Nothing, Nothing, 1348464055, 3)
            captionText = PageBuilder.NormalizeText(Of String)(TextHelpers.ReplaceText(Of String, String, String)(TextHelpers.ReplaceText(Of String, String, String)(TextHelpers.ReplaceText(Of String, String, String)(PreviewPresenter.CharTable(Of String)(captionText, CodeExtractor.Separators, 537, "ȳ"c), OutlinePrinter.DecodeString(3, captionText, 2027932059), ResourceLookup.GetText(Nothing, Nothing, 1348464049, 5), "ϑ"c, "έ"c), ResourceLookup.GetText(Nothing, Nothing, 1348463972, 5), ResourceLookup.GetText(Nothing, Nothing, 1348464054, 2), "Ǖ"c, "Ʃ"c), Tokenizer.ReadTableString(17, 8849782, Nothing, 2), ResourceLookup.GetText(Nothing, Nothing, 1348464049, 5), "N"c, "2"c), 859, 856)
            ' While the caption equals its reset value, only a line matching the start pattern
            ' begins a new caption; any other line leaves the caption untouched and returns.
            If PreviewPresenter.CompareStrings(Of String, String)(state.Caption, ResourceLookup.GetText(Nothing, Nothing, 1348464052, 0), True, 742, 677) = 0 Then
                If TraceLogger2.MatchText(Of String, String)(captionText, TokenParser.DecodeCachedString(4, 667824874, Nothing), 84, 56) Then
                    state.Caption = captionText
                End If
                Return
            End If
            ' With And, TryExtractValue is always called even when the pattern test fails, so e
            ' may be overwritten on this line.
            If TryExtractValue(state.Caption, e) And TraceLogger2.MatchText(Of String, String)(captionText, ResourceLookup.GetText(Nothing, Nothing, 1348464029, 0), 286, 370) Then
                state.Caption = ResourceLookup.GetText(Nothing, Nothing, 1348464051, 7)
            ElseIf PreviewPresenter.CompareStrings(Of String, String)(captionText, ResourceLookup.GetText(Nothing, Nothing, 1348464049, 5), True, 33, 98) <> 0 Then
                ' When the accumulated caption cannot yet be split, the new text is appended and
                ' the caption keeps growing across calls; once it can be split and e equals the
                ' lookup value, a tab-size run of a lookup string is drawn in the current style
                ' and the caption is reset.
                If TryExtractValue(state.Caption, e) Then
                    If PreviewPresenter.CompareStrings(Of String, String)(e, ResourceLookup.GetText(Nothing, Nothing, 1348464054, 2), True, 666, 729) = 0 Then
                        CreateRenderObject(TextUtilities.RepeatString(Of String)(CodeExtractor.Provider.GetTabSize(), OutlinePrinter.DecodeString(7, Nothing, 2027932063), "ő"c, 375), state.CurrentStyle)
                        state.Caption = ResourceLookup.GetText(Nothing, Nothing, 1348464053, 1)
                    End If
                Else
                    state.Caption = state.Caption & captionText
                End If
            End If
            ' String.EndsWith is culture-sensitive and case-sensitive; Option Compare Text does
            ' not apply to it. Any line ending with the marker resets the caption, whatever
            ' happened above.
            If captionText.EndsWith(StringDecryptor.LookupString(0, GetType(CodeExtractor.PreviewMode), 272579087)) Then
                state.Caption = ResourceLookup.GetText(Nothing, Nothing, 1348464054, 2)
            End If
        End Sub

        ''' <summary>
        ''' Renders one source line. Lines matching the opening pattern, and every line while
        ''' state.IsEnabled is set, are held in state.Entries instead; a non-matching line first
        ''' flushes what is held. Otherwise the line is tokenized into items and each item becomes a
        ''' render object whose style depends on its kind.
        ''' </summary>
        Friend Sub RenderElement(kind As TokenParser.KeyBeta, pageNumber As Integer, text As String, element As EnvDTE.vsCMElement, context As String, ByRef inComment As Boolean, ByRef inString As Boolean, skipOutline As Boolean, isFlushing As Boolean, forceNew As Boolean, ByRef colorKind As CodeExtractor.ColorItemKind, isFinal As Boolean)
            ' errorContext is reassigned as processing advances, so ShowError reports the stage
            ' that was reached when an exception occurred.
            Dim errorContext As String = ResourceLookup.GetText(Nothing, Nothing, 1348464048, 4)
            Try
                CodeExtractor.Logger.Write(OutlinePrinter.DecodeString(8, text, 2027932192), TokenParser.DecodeCachedString(7, 667824479, Nothing), ResourceLookup.GetText(Nothing, Nothing, 1348464053, 1))
                ' Filled by WriteEntry and then walked with GetRenderItem; the walk relies on each
                ' call moving index forward from -1.
                Dim items As New ArrayList
                Dim banner As String = ResourceLookup.GetText(Nothing, Nothing, 1348464054, 2)
                Dim created As Object = Nothing
                Dim line As String = ResourceLookup.GetText(Nothing, Nothing, 1348464052, 0)
                Dim trimmed As String = ResourceLookup.GetText(Nothing, Nothing, 1348464048, 4)
                Dim item As CodeExtractor.CodeElement2 = Nothing
                Dim index As Integer
                Dim chars As Char()
                Dim position As Integer
                ' When CodeExtractor.IsCancelled is set, nothing is rendered and no state changes
                ' beyond Initialize.
                Initialize()
                If CodeExtractor.IsCancelled Then
                    Return
                End If
                ' Wrapping happens before any test, so buffering, the indent count and tokenizing
                ' all see the wrapped line rather than the raw text.
                line = CodeExtractor.WrapText(text, CodeExtractor.Provider.GetMaxLineLength(), TokenParser.KeyBeta.PlainText)
                state.CurrentStyle = GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.TOKEN_VISIBLE_WHITESPACE)

                ' isFlushing is True only for lines replayed by FlushEntries.
                If Not isFlushing Then
                    trimmed = MainForm2.TrimText(Of String)(line, "Ú"c, 245)
                    ' Once buffering has started, every following line is buffered until the
                    ' re-parse of the buffered block leaves no comment open.
                    If state.IsEnabled OrElse TraceLogger2.MatchText(Of String, String)(trimmed, SourceCodeRenderer.LookupString(1345251928, 0L, 3), 505, 405) Then
                        ' Each held line is stored as one joined string of seven fields: padded
                        ' page number, padded element, padded token kind, the context and the
                        ' wrapped line, with lookup strings in between.
                        Dim parts(6) As String
                        parts(0) = ProjectItemPrinter.PadText(pageNumber, "ǃ"c, 455)
                        parts(1) = OutlinePrinter.DecodeString(0, text, 2027932064)
                        parts(2) = ProjectItemPrinter.PadText(CInt(element), "Ĉ"c, 268)
                        parts(3) = OutlinePrinter.DecodeString(8, text, 2027932072)
                        parts(4) = ProjectItemPrinter.PadText(CInt(kind), "Τ"c, 928)
                        parts(5) = OutlinePrinter.DecodeString(7, context, 2027932071)
                        parts(6) = line
                        TextUtilities.AddToListIndex(Of ArrayList, Object)(state.Entries, TraceLogger2.JoinLines(parts, 455, "Ə"c), ChrW(&H95), 199)
                        trimmed = ResourceLookup.GetText(Nothing, Nothing, 1348464053, 1)
                        ' The whole held block is rebuilt by joining field 3 of every entry, so
                        ' the re-parse sees all buffered lines together.
                        Dim last As Integer = CodeTreeForm.GetListCount(Of ArrayList)(state.Entries, 175, 200) - 1
                        For entryIndex As Integer = 0 To last
                            Dim fields As String() = TraceLogger.SplitText(Of String, String)(My.MyApplication.ToStringValue(Of Object)(SplashForm.GetListItem(Of ArrayList)(state.Entries, entryIndex, 1001, "Ϧ"c), 574, 565), OutlinePrinter.DecodeString(8, text, 2027932072), -1, CompareMethod.Text, 93, 41)
                            trimmed = JoinStrings(Of String, String, String)(trimmed, fields(3), OutlinePrinter.DecodeString(2, Nothing, 2027932066), 546, "ȡ"c)
                        Next
                        chars = CharBuffer.ToChars(Of String)(trimmed, 272, 317)
                        position = 0
                        ' A fresh parser keeps the shared formatter's state intact; its items are
                        ' discarded on return, and only IsActive is kept to decide whether
                        ' buffering continues.
                        Dim parser As New OutlineWriter2
                        parser.WriteEntry(kind, chars, position, items, inComment, inString, element, forceNew, state.OutlineNode, VSNETcodePrint2010.ColorEventArgs.GetIndentLevel(Of S1PrintPreviewControl.S1RenderSourceCode)(state.SourceCode, 96, 107), OutlineWriter2.GetIndentSize(Of S1PrintPreviewControl.S1RenderSourceCode)(state.SourceCode, "y"c, 13))
                        state.IsEnabled = parser.IsActive()
                        Return
                    ElseIf TraceLogger2.MatchText(Of String, String)(trimmed, SourceCodeRenderer.LookupString(1345251393, 7L, 5), 401, 509) Then
                        Dim parts(6) As String
                        parts(0) = ProjectItemPrinter.PadText(pageNumber, "Α"c, 917)
                        parts(1) = OutlinePrinter.DecodeString(4, Nothing, 2027932068)
                        parts(2) = ProjectItemPrinter.PadText(CInt(element), "Ȑ"c, 532)
                        parts(3) = OutlinePrinter.DecodeString(0, text, 2027932064)
                        parts(4) = ProjectItemPrinter.PadText(CInt(kind), "ˈ"c, 716)
                        parts(5) = OutlinePrinter.DecodeString(2, Nothing, 2027932066)
                        parts(6) = line
                        TextUtilities.AddToListIndex(Of ArrayList, Object)(state.Entries, TraceLogger2.JoinLines(parts, 326, "Ď"c), "Í"c, 159)
                        Return
                    End If
                    ' Reached for a line that matches neither pattern; held lines are rendered (if
                    ' isFinal) before this one.
                    FlushEntries(forceNew, state.Entries, colorKind, isFinal)
                End If

                state.IsEnabled = False
                indentCount = 1
                ' And evaluates both sides, so the slice is taken even for an empty line. For a
                ' line with three leading indent characters, the loop stops with indentCount 4.
                Do While PreviewPresenter.CompareStrings(Of String, String)(TextUtilities.SliceText(Of String)(line, indentCount, 1, 604, "ȥ"c), OutlinePrinter.DecodeString(8, context, 2027932048), True, 500, 439) = 0 And MainForm2.GetLength(Of String)(line, 790, 875) > 0
                    indentCount += 1
                Loop

                ' The outline node is looked up by page number in state.SortedIndex; a missing
                ' index or missing key both give Nothing.
                If state.SortedIndex Is Nothing Then
                    state.OutlineNode = Nothing
                ElseIf OutlineBuilder.ContainsSortedKey(Of SortedList, Object)(state.SortedIndex, pageNumber, 532, 600) Then
                    state.OutlineNode = TryCast(ConfigReader.LookupSortedValue(Of Object, SortedList)(state.SortedIndex, pageNumber, ChrW(&H99), "ò"c), OutlinesSupport.Outline)
                Else
                    state.OutlineNode = Nothing
                End If

                Dim normalized As String = TextHelpers.ReplaceText(Of String, String, String)(line, OutlinePrinter.DecodeString(8, Nothing, 2027932048), ResourceLookup.GetText(Nothing, Nothing, 1348464053, 1), "Ǿ"c, "Ƃ"c)
                Dim firstKey As String = ResourceLookup.GetText(Nothing, Nothing, 1348464460, 8)
                Dim hasFirst As Boolean = CodeExtractor.ContainsText(normalized, firstKey)
                Dim secondKey As String = CodeTreeForm.ReadCachedText(2, 1926742980, ChrW(&H83))
                ' hasSecond is true if either of the first two keys occurs; the outline is
                ' processed only when none of the three keys appears and skipOutline is False.
                Dim hasSecond As Boolean = hasFirst Or CodeExtractor.ContainsText(normalized, secondKey)
                Dim thirdKey As String = StringDecryptor.LookupString(6, GetType(CodeExtractor.MarkerKind), 272576662)
                If Not (hasSecond Or CodeExtractor.ContainsText(normalized, thirdKey)) Then
                    If Not skipOutline Then
                        ProcessOutline(state.OutlineNode, True)
                    End If
                End If

                ' A pending colour mark is drawn once with this line's indent and then cleared, so
                ' it applies to one line only.
                If colorKind <> CodeExtractor.ColorItemKind.None Then
                    PrintPageOutline(colorKind, indentCount, state.OutlineNode)
                    colorKind = CodeExtractor.ColorItemKind.None
                End If

                ' A printable outline either has its banner drawn in place of the line, or, when
                ' the banner matches the pattern, keeps the line, appends a lookup string to it
                ' and tokenizes it as usual.
                If IsOutlinePrintable(state.OutlineNode) Then
                    banner = state.OutlineNode.BannerText
                    If TraceLogger2.MatchText(Of String, String)(banner, SourceCodeRenderer.LookupString(1345251957, 7L, 0), 210, 185) Then
                        line = PrintOptionsForm.JoinStrings(Of String, String)(line, ResourceLookup.GetText(Nothing, Nothing, 1348464319, 2), ChrW(&H13), 99)
                        chars = CharBuffer.ToChars(Of String)(line, 942, 899)
                        position = 0
                        formatter.WriteEntry(kind, chars, position, items, inComment, inString, element, forceNew, state.OutlineNode, VSNETcodePrint2010.ColorEventArgs.GetIndentLevel(Of S1PrintPreviewControl.S1RenderSourceCode)(state.SourceCode, 577, 586), OutlineWriter2.GetIndentSize(Of S1PrintPreviewControl.S1RenderSourceCode)(state.SourceCode, "ϡ"c, 917))
                    Else
                        ' The banner replaces the line and is padded to the line's indent. It
                        ' becomes a single Heading item, so the original text is not parsed.
                        If indentCount > 1 Then
                            ' With indentCount 5, the banner gets a four-unit pad from PadText, so
                            ' it lines up with the original text.
                            line = PrintOptionsForm.JoinStrings(Of String, String)(ProjectItemPrinter.PadText(indentCount - 1, "ǅ"c, 448), banner, "m"c, 29)
                        Else
                            line = banner
                        End If
                        item.Text = line
                        item.Kind = CodeExtractor.CodeItemKind.Heading
                        item.ContinuesComment = False
                        item.InComment = False
                        TextUtilities.AddToListIndex(Of ArrayList, Object)(items, item, "F"c, 20)
                        ' TrimList runs on a list that holds only the Heading item just added.
                        OutlineRenderer.TrimList(Of ArrayList)(items, "C"c, 107)
                    End If
                Else
                    ' Lines with no printable outline are tokenized directly by the shared
                    ' formatter.
                    chars = CharBuffer.ToChars(Of String)(line, 653, 672)
                    position = 0
                    formatter.WriteEntry(kind, chars, position, items, inComment, inString, element, forceNew, state.OutlineNode, VSNETcodePrint2010.ColorEventArgs.GetIndentLevel(Of S1PrintPreviewControl.S1RenderSourceCode)(state.SourceCode, 520, 515), OutlineWriter2.GetIndentSize(Of S1PrintPreviewControl.S1RenderSourceCode)(state.SourceCode, "ɫ"c, 543))
                End If

                ' When the router is inactive, a line whose first item is a Comment is
                ' not drawn at all.
                If Not CodeExtractor.Provider.Router.IsActive Then
                    ' Do...Loop While fetches at least one item, then skips leading Whitespace
                    ' items to find the first item with content.
                    index = -1
                    Do
                        item = GetRenderItem(items, index)
                    Loop While item.Kind = CodeExtractor.CodeItemKind.Whitespace
                    If item.Kind = CodeExtractor.CodeItemKind.Comment Then
                        Return
                    End If
                End If

                ' items were already built, so this replacement affects only the text passed to
                ' ProcessCaption.
                If OutlinePrinter.CountChars(Of String)(line, 689, 657) = 0 Then
                    line = OutlinePrinter.DecodeString(0, context, 2027932064)
                End If
                index = -1
                lastElement = Nothing
                ProcessCaption(line)
                errorContext = OutlinePrinter.DecodeString(8, Nothing, 2027932308)
                item = GetRenderItem(items, index)
                state.CurrentStyle = GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.TOKEN_VISIBLE_WHITESPACE)

                ' This loop has no exit condition. It ends only at a NewLine, LineContinuation or
                ' EndOfText item, or on an exception, so every item list must end with one of these.
                Do
                    ' Items that continue a comment are not drawn; they only keep inComment set.
                    ' They still become lastElement below.
                    If item.ContinuesComment Then
                        inComment = True
                    Else
                        inComment = item.InComment
                        Select Case item.Kind
                            ' Only NewLine also closes the outline with RenderOutline; EndOfText
                            ' and LineContinuation return without it.
                            Case CodeExtractor.CodeItemKind.EndOfText, CodeExtractor.CodeItemKind.NewLine, CodeExtractor.CodeItemKind.LineContinuation
                                If item.Kind = CodeExtractor.CodeItemKind.NewLine Then
                                    RenderOutline(state.OutlineNode)
                                End If
                                Return

                            Case CodeExtractor.CodeItemKind.Heading
                                state.CurrentStyle = GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.TOKEN_OUTLINES)
                                created = CreateRenderObject(item.Text, state.CurrentStyle)

                            ' The first item is drawn in TOKEN_PREPROCESSOR_KEYWORD and the rest of the line in
                            ' TOKEN_TEXT, up to the end marker. The outer loop then moves past that
                            ' marker without acting on it.
                            Case CodeExtractor.CodeItemKind.Preprocessor
                                state.CurrentStyle = GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.TOKEN_PREPROCESSOR_KEYWORD)
                                created = CreateRenderObject(item.Text, state.CurrentStyle)
                                state.CurrentStyle = GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.TOKEN_TEXT)
                                item = GetRenderItem(items, index)
                                Do While Not (item.Kind = CodeExtractor.CodeItemKind.NewLine Or item.Kind = CodeExtractor.CodeItemKind.LineContinuation Or item.Kind = CodeExtractor.CodeItemKind.EndOfText)
                                    created = CreateRenderObject(item.Text, state.CurrentStyle)
                                    item = GetRenderItem(items, index)
                                Loop
                                ' RenderOutline runs here for any end marker, including EndOfText
                                ' and LineContinuation.
                                RenderOutline(state.OutlineNode)

                            Case CodeExtractor.CodeItemKind.Whitespace
                                ' Whitespace takes whatever style the previous item left in
                                ' state.CurrentStyle, so spaces inside a comment or string share
                                ' its style.
                                created = CreateRenderObject(item.Text, state.CurrentStyle)

                            Case CodeExtractor.CodeItemKind.Keyword
                                state.CurrentStyle = GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.TOKEN_PREPROCESSOR_KEYWORD)
                                created = CreateRenderObject(item.Text, state.CurrentStyle)

                            Case CodeExtractor.CodeItemKind.Comment
                                Dim commentText As String = ResourceLookup.GetText(Nothing, Nothing, 1348464048, 4)
                                ' Outside the final pass, commentText stays at the resource value,
                                ' so the page-break tests below check that value rather than the
                                ' comment itself.
                                If isFinal Then
                                    commentText = item.Text
                                    commentText = Tokenizer.ReplaceText(Of String, String, String)(commentText, OutlinePrinter.DecodeString(4, Nothing, 2027932060), ResourceLookup.GetText(Nothing, Nothing, 1348464049, 5), 1, -1, CompareMethod.Text, 255, 183)
                                End If
                                Dim breakKey1 As String = ResourceLookup.GetText(Nothing, Nothing, 1348464454, 2)
                                Dim hasBreak1 As Boolean = CodeExtractor.ContainsText(commentText, breakKey1)
                                Dim breakKey2 As String = CodeTreeForm.ReadCachedText(8, 1926742990, " "c)
                                Dim hasBreak2 As Boolean = hasBreak1 Or CodeExtractor.ContainsText(commentText, breakKey2)
                                Dim breakKey3 As String = StringDecryptor.LookupString(5, GetType(OutlineWriter2), 272576661)
                                ' Finding any of the three break keys starts a new page and
                                ' reprocesses the outline before the comment is drawn.
                                If hasBreak2 Or CodeExtractor.ContainsText(commentText, breakKey3) Then
                                    ParseSession.PrintPage(Of S1PrintPreviewControl.S1RenderSourceCode)(state.SourceCode, 727, 672)
                                    ProcessOutline(state.OutlineNode, True)
                                End If
                                state.CurrentStyle = GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.TOKEN_COMMENT)
                                ' Comments are drawn one render object per character, except a
                                ' comment whose text equals the lookup value, which draws nothing.
                                If PreviewPresenter.CompareStrings(Of String, String)(item.Text, ResourceLookup.GetText(Nothing, Nothing, 1348464055, 3), True, 71, 4) <> 0 Then
                                    Dim commentChars As Char() = CharBuffer.ToChars(Of String)(item.Text, 150, 187)
                                    Dim lastChar As Integer = commentChars.Length - 1
                                    For charIndex As Integer = 0 To lastChar
                                        created = CreateRenderObject(TraceLogger.ConvertToString(commentChars(charIndex), 687, "ʜ"c), state.CurrentStyle)
                                    Next
                                End If

                                Dim itemText As String = item.Text
                                Dim imageTag As String = StringDecryptor.LookupString(5, GetType(FormControls), 272576695)
                                Dim hasImage As Boolean = CodeExtractor.ContainsText(itemText, imageTag)
                                item.Text = itemText
                                If hasImage Then
                                    Dim imagePath As String = ResourceLookup.GetText(Nothing, Nothing, 1348464052, 0)
                                    itemText = item.Text
                                    Dim startTag As String = ResourceLookup.GetText(Nothing, Nothing, 1348464258, 6)
                                    ' The image path is the text after the start tag, then after
                                    ' the attribute tag, cut at the quote string; two further
                                    ' narrowing steps apply only when the path equals or matches
                                    ' their lookup values.
                                    Dim afterStart As String = CodeExtractor.ExtractBetween(itemText, startTag)
                                    item.Text = itemText
                                    Dim attributeTag As String = Tokenizer.ReadTableString(16, 8850580, Nothing, 0)
                                    Dim attributeText As String = CodeExtractor.ExtractBetween(afterStart, attributeTag)
                                    Dim quote As String = SourceCodeRenderer.LookupString(1345251729, 9L, 1)
                                    imagePath = CodeExtractor.ExtractBefore(attributeText, quote)
                                    quote = PreviewPresenter.LookupString(1270822132, 7, "i"c)
                                    If CodeExtractor.EqualsIgnoreCase(imagePath, quote) Then
                                        attributeText = PreviewPresenter.LookupString(1270822133, 6, "%"c)
                                        imagePath = CodeExtractor.ExtractBetween(imagePath, attributeText)
                                    End If
                                    quote = PreviewPresenter.LookupString(1270822132, 7, "/"c)
                                    If CodeExtractor.MatchesPattern(imagePath, quote) Then
                                        attributeText = PreviewPresenter.LookupString(1270822129, 2, "~"c)
                                        imagePath = CodeExtractor.ExtractBefore(imagePath, attributeText)
                                    End If
                                    ' When ImageFolder matches the lookup pattern, the path is
                                    ' appended to it directly; otherwise the lookup string is
                                    ' placed between folder and path.
                                    If ConfigReader.MatchesText(Of String, String)(CodeExtractor.Provider.Settings.ImageFolder, OutlinePrinter.DecodeString(1, Nothing, 2027932061), 270, "š"c) Then
                                        imagePath = PrintOptionsForm.JoinStrings(Of String, String)(CodeExtractor.Provider.Settings.ImageFolder, imagePath, "ϗ"c, 935)
                                    Else
                                        imagePath = JoinStrings(Of String, String, String)(CodeExtractor.Provider.Settings.ImageFolder, OutlinePrinter.DecodeString(1, Nothing, 2027932061), imagePath, 241, "ò"c)
                                    End If
                                    ' A missing file skips the image silently; the comment text
                                    ' has already been drawn either way.
                                    If MainForm2.FileExists(Of String)(imagePath, 177, "¸"c) Then
                                        EventHub.FlushRender(Of S1PrintPreviewControl.S1RenderSourceCode)(state.SourceCode, 738, "ʵ"c)
                                        ' The image sits in its own RenderArea, which is added to
                                        ' state.Area's children, so it is placed as a separate
                                        ' block.
                                        Dim imageArea As New C1.C1Preview.RenderArea
                                        Dim image As New C1.C1Preview.RenderImage
                                        PrintPreviewRenderer.SetRenderImage(Of System.Drawing.Image, C1.C1Preview.RenderImage)(image, TextScanner.LoadImage(Of String)(imagePath, "ϱ"c, "Ϟ"c), 689, 747)
                                        ' Left, Center and Right map to flow-alignment values 1, 2
                                        ' and 3; any other ImageAlignment value leaves the image's
                                        ' alignment unchanged.
                                        Select Case CodeExtractor.Provider.Settings.ImageAlignment
                                            Case CodeExtractor.ValueKind.Left
                                                SettingsAccess.SetFlowAlign(Of C1.C1Preview.Style)(My.MyComputer.GetRenderObjectStyle(Of C1.C1Preview.RenderObject)(image, 995, "ϲ"c), CType(1, C1.C1Preview.FlowAlignEnum), "e"c, 88)
                                            Case CodeExtractor.ValueKind.Center
                                                SettingsAccess.SetFlowAlign(Of C1.C1Preview.Style)(My.MyComputer.GetRenderObjectStyle(Of C1.C1Preview.RenderObject)(image, 745, "˸"c), CType(2, C1.C1Preview.FlowAlignEnum), "ͽ"c, 832)
                                            Case CodeExtractor.ValueKind.Right
                                                SettingsAccess.SetFlowAlign(Of C1.C1Preview.Style)(My.MyComputer.GetRenderObjectStyle(Of C1.C1Preview.RenderObject)(image, 387, "ƒ"c), CType(3, C1.C1Preview.FlowAlignEnum), "ô"c, 201)
                                        End Select
                                        OutlineRenderer.AddRenderObject(Of C1.C1Preview.RenderObjectCollection, C1.C1Preview.RenderObject)(AboutDialog.GetChildren(Of C1.C1Preview.RenderObject)(imageArea, 12, ChrW(&H1B)), image, "a"c, 12)
                                        OutlineRenderer.AddRenderObject(Of C1.C1Preview.RenderObjectCollection, C1.C1Preview.RenderObject)(AboutDialog.GetChildren(Of C1.C1Preview.RenderObject)(state.Area, 692, "ʣ"c), imageArea, "˂"c, 687)
                                    End If
                                End If

                            Case CodeExtractor.CodeItemKind.OperatorSign
                                state.CurrentStyle = GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.TOKEN_STRING)
                                created = CreateRenderObject(item.Text, state.CurrentStyle)

                            Case CodeExtractor.CodeItemKind.StringLiteral
                                state.CurrentStyle = GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.TOKEN_NUMBER)
                                created = CreateRenderObject(item.Text, state.CurrentStyle)

                            Case CodeExtractor.CodeItemKind.TypeName
                                ' With And, all three tests run; a TypeName that is a keyword for
                                ' this kind is styled as a keyword unless the previous item's text
                                ' equals either lookup string. Under Option Compare Text, those
                                ' two <> tests ignore case.
                                If CodeExtractor.Buffer.IsKeyword(item.Text, kind) And lastElement.Text <> CodeTreeForm.ReadCachedText(7, 1926742154, "K"c) And lastElement.Text <> SourceCodeRenderer.LookupString(1345252741, 0L, 2) Then
                                    state.CurrentStyle = GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.TOKEN_KEYWORD)
                                    created = CreateRenderObject(item.Text, state.CurrentStyle)
                                Else
                                    state.CurrentStyle = GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.TOKEN_IDENTIFIER)
                                    created = CreateRenderObject(item.Text, state.CurrentStyle)
                                    ' Only identifier-styled items are added to the index; TryCast
                                    ' passes Nothing if created is not a RenderObject.
                                    indexBuilder.AddIndexEntry(item.Text, TryCast(created, C1.C1Preview.RenderObject))
                                End If

                            Case CodeExtractor.CodeItemKind.Identifier
                                state.CurrentStyle = GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.TOKEN_IDENTIFIER)
                                created = CreateRenderObject(item.Text, state.CurrentStyle)
                                indexBuilder.AddIndexEntry(item.Text, TryCast(created, C1.C1Preview.RenderObject))

                            Case CodeExtractor.CodeItemKind.NumberLiteral
                                state.CurrentStyle = GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.TOKEN_OPERATOR)
                                created = CreateRenderObject(item.Text, state.CurrentStyle)

                            Case CodeExtractor.CodeItemKind.Directive
                                state.CurrentStyle = GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.TOKEN_TEXT)
                                created = CreateRenderObject(item.Text, state.CurrentStyle)

                            Case Else
                                state.CurrentStyle = GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.TOKEN_IDENTIFIER)
                                ' Items whose text equals the resource string are skipped, but
                                ' they still become lastElement.
                                If item.Text <> ResourceLookup.GetText(Nothing, Nothing, 1348464052, 0) Then
                                    created = CreateRenderObject(item.Text, state.CurrentStyle)
                                End If
                        End Select
                    End If
                    errorContext = OutlinePrinter.DecodeString(3, Nothing, 2027932319)
                    ' Recording the item before fetching the next one lets the TypeName case look
                    ' back exactly one item, including comment-continuation and whitespace items.
                    lastElement = item
                    item = GetRenderItem(items, index)
                Loop
            Catch ex As Exception
                CodeExtractor.ShowError(ex, errorContext)
            End Try
        End Sub

#Region "Construction and Deletion"
        ''' <summary>
        ''' Releases the session and formatter on the first call with disposing True. disposed is
        ''' set on every call, so a first call with disposing False means those fields are never
        ''' cleared later.
        ''' </summary>
        Protected Sub ReleaseResources(disposing As Boolean)
            If Not disposed Then
                If disposing Then
                    session = Nothing
                    formatter = Nothing
                End If
            End If
            disposed = True
        End Sub

        Friend Sub Dispose() Implements IDisposable.Dispose
            ReleaseResources(True)
            ' Runs after the fields are cleared, so any disposal there sees session and formatter
            ' already set to Nothing.
            TraceLogger.DisposeObject(Of Object)(Me, 492, "Ǔ"c)
        End Sub

        Shared Sub New()
            ' Runs once, before the first instance or shared member of this class is used.
            Bootstrapper.Initialize()
        End Sub
#End Region

#Region "Helpers"
        ''' <summary>
        ''' Concatenates the arguments in the order first, second, third; for example "a", "b", "c"
        ''' gives "abc". A non-String argument throws InvalidCastException, and a Nothing argument
        ''' adds nothing to the result.
        ''' </summary>
        Friend Shared Function JoinStrings(Of T0 As Class, T1 As Class, T2 As Class)(first As T1, second As T0, third As T2, code As Integer, marker As Char) As String
            Return DirectCast(CObj(first), String) & DirectCast(CObj(second), String) & DirectCast(CObj(third), String)
        End Function

        Friend Shared Sub SetNodeTag(Of T0 As TreeNode, T1)(node As T0, value As T1, code As Integer, seed As Integer)
            node.Tag = value
        End Sub

        ''' <summary>
        ''' Uses the Like operator with the given compare method, so it ignores this file's Option
        ''' Compare Text setting.
        ''' </summary>
        Friend Shared Function MatchesLikePattern(Of T0 As Class, T1 As Class)(text As T0, pattern As T1, method As CompareMethod, firstMarker As Char, secondMarker As Char) As Boolean
            Return Microsoft.VisualBasic.CompilerServices.LikeOperator.LikeString(DirectCast(CObj(text), String), DirectCast(CObj(pattern), String), method)
        End Function

        ''' <summary>
        ''' The target property comes from (seed Xor code) - 25: seed 25 with code 0 gives 0 and
        ''' sets isClosedOutline, seed 26 with code 0 gives 1 and sets ResetLineNumber, and seed 25
        ''' with code 1 gives -1 and changes nothing.
        ''' </summary>
        Friend Shared Sub ApplyOutlineFlags(Of T0 As S1PrintPreviewControl.S1RenderSourceCode)(source As T0, value As Boolean, code As Integer, seed As Short)
            Select Case (CInt(seed) Xor code) - 25
                Case 0
                    source.isClosedOutline = value
                Case 1
                    source.ResetLineNumber = value
            End Select
        End Sub

        Friend Shared Function TryParseInt(Of T0 As Class)(text As T0, ByRef value As Integer, marker As Char, seed As Short) As Boolean
            ' Integer.TryParse sets value to 0 and returns False when the text is Nothing or not a
            ' valid integer.
            Return Integer.TryParse(DirectCast(CObj(text), String), value)
        End Function

        Friend Shared Sub SetLabelText(Of T0 As Label, T1 As Class)(label As T0, text As T1, code As Integer, seed As Short)
            label.Text = DirectCast(CObj(text), String)
        End Sub

        Friend Shared Function GetEncodedBytes(Of T0 As Class, T1 As System.Text.Encoding)(encoding As T1, text As T0, seed As Short, marker As Char) As Byte()
            ' Encoding.GetBytes writes no byte-order mark, so the result holds only the encoded
            ' characters.
            Return encoding.GetBytes(DirectCast(CObj(text), String))
        End Function

        Friend Shared Function GetNamedXmlNode(Of T0 As Class, T1 As System.Xml.XmlNamedNodeMap)(map As T1, name As T0, seed As Short, code As Integer) As System.Xml.XmlNode
            ' XmlNamedNodeMap.GetNamedItem returns Nothing when no node has that name.
            Return map.GetNamedItem(DirectCast(CObj(name), String))
        End Function

        Friend Shared Function ToDoubleValue(Of T0)(value As T0, code As Integer, seed As Integer) As Double
            ' Follows Visual Basic's CDbl rules: Nothing gives 0, and text that cannot be
            ' converted throws InvalidCastException.
            Return CDbl(CObj(value))
        End Function

        Friend Shared Function FindParentControl(Of T0 As Control)(control As T0, firstMarker As Char, secondMarker As Char) As Control
            ' Returns Nothing for a control that has no parent.
            Return control.Parent
        End Function

        Friend Shared Function GetClipFont(Of T0 As S1PrintPreviewControl.clsFonts, T1 As Class)(fonts As T0, name As T1, marker As Char, code As Integer) As S1PrintPreviewControl.clsFont
            Return fonts.Font(DirectCast(CObj(name), String))
        End Function

        Friend Shared Function GetFontProperty(Of T0 As S1PrintPreviewControl.clsFont)(font As T0, firstMarker As Char, secondMarker As Char) As String
            Dim value As Object = Nothing
            ' The property is chosen by (AscW(firstMarker) Xor AscW(secondMarker)) - 84: "a" and
            ' "5" give 97 Xor 53 = 84, hence 0 and FontFor; "a" and "4" give 85, hence Name. Any
            ' result outside 0 to 2 returns Nothing.
            Select Case (AscW(firstMarker) Xor AscW(secondMarker)) - 84
                Case 0
                    value = font.FontFor
                Case 1
                    value = font.Name
                Case 2
                    value = font.Foreground
            End Select
            ' TryCast returns Nothing when the chosen property does not hold a String.
            Return TryCast(value, String)
        End Function

        Friend Shared Function AppendXmlChild(Of T0 As System.Xml.XmlNode, T1 As System.Xml.XmlNode)(parent As T1, child As T0, marker As Char, code As Integer) As System.Xml.XmlNode
            ' If child is already in a document tree, XmlNode.AppendChild removes it from its old
            ' position before appending it here.
            Return parent.AppendChild(child)
        End Function

        Friend Shared Sub SetTextBoxText(Of T0 As TextBox, T1 As Class)(box As T0, text As T1, marker As Char, code As Integer)
            box.Text = DirectCast(CObj(text), String)
        End Sub

        Friend Shared Sub SetLabelTabStop(Of T0 As Label)(label As T0, value As Boolean, code As Integer, seed As Short)
            label.TabStop = value
        End Sub

        Friend Shared Sub SetFormattingEnabled(Of T0 As ListControl)(control As T0, value As Boolean, code As Integer, seed As Integer)
            control.FormattingEnabled = value
        End Sub
#End Region

    End Class
End Namespace

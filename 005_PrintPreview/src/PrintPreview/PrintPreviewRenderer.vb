' Renders source lines into C1Preview objects. Each RenderItem call wraps one line and turns it
' into a list of typed code items through an outline writer. It then emits one render object per
' item, with a style chosen by the item's kind, and adds identifiers to the print index. Lines
' that match marker text are held back in a writer-state list; FlushPendingItems later feeds them
' into RenderItem with the replay flag set, so they are neither buffered again nor flushed
' recursively. Fields carry state between lines: the outline found for the line number, the indent
' column and the last item drawn, while the shared CodeExtractor.PageCount is overwritten during
' replay and then restored. Option Compare Text makes the = and <> string comparisons in this file
' case-insensitive.
Option Compare Text

Namespace PrintPreview
''' <summary>
''' Renders one source line per RenderItem call into the render area and section list handed in by
''' the constructor; disposing only drops the parser and writer references.
''' </summary>
Friend NotInheritable Class PrintPreviewRenderer : Inherits OutlineRenderer : Implements IDisposable
    Private _pendingItems As ArrayList
    Private _isOpen As Boolean
    ''' <summary>
    ''' 1-based column of the first character in the wrapped line that differs from the leading
    ''' character RenderItem tests for; a value above 1 gives the heading banner that many columns
    ''' minus one of padding.
    ''' </summary>
    Private _indentColumn As Int32

    ''' <summary>
    ''' Style of the item being drawn. It is reset to the Code style before each item, so Text items
    ''' are drawn in Code style.
    ''' </summary>
    Private _currentStyle As C1.C1Preview.Style
    Private _lookup As ResourceLookup

    ''' <summary>
    ''' Receives each identifier together with the render object that displays it.
    ''' </summary>
    Private _indexBuilder As PrintIndexBuilder
    ''' <summary>
    ''' Tokeniser shared by all lines; its IsActive result also decides whether a buffered run
    ''' continues after the opening line.
    ''' </summary>
    Private _outlineWriter As OutlineWriter2
    ''' <summary>
    ''' Item drawn just before the current one, compared in the TypeName case; cleared to Nothing at
    ''' the start of each line's render loop.
    ''' </summary>
    Private _lastElement As CodeExtractor.CodeElement2
    ''' <summary>
    ''' Supplies line-connection options for each line without a printable outline; once set to
    ''' Nothing by ReleaseResources, RenderItem skips the line-connection step.
    ''' </summary>
    Private _parseSession As ParseSession

    Private _disposed As Boolean

    ''' <summary>
    ''' Buffer for held-back lines. Entries holds one delimited record per line, and IsEnabled tells
    ''' RenderItem whether it is already inside a buffered run, which decides which marker text it
    ''' checks for.
    ''' </summary>
    Private _writerState As OutlineWriter.WriterState

    ''' <summary>
    ''' Keeps the shared section list, cached page outlines, index builder and render area. Pages
    ''' may be Nothing, in which case no line gets an outline. The writer state starts empty and
    ''' disabled, so the first line is checked against the opening marker.
    ''' </summary>
    Friend Sub New(ByVal lookup As ResourceLookup, ByRef sourceCode As S1PrintPreviewControl.S1RenderSourceCode, ByRef sectionList As SortedList, ByRef indexBuilder As PrintIndexBuilder, ByRef renderArea As S1PrintPreviewControl.S1RenderArea, ByRef pages As SortedList)
        MyBase.New(sourceCode, lookup)
        Dim entries As ICollection = New ArrayList
        _writerState.Entries = CType(entries, ArrayList)
        _pendingItems = New ArrayList
        sections = New SortedList
        _lookup = lookup
        _sourceCode = sourceCode
        sections = sectionList
        _indexBuilder = indexBuilder
        _renderArea = renderArea
        _cachedPages = pages
        _isOpen = False
        _writerState.IsEnabled = False
        _outlineWriter = New OutlineWriter2
        _parseSession = New ParseSession
    End Sub

    ''' <summary>
    ''' Replays the records in entries through RenderItem, then empties the list. Each record is
    ''' split into line number, element kind, language and text (fields 0 to 3, the order RenderItem
    ''' writes them). The line number is written into CodeExtractor.PageCount before each call, so
    ''' section lookups keyed by page count see the buffered line's number. With preview False
    ''' nothing is drawn, but the list is still cleared.
    ''' </summary>
    Private Sub FlushPendingItems(ByVal isContinued As Boolean, ByRef entries As ArrayList, ByRef colorKind As CodeExtractor.ColorItemKind, ByVal preview As Boolean)
        Dim replay As Boolean
        Dim savedPage As Int32
        Dim lineNumber As Int32
        Dim continuedFlag, newLineFlag As Boolean
        Dim language As TokenParser.KeyBeta
        Dim elementKind As EnvDTE.vsCMElement
        Dim outlineStart As Boolean
        Dim text As String
        Dim parts() As String
        Dim index As Int32
        Dim errorContext As String

        errorContext = ResourceLookup.GetText(Nothing, Nothing, 1348464052, 0)
        Try
            CodeExtractor.Logger.LogEntry(OutlinePrinter.DecodeString(7, Nothing, 2027932207), SourceCodeRenderer.LookupString(1345251906, 6L, 5), ResourceLookup.GetText(Nothing, Nothing, 1348464052, 0))
            ' Replayed lines pass isReplay True and inBlock True; isReplay keeps RenderItem from
            ' buffering the line again or calling back into this method.
            replay = True
            outlineStart = False : continuedFlag = False : newLineFlag = False
            text = ResourceLookup.GetText(Nothing, Nothing, 1348464054, 2)
            ' PageCount is shared, so its value is saved here and restored after the loop; an
            ' exception raised in this loop skips the restore and leaves the last replayed line
            ' number in place.
            savedPage = CodeExtractor.PageCount
            If preview Then
                For index = 0 To CodeTreeForm.GetListCount(entries, 307, 340) - 1
                    ' A record with fewer than four fields makes the parts index throw; the Catch
                    ' reports it, and the list is then neither fully replayed nor cleared.
                    parts = TraceLogger.SplitText(My.MyApplication.ToStringValue(SplashForm.GetListItem(entries, index, 447, ChrW(&H1B0)), 63, 52), OutlinePrinter.DecodeString(5, Nothing, 2027932069), -1, CompareMethod.Text, 794, 878)
                    elementKind = CType(PreviewForm.ParseInteger(parts(1), ChrW(&H299), 724), EnvDTE.vsCMElement)
                    language = CType(PreviewForm.ParseInteger(parts(2), ChrW(&H138), 373), TokenParser.KeyBeta)
                    text = PrintOptionsForm.JoinStrings(parts(3), OutlinePrinter.DecodeString(5, Nothing, 2027932069), ChrW(&H1DC), 428)
                    lineNumber = PreviewForm.ParseInteger(parts(0), ChrW(&H34E), 771)
                    CodeExtractor.PageCount = lineNumber
                    RenderItem(language, lineNumber, text, elementKind, ResourceLookup.GetText(Nothing, Nothing, 1348464055, 3), newLineFlag, continuedFlag, outlineStart, replay, True, colorKind, preview)
                Next
            End If
            CodeExtractor.PageCount = savedPage
            ' A non-empty buffer resets the caller's color kind to Plain, even when preview is
            ' False and nothing was replayed, so the line that triggered the flush does not act on
            ' a pending page or section break.
            If entries.Count > 0 Then
                colorKind = CodeExtractor.ColorItemKind.Plain
            End If
            entries.Clear()
        Catch ex As Exception
            ' The error is shown with the context text and not rethrown, so the caller goes on
            ' with its next line.
            CodeExtractor.ShowError(ex, errorContext)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the contents of the shared section list with the entries of source, keeping each
    ''' value and passing each key through ConfigReader and AboutDialog. The list is cleared in
    ''' place, so every holder of that reference sees the change. SortedList.Add rejects duplicate
    ''' keys, so two source keys that resolve alike raise ArgumentException, which is not caught
    ''' here.
    ''' </summary>
    Friend Sub CopyOutlineEntries(ByVal source As SortedList)
        Dim index As Int32
        OutlineBuilder.ClearSortedList(sections, 671, ChrW(&H2AE))
        For index = 0 To CodeRenderer.CountEntries(source, ChrW(&H93), ChrW(&HE1)) - 1
            sections.Add(AboutDialog.ResolveObject(ConfigReader.GetListKeyAt(source, index, ";"c, 800), 255, 171), source.GetByIndex(index))
        Next
    End Sub

    ''' <summary>
    ''' Renders one line in stages: wrap, optional buffering or replay, heading or tokenised body,
    ''' line connection and indent from the parse session, then a walk over the item list that draws
    ''' each token. isNewLine and continued are passed by reference into the writer and updated per
    ''' item. colorKind is read for a break and then set to Plain. errorContext is updated as stages
    ''' pass, so a caught exception names the stage reached.
    ''' </summary>
    Friend Sub RenderItem(ByVal language As TokenParser.KeyBeta, ByVal lineNumber As Int32, ByVal lineText As String, ByVal elementKind As EnvDTE.vsCMElement, ByVal elementName As String, ByRef isNewLine As Boolean, ByRef continued As Boolean, ByVal startsOutline As Boolean, ByVal isReplay As Boolean, ByVal inBlock As Boolean, ByRef colorKind As CodeExtractor.ColorItemKind, ByVal preview As Boolean)
        Dim errorContext As String
        Dim lineConnected As Boolean
        Dim bannerText As String
        Dim keywordFlag As Boolean
        Dim chars() As Char
        Dim position As Double
        Dim charIndex As Int32
        Dim isSplit, suppressConnect, hasContinuation As Boolean
        Dim parsed As Object
        Dim renderObject As C1.C1Preview.RenderObject
        Dim lineBody As String
        Dim workText As String
        Dim item As CodeExtractor.CodeElement2
        Dim itemIndex As Int32
        Dim items As ArrayList
        Dim checkText As String
        Dim blockWriter As OutlineWriter2
        Dim blockChars() As Char
        Dim blockPos As Int32
        Dim entryParts() As String
        Dim entryIndex As Int32
        Dim lineChars() As Char
        Dim linePos As Int32
        Dim bodyChars() As Char
        Dim bodyPos As Int32
        Dim commentText As String
        Dim imagePath As String
        Dim tagText As String
        Dim image As C1.C1Preview.RenderImage
        Dim imageArea As C1.C1Preview.RenderArea
        Dim tokenText As String
        Dim itemKind As CodeExtractor.CodeItemKind

        errorContext = ResourceLookup.GetText(Nothing, Nothing, 1348464054, 2)
        Try
            CodeExtractor.Logger.LogEntry(OutlinePrinter.DecodeString(2, Nothing, 2027932202), TokenParser.DecodeCachedString(7, 667824479, Nothing), ResourceLookup.GetText(Nothing, Nothing, 1348464050, 6))
            items = New ArrayList
            bannerText = ResourceLookup.GetText(Nothing, Nothing, 1348464060, 8)
            parsed = Nothing
            renderObject = Nothing
            lineBody = ResourceLookup.GetText(Nothing, Nothing, 1348464052, 0)
            workText = ResourceLookup.GetText(Nothing, Nothing, 1348464050, 6)
            item = Nothing
            ' Initialize is called before the cancel check, so it runs even when the line is then
            ' skipped.
            Initialize()
            suppressConnect = False
            isSplit = False
            ' No output at all while CodeExtractor.IsCancelled is set.
            If CodeExtractor.IsCancelled Then Exit Sub

            ' C#/C++ wrap to the alternate width taken from the provider, the other languages to
            ' the line width.
            Select Case language
                Case TokenParser.KeyBeta.VisualBasic
                    lineBody = CodeExtractor.WrapText(lineText, CodeExtractor.Provider.GetLineWidth(), TokenParser.KeyBeta.PlainText)
                Case TokenParser.KeyBeta.CSharp, TokenParser.KeyBeta.CPlusPlus
                    lineBody = CodeExtractor.WrapText(lineText, CodeExtractor.Provider.GetAlternateLineWidth(), TokenParser.KeyBeta.PlainText)
                Case Else
                    lineBody = CodeExtractor.WrapText(lineText, CodeExtractor.Provider.GetLineWidth(), TokenParser.KeyBeta.PlainText)
            End Select

            _currentStyle = Me.GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.Code)
            ' Buffering applies only to first-time lines; a replayed line goes straight to
            ' rendering.
            If Not isReplay Then
                workText = MainForm2.TrimText(lineBody, "E"c, 106)
                ' Outside a run, a line that matches the opening marker starts one. It is stored
                ' as a record, the text fields of every stored record are concatenated and written
                ' once through a fresh OutlineWriter2 into the local item list, and the call ends
                ' without drawing anything.
                If Not _writerState.IsEnabled Then
                    If TraceLogger2.MatchText(workText, SourceCodeRenderer.LookupString(1345251934, 6L, 5), 353, 269) Then
                        ' The record holds line number, element kind, language and wrapped text in
                        ' the field order FlushPendingItems reads back.
                        TextUtilities.AddToListIndex(_writerState.Entries, TraceLogger2.JoinLines(New String() {ProjectItemPrinter.PadText(lineNumber, ChrW(&H344), 832), OutlinePrinter.DecodeString(3, Nothing, 2027932067), ProjectItemPrinter.PadText(CInt(elementKind), ChrW(&H2D0), 724), OutlinePrinter.DecodeString(3, elementName, 2027932067), ProjectItemPrinter.PadText(CInt(language), ChrW(&HCC), 200), OutlinePrinter.DecodeString(6, lineText, 2027932070), lineBody}, 749, ChrW(&H2A5)), ChrW(&H33F), 877)
                        workText = ResourceLookup.GetText(Nothing, Nothing, 1348464060, 8)
                        For entryIndex = 0 To CodeTreeForm.GetListCount(_writerState.Entries, 251, 156) - 1
                            entryParts = TraceLogger.SplitText(My.MyApplication.ToStringValue(SplashForm.GetListItem(_writerState.Entries, entryIndex, 282, ChrW(&H115)), 78, 69), OutlinePrinter.DecodeString(0, elementName, 2027932064), -1, CompareMethod.Text, 754, 646)
                            workText = PagePreviewRenderer.JoinStrings(workText, entryParts(3), OutlinePrinter.DecodeString(6, elementName, 2027932070), 899, ChrW(&H380))
                        Next
                        blockChars = CharBuffer.ToChars(workText, 549, 520)
                        blockPos = 0
                        blockWriter = New OutlineWriter2
                        blockWriter.WriteEntry(language, blockChars, blockPos, items, isNewLine, continued, elementKind, inBlock, _currentOutline, VSNETcodePrint2010.ColorEventArgs.GetIndentLevel(_sourceCode, 407, 412), OutlineWriter2.GetIndentSize(_sourceCode, "h"c, 28))
                        ' Whether the run continues follows the shared writer's IsActive, not the
                        ' fresh writer used just above; if it is inactive, the next line is
                        ' treated as outside a run again.
                        _writerState.IsEnabled = _outlineWriter.IsActive()
                        Exit Sub
                    End If
                Else
                    ' Inside a run, a line that matches the second marker is only stored; any
                    ' other line ends the run and falls through to the flush below.
                    If TraceLogger2.MatchText(workText, SourceCodeRenderer.LookupString(1345251398, 13L, 2), 957, 977) Then
                        TextUtilities.AddToListIndex(_writerState.Entries, TraceLogger2.JoinLines(New String() {ProjectItemPrinter.PadText(lineNumber, ChrW(&H33D), 825), OutlinePrinter.DecodeString(6, elementName, 2027932070), ProjectItemPrinter.PadText(CInt(elementKind), ChrW(&H2D0), 724), OutlinePrinter.DecodeString(0, Nothing, 2027932064), ProjectItemPrinter.PadText(CInt(language), ChrW(&H339), 829), OutlinePrinter.DecodeString(8, Nothing, 2027932072), lineBody}, 823, ChrW(&H37F)), ChrW(&H167), 309)
                        Exit Sub
                    End If
                End If
            End If

            If Not isReplay Then
                ' Buffered lines are drawn before the current line, so output keeps source order.
                FlushPendingItems(inBlock, _writerState.Entries, colorKind, preview)
            End If
            _writerState.IsEnabled = False
            ' The column starts at 1 and advances while the character at that position equals the
            ' compared text; for example, two matching leading characters leave it at 3.
            _indentColumn = 1
            Do While PreviewPresenter.CompareStrings(TextUtilities.SliceText(lineBody, _indentColumn, 1, 537, ChrW(&H260)), OutlinePrinter.DecodeString(5, lineText, 2027932061), True, 503, 436) = 0 And MainForm2.GetLength(lineBody, 707, 702) > 0
                _indentColumn += 1
            Loop

            ' The line's outline comes from the cached page list, keyed by line number; with no
            ' list or no matching key the line has none and is drawn as tokenised code.
            If _cachedPages Is Nothing Then
                _currentOutline = Nothing
            ElseIf OutlineBuilder.ContainsSortedKey(_cachedPages, lineNumber, 39, 107) Then
                _currentOutline = CType(ConfigReader.LookupSortedValue(_cachedPages, lineNumber, ChrW(&H180), ChrW(&H1EB)), OutlinesSupport.Outline)
            Else
                _currentOutline = Nothing
            End If

            ' Breaks and outline processing are skipped for a line whose text, after the
            ' replacement, contains any of three marker strings; startsOutline only takes effect
            ' on lines that pass this test.
            checkText = TextHelpers.ReplaceText(lineBody, OutlinePrinter.DecodeString(4, Nothing, 2027932060), ResourceLookup.GetText(Nothing, Nothing, 1348464051, 7), ChrW(&H2AA), ChrW(&H2D6))
            If Not (CodeExtractor.ContainsText(checkText, ResourceLookup.GetText(Nothing, Nothing, 1348464454, 2)) Or CodeExtractor.ContainsText(checkText, CodeTreeForm.ReadCachedText(0, 1926742982, ChrW(&HE8))) Or CodeExtractor.ContainsText(checkText, StringDecryptor.LookupString(8, GetType(My.MyComputer), 272576664))) Then
                If startsOutline Then
                    ProcessOutline(_currentOutline, True)
                End If
                ' The color item selected by the incoming colorKind decides the break. A PageBreak
                ' flag prints the page outline at the current indent column, and a SectionBreak
                ' flag flushes the source area; other flags do nothing here.
                Select Case CodeExtractor.Provider.ColorItems(CInt(colorKind)).StyleFlag
                    Case CodeExtractor.FontStyleFlag.PageBreak
                        PrintPageOutline(colorKind, _indentColumn, _currentOutline)
                    Case CodeExtractor.FontStyleFlag.SectionBreak
                        With _sourceCode
                            FlushSource()
                        End With
                End Select
            End If

            ' Reset right after use, so each break request set by the caller affects one line
            ' only.
            colorKind = CodeExtractor.ColorItemKind.Plain
            ' A printable outline replaces the line's tokens with a single Heading item built from
            ' the outline's banner. When the banner matches a marker, a fixed banner is used
            ' instead, and the line with extra text appended is still written through the shared
            ' writer, so its items precede the heading in the list.
            If IsOutlinePrintable(_currentOutline) Then
                bannerText = _currentOutline.BannerText
                If TraceLogger2.MatchText(bannerText, SourceCodeRenderer.LookupString(1345251953, 9L, 4), 500, 415) Then
                    bannerText = ResourceLookup.GetText(Nothing, Nothing, 1348464316, 1)
                    lineBody = PrintOptionsForm.JoinStrings(lineBody, ResourceLookup.GetText(Nothing, Nothing, 1348464317, 0), "+"c, 91)
                    lineChars = CharBuffer.ToChars(lineBody, 649, 676)
                    linePos = 0
                    _outlineWriter.WriteEntry(language, lineChars, linePos, items, isNewLine, continued, elementKind, inBlock, _currentOutline, VSNETcodePrint2010.ColorEventArgs.GetIndentLevel(_sourceCode, 394, 385), OutlineWriter2.GetIndentSize(_sourceCode, ChrW(&H3D3), 935))
                End If
                ' An indent column above 1 prefixes the banner with padding built from the column
                ' minus one; at column 1 the banner stands alone.
                If _indentColumn > 1 Then
                    lineBody = PrintOptionsForm.JoinStrings(ProjectItemPrinter.PadText(_indentColumn - 1, ChrW(&H28C), 649), bannerText, ChrW(&H305), 885)
                Else
                    lineBody = bannerText
                End If
                item.Text = lineBody
                item.Kind = CodeExtractor.CodeItemKind.Heading
                item.NewLine = False
                item.LineStart = False
                TextUtilities.AddToListIndex(items, item, ChrW(&H1E0), 434)
                OutlineRenderer.TrimList(items, ChrW(&H20F), 551)
            Else
                ' Body path: the line is turned into characters and written through the shared
                ' OutlineWriter2, which appends typed items for the render loop; a line that
                ' CharTable reports as blank is replaced with a fixed text first.
                bodyChars = CharBuffer.ToChars(lineBody, 558, 515)
                If PreviewForm.IsBlank(PreviewPresenter.CharTable(lineBody, New Char() {}, 546, ChrW(&H20B)), "t"c, ChrW(&H17)) Then
                    bodyChars = CharBuffer.ToChars(StringDecryptor.LookupString(2, GetType(CodeExtractor.ContextKind), 272576701), 753, 732)
                Else
                    bodyChars = CharBuffer.ToChars(PreviewPresenter.CharTable(lineBody, New Char() {}, 861, ChrW(&H374)), 317, 272)
                End If
                bodyPos = 0
                _outlineWriter.WriteEntry(language, bodyChars, bodyPos, items, isNewLine, continued, elementKind, inBlock, _currentOutline, VSNETcodePrint2010.ColorEventArgs.GetIndentLevel(_sourceCode, 87, 92), OutlineWriter2.GetIndentSize(_sourceCode, ChrW(&H289), 765))
            End If

            ' When the router is inactive, a line whose first item after the leading white space is
            ' a comment is not drawn at all.
            If Not CodeExtractor.Provider.Router.IsActive Then
                ' GetRenderItem advances itemIndex from -1 and returns the next item. Skipping
                ' Text items means the test sees the first non-Text item, so a NewLine or
                ' EndOfText there lets the line be drawn.
                itemIndex = -1
                Do
                    item = GetRenderItem(items, itemIndex)
                Loop While item.Kind = CodeExtractor.CodeItemKind.Text
                If item.Kind = CodeExtractor.CodeItemKind.Comment Then
                    Exit Sub
                End If
            End If

            lineConnected = False
            hasContinuation = False
            position = -1
            If OutlinePrinter.CountChars(lineBody, 433, 401) = 0 Then
                lineBody = OutlinePrinter.DecodeString(1, Nothing, 2027932065)
            End If

            ' Line connection runs only for lines without a printable outline, and only while the
            ' parse session exists. It first marks the line as Continue and then lets the parsed
            ' options replace that.
            If Not suppressConnect Then
                If _parseSession IsNot Nothing Then
                    If Not lineConnected Then
                        If Not IsOutlinePrintable(_currentOutline) Then
                            lineConnected = True
                            ParseSession.ApplyLineConnection(_sourceCode, S1PrintPreviewControl.BasPrintPreviewMain.LineConnectionType.Continue, ChrW(&H82), 173)
                            ' A section keyed by the current page count forces isNewLine before
                            ' parsing, so the parser sees the line as starting fresh.
                            If OutlineBuilder.ContainsSortedKey(sections, CodeExtractor.PageCount, 342, 282) Then
                                isNewLine = True
                            End If
                            ' ReadValue receives the item list and the index the comment test left
                            ' (still -1 when the router is active); any result that is not
                            ' ParseOptions keeps the Continue connection.
                            parsed = _parseSession.ReadValue(language, items, itemIndex, position, isNewLine)
                            If TypeOf parsed Is ParseOptions Then
                                ' Locked opens a block. ReadOnly opens and closes one, and Hidden
                                ' marks the last line; both of these lower the indent level by one
                                ' here. For ReadOnly, a line at level 3 drops to 2 and returns to
                                ' 3 when the render loop meets the line's NewLine or
                                ' LineContinuation item, where Locked also gains its +1.
                                If DirectCast(parsed, ParseOptions).IsLocked Then
                                    ParseSession.ApplyLineConnection(_sourceCode, S1PrintPreviewControl.BasPrintPreviewMain.LineConnectionType.Open, ChrW(&H18C), 419)
                                ElseIf DirectCast(parsed, ParseOptions).IsReadOnly Then
                                    ParseSession.ApplyLineConnection(_sourceCode, S1PrintPreviewControl.BasPrintPreviewMain.LineConnectionType.OpenClose, ChrW(&H363), 844)
                                    TraceLogger2.SetIndentLevel(_sourceCode, VSNETcodePrint2010.ColorEventArgs.GetIndentLevel(_sourceCode, 675, 680) - 1, ChrW(&H108), ChrW(&H17C))
                                ElseIf DirectCast(parsed, ParseOptions).IsHidden Then
                                    ParseSession.ApplyLineConnection(_sourceCode, S1PrintPreviewControl.BasPrintPreviewMain.LineConnectionType.Last, ChrW(&HC0), 239)
                                    TraceLogger2.SetIndentLevel(_sourceCode, VSNETcodePrint2010.ColorEventArgs.GetIndentLevel(_sourceCode, 166, 173) - 1, "t"c, ChrW(0))
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' Drawing restarts from the first item, with no previous item and with left indent off
            ' until a marker token turns it on.
            itemIndex = -1
            _lastElement = Nothing
            OutlineWriter2.SetIndentLeft(_sourceCode, False, ChrW(&H107), 342)

            errorContext = OutlinePrinter.DecodeString(3, Nothing, 2027932319)
            item = GetRenderItem(items, itemIndex)
            Do
                tokenText = item.Text
                ' Either of two token texts turns left indent on for the rest of the line; the
                ' loop never turns it off again.
                If PreviewPresenter.CompareStrings(tokenText, ResourceLookup.GetText(Nothing, Nothing, 1348464023, 1), True, 472, 411) = 0 OrElse PreviewPresenter.CompareStrings(tokenText, ResourceLookup.GetText(Nothing, Nothing, 1348464015, 0), True, 324, 263) = 0 Then
                    OutlineWriter2.SetIndentLeft(_sourceCode, True, ChrW(&H2F8), 681)
                End If
                _currentStyle = Me.GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.Code)
                workText = item.Text
                ' isNewLine goes back to the caller and ends up holding the EndOfText item's
                ' value, because it is set before the Select exits the loop.
                If item.NewLine Then
                    isNewLine = True
                Else
                    isNewLine = item.LineStart
                End If
                itemKind = item.Kind

                Select Case itemKind
                    Case CodeExtractor.CodeItemKind.EndOfText
                        Exit Do

                    Case CodeExtractor.CodeItemKind.NewLine, CodeExtractor.CodeItemKind.LineContinuation
                        ' Only a real line end draws the outline; a continuation does not. Both
                        ' kinds raise the indent by one for Locked and ReadOnly options.
                        If item.Kind = CodeExtractor.CodeItemKind.NewLine Then
                            RenderOutline(_currentOutline)
                        End If
                        If CType(parsed, ParseOptions) IsNot Nothing Then
                            If CType(parsed, ParseOptions).IsLocked Then
                                TraceLogger2.SetIndentLevel(_sourceCode, VSNETcodePrint2010.ColorEventArgs.GetIndentLevel(_sourceCode, 241, 250) + 1, ChrW(&H135), ChrW(&H141))
                            ElseIf DirectCast(parsed, ParseOptions).IsReadOnly Then
                                TraceLogger2.SetIndentLevel(_sourceCode, VSNETcodePrint2010.ColorEventArgs.GetIndentLevel(_sourceCode, 122, 113) + 1, ChrW(&H2FA), ChrW(&H28E))
                            End If
                        End If

                    Case CodeExtractor.CodeItemKind.Heading
                        _currentStyle = Me.GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.Heading)
                        renderObject = CreateRenderObject(item.Text, _currentStyle)

                    Case CodeExtractor.CodeItemKind.Preprocessor
                        ' The first Preprocessor item is drawn in Keyword style and the rest of
                        ' the line in Preprocessor style, until a NewLine, LineContinuation or
                        ' EndOfText. That terminating item is consumed here after the outline is
                        ' drawn, so the outer loop's line-end handling does not run for it.
                        _currentStyle = Me.GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.Keyword)
                        renderObject = CreateRenderObject(item.Text, _currentStyle)
                        _currentStyle = Me.GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.Preprocessor)
                        Do
                            item = GetRenderItem(items, itemIndex)
                            If item.Kind = CodeExtractor.CodeItemKind.NewLine Or item.Kind = CodeExtractor.CodeItemKind.LineContinuation Or item.Kind = CodeExtractor.CodeItemKind.EndOfText Then
                                RenderOutline(_currentOutline)
                                Exit Do
                            End If
                            renderObject = CreateRenderObject(item.Text, _currentStyle)
                        Loop

                    Case CodeExtractor.CodeItemKind.Text
                        renderObject = CreateRenderObject(item.Text, _currentStyle)

                    Case CodeExtractor.CodeItemKind.Keyword
                        _currentStyle = Me.GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.Keyword)
                        renderObject = CreateRenderObject(item.Text, _currentStyle)

                    Case CodeExtractor.CodeItemKind.Comment
                        ' Comments are drawn only in preview mode, one render object per character
                        ' in Comment style. A comment containing any of three marker strings first
                        ' prints a page and processes the outline, so it acts as a page break.
                        commentText = ResourceLookup.GetText(Nothing, Nothing, 1348464054, 2)
                        If preview Then
                            commentText = item.Text
                            commentText = Tokenizer.ReplaceText(commentText, OutlinePrinter.DecodeString(2, Nothing, 2027932058), ResourceLookup.GetText(Nothing, Nothing, 1348464051, 7), 1, -1, CompareMethod.Text, 680, 736)
                            If CodeExtractor.ContainsText(commentText, ResourceLookup.GetText(Nothing, Nothing, 1348464452, 0)) Or CodeExtractor.ContainsText(commentText, CodeTreeForm.ReadCachedText(4, 1926742978, ChrW(&HFB))) Or CodeExtractor.ContainsText(commentText, StringDecryptor.LookupString(3, GetType(ExportForm), 272576659)) Then
                                ParseSession.PrintPage(_sourceCode, 867, 788)
                                ProcessOutline(_currentOutline, True)
                            End If
                            _currentStyle = Me.GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.Comment)
                            If PreviewPresenter.CompareStrings(item.Text, ResourceLookup.GetText(Nothing, Nothing, 1348464052, 0), True, 364, 303) <> 0 Then
                                chars = CharBuffer.ToChars(item.Text, 700, 657)
                                For charIndex = 0 To chars.Length - 1
                                    renderObject = CreateRenderObject(TraceLogger.ConvertToString(chars(charIndex), 408, ChrW(&H1AB)), _currentStyle)
                                Next
                            End If
                        End If
                        ' Image tags are handled whether or not preview is set. The path is cut
                        ' from between delimiters and trimmed, then joined to the configured image
                        ' folder: directly when the folder matches the tested text, and with a
                        ' separator otherwise.
                        If CodeExtractor.ContainsText(item.Text, StringDecryptor.LookupString(1, GetType(CodeExtractor.ImageTag), 272576691)) Then
                            imagePath = ResourceLookup.GetText(Nothing, Nothing, 1348464060, 8)
                            tagText = ResourceLookup.GetText(Nothing, Nothing, 1348464055, 3)
                            tagText = item.Text
                            tagText = TextHelpers.ReplaceText(tagText, OutlinePrinter.DecodeString(7, lineText, 2027932063), ResourceLookup.GetText(Nothing, Nothing, 1348464049, 5), ChrW(&H96), ChrW(&HEA))
                            imagePath = CodeExtractor.ExtractBefore(CodeExtractor.ExtractBetween(CodeExtractor.ExtractBetween(item.Text, ResourceLookup.GetText(Nothing, Nothing, 1348464261, 1)), Tokenizer.ReadTableString(10, 8850578, lineText, 6)), SourceCodeRenderer.LookupString(1345251728, 13L, 0))
                            If CodeExtractor.EqualsIgnoreCase(imagePath, PreviewPresenter.LookupString(1270822131, 0, "Q"c)) Then
                                imagePath = CodeExtractor.ExtractBetween(imagePath, PreviewPresenter.LookupString(1270822130, 1, ChrW(&H8A)))
                            End If
                            If CodeExtractor.MatchesPattern(imagePath, PreviewPresenter.LookupString(1270822128, 3, "("c)) Then
                                imagePath = CodeExtractor.ExtractBefore(imagePath, PreviewPresenter.LookupString(1270822128, 3, ChrW(&H8C)))
                            End If
                            If ConfigReader.MatchesText(CodeExtractor.Provider.Settings.ImageFolder, OutlinePrinter.DecodeString(0, elementName, 2027932060), 104, ChrW(7)) Then
                                imagePath = PrintOptionsForm.JoinStrings(CodeExtractor.Provider.Settings.ImageFolder, imagePath, ChrW(&H1F1), 385)
                            Else
                                imagePath = PagePreviewRenderer.JoinStrings(CodeExtractor.Provider.Settings.ImageFolder, OutlinePrinter.DecodeString(4, Nothing, 2027932056), imagePath, 634, ChrW(&H279))
                            End If
                            ' A missing file is skipped without output. For an existing file,
                            ' pending source output is flushed first, then the image goes into its
                            ' own RenderArea appended to the render area.
                            If MainForm2.FileExists(imagePath, 295, ChrW(&H12E)) Then
                                EventHub.FlushRender(_sourceCode, 215, ChrW(&H80))
                                imageArea = New C1.C1Preview.RenderArea
                                image = New C1.C1Preview.RenderImage
                                SetRenderImage(image, TextScanner.LoadImage(imagePath, ChrW(&H16D), ChrW(&H142)), 175, 245)
                                ' An ImageAlign value other than Left, Center or Right leaves the
                                ' image style's default alignment.
                                Select Case CodeExtractor.Provider.Settings.ImageAlign
                                    Case CodeExtractor.ValueKind.Left
                                        image.Style.FlowAlign = C1.C1Preview.FlowAlignEnum.Near
                                    Case CodeExtractor.ValueKind.Center
                                        My.MyComputer.GetRenderObjectStyle(image, 724, ChrW(&H2C5)).FlowAlign = C1.C1Preview.FlowAlignEnum.Center
                                    Case CodeExtractor.ValueKind.Right
                                        image.Style.FlowAlign = C1.C1Preview.FlowAlignEnum.Far
                                End Select
                                imageArea.Children.Add(image)
                                _renderArea.Children.Add(imageArea)
                            End If
                        End If

                    Case CodeExtractor.CodeItemKind.OperatorSign
                        _currentStyle = Me.GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.OperatorText)
                        renderObject = CreateRenderObject(item.Text, _currentStyle)

                    Case CodeExtractor.CodeItemKind.StringLiteral
                        _currentStyle = Me.GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.StringLiteral)
                        renderObject = CreateRenderObject(item.Text, _currentStyle)

                    Case CodeExtractor.CodeItemKind.TypeName
                        keywordFlag = False
                        ' A TypeName that is a keyword of the language gets the type style, unless
                        ' the previous item's text equals one of two strings. In that case, and
                        ' for non-keywords, it is styled as an identifier and added to the index
                        ' with its render object. Under Option Compare Text both comparisons
                        ' ignore case.
                        If CodeExtractor.Buffer.IsKeyword(item.Text, language) And Not (_lastElement.Text = CodeTreeForm.ReadCachedText(2, 1926742159, ChrW(&HE2))) And Not (_lastElement.Text = SourceCodeRenderer.LookupString(1345252751, 3L, 8)) Then
                            _currentStyle = Me.GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.TypeName)
                            renderObject = CreateRenderObject(item.Text, _currentStyle)
                        Else
                            _currentStyle = Me.GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.Identifier)
                            renderObject = CreateRenderObject(item.Text, _currentStyle)
                            _indexBuilder.AddIndexEntry(item.Text, renderObject)
                        End If

                    Case CodeExtractor.CodeItemKind.Identifier
                        _currentStyle = Me.GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.Identifier)
                        renderObject = CreateRenderObject(item.Text, _currentStyle)
                        ' Each identifier item is passed to the index builder together with the
                        ' object that displays it.
                        _indexBuilder.AddIndexEntry(item.Text, renderObject)

                    Case CodeExtractor.CodeItemKind.NumberLiteral
                        _currentStyle = Me.GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.Number)
                        renderObject = CreateRenderObject(item.Text, _currentStyle)

                    Case CodeExtractor.CodeItemKind.Directive
                        _currentStyle = Me.GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.Preprocessor)
                        renderObject = CreateRenderObject(item.Text, _currentStyle)

                    Case Else
                        _currentStyle = Me.GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.Identifier)
                        ' Items of other kinds draw nothing when their text equals a fixed
                        ' resource string, compared case-insensitively under Option Compare Text.
                        If item.Text <> ResourceLookup.GetText(Nothing, Nothing, 1348464049, 5) Then
                            renderObject = CreateRenderObject(item.Text, _currentStyle)
                        End If
                End Select

                errorContext = OutlinePrinter.DecodeString(8, elementName, 2027932308)
                ' Updated after every item, so the TypeName test always sees the item directly
                ' before the current one.
                _lastElement = item
                item = GetRenderItem(items, itemIndex)
            Loop
        Catch ex As Exception
            ' A failure mid-line drops the remaining items and reports the stage last stored in
            ' errorContext.
            CodeExtractor.ShowError(ex, errorContext)
        End Try
    End Sub

    ''' <summary>
    ''' The parse session and outline writer are dropped only for an explicit dispose; _disposed is
    ''' set either way, so a second call changes nothing.
    ''' </summary>
    Protected Sub ReleaseResources(ByVal disposing As Boolean)
        If Not _disposed Then
            If disposing Then
                _parseSession = Nothing
                _outlineWriter = Nothing
            End If
        End If
        _disposed = True
    End Sub

    ''' <summary>
    ''' Releases the held references, then passes the instance to TraceLogger.DisposeObject.
    ''' </summary>
    Friend Sub Dispose() Implements IDisposable.Dispose
        ReleaseResources(True)
        TraceLogger.DisposeObject(Me, 704, ChrW(&H2FF))
    End Sub

    ''' <summary>
    ''' A shared constructor runs once, before the first instance is created or a shared member is
    ''' used, so Bootstrapper.Initialize finishes before any of that.
    ''' </summary>
    Shared Sub New()
        Bootstrapper.Initialize()
    End Sub

    ''' <summary>
    ''' Returns the value's ToString text; for an enum that is the member name, or the number when
    ''' no member matches.
    ''' </summary>
    Friend Shared Function EnumToName(Of T0 As Structure)(ByVal value As T0, ByVal key As Short, ByVal salt As Char) As String
        Return value.ToString()
    End Function

    ''' <summary>
    ''' Assigns the picture to the render image. The constraints let RenderItem pass a RenderImage
    ''' and whatever TextScanner.LoadImage returns, provided it is a System.Drawing.Image.
    ''' </summary>
    Friend Shared Sub SetRenderImage(Of T0 As System.Drawing.Image, T1 As C1.C1Preview.RenderImage)(ByVal target As T1, ByVal picture As T0, ByVal key As Short, ByVal salt As Integer)
        target.Image = picture
    End Sub

    ''' <summary>
    ''' Shows or hides any Control subtype through its Visible property.
    ''' </summary>
    Friend Shared Sub SetControlVisible(Of T0 As System.Windows.Forms.Control)(ByVal control As T0, ByVal visible As Boolean, ByVal key As Integer, ByVal salt As Integer)
        control.Visible = visible
    End Sub

    ''' <summary>
    ''' Reads IsCollapsed from any Outline subtype.
    ''' </summary>
    Friend Shared Function GetOutlineCollapsed(Of T0 As OutlinesSupport.Outline)(ByVal outline As T0, ByVal key As Char, ByVal salt As Integer) As Boolean
        Return outline.IsCollapsed
    End Function

    ''' <summary>
    ''' Sets the layout's page footer to the given render object, replacing any earlier footer.
    ''' </summary>
    Friend Shared Sub SetPageFooter(Of T0 As C1.C1Preview.RenderObject, T1 As C1.C1Preview.PageLayout)(ByVal layout As T1, ByVal footer As T0, ByVal key As Integer, ByVal salt As Integer)
        layout.PageFooter = footer
    End Sub

    ''' <summary>
    ''' Returns the current local date and time from Now.
    ''' </summary>
    Friend Shared Function GetCurrentTime(ByVal key As Short, ByVal salt As Integer) As DateTime
        Return Now
    End Function

    ''' <summary>
    ''' Returns the node's Value, which XmlNode gives as Nothing for element and document nodes.
    ''' </summary>
    Friend Shared Function GetNodeValue(Of T0 As System.Xml.XmlNode)(ByVal node As T0, ByVal key As Short, ByVal salt As Short) As String
        Return node.Value
    End Function

    ''' <summary>
    ''' Returns the font's Background string.
    ''' </summary>
    Friend Shared Function GetFontBackground(Of T0 As S1PrintPreviewControl.clsFont)(ByVal font As T0, ByVal key As Short, ByVal salt As Integer) As String
        Return font.Background
    End Function

    ''' <summary>
    ''' The name must be a String at run time: DirectCast from Object throws InvalidCastException
    ''' for any other class, while Nothing passes the cast.
    ''' </summary>
    Friend Shared Sub SetControlName(Of T0 As Class, T1 As System.Windows.Forms.Control)(ByVal control As T1, ByVal name As T0, ByVal key As Short, ByVal salt As Integer)
        control.Name = DirectCast(CObj(name), String)
    End Sub

    ''' <summary>
    ''' Sets the border style of any text box subtype.
    ''' </summary>
    Friend Shared Sub SetBorderStyle(Of T0 As System.Windows.Forms.TextBoxBase)(ByVal box As T0, ByVal style As System.Windows.Forms.BorderStyle, ByVal key As Char, ByVal salt As Short)
        box.BorderStyle = style
    End Sub

    ''' <summary>
    ''' Sets whether the toolbar's drop-down buttons show arrows.
    ''' </summary>
    Friend Shared Sub SetDropDownArrows(Of T0 As System.Windows.Forms.ToolBar)(ByVal bar As T0, ByVal value As Boolean, ByVal key As Short, ByVal salt As Short)
        bar.DropDownArrows = value
    End Sub

    ''' <summary>
    ''' Sets whether the toolbar shows tooltips for its buttons.
    ''' </summary>
    Friend Shared Sub SetShowToolTips(Of T0 As System.Windows.Forms.ToolBar)(ByVal bar As T0, ByVal value As Boolean, ByVal key As Char, ByVal salt As Char)
        bar.ShowToolTips = value
    End Sub

    ''' <summary>
    ''' FileDialog.FilterIndex is 1-based, so an index of 1 selects the first filter.
    ''' </summary>
    Friend Shared Sub SetFilterIndex(Of T0 As System.Windows.Forms.FileDialog)(ByVal dialog As T0, ByVal index As Integer, ByVal key As Short, ByVal salt As Integer)
        dialog.FilterIndex = index
    End Sub

    ''' <summary>
    ''' Bundles a TextScanner with a position and three flags in one reference object; New leaves
    ''' every field at its default of False, Nothing or 0.
    ''' </summary>
    Friend NotInheritable Class ScanState
        Friend Active As Boolean
        Friend Scanner As TextScanner
        Friend Position As Int32
        Friend Pending As Boolean
        Friend Done As Boolean

        Friend Sub New()
        End Sub
    End Class

    ''' <summary>
    ''' What OutlineFormatter keeps between the lines it reads.
    ''' </summary>
    Friend NotInheritable Class RenderState
        ''' <summary>
        ''' Level starts at 0 and the three flags at False, since the class sets no initial values.
        ''' </summary>
        Friend Level As Integer
        Friend InBlock As Boolean
        Friend IsSuspended As Boolean
        Friend IsPending As Boolean
    End Class
End Class
End Namespace

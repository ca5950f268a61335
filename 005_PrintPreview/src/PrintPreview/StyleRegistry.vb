' Maps token kinds to print-document styles and renders a token list into a preview document, one
' render object per token. The constructor fills a StyleTable with a row of style ids for each
' token kind, and GetActionStyle picks one column of that row by language. ParseLines walks the
' tokens and sets the inherited _defaultStyle before each CreateRenderObject call. For embedded
' code, script or style blocks and CDATA sections it re-parses the inner text and either calls
' itself recursively or hands whole lines to the code and preview renderers. Parser state,
' CodeExtractor.CurrentKind and the document's connecting-lines flag are shared, so each block
' saves or resets them around its work; Option Compare Text makes the plain = string tests here
' ignore case.
Option Compare Text

Imports S1PrintPreviewControl
Imports StyleId = S1PrintPreviewControl.S1PrintDocument.enSTYLES

Namespace PrintPreview

    ''' <summary>
    ''' Owns a CodeRenderer, a PrintPreviewRenderer and a TokenParser, which Dispose releases; the
    ''' style table lives as long as the instance and is cleared on dispose.
    ''' </summary>
    Friend NotInheritable Class StyleRegistry
        Inherits OutlineRenderer
        Implements IDisposable

#Region "Members"

        Private mAborted As Boolean
        Private mOutlineEntries As SortedList
        ''' <summary>
        ''' Holds the language being rendered and the text-collection flags; nested blocks overwrite
        ''' its Language, and Dispose replaces it with a fresh value.
        ''' </summary>
        Private mViewType As CodeExtractor.PrintViewType
        Private mStyles As StyleTable
        ''' <summary>
        ''' Replaced with a new element at the start of every ParseLines call, including recursive
        ''' ones.
        ''' </summary>
        Private mCurrentElement As CodeExtractor.CodeElement2
        ''' <summary>
        ''' Passed unchanged to every EmitRow and RenderItem call for block lines.
        ''' </summary>
        Private mColorItem As CodeExtractor.ColorItemKind
        ''' <summary>
        ''' Set once Dispose has run so repeated calls do nothing.
        ''' </summary>
        Private mDisposed As Boolean

        Private mItems As ArrayList
        Private mLoader As ResourceLookup
        Private mSource As S1RenderSourceCode
        Private mRenderArea As S1RenderArea
        Private mStyleTags As SortedList
        Private mCodeRenderer As CodeRenderer
        Private mPreviewRenderer As PrintPreviewRenderer

#End Region

        ''' <summary>
        ''' The passed collections, settings and render area are handed to both inner renderers, so
        ''' rows they emit end up in the same outline list, index settings and render area as this
        ''' instance's own render objects.
        ''' </summary>
        Friend Sub New(ByVal loader As ResourceLookup, ByRef source As S1RenderSourceCode, ByRef outlineEntries As SortedList, ByRef printSettings As PrintIndexBuilder, ByRef renderArea As S1RenderArea, ByRef styleTags As SortedList)
            MyBase.New(source, loader)
            mItems = New ArrayList()
            _pendingObjects = New ArrayList()
            mOutlineEntries = New SortedList()
            _printSettings = New PrintIndexBuilder()
            mLoader = loader
            mSource = source
            mOutlineEntries = outlineEntries
            _printSettings = printSettings
            mRenderArea = renderArea
            mStyleTags = styleTags
            _isPrinting = False
            mAborted = False
            _previewHelper = New TokenParser()
            ' Both renderers get the same six objects, so block lines rendered by either share
            ' state with tokens rendered here.
            mCodeRenderer = New CodeRenderer(mLoader, mSource, mOutlineEntries, _printSettings, mRenderArea, mStyleTags)
            mPreviewRenderer = New PrintPreviewRenderer(mLoader, mSource, mOutlineEntries, _printSettings, mRenderArea, mStyleTags)
            mStyles = New StyleTable()
            ' Makes the first ParseLines call open an outline once before any token is emitted.
            _hasOutlines = True
            ' The view type starts as plain text in the Started state, with text collection and
            ' output skipping both off.
            mViewType = New CodeExtractor.PrintViewType()
            mViewType.Language = TokenParser.KeyBeta.PlainText
            mViewType.State = CodeExtractor.ExtractorState.Started
            mViewType.CollectText = False
            mViewType.SkipOutput = False

            ' The StyleEntry constructor takes normal, hover, pressed, fallback in that order, so
            ' the second column becomes Hover and the third Pressed; for Comment that gives Normal
            ' 59, Hover 157, Pressed 170. Each kind is added once, since adding a kind twice makes
            ' DictionaryBase throw.
            With mStyles
                .Add(New StyleEntry(TokenParser.ActionKind.Text, CType(58, StyleId), CType(156, StyleId), CType(169, StyleId), CType(114, StyleId)))
                .Add(New StyleEntry(TokenParser.ActionKind.Comment, CType(59, StyleId), CType(157, StyleId), CType(170, StyleId), CType(114, StyleId)))
                .Add(New StyleEntry(TokenParser.ActionKind.Keyword, CType(59, StyleId), CType(158, StyleId), CType(171, StyleId), CType(114, StyleId)))
                .Add(New StyleEntry(TokenParser.ActionKind.Identifier, CType(114, StyleId), CType(159, StyleId), CType(172, StyleId), CType(114, StyleId)))
                .Add(New StyleEntry(TokenParser.ActionKind.Number, CType(114, StyleId), CType(114, StyleId), CType(114, StyleId), CType(114, StyleId)))
                .Add(New StyleEntry(TokenParser.ActionKind.StringLiteral, CType(60, StyleId), CType(160, StyleId), CType(173, StyleId), CType(60, StyleId)))
                .Add(New StyleEntry(TokenParser.ActionKind.InlineCode, CType(65, StyleId), CType(161, StyleId), CType(174, StyleId), CType(114, StyleId)))
                .Add(New StyleEntry(TokenParser.ActionKind.Attribute, CType(114, StyleId), CType(114, StyleId), CType(175, StyleId), CType(114, StyleId)))
                ' Rows whose first three ids are equal resolve to the same style whatever language
                ' GetActionStyle is given.
                .Add(New StyleEntry(TokenParser.ActionKind.ScriptBlock, CType(114, StyleId), CType(114, StyleId), CType(114, StyleId), CType(114, StyleId)))
                .Add(New StyleEntry(TokenParser.ActionKind.StyleBlock, CType(114, StyleId), CType(114, StyleId), CType(114, StyleId), CType(114, StyleId)))
                .Add(New StyleEntry(TokenParser.ActionKind.Word, CType(114, StyleId), CType(114, StyleId), CType(114, StyleId), CType(114, StyleId)))
                .Add(New StyleEntry(TokenParser.ActionKind.Operator, CType(114, StyleId), CType(114, StyleId), CType(114, StyleId), CType(114, StyleId)))
                .Add(New StyleEntry(TokenParser.ActionKind.ServerCode, CType(114, StyleId), CType(114, StyleId), CType(114, StyleId), CType(114, StyleId)))
                .Add(New StyleEntry(TokenParser.ActionKind.TagName, CType(61, StyleId), CType(166, StyleId), CType(179, StyleId), CType(114, StyleId)))
                .Add(New StyleEntry(TokenParser.ActionKind.CharLiteral, CType(114, StyleId), CType(162, StyleId), CType(178, StyleId), CType(114, StyleId)))
                .Add(New StyleEntry(TokenParser.ActionKind.Preprocessor, CType(74, StyleId), CType(74, StyleId), CType(74, StyleId), CType(114, StyleId)))
                .Add(New StyleEntry(TokenParser.ActionKind.Region, CType(114, StyleId), CType(167, StyleId), CType(180, StyleId), CType(114, StyleId)))
                .Add(New StyleEntry(TokenParser.ActionKind.Delimiter, CType(64, StyleId), CType(114, StyleId), CType(114, StyleId), CType(114, StyleId)))
                .Add(New StyleEntry(TokenParser.ActionKind.Markup, CType(65, StyleId), CType(161, StyleId), CType(174, StyleId), CType(114, StyleId)))
                .Add(New StyleEntry(TokenParser.ActionKind.DocComment, CType(114, StyleId), CType(168, StyleId), CType(181, StyleId), CType(114, StyleId)))
                .Add(New StyleEntry(TokenParser.ActionKind.ErrorText, CType(6, StyleId), CType(6, StyleId), CType(6, StyleId), CType(114, StyleId)))
            End With
        End Sub

        ''' <summary>
        ''' returns the style of the document for a token kind in the given language
        ''' </summary>
        Private Function GetActionStyle(ByVal kind As TokenParser.ActionKind, ByVal language As TokenParser.KeyBeta) As C1.C1Preview.Style
            ' Only one column of the entry is read per call; the fourth id given to StyleEntry has
            ' no property and is not consulted here.
            Dim entry As StyleEntry
            Dim result As Object

            ' A kind with no row yields a StyleEntry with default field values rather than an
            ' exception.
            entry = mStyles.Find(kind)
            result = Nothing
            ' Cpp resolves Normal and Html resolves Pressed; Script and Css resolve Hover, and any
            ' other language reads Normal straight from mSource.PrintDocument. For Comment under
            ' Html this picks 170; under Css it picks 157.
            Select Case language
                Case TokenParser.KeyBeta.Cpp
                    result = Global.VSNETcodePrint2010.ColorEventArgs.ResolveStyle(Of S1PrintDocument)(AboutDialog.GetPrintDocument(Of S1RenderSourceCode)(mSource, 275, 297), entry.Normal, 464, ChrW(411))
                Case TokenParser.KeyBeta.Html
                    result = Global.VSNETcodePrint2010.ColorEventArgs.ResolveStyle(Of S1PrintDocument)(AboutDialog.GetPrintDocument(Of S1RenderSourceCode)(mSource, 288, 282), entry.Pressed, 174, ChrW(229))
                Case TokenParser.KeyBeta.Script, TokenParser.KeyBeta.Css
                    result = AboutDialog.GetPrintDocument(Of S1RenderSourceCode)(mSource, 777, 819).getStyle(entry.Hover)
                Case Else
                    result = mSource.PrintDocument.getStyle(entry.Normal)
            End Select

            ' TryCast yields Nothing if the resolved object is not a C1Preview Style.
            Return TryCast(result, C1.C1Preview.Style)
        End Function

        ''' <summary>
        ''' renders the given tokens into the document
        ''' </summary>
        Friend Sub ParseLines(ByRef chars() As Char, ByRef position As Integer, ByRef header As String, ByRef state As TokenParser.ParseState, ByVal parseFirst As Boolean, ByRef tokens As List(Of TokenParser.KeyPair), ByVal language As TokenParser.KeyBeta, ByVal showNumbers As Boolean)
            Dim token As TokenParser.KeyPair
            Dim index As Integer
            Dim lineIndex As Integer
            Dim elementKind As EnvDTE.vsCMElement
            Dim isMatch As Boolean
            Dim isContinued As Boolean
            Dim lineKind As EnvDTE.vsCMElement
            Dim lineMatch As Boolean
            Dim lineContinued As Boolean
            ' Fetched before the Try so the Catch block can use it.
            Dim errorText As String = ResourceLookup.GetString(Nothing, Nothing, 1348464051, 7)

            Try
                CodeExtractor.Logger.Write(OutlinePrinter.DecodeString(8, Nothing, 2027932192), TokenParser.DecodeCachedString(6, 667824226, Nothing), ResourceLookup.GetString(Nothing, Nothing, 1348464050, 6))

                ' Only when parseFirst is set are chars tokenized from position into tokens;
                ' recursive calls pass False together with a list that is already filled.
                If parseFirst Then
                    _previewHelper.ParseDocument(chars, position, tokens, True, language)
                End If

                mCurrentElement = New CodeExtractor.CodeElement2()
                ' One-shot outline opening, done only for the first call after construction.
                If _hasOutlines Then
                    ProcessOutline(Nothing, False)
                    _hasOutlines = False
                End If

                ' Resets line connections on the source document before any object of this call is
                ' emitted.
                ParseSession.ApplyLineConnection(Of S1RenderSourceCode)(mSource, BasPrintPreviewMain.LineConnectionType.None, ChrW(954), 917)

                For index = 0 To tokens.Count - 1
                    token = tokens(index)
                    Select Case token.SecondKey

                        ' Embedded code is re-tokenized in chunks and each chunk is rendered by a
                        ' recursive call; CurrentKind is left at the detected language afterwards.
                        Case TokenParser.ActionKind.EmbeddedCode, TokenParser.ActionKind.InlineCode, TokenParser.ActionKind.ServerCode
                            Dim codeLanguage As String = ResourceLookup.GetString(Nothing, Nothing, 1348464055, 3)
                            Dim codeTokens As List(Of TokenParser.KeyPair) = Nothing
                            Dim codeHeader As String = ResourceLookup.GetString(Nothing, Nothing, 1348464050, 6)
                            Dim codePosition As Integer = 0
                            Dim codeText As String = token.Label
                            Dim codeState As TokenParser.ParseState = TokenParser.ParseState.Idle
                            ' The language comes from a fixed string, not from the token, and is
                            ' published to CodeExtractor.CurrentKind for the parser.
                            mViewType.Language = CodeExtractor.DetectProjectKind(codeLanguage)
                            CodeExtractor.CurrentKind = mViewType.Language
                            _previewHelper.SetState(TokenParser.ParseState.Idle)
                            Dim codeChars() As Char = CharBuffer.ToChars(Of String)(codeText, 580, 617)
                            ' The loop ends only once ParseDocument has moved codePosition past
                            ' the last char; the recursive call does not move it because it passes
                            ' parseFirst False.
                            While codePosition < codeChars.Length
                                _previewHelper.ParseDocument(codeChars, codePosition, codeTokens, False, mViewType.Language)
                                ProcessOutline(Nothing, False)
                                ' The recursive call clears codeTokens at its end, so each chunk
                                ' is parsed into an empty list.
                                Me.ParseLines(Nothing, codePosition, codeHeader, codeState, False, codeTokens, mViewType.Language, showNumbers)
                            End While
                            _previewHelper.SetState(TokenParser.ParseState.Idle)

                        ' A script or style block is split into its opening tag, body and closing
                        ' part. The tag is tokenized and rendered recursively, the body goes line
                        ' by line to the inner renderers, and the closing text is emitted as three
                        ' styled objects.
                        Case TokenParser.ActionKind.ScriptBlock, TokenParser.ActionKind.StyleBlock
                            Dim innerTokens As List(Of TokenParser.KeyPair) = Nothing
                            Dim innerHeader As String = ResourceLookup.GetString(Nothing, Nothing, 1348464049, 5)
                            Dim innerPosition As Integer = 0
                            Dim scanner As New TextScanner(token.Label)
                            ' Scanner mode is taken directly from the outer language value by
                            ' cast.
                            scanner.Mode = CType(language, TextScanner.ScanMode)
                            Dim openTag As String = scanner.ReadUntil(SourceCodeRenderer.LookupString(1345251734, 13L, 6))
                            ' Something is appended to the opening-tag text before it is
                            ' tokenized, so the parser sees a closed fragment.
                            Dim code As String = PrintOptionsForm.JoinStrings(Of String, String)(openTag, SourceCodeRenderer.LookupString(1345251734, 10L, 6), ChrW(587), 571)
                            Dim innerChars() As Char = CharBuffer.ToChars(Of String)(code, 967, 1002)
                            ' The block's language is detected from its opening tag and drives
                            ' both the tag parse and the body rendering.
                            mViewType.Language = CodeExtractor.DetectProjectKind(openTag)
                            Dim innerState As TokenParser.ParseState = TokenParser.ParseState.Idle
                            _previewHelper.SetState(TokenParser.ParseState.Idle)
                            _previewHelper.ParseDocument(innerChars, innerPosition, innerTokens, False, mViewType.Language)
                            Me.ParseLines(Nothing, innerPosition, innerHeader, innerState, False, innerTokens, mViewType.Language, showNumbers)
                            ' Moves the scanner past the opening tag and one more char so the body
                            ' read starts after it.
                            scanner.Advance(MainForm2.GetLength(Of String)(openTag, 1011, 910) + 1)
                            ' CurrentKind and the connecting-lines flag are saved here and
                            ' restored after the body, so an outer call continues with its own
                            ' settings.
                            Dim savedKind As TokenParser.KeyBeta = CodeExtractor.CurrentKind
                            CodeExtractor.CurrentKind = mViewType.Language
                            Dim savedBlockConnectingLines As Boolean = TextUtilities.ReadConnectingLinesFlag(Of S1RenderSourceCode)(mSource, 713, 682)
                            CodeTreeForm.SetConnectingLines(Of S1RenderSourceCode)(mSource, False, ChrW(889), ChrW(864))
                            Dim body As String = scanner.ReadUntil(TokenParser.DecodeCachedString(2, 667825573, Nothing))
                            ' Splitting on carriage return only; any other line-ending chars stay
                            ' inside the pieces.
                            Dim lines() As String = TraceLogger2.SplitText(Of String)(body, New Char() {ControlChars.Cr}, 25, 21)
                            For lineIndex = 0 To lines.Length - 1
                                Dim line As String = lines(lineIndex)
                                ' Every piece but the last gets a suffix appended, so a body of
                                ' "a", CR, "b", CR, "c" gives three rows with the suffix on the
                                ' first two and "c" left bare.
                                If lineIndex < lines.Length - 1 Then
                                    line = PrintOptionsForm.JoinStrings(Of String, String)(line, OutlinePrinter.DecodeString(5, Nothing, 2027932069), ChrW(890), 778)
                                End If
                                ' The token's FirstKey picks the renderer: plain text goes to the
                                ' code renderer as a row, while Basic, Html and anything else go
                                ' to the preview renderer as Basic or Xml items.
                                Select Case token.FirstKey
                                    Case TokenParser.KeyBeta.PlainText
                                        ' TryParseElementKind fills elementKind only in this
                                        ' branch; the other branches pass whatever value it
                                        ' already holds.
                                        isMatch = CodeExtractor.TryParseElementKind(line, elementKind)
                                        mCodeRenderer.EmitRow(line, elementKind, line, isMatch, False, False, False, False, False, mColorItem, showNumbers)
                                    Case TokenParser.KeyBeta.Basic
                                        ' isMatch tests the whole token label, not the line, so it
                                        ' has the same value for every line of the block.
                                        isMatch = ParseSession.FindIndex(Of String, String)(token.Label, SourceCodeRenderer.LookupString(1345249724, 1L, 5), 643, 728) >= 0
                                        mPreviewRenderer.RenderItem(TokenParser.KeyBeta.Basic, CodeExtractor.PageCount, line, elementKind, ResourceLookup.GetString(Nothing, Nothing, 1348464053, 1), isMatch, isContinued, False, False, False, mColorItem, showNumbers)
                                    Case TokenParser.KeyBeta.Html
                                        isMatch = ParseSession.FindIndex(Of String, String)(token.Label, SourceCodeRenderer.LookupString(1345249720, 6L, 1), 856, 771) >= 0
                                        ' Html bodies are rendered as Xml items.
                                        mPreviewRenderer.RenderItem(TokenParser.KeyBeta.Xml, CodeExtractor.PageCount, line, elementKind, ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2), isMatch, isContinued, False, False, False, mColorItem, showNumbers)
                                    Case Else
                                        isMatch = ParseSession.FindIndex(Of String, String)(token.Label, SourceCodeRenderer.LookupString(1345249721, 14L, 0), 74, 17) >= 0
                                        mPreviewRenderer.RenderItem(TokenParser.KeyBeta.Xml, CodeExtractor.PageCount, line, elementKind, ResourceLookup.GetString(Nothing, Nothing, 1348464052, 0), isMatch, isContinued, False, False, False, mColorItem, showNumbers)
                                End Select
                            Next
                            ' The closing part is emitted as three objects styled InlineCode,
                            ' TagName, InlineCode in the outer language.
                            _defaultStyle = GetActionStyle(TokenParser.ActionKind.InlineCode, language)
                            CreateRenderObject(ResourceLookup.GetString(Nothing, Nothing, 1348463563, 3), _defaultStyle)
                            _defaultStyle = GetActionStyle(TokenParser.ActionKind.TagName, language)
                            CreateRenderObject(Tokenizer.ReadTableString(4, 8850067, Nothing, 5), _defaultStyle)
                            _defaultStyle = GetActionStyle(TokenParser.ActionKind.InlineCode, language)
                            CreateRenderObject(SourceCodeRenderer.LookupString(1345251735, 7L, 7), _defaultStyle)
                            _previewHelper.SetState(TokenParser.ParseState.Idle)
                            ' Restores what the block changed and leaves the parser Idle for the
                            ' next token.
                            CodeExtractor.CurrentKind = savedKind
                            CodeTreeForm.SetConnectingLines(Of S1RenderSourceCode)(mSource, savedBlockConnectingLines, ChrW(516), ChrW(541))
                            _previewHelper.SetState(TokenParser.ParseState.Idle)

                        ' Words that match any string in this list get Keyword style; all others
                        ' get Text style.
                        Case TokenParser.ActionKind.Word
                            Dim word As String = token.Label
                            ' The first fourteen tests go through CompareStrings; the last five
                            ' use =, which ignores case under Option Compare Text.
                            If PreviewPresenter.CompareStrings(Of String, String)(word, StringDecryptor.LookupString(2, GetType(ParseOptions), 272579194), True, 570, 633) = 0 _
                                OrElse PreviewPresenter.CompareStrings(Of String, String)(word, PreviewPresenter.LookupString(1270821825, 2, " "c), True, 137, 202) = 0 _
                                OrElse PreviewPresenter.CompareStrings(Of String, String)(word, OutlinePrinter.DecodeString(5, Nothing, 2027933325), True, 631, 564) = 0 _
                                OrElse PreviewPresenter.CompareStrings(Of String, String)(word, CodeTreeForm.ReadCachedText(2, 1926743877, "C"c), True, 552, 619) = 0 _
                                OrElse PreviewPresenter.CompareStrings(Of String, String)(word, ResourceLookup.GetString(Nothing, Nothing, 1348463410, 7), True, 86, 21) = 0 _
                                OrElse PreviewPresenter.CompareStrings(Of String, String)(word, PreviewPresenter.LookupString(1270821853, 2, ChrW(197)), True, 681, 746) = 0 _
                                OrElse PreviewPresenter.CompareStrings(Of String, String)(word, OutlinePrinter.DecodeString(6, Nothing, 2027933338), True, 915, 976) = 0 _
                                OrElse PreviewPresenter.CompareStrings(Of String, String)(word, CodeTreeForm.ReadCachedText(2, 1926743875, "?"c), True, 58, 121) = 0 _
                                OrElse PreviewPresenter.CompareStrings(Of String, String)(word, ResourceLookup.GetString(Nothing, Nothing, 1348463420, 1), True, 638, 573) = 0 _
                                OrElse PreviewPresenter.CompareStrings(Of String, String)(word, PreviewPresenter.LookupString(1270821855, 8, "s"c), True, 944, 1011) = 0 _
                                OrElse PreviewPresenter.CompareStrings(Of String, String)(word, OutlinePrinter.DecodeString(2, Nothing, 2027933331), True, 7, 68) = 0 _
                                OrElse PreviewPresenter.CompareStrings(Of String, String)(word, CodeTreeForm.ReadCachedText(8, 1926743868, ChrW(144)), True, 892, 831) = 0 _
                                OrElse PreviewPresenter.CompareStrings(Of String, String)(word, ResourceLookup.GetString(Nothing, Nothing, 1348463394, 4), True, 800, 867) = 0 _
                                OrElse PreviewPresenter.CompareStrings(Of String, String)(word, PreviewPresenter.LookupString(1270821863, 8, ChrW(222)), True, 447, 508) = 0 _
                                OrElse word = OutlinePrinter.DecodeString(6, Nothing, 2027933354) _
                                OrElse word = CodeTreeForm.ReadCachedText(3, 1926743855, "2"c) _
                                OrElse word = ResourceLookup.GetString(Nothing, Nothing, 1348463400, 7) _
                                OrElse word = PreviewPresenter.LookupString(1270821858, 5, ChrW(242)) _
                                OrElse word = OutlinePrinter.DecodeString(1, Nothing, 2027933347) Then
                                _defaultStyle = GetActionStyle(TokenParser.ActionKind.Keyword, language)
                                CreateRenderObject(token.Label, _defaultStyle)
                            Else
                                _defaultStyle = GetActionStyle(TokenParser.ActionKind.Text, language)
                                CreateRenderObject(token.Label, _defaultStyle)
                            End If

                        ' Collected text grows only when CollectText is set; the current outline
                        ' row is closed and the remaining tokens are skipped, though the list is
                        ' still cleared after the loop.
                        Case TokenParser.ActionKind.EndOfText
                            If mViewType.CollectText Then
                                CharBuffer.AppendText(Of String, System.Text.StringBuilder)(mViewType.Collected, token.Label, 968, 1005)
                            End If
                            RenderOutline(Nothing)
                            Exit For

                        ' Closes the current row and opens the next one, so each line break starts
                        ' a new outline entry.
                        Case TokenParser.ActionKind.LineBreak
                            If mViewType.CollectText Then
                                CharBuffer.AppendText(Of String, System.Text.StringBuilder)(mViewType.Collected, token.Label, 502, 467)
                            End If
                            RenderOutline(Nothing)
                            ProcessOutline(Nothing, False)

                        ' Entities take the Delimiter style, not a style of their own.
                        Case TokenParser.ActionKind.Entity
                            _defaultStyle = GetActionStyle(TokenParser.ActionKind.Delimiter, language)
                            CreateRenderObject(token.Label, _defaultStyle)

                        Case TokenParser.ActionKind.Delimiter
                            _defaultStyle = GetActionStyle(TokenParser.ActionKind.Delimiter, language)
                            CreateRenderObject(token.Label, _defaultStyle)

                        ' A CDATA section is emitted as an opening marker, the extracted content
                        ' line by line through the inner renderers, and a closing marker. The
                        ' connecting-lines flag is saved and restored around it; CurrentKind is
                        ' not changed here.
                        Case TokenParser.ActionKind.Cdata
                            Dim blockText As String = token.Label
                            ' The opening marker uses style id 64 through GetStyle, so its style
                            ' does not depend on language, unlike the Delimiter-styled closing
                            ' marker.
                            _defaultStyle = GetStyle(CType(64, StyleId))
                            CreateRenderObject(TokenParser.DecodeCachedString(4, 667825582, Nothing), _defaultStyle)
                            Dim blockScanner As New TextScanner(blockText)
                            blockScanner.Mode = CType(language, TextScanner.ScanMode)
                            ' The scanner reads up to a terminating marker; ExtractBetween then
                            ' trims the content against endMarker before a text replacement is
                            ' applied.
                            Dim content As String = blockScanner.ReadUntil(CodeTreeForm.ReadCachedText(6, 1926743882, ChrW(220)))
                            Dim endMarker As String = TokenParser.DecodeCachedString(3, 667825577, Nothing)
                            content = CodeExtractor.ExtractBetween(content, endMarker)
                            content = TextHelpers.ReplaceText(Of String, String, String)(content, ResourceLookup.GetString(Nothing, Nothing, 1348463972, 5), OutlinePrinter.DecodeString(4, Nothing, 2027932068), ChrW(890), ChrW(774))
                            ' Same carriage-return split as for script blocks; every line but the
                            ' last gets the same suffix appended.
                            Dim blockLines() As String = TraceLogger2.SplitText(Of String)(content, New Char() {ControlChars.Cr}, 518, 522)
                            Dim savedConnectingLines As Boolean = TextUtilities.ReadConnectingLinesFlag(Of S1RenderSourceCode)(mSource, 713, 682)
                            CodeTreeForm.SetConnectingLines(Of S1RenderSourceCode)(mSource, False, ChrW(302), ChrW(311))
                            For lineIndex = 0 To blockLines.Length - 1
                                Dim blockLine As String = blockLines(lineIndex)
                                If lineIndex <> blockLines.Length - 1 Then
                                    blockLine = PrintOptionsForm.JoinStrings(Of String, String)(blockLine, OutlinePrinter.DecodeString(5, Nothing, 2027932069), ChrW(317), 333)
                                End If
                                Select Case token.FirstKey
                                    Case TokenParser.KeyBeta.PlainText
                                        lineMatch = CodeExtractor.TryParseElementKind(blockLine, lineKind)
                                        mCodeRenderer.EmitRow(blockLine, lineKind, blockLine, lineMatch, False, False, False, False, False, mColorItem, showNumbers)
                                    Case TokenParser.KeyBeta.Basic
                                        ' The Basic search string differs from the one used for
                                        ' script bodies, and as there it is matched against the
                                        ' whole token label.
                                        lineMatch = ParseSession.FindIndex(Of String, String)(token.Label, SourceCodeRenderer.LookupString(1345249720, 8L, 1), 695, 748) >= 0
                                        mPreviewRenderer.RenderItem(TokenParser.KeyBeta.Basic, CodeExtractor.PageCount, blockLine, lineKind, ResourceLookup.GetString(Nothing, Nothing, 1348464049, 5), lineMatch, lineContinued, False, False, False, mColorItem, showNumbers)
                                    Case TokenParser.KeyBeta.Html
                                        lineMatch = ParseSession.FindIndex(Of String, String)(token.Label, SourceCodeRenderer.LookupString(1345249727, 11L, 6), 87, 12) >= 0
                                        mPreviewRenderer.RenderItem(TokenParser.KeyBeta.Xml, CodeExtractor.PageCount, blockLine, lineKind, ResourceLookup.GetString(Nothing, Nothing, 1348464053, 1), lineMatch, lineContinued, False, False, False, mColorItem, showNumbers)
                                    Case Else
                                        lineMatch = ParseSession.FindIndex(Of String, String)(token.Label, SourceCodeRenderer.LookupString(1345249727, 11L, 6), 550, 637) >= 0
                                        mPreviewRenderer.RenderItem(TokenParser.KeyBeta.Xml, CodeExtractor.PageCount, blockLine, lineKind, ResourceLookup.GetString(Nothing, Nothing, 1348464052, 0), lineMatch, lineContinued, False, False, False, mColorItem, showNumbers)
                                End Select
                            Next
                            _defaultStyle = GetActionStyle(TokenParser.ActionKind.Delimiter, language)
                            CreateRenderObject(CodeTreeForm.ReadCachedText(2, 1926743886, ChrW(232)), _defaultStyle)
                            CodeTreeForm.SetConnectingLines(Of S1RenderSourceCode)(mSource, savedConnectingLines, ChrW(516), ChrW(541))
                            _previewHelper.SetState(TokenParser.ParseState.Idle)

                        ' Markup tokens that match either pattern are styled as delimiters; the
                        ' rest get the Markup style.
                        Case TokenParser.ActionKind.Markup
                            If TraceLogger2.MatchText(Of String, String)(token.Label, TokenParser.DecodeCachedString(5, 667825583, Nothing), 593, 573) _
                                Or ConfigReader.MatchesText(Of String, String)(token.Label, CodeTreeForm.ReadCachedText(8, 1926743876, ChrW(0)), 665, ChrW(758)) Then
                                _defaultStyle = GetActionStyle(TokenParser.ActionKind.Delimiter, language)
                            Else
                                _defaultStyle = GetActionStyle(TokenParser.ActionKind.Markup, language)
                            End If
                            CreateRenderObject(token.Label, _defaultStyle)

                        ' All remaining kinds are styled by their own SecondKey, which can be a
                        ' kind with no table row.
                        Case Else
                            _defaultStyle = GetActionStyle(token.SecondKey, language)
                            CreateRenderObject(token.Label, _defaultStyle)

                    End Select
                Next

                ' Leaves the caller's list empty; if an exception is raised earlier the list keeps
                ' its tokens.
                tokens.Clear()

            Catch ex As Exception
                ' Exceptions are shown to the user and not rethrown, so a failure part way leaves
                ' the objects already emitted in the document.
                CodeExtractor.ShowError(ex, errorText)
            End Try
        End Sub

#Region "Interface IDisposable"

        ''' <summary>
        ''' Inner renderers and the parser are released only when disposing is True; the view type
        ''' reset and the style-table clear run in both cases, and only on the first call.
        ''' </summary>
        Protected Sub Dispose(ByVal disposing As Boolean)
            If Not mDisposed Then
                If disposing Then
                    If mCodeRenderer IsNot Nothing Then
                        mCodeRenderer.Dispose()
                        mCodeRenderer = Nothing
                    End If
                    If mPreviewRenderer IsNot Nothing Then
                        mPreviewRenderer.Dispose()
                        mPreviewRenderer = Nothing
                    End If
                    If _previewHelper IsNot Nothing Then
                        _previewHelper.Dispose()
                        _previewHelper = Nothing
                    End If
                End If
                ' A fresh view type drops any collected text and language from earlier rendering.
                mViewType = New CodeExtractor.PrintViewType()
                TokenParser.ClearDictionary(Of DictionaryBase)(mStyles, ChrW(407), ChrW(467))
            End If
            mDisposed = True
        End Sub

        ''' <summary>
        ''' Runs the full dispose path, then passes the instance to TraceLogger.DisposeObject.
        ''' </summary>
        Friend Sub Dispose() Implements IDisposable.Dispose
            Me.Dispose(True)
            TraceLogger.DisposeObject(Of Object)(Me, 374, ChrW(329))
        End Sub

#End Region

#Region "Helpers"

        ''' <summary>
        ''' The result is point.X; seed and key do not affect it.
        ''' </summary>
        Friend Shared Function ComputeOffset(ByRef point As System.Drawing.Point, ByVal seed As Char, ByVal key As Integer) As Integer
            Return point.X
        End Function

        ''' <summary>
        ''' ArrayList throws ArgumentOutOfRangeException when index is negative or not less than
        ''' Count.
        ''' </summary>
        Friend Shared Sub SetListItem(Of T0, T1 As ArrayList)(ByVal list As T1, ByVal index As Integer, ByVal value As T0, ByVal seed As Char, ByVal key As Char)
            list.Item(index) = value
        End Sub

        ''' <summary>
        ''' Both arguments are cast to String, so other reference types throw InvalidCastException;
        ''' Path.Combine returns second unchanged when it is a rooted path.
        ''' </summary>
        Friend Shared Function CombinePaths(Of T0 As Class, T1 As Class)(ByVal first As T0, ByVal second As T1, ByVal seed As Char, ByVal key As Char) As String
            Return System.IO.Path.Combine(DirectCast(CObj(first), String), DirectCast(CObj(second), String))
        End Function

        ''' <summary>
        ''' XmlElement.GetAttribute returns an empty string when the attribute is absent, not
        ''' Nothing.
        ''' </summary>
        Friend Shared Function GetAttributeValue(Of T0 As Class, T1 As System.Xml.XmlElement)(ByVal element As T1, ByVal name As T0, ByVal seed As Char, ByVal key As Integer) As String
            Return element.GetAttribute(DirectCast(CObj(name), String))
        End Function

        ''' <summary>
        ''' Root nodes have level 0 and each child is one more than its parent.
        ''' </summary>
        Friend Shared Function GetNodeLevel(Of T0 As System.Windows.Forms.TreeNode)(ByVal node As T0, ByVal seed As Short, ByVal key As Char) As Integer
            Return node.Level
        End Function

        ''' <summary>
        ''' Returns Nothing when the last rendered object is not a C1Preview RenderObject.
        ''' </summary>
        Friend Shared Function GetLastRenderObject(Of T0 As S1RenderSourceCode)(ByVal source As T0, ByVal seed As Integer, ByVal key As Integer) As C1.C1Preview.RenderObject
            Return TryCast(source.LastRenderedObject(), C1.C1Preview.RenderObject)
        End Function

        Friend Shared Sub ApplyAutoScale(Of T0 As System.Windows.Forms.Form)(ByVal form As T0, ByVal size As System.Drawing.Size, ByVal seed As Integer, ByVal key As Integer)
            form.AutoScaleBaseSize = size
        End Sub

        ''' <summary>
        ''' ResourceManager.GetString returns Nothing when no resource has the name.
        ''' </summary>
        Friend Shared Function GetResourceString(Of T0 As Class, T1 As System.Resources.ResourceManager)(ByVal manager As T1, ByVal name As T0, ByVal seed As Char, ByVal key As Integer) As String
            Return manager.GetString(DirectCast(CObj(name), String))
        End Function

        Friend Shared Sub ApplyButtonSize(Of T0 As System.Windows.Forms.Button)(ByVal button As T0, ByVal mode As System.Windows.Forms.AutoSizeMode, ByVal seed As Short, ByVal key As Integer)
            button.AutoSizeMode = mode
        End Sub

#End Region

#Region "Nested types"

        ''' <summary>
        ''' One row of the style table: a token kind used as the dictionary key plus the style ids
        ''' read through Normal, Pressed and Hover.
        ''' </summary>
        Friend Structure StyleEntry
            Private mId As TokenParser.ActionKind
            Private mNormal As StyleId
            Private mPressed As StyleId
            Private mHover As StyleId
            Private mFallback As StyleId

            ''' <summary>
            ''' Parameter order is normal, hover, pressed, fallback, which differs from the field
            ''' order, so the call sites list hover before pressed.
            ''' </summary>
            Friend Sub New(ByVal id As TokenParser.ActionKind, ByVal normal As StyleId, ByVal hover As StyleId, ByVal pressed As StyleId, ByVal fallback As StyleId)
                mId = id
                mNormal = normal
                mPressed = pressed
                mHover = hover
                mFallback = fallback
            End Sub

            Friend ReadOnly Property Id() As TokenParser.ActionKind
                Get
                    Return mId
                End Get
            End Property

            Friend ReadOnly Property Normal() As StyleId
                Get
                    Return mNormal
                End Get
            End Property

            Friend ReadOnly Property Pressed() As StyleId
                Get
                    Return mPressed
                End Get
            End Property

            Friend ReadOnly Property Hover() As StyleId
                Get
                    Return mHover
                End Get
            End Property
        End Structure

        ''' <summary>
        ''' Keyed by ActionKind through DictionaryBase, so each kind can hold at most one entry.
        ''' </summary>
        Friend NotInheritable Class StyleTable
            Inherits DictionaryBase

            ''' <summary>
            ''' Hashtable lookup returns Nothing for an unknown kind, which is mapped to a default
            ''' StyleEntry instead of failing on the unboxing cast.
            ''' </summary>
            Friend Function Find(ByVal kind As TokenParser.ActionKind) As StyleEntry
                Dim empty As StyleEntry = Nothing
                Dim found As Object = Dictionary(kind)
                If found Is Nothing Then
                    Return empty
                End If
                Return DirectCast(found, StyleEntry)
            End Function

            ''' <summary>
            ''' Uses Id as the key; a second entry for the same kind throws ArgumentException.
            ''' </summary>
            Friend Sub Add(ByVal entry As StyleEntry)
                Dictionary.Add(entry.Id, entry)
            End Sub
        End Class

#End Region

        ''' <summary>
        ''' What SourceCodeRenderer keeps between the lines it renders.
        ''' </summary>
        Friend NotInheritable Class RenderContext
            ''' <summary>
            ''' Plain fields with no constructor, so references start as Nothing, IsContinued as
            ''' False and Level as 0 until a caller sets them.
            ''' </summary>
            Friend Tokens As ArrayList
            Friend CodeLines As SortedList
            Friend IndexBuilder As PrintIndexBuilder
            Friend RenderArea As S1PrintPreviewControl.S1RenderArea
            Friend Outlines As SortedList
            Friend IsContinued As Boolean
            Friend Printer As OutlinePrinter
            Friend Session As ParseSession
            Friend CurrentStyle As C1.C1Preview.Style
            Friend Level As Integer
        End Class
    End Class

End Namespace

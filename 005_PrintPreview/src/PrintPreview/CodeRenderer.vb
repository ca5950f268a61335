' Renders source-code lines as styled render objects in a print-preview document, extending
' OutlineRenderer. EmitRow handles one line. It wraps the text, and can hold lines back in
' oOutlines or er.Items. It then splits the line into items with er.Node.CollectOutlineEntries,
' walks them with GetRenderItem, picks a style for each item kind and adds identifiers to the
' index through er.Formatter. FlushLines and FlushItems replay held lines by calling back into
' EmitRow with bFromBuffer set. Each replay briefly overwrites the shared CodeExtractor.PageCount
' and then restores it. State that lasts between calls lives in oFound, er.IsEnabled,
' oCurrentOutline and lastElement, and Option Compare Text makes every = and <> on strings here
' case-insensitive.
Option Compare Text

Imports S1PrintPreviewControl.BasPrintPreviewMain

Namespace PrintPreview
    ''' <summary>
    ''' Sealed renderer that keeps per-document state across successive EmitRow calls, so one
    ''' instance must see a document's lines in order; Dispose releases the writer and session
    ''' objects created in the constructor.
    ''' </summary>
    Friend NotInheritable Class CodeRenderer
        Inherits OutlineRenderer
        Implements IDisposable

        ''' <summary>
        ''' The ResourceLookup given to the constructor, which is also handed to the base class.
        ''' </summary>
        Private oPP As ResourceLookup
        ''' <summary>
        ''' Lines held back by EmitRow's buffering check; each entry is one delimited string of page
        ''' count, element type, key kind and wrapped text, the same four fields FlushLines splits
        ''' it back into.
        ''' </summary>
        Private oOutlines As ArrayList
        ''' <summary>
        ''' Set when a line passes IsExcluded; the next line that does not pass is added to er.Items
        ''' and the whole run is flushed through FlushItems.
        ''' </summary>
        Private oFound As Boolean
        ''' <summary>
        ''' Only passed to PrintPageOutline when the current color item's font style has value 2.
        ''' </summary>
        Private CodeOutlines As Integer
        ''' <summary>
        ''' Outline found in er.Lookup for the current CodeExtractor.PageCount, or Nothing when
        ''' there is no lookup list or no entry for that page.
        ''' </summary>
        Private oCurrentOutline As OutlinesSupport.Outline
        Private oRenderArea As S1PrintPreviewControl.S1RenderArea
        Private oSourceCode As S1PrintPreviewControl.S1RenderSourceCode
        ''' <summary>
        ''' Item rendered just before the current one within a line; EmitRow resets it to Nothing
        ''' before walking a line's items, and the TypeName case compares against it.
        ''' </summary>
        Private lastElement As CodeExtractor.CodeElement2
        Private er As New OutlineFormatter.ParseState

        ''' <summary>
        ''' ByRef parameters are only read here, so the caller's variables are never reassigned; the
        ''' lists are stored as references, not copied.
        ''' </summary>
        Friend Sub New(ByVal oPrettyPrint As ResourceLookup, ByRef aSourceCode As S1PrintPreviewControl.S1RenderSourceCode, ByRef arrSOL As SortedList, ByRef objNode As PrintIndexBuilder, ByRef aRenderArea As S1PrintPreviewControl.S1RenderArea, ByRef AllOutlinesList As SortedList)

            ' VB requires the base constructor call first, so the base gets the source code and
            ' lookup before any field here is set.
            MyBase.New(aSourceCode, oPrettyPrint)

            oOutlines = New ArrayList
            er.Items = New ArrayList
            oPP = oPrettyPrint
            oSourceCode = aSourceCode
            ' er.Settings refers to the caller's arrSOL object itself, so CopyEntries, which
            ' clears and refills er.Settings, also changes the caller's list.
            er.Settings = arrSOL
            er.Formatter = objNode
            oRenderArea = aRenderArea
            ' The outline lookup is keyed by page count; EmitRow reads it for every line to set
            ' oCurrentOutline.
            er.Lookup = AllOutlinesList
            ' Both flags start False, so the first line is never treated as part of a buffered or
            ' excluded run.
            oFound = False
            er.IsEnabled = False
            ' The writer and session created here belong to this instance and are disposed in
            ' ReleaseResources.
            er.Node = New OutlineWriter
            er.Mode = New ParseSession
        End Sub

        ''' <summary>
        ''' Replays the lines held in Lines through EmitRow, with bFromBuffer True so EmitRow skips
        ''' its buffering check and does not flush oOutlines again while the list is being walked.
        ''' bHandled is shared ByRef across all replayed lines. On an exception the error is
        ''' reported, and the list is neither cleared nor is PageCount restored.
        ''' </summary>
        Private Sub FlushLines(ByVal bFirst As Boolean, ByRef Lines As ArrayList, ByRef ColorKind As CodeExtractor.ColorItemKind, ByVal bLast As Boolean)
            Dim ProcStr As String = ResourceLookup.GetString(Nothing, Nothing, 1348464050, 6)
            Try
                CodeExtractor.Logger.Initialize(OutlinePrinter.DecodeString(5, Nothing, 2027932205), SourceCodeRenderer.LookupString(1345251909, 4L, 2), ResourceLookup.GetString(Nothing, Nothing, 1348464055, 3))
                Dim bFromBuffer As Boolean = True
                Dim bNoBreak As Boolean = False
                Dim bHandled As Boolean = False
                Dim sLine As String
                ' The global page count is saved because each replayed line sets it to its own
                ' stored value.
                Dim iSavedLine As Integer = CodeExtractor.PageCount
                Dim astr() As String
                Dim ElementType As EnvDTE.vsCMElement
                Dim KeyKind As TokenParser.KeyBeta
                Dim i As Integer
                For i = 0 To Lines.Count - 1
                    ' An entry needs four fields. A non-numeric field makes CInt throw, and a
                    ' missing field makes the array index throw; either case ends in the Catch
                    ' below.
                    astr = Split(CStr(Lines(i)), OutlinePrinter.DecodeString(3, Nothing, 2027932067))
                    ElementType = CType(CInt(astr(1)), EnvDTE.vsCMElement)
                    KeyKind = CType(CInt(astr(2)), TokenParser.KeyBeta)
                    sLine = astr(3) & OutlinePrinter.DecodeString(6, Nothing, 2027932070)
                    ' EmitRow reads CodeExtractor.PageCount for outline lookup and for what it
                    ' stores, so the line is replayed under the page it was first seen on.
                    CodeExtractor.PageCount = CInt(astr(0))
                    ' Only entries stored with key kind 0 are emitted; EmitRow's buffering stores
                    ' 0, and other kinds are dropped without output.
                    If KeyKind = CType(0, TokenParser.KeyBeta) Then
                        EmitRow(sLine, ElementType, sLine, bHandled, bFirst, bNoBreak, bFromBuffer, False, False, ColorKind, bLast)
                    End If
                Next i
                CodeExtractor.PageCount = iSavedLine
                ' ColorKind is ByRef, so resetting it here tells the caller that a pending color
                ' item was used by the replay; an empty list leaves it unchanged.
                If Lines.Count > 0 Then
                    ColorKind = CodeExtractor.ColorItemKind.None
                End If
                ' Clearing after the replay means a later flush never emits the same line twice.
                Lines.Clear()
            Catch ex As Exception
                CodeExtractor.ShowError(ex, ProcStr)
            End Try
        End Sub

        ''' <summary>
        ''' Renders a run of excluded lines as header rows, but only when bLast is True; otherwise
        ''' the run is discarded by the Clear below. The first pass builds one shared header text
        ''' from all entries, and the second pass emits each entry through EmitRow.
        ''' </summary>
        Private Sub FlushItems(ByRef Items As ArrayList, ByRef ColorKind As CodeExtractor.ColorItemKind, ByVal bLast As Boolean)
            Dim ProcStr As String = ResourceLookup.GetString(Nothing, Nothing, 1348464060, 8)
            Try
                CodeExtractor.Logger.Initialize(OutlinePrinter.DecodeString(6, Nothing, 2027932206), PreviewPresenter.LookupString(1270824074, 7, "!"c), ResourceLookup.GetString(Nothing, Nothing, 1348464050, 6))
                Dim sText As String
                Dim sHeader As String = ResourceLookup.GetString(Nothing, Nothing, 1348464050, 6)
                Dim iPos As Integer
                Dim sPart As String
                Dim iSavedLine As Integer = CodeExtractor.PageCount
                Dim astr() As String
                Dim ElementType As EnvDTE.vsCMElement
                Dim iIndent As Integer
                Dim i As Integer
                If bLast Then
                    For i = 0 To Items.Count - 1
                        ' EmitRow passes er.Items itself as Items, so the bound and the list read
                        ' here are the same list.
                        astr = Split(CStr(er.Items(i)), OutlinePrinter.DecodeString(2, Nothing, 2027932066))
                        sPart = astr(1)
                        iPos = sPart.IndexOf(ResourceLookup.GetString(Nothing, Nothing, 1348463361, 5))
                        ' Mid(sPart, 1, iPos) keeps the first iPos characters, so a marker at
                        ' index 3 leaves three characters; a marker at index 0 or a missing one
                        ' (-1) leaves sPart whole.
                        If iPos > 0 Then
                            sPart = Mid(sPart, 1, iPos)
                        End If
                        ' The first part starts the header, and each later part is appended after
                        ' a separator, so three entries give part1, separator, part2, separator,
                        ' part3.
                        If i = 0 Then
                            sHeader = sPart
                        Else
                            sHeader = sHeader & OutlinePrinter.DecodeString(6, Nothing, 2027932062) & sPart
                        End If
                    Next i
                    sHeader = sHeader.Replace(OutlinePrinter.DecodeString(6, Nothing, 2027932070), ResourceLookup.GetString(Nothing, Nothing, 1348464060, 8))
                    For i = 0 To Items.Count - 1
                        astr = Split(CStr(er.Items(i)), OutlinePrinter.DecodeString(7, Nothing, 2027932071))
                        CodeExtractor.PageCount = CInt(astr(0))
                        sText = astr(1) & OutlinePrinter.DecodeString(8, Nothing, 2027932072)
                        iIndent = i
                        ' Every row gets bHeader True and bFromBuffer True, and bFirstHeader is
                        ' True only for the first entry (iIndent = 0), so EmitRow can treat the
                        ' opening row differently while all rows share sHeader.
                        EmitRow(sText, ElementType, sHeader, False, True, False, True, True, iIndent = 0, ColorKind, bLast)
                    Next i
                End If
                Items.Clear()
                ' Restores the page count that each replayed entry overwrote.
                CodeExtractor.PageCount = iSavedLine
            Catch ex As Exception
                CodeExtractor.ShowError(ex, ProcStr)
            End Try
        End Sub

        ''' <summary>
        ''' Replaces the contents of er.Settings with Value's pairs in Value's sorted order. The
        ''' existing list is cleared before Value is read, so a Nothing argument leaves er.Settings
        ''' empty and then throws.
        ''' </summary>
        Friend WriteOnly Property CopyEntries() As SortedList
            Set(ByVal Value As SortedList)
                Dim i As Integer
                er.Settings.Clear()
                For i = 0 To Value.Count - 1
                    er.Settings.Add(Value.GetKey(i), Value.GetByIndex(i))
                Next i
            End Set
        End Property

        ''' <summary>
        ''' Delegates to er.Node, which ReleaseResources sets to Nothing, so calling this after
        ''' Dispose throws a NullReferenceException.
        ''' </summary>
        Friend Function IsExcluded(ByVal sText As String) As Boolean
            Return er.Node.MatchesKeyword(sText)
        End Function

        ''' <summary>
        ''' Renders one source line. It may buffer the line and return early, or flush earlier
        ''' buffered lines first. Otherwise it tokenizes the line, resolves line-connection options,
        ''' and creates one render object per item until a line-ending item ends the method.
        ''' ColorKind and bHandled are ByRef and carry state back to the caller.
        ''' </summary>
        Friend Sub EmitRow(ByVal sText As String, ByVal ElementType As EnvDTE.vsCMElement, ByVal sHeader As String, ByRef bHandled As Boolean, ByVal bFirst As Boolean, ByVal bNoBreak As Boolean, ByVal bFromBuffer As Boolean, ByVal bHeader As Boolean, ByVal bFirstHeader As Boolean, ByRef ColorKind As CodeExtractor.ColorItemKind, ByVal bLast As Boolean)
            Dim ProcStr As String = ResourceLookup.GetString(Nothing, Nothing, 1348464052, 0)
            Try
                CodeExtractor.Logger.Initialize(OutlinePrinter.DecodeString(3, Nothing, 2027932203), StringDecryptor.LookupString(5, GetType(TokenParser), 272578885), ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4))
                Dim bPrinted As Boolean
                Dim sBanner As String
                Dim i As Integer
                Dim oOptions As ParseOptions = Nothing
                Dim oRenderObject As C1.C1Preview.RenderObject = Nothing
                Dim sLine As String
                Dim sCheck As String
                Dim sTrimmed As String = ResourceLookup.GetString(Nothing, Nothing, 1348464060, 8)
                Dim oItem As CodeExtractor.CodeElement2 = Nothing
                Dim iItem As Integer
                Dim oItems As New ArrayList
                Dim oCopy As ArrayList
                Dim oFirst As CodeExtractor.CodeElement2
                Dim astrWords() As String
                Dim sComment As String
                Dim sImage As String
                Dim oImage As C1.C1Preview.RenderImage
                Dim oArea As C1.C1Preview.RenderArea

                Initialize()
                ParseSession.ApplyLineConnection(oSourceCode, LineConnectionType.None, ChrW(418), 397)
                ' Cancellation is checked before any buffering, so a cancelled run neither draws
                ' nor stores the line.
                If CodeExtractor.IsCancelled Then
                    Exit Sub
                End If

                ' The line is wrapped to the provider's width before any matching, so buffered
                ' entries hold wrapped text.
                sLine = CodeExtractor.WrapText(sText, CodeExtractor.Provider.GetWrapWidth(), TokenParser.KeyBeta.PlainText)
                If Not bFromBuffer Then
                    sTrimmed = MainForm2.TrimText(sLine, ChrW(355), 332)
                    ' And binds tighter than Or, so a line is buffered if it matches the first
                    ' test, or if buffering is already on (er.IsEnabled) and its trimmed text
                    ' equals the fixed string. Neither operator short-circuits, so both sides are
                    ' always evaluated.
                    If TraceLogger2.MatchText(sTrimmed, OutlinePrinter.DecodeString(1, sText, 2027932111), 675, 719) Or er.IsEnabled And String.Compare(sTrimmed, ResourceLookup.GetString(Nothing, Nothing, 1348464049, 5), True) = 0 Then
                        ' Builds the four-field entry that FlushLines later splits: page count,
                        ' element type, key kind 0, and the wrapped line.
                        oOutlines.Add(CodeExtractor.PageCount & OutlinePrinter.DecodeString(6, sHeader, 2027932070) & CInt(ElementType) & OutlinePrinter.DecodeString(1, sText, 2027932065) & 0 & OutlinePrinter.DecodeString(0, sText, 2027932064) & sLine)
                        er.IsEnabled = True
                        Exit Sub
                    End If
                End If
                ' The first directly emitted line after a buffered run flushes that run before
                ' itself, which keeps output in source order; replayed calls skip this and never
                ' re-enter FlushLines.
                If Not bFromBuffer Then
                    FlushLines(bFirst, oOutlines, ColorKind, bLast)
                End If
                er.IsEnabled = False

                ' For replayed calls sTrimmed keeps its initial value from the declaration, so the
                ' exclusion test then uses that value rather than the line's text.
                If IsExcluded(sTrimmed) Then
                    er.Items.Add(CodeExtractor.PageCount & OutlinePrinter.DecodeString(1, Nothing, 2027932065) & sLine)
                    oFound = True
                    Exit Sub
                End If
                ' The first non-excluded line after an excluded run is added to the run, and
                ' oFound is cleared before flushing, so the replayed rows pass this check and are
                ' drawn.
                If oFound Then
                    er.Items.Add(CodeExtractor.PageCount & OutlinePrinter.DecodeString(7, Nothing, 2027932071) & sLine)
                    oFound = False
                    FlushItems(er.Items, ColorKind, bLast)
                    oFound = False
                    Exit Sub
                End If

                ' The font style of the pending color item decides what is output before this
                ' line: value 2 prints the page outline, and SectionBreak flushes the source;
                ' other styles do nothing.
                Select Case CodeExtractor.Provider.ColorItems(CInt(ColorKind)).FontStyle
                    Case CType(2, CodeExtractor.FontStyleFlag)
                        PrintPageOutline(ColorKind, CodeOutlines, oCurrentOutline)
                    Case CodeExtractor.FontStyleFlag.SectionBreak
                        With oSourceCode
                            FlushSource()
                        End With
                End Select

                ' The pending color item is used up here, whatever its style was.
                ColorKind = CodeExtractor.ColorItemKind.None
                bPrinted = False
                If er.Lookup IsNot Nothing Then
                    If er.Lookup.ContainsKey(CodeExtractor.PageCount) Then
                        oCurrentOutline = CType(er.Lookup.Item(CodeExtractor.PageCount), OutlinesSupport.Outline)
                    Else
                        oCurrentOutline = Nothing
                    End If
                Else
                    oCurrentOutline = Nothing
                End If

                ' For a printable outline the line's items are collected first. The banner text is
                ' then appended as a single Heading item.
                If IsOutlinePrintable(oCurrentOutline) Then
                    sBanner = oCurrentOutline.BannerText
                    ' When the banner matches the fixed text, the banner is replaced by a resource
                    ' string and a suffix is added to the line before tokenizing.
                    If TraceLogger2.MatchText(sBanner, SourceCodeRenderer.LookupString(1345251952, 13L, 5), 420, 463) Then
                        sBanner = ResourceLookup.GetString(Nothing, Nothing, 1348464318, 3)
                        sLine = sLine & ResourceLookup.GetString(Nothing, Nothing, 1348464316, 1)
                    End If
                    ' The printable and ordinary branches differ only in the indent arguments
                    ' passed, and in the banner item that is appended afterwards.
                    er.Node.CollectOutlineEntries(sLine.ToCharArray(), 0, oItems, bHandled, ElementType, True, oCurrentOutline, VSNETcodePrint2010.ColorEventArgs.GetIndentLevel(oSourceCode, 904, 899), OutlineWriter2.GetIndentSize(oSourceCode, ChrW(826), 846))
                    sLine = sBanner
                    oItem.Text = sLine
                    oItem.Kind = CodeExtractor.CodeItemKind.Heading
                    oItem.IsLineStart = False
                    oItem.IsLineEnd = False
                    oItems.Add(oItem)
                    oItems.TrimToSize()
                Else
                    er.Node.CollectOutlineEntries(sLine.ToCharArray(), 0, oItems, bHandled, ElementType, True, oCurrentOutline, VSNETcodePrint2010.ColorEventArgs.GetIndentLevel(oSourceCode, 29, 22), OutlineWriter2.GetIndentSize(oSourceCode, ChrW(612), 528))
                End If

                ' iItem starts at -1 and is handed to GetRenderItem on each call. Leading Whitespace
                ' items are skipped. If the first remaining item is a Comment, the line renders
                ' nothing.
                If Not CodeExtractor.Provider.Router.IsActive Then
                    iItem = -1
                    Do
                        oItem = GetRenderItem(oItems, iItem)
                    Loop While oItem.Kind = CodeExtractor.CodeItemKind.Whitespace
                    If oItem.Kind = CodeExtractor.CodeItemKind.Comment Then
                        Exit Sub
                    End If
                End If

                ' Connection options are resolved only for lines without a printable outline, and
                ' only while er.Mode exists; after Dispose this step is skipped.
                If er.Mode IsNot Nothing AndAlso Not bPrinted AndAlso Not IsOutlinePrintable(oCurrentOutline) Then
                    bPrinted = True
                    ParseSession.ApplyLineConnection(oSourceCode, LineConnectionType.None, ChrW(197), 234)
                    If bHeader Then
                        ' Normalize works on a clone, so oItems keeps its original items; when the
                        ' first normalized item equals the fixed text, the header's tokens are
                        ' appended to oItems.
                        oCopy = CType(oItems.Clone(), ArrayList)
                        ParseSession.Normalize(oCopy)
                        If oCopy.Count > 0 Then
                            oFirst = CType(oCopy(0), CodeExtractor.CodeElement2)
                            If String.Equals(oFirst.Text, TokenParser.DecodeCachedString(4, 667824874, Nothing), StringComparison.CurrentCultureIgnoreCase) Then
                                er.Node.CollectOutlineEntries(sHeader.ToCharArray(), 0, oItems, bHandled, ElementType, True, oCurrentOutline, VSNETcodePrint2010.ColorEventArgs.GetIndentLevel(oSourceCode, 881, 890), OutlineWriter2.GetIndentSize(oSourceCode, ChrW(511), 395))
                            End If
                        End If
                    End If
                    ' Resolve may return Nothing, which leaves the indent and connection
                    ' unchanged. Otherwise the first True flag, checked in the order IsLocked,
                    ' IsReadOnly, IsHidden, picks the connection type.
                    oOptions = er.Mode.Resolve(er.Settings, CodeExtractor.PageCount, sHeader, oItems, bHandled, bHeader, bFirstHeader)
                    If oOptions IsNot Nothing Then
                        TraceLogger2.SetIndentLevel(oSourceCode, VSNETcodePrint2010.ColorEventArgs.GetIndentLevel(oSourceCode, 931, 936) + oOptions.Width, ChrW(711), ChrW(691))
                        If oOptions.IsLocked Then
                            ParseSession.ApplyLineConnection(oSourceCode, LineConnectionType.Open, ChrW(503), 472)
                        ElseIf oOptions.IsReadOnly Then
                            ParseSession.ApplyLineConnection(oSourceCode, LineConnectionType.OpenClose, ChrW(908), 931)
                        ElseIf oOptions.IsHidden Then
                            ParseSession.ApplyLineConnection(oSourceCode, LineConnectionType.Close, ChrW(501), 474)
                        End If
                    End If
                End If

                ' After one substring is removed, any of three texts triggers ProcessOutline,
                ' unless the caller set bNoBreak; Or evaluates all three checks.
                sCheck = sLine.Replace(OutlinePrinter.DecodeString(4, sText, 2027932060), ResourceLookup.GetString(Nothing, Nothing, 1348464060, 8))
                If CodeExtractor.ContainsText(sCheck, ResourceLookup.GetString(Nothing, Nothing, 1348464451, 7)) Or CodeExtractor.ContainsText(sCheck, CodeTreeForm.ReadCachedText(6, 1926742976, ","c)) Or CodeExtractor.ContainsText(sCheck, StringDecryptor.LookupString(7, GetType(EventHub.FinishHandler), 272576663)) Then
                    If Not bNoBreak Then
                        ProcessOutline(oCurrentOutline, True)
                    End If
                End If

                ' Item walking restarts from -1 for rendering, separately from the Whitespace and
                ' Comment check above.
                iItem = -1
                lastElement = Nothing
                ' ProcStr is updated as rendering advances, so an error report names the stage
                ' that failed.
                ProcStr = OutlinePrinter.DecodeString(6, Nothing, 2027932314)
                oItem = GetRenderItem(oItems, iItem)
                er.Style = GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.TOKEN_VISIBLE_WHITESPACE)
                sTrimmed = oItem.Text
                ' When the first item matches, the whole item is rendered word by word in TOKEN_COMMENT
                ' and nothing else on the line is drawn.
                If CodeExtractor.EqualsIgnoreCase(MainForm2.ConvertToString(Tokenizer.TransformText(sTrimmed, ChrW(578), 532), 6, 33), ResourceLookup.GetString(Nothing, Nothing, 1348463360, 1)) Then
                    er.Style = GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.TOKEN_COMMENT)
                    astrWords = oItem.Text.Split(" "c)
                    For i = 0 To astrWords.Length - 1
                        oRenderObject = CreateRenderObject(astrWords(i) & OutlinePrinter.DecodeString(4, Nothing, 2027932060), er.Style)
                    Next i
                    RenderOutline(oCurrentOutline)
                    Exit Sub
                End If

                ' The loop has no exit condition. It ends only at an EndOfText, NewLine or
                ' LineContinuation item, or on an exception.
                Do
                    Select Case oItem.Kind
                        Case CodeExtractor.CodeItemKind.EndOfText
                            RenderOutline(oCurrentOutline)
                            ' For all three line-ending kinds, locked or read-only options move
                            ' the indent to the current level plus Limit; hidden options leave it
                            ' unchanged. Nothing options fail both the IsNot test and the TypeOf
                            ' test.
                            If oOptions IsNot Nothing Then
                                If oOptions.IsLocked Or oOptions.IsReadOnly Then
                                    TraceLogger2.SetIndentLevel(oSourceCode, VSNETcodePrint2010.ColorEventArgs.GetIndentLevel(oSourceCode, 538, 529) + oOptions.Limit, ChrW(552), ChrW(604))
                                End If
                            End If
                            Exit Sub
                        Case CodeExtractor.CodeItemKind.NewLine
                            RenderOutline(oCurrentOutline)
                            If TypeOf oOptions Is ParseOptions Then
                                If oOptions.IsLocked Or oOptions.IsReadOnly Then
                                    TraceLogger2.SetIndentLevel(oSourceCode, VSNETcodePrint2010.ColorEventArgs.GetIndentLevel(oSourceCode, 669, 662) + oOptions.Limit, ChrW(320), ChrW(308))
                                End If
                            End If
                            Exit Sub
                        Case CodeExtractor.CodeItemKind.LineContinuation
                            RenderOutline(oCurrentOutline)
                            If TypeOf oOptions Is ParseOptions Then
                                If oOptions.IsLocked Or oOptions.IsReadOnly Then
                                    TraceLogger2.SetIndentLevel(oSourceCode, VSNETcodePrint2010.ColorEventArgs.GetIndentLevel(oSourceCode, 47, 36) + oOptions.Limit, ChrW(883), ChrW(775))
                                End If
                            End If
                            Exit Sub
                        Case CodeExtractor.CodeItemKind.Heading
                            er.Style = GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.TOKEN_COLLAPSIBLE_TEXT)
                            oRenderObject = CreateRenderObject(oItem.Text, er.Style)
                        Case CodeExtractor.CodeItemKind.Whitespace
                            er.Style = GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.TOKEN_VISIBLE_WHITESPACE)
                            oRenderObject = CreateRenderObject(oItem.Text, er.Style)
                        Case CType(20, CodeExtractor.CodeItemKind)
                            er.Style = GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.TOKEN_TEXT)
                            oRenderObject = CreateRenderObject(oItem.Text, er.Style)
                        ' In the last pass only, comments containing any of three texts start a
                        ' new page and process the outline before the comment is drawn.
                        Case CodeExtractor.CodeItemKind.Comment
                            sComment = ResourceLookup.GetString(Nothing, Nothing, 1348464050, 6)
                            If bLast Then
                                sComment = oItem.Text
                                sComment = Replace(sComment, OutlinePrinter.DecodeString(3, Nothing, 2027932059), ResourceLookup.GetString(Nothing, Nothing, 1348464052, 0))
                                If CodeExtractor.ContainsText(sComment, ResourceLookup.GetString(Nothing, Nothing, 1348464449, 5)) Or CodeExtractor.ContainsText(sComment, CodeTreeForm.ReadCachedText(3, 1926742981, ChrW(164))) Or CodeExtractor.ContainsText(sComment, StringDecryptor.LookupString(2, GetType(TextScanner), 272576658)) Then
                                    ParseSession.PrintPage(oSourceCode, 42, 93)
                                    ProcessOutline(oCurrentOutline, True)
                                End If
                            End If
                            er.Style = GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.TOKEN_COMMENT)
                            ' Comment text is drawn word by word, each word followed by a suffix,
                            ' unless the text equals the fixed string.
                            If String.Compare(oItem.Text, ResourceLookup.GetString(Nothing, Nothing, 1348464050, 6), True) <> 0 Then
                                astrWords = oItem.Text.Split(" "c)
                                For i = 0 To astrWords.Length - 1
                                    oRenderObject = CreateRenderObject(astrWords(i) & OutlinePrinter.DecodeString(7, Nothing, 2027932063), er.Style)
                                Next i
                            End If
                            ' A comment containing the marker is read as an image reference. The
                            ' path is cut out between markers, optionally trimmed, and prefixed
                            ' with the image folder: the folder is joined directly when it matches
                            ' the test text, and with a separator when it is not the compared
                            ' string.
                            If CodeExtractor.ContainsText(oItem.Text, StringDecryptor.LookupString(6, GetType(CodeExtractor.ItemKind), 272576692)) Then
                                sImage = CodeExtractor.ExtractBefore(CodeExtractor.ExtractBetween(CodeExtractor.ExtractBetween(oItem.Text, ResourceLookup.GetString(Nothing, Nothing, 1348464268, 8)), Tokenizer.ReadTableString(5, 8850588, sHeader, 8)), SourceCodeRenderer.LookupString(1345251729, 9L, 1))
                                If CodeExtractor.EqualsIgnoreCase(sImage, PreviewPresenter.LookupString(1270822133, 6, ChrW(243))) Then
                                    sImage = CodeExtractor.ExtractBetween(sImage, PreviewPresenter.LookupString(1270822129, 2, "d"c))
                                End If
                                If CodeExtractor.MatchesPattern(sImage, PreviewPresenter.LookupString(1270822135, 4, ChrW(212))) Then
                                    sImage = CodeExtractor.ExtractBefore(sImage, PreviewPresenter.LookupString(1270822139, 8, "]"c))
                                End If
                                If ConfigReader.MatchesText(CodeExtractor.Provider.ImageSettings.Folder, OutlinePrinter.DecodeString(3, Nothing, 2027932063), 501, ChrW(410)) Then
                                    sImage = CodeExtractor.Provider.ImageSettings.Folder & sImage
                                ElseIf String.Compare(CodeExtractor.Provider.ImageSettings.Folder, ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4), True) <> 0 Then
                                    sImage = CodeExtractor.Provider.ImageSettings.Folder & OutlinePrinter.DecodeString(2, sText, 2027932062) & sImage
                                End If
                                ' The image is only added when the file exists; it goes into a new
                                ' RenderArea inside oRenderArea, and an alignment other than Left,
                                ' Center or Right keeps the default flow alignment.
                                If MainForm2.FileExists(sImage, 928, ChrW(937)) Then
                                    EventHub.FlushRender(oSourceCode, 356, ChrW(307))
                                    With oRenderArea
                                        oArea = New C1.C1Preview.RenderArea
                                        oImage = New C1.C1Preview.RenderImage
                                        oImage.Image = TextScanner.LoadImage(sImage, ChrW(826), ChrW(789))
                                        Select Case CodeExtractor.Provider.ImageSettings.Alignment
                                            Case CodeExtractor.ValueKind.Left
                                                SettingsAccess.SetFlowAlign(oImage.Style, CType(1, C1.C1Preview.FlowAlignEnum), ChrW(294), 283)
                                            Case CodeExtractor.ValueKind.Center
                                                SettingsAccess.SetFlowAlign(oImage.Style, CType(2, C1.C1Preview.FlowAlignEnum), ChrW(465), 492)
                                            Case CodeExtractor.ValueKind.Right
                                                SettingsAccess.SetFlowAlign(oImage.Style, CType(3, C1.C1Preview.FlowAlignEnum), ChrW(397), 432)
                                        End Select
                                        oArea.Children.Add(oImage)
                                        .Children.Add(oArea)
                                    End With
                                End If
                            End If
                        ' OperatorSign items are split on spaces and drawn word by word in
                        ' TOKEN_STRING, each word followed by a suffix.
                        Case CodeExtractor.CodeItemKind.OperatorSign
                            er.Style = GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.TOKEN_STRING)
                            astrWords = oItem.Text.Split(" "c)
                            For i = 0 To astrWords.Length - 1
                                oRenderObject = CreateRenderObject(astrWords(i) & OutlinePrinter.DecodeString(4, Nothing, 2027932060), er.Style)
                            Next i
                        Case CodeExtractor.CodeItemKind.StringLiteral
                            er.Style = GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.TOKEN_NUMBER)
                            oRenderObject = CreateRenderObject(oItem.Text, er.Style)
                        Case CodeExtractor.CodeItemKind.TypeName
                            ' Neither And short-circuits, so lastElement.Text is read even when
                            ' TryReadEntry fails. Text found in the buffer gets TOKEN_KEYWORD and no
                            ' index entry, unless the previous element matches either string.
                            ' Everything else is indexed.
                            If CodeExtractor.Buffer.TryReadEntry(oItem.Text, CType(0, TokenParser.KeyBeta)) And Not (lastElement.Text = CodeTreeForm.ReadCachedText(5, 1926742152, "B"c)) And Not (lastElement.Text = SourceCodeRenderer.LookupString(1345252751, 8L, 8)) Then
                                er.Style = GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.TOKEN_KEYWORD)
                                oRenderObject = CreateRenderObject(oItem.Text, er.Style)
                            Else
                                er.Style = GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.TOKEN_IDENTIFIER)
                                oRenderObject = CreateRenderObject(oItem.Text, er.Style)
                                er.Formatter.AddIndexEntry(oItem.Text, oRenderObject)
                            End If
                        ' Identifiers are always drawn in TOKEN_IDENTIFIER and added to the index
                        ' together with their render object.
                        Case CodeExtractor.CodeItemKind.Identifier
                            er.Style = GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.TOKEN_IDENTIFIER)
                            oRenderObject = CreateRenderObject(oItem.Text, er.Style)
                            er.Formatter.AddIndexEntry(oItem.Text, oRenderObject)
                        Case CodeExtractor.CodeItemKind.NumberLiteral
                            er.Style = GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.TOKEN_TEXT)
                            oRenderObject = CreateRenderObject(oItem.Text, er.Style)
                        Case CodeExtractor.CodeItemKind.Directive
                            er.Style = GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.TOKEN_TEXT)
                            oRenderObject = CreateRenderObject(oItem.Text, er.Style)
                        ' Other kinds are drawn as identifiers, except an item whose text equals
                        ' the fixed string, which makes no render object; the comparison ignores
                        ' case because of Option Compare Text.
                        Case Else
                            er.Style = GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.TOKEN_IDENTIFIER)
                            If oItem.Text <> ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2) Then
                                oRenderObject = CreateRenderObject(oItem.Text, er.Style)
                            End If
                    End Select
                    ProcStr = OutlinePrinter.DecodeString(7, sHeader, 2027932315)
                    ' Recording the item before fetching the next is what lets the TypeName case
                    ' look at the preceding element.
                    lastElement = oItem
                    oItem = GetRenderItem(oItems, iItem)
                Loop
            Catch ex As Exception
                CodeExtractor.ShowError(ex, ProcStr)
            End Try
        End Sub

        ''' <summary>
        ''' er.IsActive makes the release happen only once. The first call with disposing True
        ''' disposes er.Mode and er.Node and sets them to Nothing, and every call marks the instance
        ''' as released, even with disposing False.
        ''' </summary>
        Protected Sub ReleaseResources(ByVal disposing As Boolean)
            If Not er.IsActive Then
                If disposing Then
                    If er.Mode IsNot Nothing Then
                        er.Mode.Dispose()
                        er.Mode = Nothing
                    End If
                    If er.Node IsNot Nothing Then
                        er.Node.Dispose()
                        er.Node = Nothing
                    End If
                End If
            End If
            er.IsActive = True
        End Sub

        Friend Sub Dispose() Implements System.IDisposable.Dispose
            ' Releases the owned objects and then tells the garbage collector that no finalizer
            ' needs to run for this instance.
            ReleaseResources(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Returns list.Count; key1 and key2 are not read, and a Nothing list throws.
        ''' </summary>
        Friend Shared Function CountEntries(Of T0 As SortedList)(ByVal list As T0, ByVal key1 As Char, ByVal key2 As Char) As Integer
            Return list.Count
        End Function

        ''' <summary>
        ''' Returns info.Exists; the key arguments are ignored, and FileInfo may hold a cached
        ''' answer until it is refreshed.
        ''' </summary>
        Friend Shared Function FileInfoExists(ByVal info As System.IO.FileInfo, ByVal key1 As Integer, ByVal key2 As Char) As Boolean
            Return info.Exists
        End Function

        ''' <summary>
        ''' Returns the path of the running executable; both key arguments are ignored.
        ''' </summary>
        Friend Shared Function GetExecutablePath(ByVal key1 As Char, ByVal key2 As Integer) As String
            Return System.Windows.Forms.Application.ExecutablePath
        End Function

        ''' <summary>
        ''' Returns nodes(index); the key arguments are ignored, and an index outside the collection
        ''' throws.
        ''' </summary>
        Friend Shared Function GetTreeNode(Of T0 As System.Windows.Forms.TreeNodeCollection)(ByVal nodes As T0, ByVal index As Integer, ByVal key1 As Integer, ByVal key2 As Integer) As System.Windows.Forms.TreeNode
            Return nodes(index)
        End Function

        ''' <summary>
        ''' Plain holder of Friend fields with no initialization; after the empty constructor every
        ''' reference is Nothing and both flags are False until a caller sets them.
        ''' </summary>
        Friend NotInheritable Class RenderState
            Friend Tracker As EventHub
            Friend BodyArea As S1PrintPreviewControl.S1RenderArea
            Friend CurrentOutline As OutlinesSupport.Outline
            Friend Style As C1.C1Preview.Style
            Friend IsBusy As Boolean
            Friend IsOutdated As Boolean
            Friend Context As PrintIndexBuilder
            Friend Owner As CodeRenderer
            Friend Lines As PreviewPresenter
            Friend Cache As PrintPreviewRenderer
            Friend PreviewDocument As S1PrintPreviewControl.S1PrintDocument
            Friend SettingsDocument As S1PrintPreviewControl.S1PrintDocument
            Friend TreeDocument As S1PrintPreviewControl.S1PrintDocument
            Friend Text As String
            Friend SettingsArea As S1PrintPreviewControl.S1RenderArea
            Friend FooterArea As S1PrintPreviewControl.S1RenderArea
            Friend Counters As CheckableTreeView

            Friend Sub New()
            End Sub
        End Class

    End Class
End Namespace

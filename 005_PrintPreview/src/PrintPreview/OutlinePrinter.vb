' Splits a character array of source text into a list of classified tokens for printing: keywords,
' identifiers, literals, operators, delimiters, comments, newlines and directives, each added as a
' CodeExtractor.CodeElement2 to a list the caller supplies. A TextScanner walks the text with Peek
' and Read. Each pass of the main loop looks at the next character, picks a branch with Select
' Case, consumes one or more characters and appends one or more items. The inBlockComment field
' persists between calls, so a block comment still open when one call ends continues at the start
' of the next call on the same instance; IsActive exposes that state, and the ByRef inAttribute
' passes attribute state back the same way. With Option Compare Text, every string comparison
' here, including the Select Case ranges, ignores case.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Text
Imports EnvDTE
Imports OutlinesSupport

Namespace PrintPreview
    ''' <summary>
    ''' Holds small shared helpers plus per-instance scanning state. Reuse the same instance for
    ''' consecutive pieces of text; otherwise an open block comment is not carried over.
    ''' </summary>
    Friend NotInheritable Class OutlinePrinter

        ' Stands for a hidden string: the text is made from the numbers that name it.
        Friend Shared Function DecodeString(ByVal key As Integer, ByVal text As Object, ByVal id As Integer) As String
            ' The text argument is ignored; only the two numbers count. For example, key 5 and id
            ' 3 give 3 Xor 5 = 6, so the result is "s6".
            Return "s" & (id Xor key)
        End Function

        Friend Shared Function CountChars(Of T0 As Class)(ByVal text As T0, ByVal key1 As Integer, ByVal key2 As Integer) As Integer
            ' key1 and key2 are not read. The value goes through CObj and then CStr, so T0 must be
            ' convertible to String at run time or the conversion throws. A Nothing argument gives
            ' a length of 0.
            Return Len(CStr(CObj(text)))
        End Function

        Friend Shared Function GetPageLayout(Of T0 As C1.C1Preview.C1PrintDocument)(ByVal document As T0, ByVal key1 As Integer, ByVal key2 As Integer) As C1.C1Preview.PageLayout
            ' The two key arguments are not read. The generic constraint lets any C1PrintDocument
            ' subtype pass through without a cast.
            Return document.PageLayout
        End Function

        ''' <summary>
        ''' The number is an OLE colour, red in the low byte.
        ''' </summary>
        Friend Shared Function ToColor(ByVal number As Integer, ByVal key1 As Integer, ByVal key2 As Char) As System.Drawing.Color
            ' key1 and key2 are not read. For example, &HFF gives an opaque colour with R=255, G=0
            ' and B=0.
            Return System.Drawing.ColorTranslator.FromOle(number)
        End Function

        Private firstFlag As Boolean
        ''' <summary>
        ''' Replaced at the start of every CollectItems call, so no read position survives from one
        ''' call to the next.
        ''' </summary>
        Private scanner As TextScanner
        Private firstCounter As Integer = 0
        Private secondFlag As Boolean
        ''' <summary>
        ''' Set when a block comment opens and stays True if the text ends before the closing
        ''' sequence. The next CollectItems call then starts in the continuation loop instead of the
        ''' normal token loop.
        ''' </summary>
        Private inBlockComment As Boolean
        Private secondCounter As Integer = 0


        Friend Function IsOutlineVisible(ByVal outline As Outline) As Boolean
            Dim result As Boolean = False
            ' AndAlso keeps outline.IsCollapsed from being read when outline is Nothing. The
            ' result is True only for a collapsed outline while CommandRouter.ExpandCollapsed is
            ' False.
            If (outline Is Nothing) = False AndAlso (outline.IsCollapsed And Not CodeExtractor.ConnectContext.CommandRouter.ExpandCollapsed) Then result = True

            Return result
        End Function

        Friend ReadOnly Property IsActive As Boolean
            Get
                ' Lets the caller see, after a call, whether the next piece of text begins inside
                ' a block comment.
                Return inBlockComment
            End Get
        End Property

        ''' <summary>
        ''' Appends to items; nothing is cleared first. key is passed unchanged to
        ''' CodeExtractor.Buffer.TryReadEntry for keyword checks. isCode is ByVal, so changes made
        ''' here affect only later items of this call. inAttribute is ByRef, so its final value
        ''' returns to the caller for the next call.
        ''' </summary>
        Friend Sub CollectItems(ByVal key As TokenParser.KeyBeta, ByRef text() As Char, ByRef length As Integer, ByRef items As ArrayList, ByVal isCode As Boolean, ByRef inAttribute As Boolean, ByVal elementKind As vsCMElement, ByVal isVisible As Boolean, ByVal outline As Outline, ByVal level As Integer, ByVal lineNumber As Integer)
            Dim location As String
            Dim buffer As StringBuilder
            Dim current As String
            Dim firstToken, hasPending As Boolean
            Dim leadingText, trailingText, quotePrefix As String
            Dim tokenCount As Integer
            Dim lastIndex As Integer
            Dim combinedText As String
            Dim previousItem, lastItem, item As CodeExtractor.CodeElement2
            Dim onlyWhitespace As Boolean
            Dim index As Integer
            Dim isHex As Boolean
            Dim inDirective As Boolean

            ' Assigned before the Try so the handler always has a location to report. The
            ' identifier and hex branches overwrite it, and an error is then reported against the
            ' branch last entered.
            location = ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2)
            Try
                CodeExtractor.DiagnosticLog.Write(TokenParser.DecodeCachedString(1, 667826389, Nothing), TokenParser.DecodeCachedString(5, 667825433, Nothing), ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4))
                trailingText = ResourceLookup.GetString(Nothing, Nothing, 1348464060, 8)
                ' quotePrefix is read only by the character-literal branch, which tests whether
                ' its length is 2.
                quotePrefix = ResourceLookup.GetString(Nothing, Nothing, 1348464050, 6)
                firstToken = True
                hasPending = False
                leadingText = ResourceLookup.GetString(Nothing, Nothing, 1348464052, 0)
                tokenCount = 0
                ' The scanner covers only the first length characters of text.
                scanner = New TextScanner(text, length)

                ' Runs only when the previous call ended inside a block comment. It consumes text
                ' until the closing sequence or the end marker, then hands the rest of the text to
                ' the main loop.
                If inBlockComment Then
                    buffer = New StringBuilder
                    Do
                        current = CStr(scanner.Peek())
                        Select Case current
                            Case ""
                                ' A line break inside the comment closes off the text so far as
                                ' one Comment item. The NewLine item follows, and a fresh buffer
                                ' starts, so each line of a multi-line comment becomes its own
                                ' Comment item.
                                items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Comment, buffer.ToString(), isCode, inAttribute))
                                current = CStr(scanner.Read())
                                items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.NewLine, ResourceLookup.GetString(Nothing, Nothing, 1348464053, 1), isCode, inAttribute))
                                buffer = New StringBuilder
                            Case ResourceLookup.GetString(Nothing, Nothing, 1348463453, 3)
                                ' The text ended with the comment still open. inBlockComment stays
                                ' True, and the jump skips the main loop, so no EndOfText item is
                                ' added for this call.
                                items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Comment, buffer.ToString(), isCode, inAttribute))
                                GoTo Finish
                            Case CodeTreeForm.ReadCachedText(8, 1926744151, "¦"c)
                                current = CStr(scanner.Read())
                                buffer.Append(current)
                                ' The closing sequence is two characters long. The first one alone
                                ' does not end the comment, but it is kept as comment text. The
                                ' next character is left for the next pass of the loop.
                                If CStr(scanner.Peek()) = TokenParser.DecodeCachedString(6, 667825426, Nothing) Then
                                    current = CStr(scanner.Read())
                                    buffer.Append(current)
                                    items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Comment, buffer.ToString(), isCode, inAttribute))
                                    ' With the flag cleared, execution falls out of this loop into
                                    ' the main loop, which tokenizes whatever follows the closing
                                    ' sequence on the same text.
                                    inBlockComment = False
                                    Exit Do
                                End If
                            Case Else
                                current = CStr(scanner.Read())
                                buffer.Append(current)
                        End Select
                    Loop
                End If

                ' Each pass consumes at least one character, because Case Else takes any character
                ' no other branch matches. The loop ends only through the end-marker branch or a
                ' jump to Finish.
                Do
                    current = CStr(scanner.Peek())
                    ' The end-of-text character is a hidden string: the scanner's own end also takes that branch.
                    If scanner.AtEnd Then current = ResourceLookup.GetString(Nothing, Nothing, 1348463453, 3)
                    Select Case current
                        Case ResourceLookup.GetString(Nothing, Nothing, 1348463453, 3)
                            ' Only this exit adds an EndOfText item. Calls that finish through a
                            ' comment branch's jump to Finish end without one.
                            items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.EndOfText, ResourceLookup.GetString(Nothing, Nothing, 1348464050, 6), isCode, inAttribute))
                            Exit Do

                        Case ""
                            current = CStr(scanner.Read())
                            items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.NewLine, ResourceLookup.GetString(Nothing, Nothing, 1348464049, 5), isCode, inAttribute))

                        Case ""
                            buffer = New StringBuilder
                            current = CStr(scanner.Read())
                            buffer.Append(current)
                            Do While CStr(scanner.Peek()) = ""
                                current = CStr(scanner.Read())
                                buffer.Append(current)
                            Loop
                            items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Whitespace, buffer.ToString(), isCode, inAttribute))

                        ' Starts a word. The first character must fall in one of these ranges;
                        ' later characters may come from the wider set tested in the inner loop.
                        Case StringDecryptor.LookupString(7, GetType(PrintPreviewRenderer), 272579022) To PreviewPresenter.LookupString(1270824391, 3, ChrW(&H8F)), "" To SourceCodeRenderer.LookupString(1345249515, 15L, 0), ResourceLookup.GetString(Nothing, Nothing, 1348462689, 7)
                            buffer = New StringBuilder
                            current = CStr(scanner.Read())
                            buffer.Append(current)
                            ' Changing location here means an exception in keyword lookup is
                            ' reported against this branch.
                            location = ResourceLookup.GetString(Nothing, Nothing, 1348463449, 3)
                            Do
                                current = CStr(scanner.Peek())
                                Select Case current
                                    Case StringDecryptor.LookupString(2, GetType(MainForm), 272579019) To PreviewPresenter.LookupString(1270824384, 4, "J"c), "" To SourceCodeRenderer.LookupString(1345249516, 15L, 7), Tokenizer.ReadTableString(22, 8851259, Nothing, 3) To TokenParser.DecodeCachedString(0, 667824232, Nothing), ResourceLookup.GetString(Nothing, Nothing, 1348462690, 4), SourceCodeRenderer.LookupString(1345249513, 12L, 6)
                                        current = CStr(scanner.Read())
                                        buffer.Append(current)
                                    Case Else
                                        Exit Do
                                End Select
                            Loop

                            lastIndex = items.Count - 1
                            ' Merging is tried only when the list holds 2 or 3 items, counting any
                            ' items it already held when the call began. For example, with 3 items
                            ' lastIndex is 2, and the texts of items(1) and items(2) are joined
                            ' with the new word. If TryReadEntry accepts the joined text,
                            ' RemoveRange(1, 2) drops both items and one Keyword item takes their
                            ' place, leaving 2 items.
                            If lastIndex > 0 And lastIndex <= 2 Then
                                combinedText = ResourceLookup.GetString(Nothing, Nothing, 1348464052, 0)
                                previousItem = CType(items(lastIndex - 1), CodeExtractor.CodeElement2)
                                lastItem = CType(items(lastIndex), CodeExtractor.CodeElement2)
                                combinedText = previousItem.Text() & lastItem.Text() & buffer.ToString()
                                If CodeExtractor.Buffer.TryReadEntry(combinedText, key) Then
                                    items.RemoveRange(lastIndex - 1, 2)
                                    items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Keyword, combinedText, isCode, inAttribute))
                                Else
                                    ' When the joined text is not an entry, the word alone is
                                    ' checked, and the two earlier items stay as they were.
                                    If CodeExtractor.Buffer.TryReadEntry(buffer.ToString(), key) Then
                                        items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Keyword, buffer.ToString(), isCode, inAttribute))
                                    Else
                                        items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Identifier, buffer.ToString(), isCode, inAttribute))
                                    End If
                                End If
                            Else
                                ' With 1 item or more than 3 items in the list, no merge is tried
                                ' and only the word itself is checked.
                                If CodeExtractor.Buffer.TryReadEntry(buffer.ToString(), key) Then
                                    items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Keyword, buffer.ToString(), isCode, inAttribute))
                                Else
                                    items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Identifier, buffer.ToString(), isCode, inAttribute))
                                End If
                            End If

                        Case ResourceLookup.GetString(Nothing, Nothing, 1348464030, 3), CodeTreeForm.ReadCachedText(7, 1926742234, "Ä"c)
                            buffer = New StringBuilder
                            current = CStr(scanner.Read())
                            buffer.Append(current)
                            ' For this one character, isCode becomes False for this item and for
                            ' every item added later in this call. Because the parameter is ByVal,
                            ' the caller's value is unchanged.
                            If current = CodeTreeForm.ReadCachedText(2, 1926742239, ChrW(&H1B)) Then isCode = False
                            items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Keyword, buffer.ToString(), isCode, inAttribute))

                        Case StringDecryptor.LookupString(8, GetType(StringTable), 272579079)
                            buffer = New StringBuilder
                            current = CStr(scanner.Read())
                            buffer.Append(current)
                            ' isCode is cleared before the item is created, so this delimiter and
                            ' all later items in this call carry False.
                            isCode = False
                            items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Delimiter, buffer.ToString(), isCode, inAttribute))

                        Case TokenParser.DecodeCachedString(7, 667825686, Nothing)
                            buffer = New StringBuilder
                            current = CStr(scanner.Read())
                            buffer.Append(current)
                            ' Both paths add the same Delimiter item; they differ only in the
                            ' flag. It is cleared after the item is created, so this closing
                            ' delimiter still counts as inside the attribute, and the cleared
                            ' state goes back to the caller.
                            If inAttribute Then
                                items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Delimiter, buffer.ToString(), isCode, inAttribute))
                                inAttribute = False
                            Else
                                items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Delimiter, buffer.ToString(), isCode, inAttribute))
                            End If

                        Case SourceCodeRenderer.LookupString(1345252817, 2L, 1)
                            onlyWhitespace = True
                            buffer = New StringBuilder
                            current = CStr(scanner.Read())
                            buffer.Append(current)
                            ' Scans backwards and stops at the first item that is not Whitespace.
                            ' An empty list, or one holding only Whitespace items, leaves
                            ' onlyWhitespace True. For example, [Whitespace] keeps it True, while
                            ' [Whitespace, Identifier] turns it False on the first step.
                            For index = items.Count - 1 To 0 Step -1
                                item = CType(items(index), CodeExtractor.CodeElement2)
                                If item.Kind() <> CodeExtractor.CodeItemKind.Whitespace Then
                                    onlyWhitespace = False
                                    Exit For
                                End If
                            Next
                            If onlyWhitespace Then
                                ' inAttribute is set before the item is created, so the opening
                                ' delimiter itself is marked as inside the attribute. The ByRef
                                ' flag then carries that state to later calls until the closing
                                ' branch clears it.
                                inAttribute = True
                                items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Delimiter, buffer.ToString(), isCode, inAttribute))
                            Else
                                items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Delimiter, buffer.ToString(), isCode, inAttribute))
                            End If

                        ' Starts a literal run. The character ranges, plus one extra character,
                        ' let the run continue until the first character outside them.
                        Case Tokenizer.ReadTableString(22, 8851248, Nothing, 8) To TokenParser.DecodeCachedString(0, 667824232, Nothing)
                            buffer = New StringBuilder
                            current = CStr(scanner.Read())
                            buffer.Append(current)
                            Do
                                current = CStr(scanner.Peek())
                                Select Case current
                                    Case Tokenizer.ReadTableString(17, 8851248, Nothing, 8) To TokenParser.DecodeCachedString(8, 667824224, Nothing), CodeTreeForm.ReadCachedText(3, 1926742158, "û"c)
                                        current = CStr(scanner.Read())
                                        buffer.Append(current)
                                    Case Else
                                        Exit Do
                                End Select
                            Loop
                            items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Literal, buffer.ToString(), isCode, inAttribute))

                        Case TokenParser.DecodeCachedString(7, 667826154, Nothing)
                            isHex = False
                            location = PreviewPresenter.LookupString(1270824409, 6, "í"c)
                            buffer = New StringBuilder
                            current = CStr(scanner.Read())
                            buffer.Append(current)
                            current = CStr(scanner.Peek())
                            ' Only the specific next character checked here turns the token into a
                            ' hex literal. If another character follows, the buffer holds just the
                            ' first character, which becomes a one-character Operator item.
                            If current = ResourceLookup.GetString(Nothing, Nothing, 1348463268, 3) Then
                                isHex = True
                                current = CStr(scanner.Read())
                                buffer.Append(current)
                                Do
                                    current = CStr(scanner.Peek())
                                    Select Case current
                                        ' Hex digits are accepted from two ranges and one single
                                        ' character, plus the range in the next case; both cases
                                        ' consume and append the same way.
                                        Case StringDecryptor.LookupString(7, GetType(AboutDialog), 272579022) To TokenParser.DecodeCachedString(0, 667826826, Nothing), "" To ResourceLookup.GetString(Nothing, Nothing, 1348462828, 3), TokenParser.DecodeCachedString(2, 667826159, Nothing)
                                            current = CStr(scanner.Read())
                                            buffer.Append(current)
                                        Case Tokenizer.ReadTableString(15, 8851256, Nothing, 0) To TokenParser.DecodeCachedString(0, 667824232, Nothing)
                                            current = CStr(scanner.Read())
                                            buffer.Append(current)
                                        Case Else
                                            Exit Do
                                    End Select
                                Loop
                            End If
                            If isHex Then
                                items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Literal, buffer.ToString(), isCode, inAttribute))
                            Else
                                items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Operator, buffer.ToString(), isCode, inAttribute))
                            End If

                        Case CodeTreeForm.ReadCachedText(1, 1926742156, ChrW(9))
                            buffer = New StringBuilder
                            current = CStr(scanner.Read())
                            buffer.Append(current)
                            ' And evaluates all three operands, so MatchText runs even when
                            ' IsOutlineVisible returns False. When all three are True, one extra
                            ' character is consumed before the closing one.
                            If IsOutlineVisible(outline) And Len(quotePrefix) = 2 And TraceLogger2.MatchText(quotePrefix, StringDecryptor.LookupString(8, GetType(CodeSection), 272578951), 310, 349) Then
                                current = CStr(scanner.Read())
                                buffer.Append(current)
                            End If
                            ' This read is unconditional and does not check which character it
                            ' takes. The CharLiteral item is therefore always 2 or 3 characters
                            ' long.
                            current = CStr(scanner.Read())
                            buffer.Append(current)
                            items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.CharLiteral, buffer.ToString(), isCode, inAttribute))

                        Case TokenParser.DecodeCachedString(6, 667825426, Nothing)
                            ' StartsWithNext decides between a line comment, a block comment and a
                            ' plain operator without consuming input. Only the Advance calls below
                            ' move past the opening sequence.
                            If scanner.StartsWithNext(SourceCodeRenderer.LookupString(1345251395, 12L, 7)) Then
                                buffer = New StringBuilder
                                buffer.Append(SourceCodeRenderer.LookupString(1345251395, 14L, 7))
                                ' The scanner skips by the length of this looked-up string, while
                                ' the buffer starts with the text appended on the line above.
                                scanner.Advance(Len(SourceCodeRenderer.LookupString(1345251399, 5L, 3)))
                                Do
                                    current = CStr(scanner.Peek())
                                    Select Case current
                                        Case ""
                                            items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Comment, buffer.ToString(), isCode, inAttribute))
                                            current = CStr(scanner.Read())
                                            items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.NewLine, ResourceLookup.GetString(Nothing, Nothing, 1348464055, 3), isCode, inAttribute))
                                            ' A line comment ends tokenizing for this call at the
                                            ' first line break. Any text after that line break is
                                            ' not turned into items.
                                            GoTo Finish
                                        Case ResourceLookup.GetString(Nothing, Nothing, 1348463453, 3)
                                            items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Comment, buffer.ToString(), isCode, inAttribute))
                                            GoTo Finish
                                        Case Else
                                            current = CStr(scanner.Read())
                                            buffer.Append(current)
                                    End Select
                                Loop
                            ElseIf scanner.StartsWithNext(SourceCodeRenderer.LookupString(1345251932, 12L, 7)) Then
                                buffer = New StringBuilder
                                buffer.Append(SourceCodeRenderer.LookupString(1345251931, 13L, 0))
                                scanner.Advance(Len(SourceCodeRenderer.LookupString(1345251933, 11L, 6)))
                                ' The flag is set before scanning. If the text runs out first, the
                                ' jump to Finish leaves it True and the next call resumes in the
                                ' continuation loop.
                                inBlockComment = True
                                Do
                                    current = CStr(scanner.Peek())
                                    Select Case current
                                        Case ""
                                            ' Unlike the line comment, a line break here does not
                                            ' stop scanning. The comment keeps collecting on the
                                            ' following line as a new Comment item.
                                            items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Comment, buffer.ToString(), isCode, inAttribute))
                                            current = CStr(scanner.Read())
                                            items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.NewLine, ResourceLookup.GetString(Nothing, Nothing, 1348464051, 7), isCode, inAttribute))
                                            buffer = New StringBuilder
                                        Case ResourceLookup.GetString(Nothing, Nothing, 1348463454, 0)
                                            items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Comment, buffer.ToString(), isCode, inAttribute))
                                            GoTo Finish
                                        Case CodeTreeForm.ReadCachedText(0, 1926744159, "þ"c)
                                            current = CStr(scanner.Read())
                                            buffer.Append(current)
                                            If CStr(scanner.Peek()) = TokenParser.DecodeCachedString(8, 667825436, Nothing) Then
                                                current = CStr(scanner.Read())
                                                buffer.Append(current)
                                                items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Comment, buffer.ToString(), isCode, inAttribute))
                                                inBlockComment = False
                                                ' Exit Do leaves only this inner loop; the main loop
                                                ' then keeps tokenizing after the comment.
                                                Exit Do
                                            End If
                                        Case Else
                                            current = CStr(scanner.Read())
                                            buffer.Append(current)
                                    End Select
                                Loop
                            Else
                                buffer = New StringBuilder
                                current = CStr(scanner.Read())
                                buffer.Append(current)
                                ' The character did not begin either comment sequence, so it is
                                ' emitted alone as an Operator item.
                                items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Operator, buffer.ToString(), isCode, inAttribute))
                            End If

                        Case ResourceLookup.GetString(Nothing, Nothing, 1348463119, 0)
                            buffer = New StringBuilder
                            current = CStr(scanner.Read())
                            buffer.Append(current)
                            items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Operator, buffer.ToString(), isCode, inAttribute))

                        Case PreviewPresenter.LookupString(1270822130, 1, ";"c)
                            buffer = New StringBuilder
                            current = CStr(scanner.Read())
                            buffer.Append(current)
                            ' Takes at most one following character, and only one of the two
                            ' listed. The resulting CompoundOperator item is 1 or 2 characters
                            ' long.
                            current = CStr(scanner.Peek())
                            Select Case current
                                Case PreviewPresenter.LookupString(1270822135, 4, "®"c)
                                    current = CStr(scanner.Read())
                                    buffer.Append(current)
                                Case ResourceLookup.GetString(Nothing, Nothing, 1348463449, 7)
                                    current = CStr(scanner.Read())
                                    buffer.Append(current)
                            End Select
                            items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.CompoundOperator, buffer.ToString(), isCode, inAttribute))

                        Case ""
                            buffer = New StringBuilder
                            current = CStr(scanner.Read())
                            buffer.Append(current)
                            current = CStr(scanner.Peek())
                            Select Case current
                                Case ""
                                    current = CStr(scanner.Read())
                                    buffer.Append(current)
                                Case ResourceLookup.GetString(Nothing, Nothing, 1348463448, 6)
                                Case Else
                                    current = CStr(scanner.Read())
                                    buffer.Append(current)
                            End Select
                            items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.CompoundOperator, buffer.ToString(), isCode, inAttribute))

                        Case SourceCodeRenderer.LookupString(1345252004, 2L, 5)
                            ' Reads a run of name characters and the two listed characters. The
                            ' run ends at the first character in neither set, and the whole run
                            ' becomes one Directive item.
                            inDirective = True
                            buffer = New StringBuilder
                            current = CStr(scanner.Read())
                            buffer.Append(current)
                            Do
                                current = CStr(scanner.Peek())
                                Select Case current
                                    Case StringDecryptor.LookupString(8, GetType(OutlineWriter2), 272579009) To PreviewPresenter.LookupString(1270824389, 1, "¡"c), "" To SourceCodeRenderer.LookupString(1345249507, 6L, 8), Tokenizer.ReadTableString(26, 8851261, Nothing, 5) To TokenParser.DecodeCachedString(4, 667824236, Nothing)
                                        current = CStr(scanner.Read())
                                        buffer.Append(current)
                                    Case ResourceLookup.GetString(Nothing, Nothing, 1348462692, 2), SourceCodeRenderer.LookupString(1345249517, 1L, 2)
                                        current = CStr(scanner.Read())
                                        buffer.Append(current)
                                        inDirective = False
                                    Case Else
                                        Exit Do
                                End Select
                            Loop
                            items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Directive, buffer.ToString(), isCode, inAttribute))

                        ' Each of these characters becomes a one-character Operator item; no
                        ' following character is examined.
                        Case Tokenizer.ReadTableString(15, 8850146, Nothing, 3), CodeTreeForm.ReadCachedText(3, 1926742158, "Å"c), StringDecryptor.LookupString(4, GetType(CodeExtractor.FontStyleFlag), 272578950), StringDecryptor.LookupString(0, GetType(Tokenizer.Token), 272577370), SourceCodeRenderer.LookupString(1345251736, 11L, 8), SourceCodeRenderer.LookupString(1345249505, 9L, 6), TokenParser.DecodeCachedString(5, 667826152, Nothing), TokenParser.DecodeCachedString(3, 667825431, Nothing), CodeTreeForm.ReadCachedText(5, 1926743844, ChrW(&H95)), SourceCodeRenderer.LookupString(1345252736, 4L, 7), StringDecryptor.LookupString(5, GetType(CodeExtractor.TitleBlock), 272578947), Tokenizer.ReadTableString(3, 8851295, Nothing, 5)
                            buffer = New StringBuilder
                            current = CStr(scanner.Read())
                            buffer.Append(current)
                            items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Operator, buffer.ToString(), isCode, inAttribute))

                        ' Each of these characters becomes a one-character Delimiter item.
                        Case StringDecryptor.LookupString(8, GetType(GenericHelpers), 272579079), ResourceLookup.GetString(Nothing, Nothing, 1348464029, 0), CodeTreeForm.ReadCachedText(3, 1926742238, "õ"c), SourceCodeRenderer.LookupString(1345252821, 8L, 5), TokenParser.DecodeCachedString(1, 667825680, Nothing), TokenParser.DecodeCachedString(3, 667825108, Nothing), PreviewPresenter.LookupString(1270822054, 6, "ï"c), Tokenizer.ReadTableString(4, 8851122, Nothing, 1)
                            buffer = New StringBuilder
                            current = CStr(scanner.Read())
                            buffer.Append(current)
                            items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Delimiter, buffer.ToString(), isCode, inAttribute))

                        Case Else
                            ' Any character no other branch claims is consumed as a one-character
                            ' Literal item. This keeps the main loop advancing on unexpected
                            ' input.
                            buffer = New StringBuilder
                            current = CStr(scanner.Read())
                            buffer.Append(current)
                            items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Literal, buffer.ToString(), isCode, inAttribute))
                    End Select

                    firstToken = False
                Loop

Finish:
                ' Reached by normal loop exit and by every jump to Finish. It shrinks the capacity
                ' of the caller's list to its count.
                items.TrimToSize()
            Catch ex As Exception
                ' The exception is not rethrown. items keeps whatever was added before the
                ' failure, and TrimToSize is skipped.
                CodeExtractor.ShowError(ex, location)
            End Try
        End Sub

    End Class
End Namespace

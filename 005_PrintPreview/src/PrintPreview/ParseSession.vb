' Walks the token list of one source line at a time and keeps a stack of ParseOptions entries that
' mark where blocks open, continue and close. Resolve handles lines that start with a keyword,
' while ReadToken and ReadValue scan for pairs of opening and closing keywords; all three push
' entries through Emit and end by returning Pop(-1). The stack, the depth counters in mState and
' the flags mBlockOpen and mSuppressBlocks persist across calls, so a block opened by one call can
' be closed by a later one. The constructor must run Initialize to fill the word lists before
' Resolve uses them. The shared helpers at the end forward to the VB runtime, System.Drawing or
' the preview control and ignore their key arguments, except FindIndex and GetBound, which choose
' a branch from them. Option Compare Text makes every string `=` and Select Case comparison below
' case-insensitive.
Option Compare Text

Namespace PrintPreview

    ''' <summary>
    ''' One instance carries its parse state from call to call, so callers should reuse the same
    ''' session for the lines of one document rather than create one per line.
    ''' </summary>
    Friend NotInheritable Class ParseSession
        Implements IDisposable

        ''' <summary>
        ''' The stack of ParseOptions, with its top at the highest index; Emit adds entries and Pop
        ''' removes them.
        ''' </summary>
        Private mEntries As ArrayList
        ''' <summary>
        ''' Words that Resolve strips from the start of a keyword line. Each token's text is passed
        ''' through PageBuilder.NormalizeText before it is compared with this list.
        ''' </summary>
        Private mSkipWords As ArrayList
        ''' <summary>
        ''' True while a block opened by ReadToken or ReadValue still waits for its closing keyword.
        ''' After a closing entry it is recomputed as mState.count &gt; 0.
        ''' </summary>
        Private mBlockOpen As Boolean
        Private mSuppressBlocks As Boolean
        ''' <summary>
        ''' Guards Release so that the lists are only cleared and dropped once.
        ''' </summary>
        Private mDisposed As Boolean
        ''' <summary>
        ''' enabled decides whether the next opening keyword may push an entry. count holds the
        ''' number of opened blocks, and index counts the openers met while disabled, so that their
        ''' closers are passed over. items holds the words that Resolve treats specially.
        ''' </summary>
        Private mState As New FontColorImporter.ItemListState()

        ''' <summary>
        ''' The lists are created before Initialize runs because Initialize adds to mSkipWords and
        ''' mState.items.
        ''' </summary>
        Friend Sub New()
            mState.enabled = False
            mBlockOpen = False
            mState.count = 0
            mState.index = 0
            mSuppressBlocks = False
            mEntries = New ArrayList()
            mSkipWords = New ArrayList()
            mState.items = New ArrayList()
            Initialize()
        End Sub

        ''' <summary>
        ''' Removes the leading whitespace tokens.
        ''' </summary>
        Friend Shared Sub Normalize(ByRef tokens As ArrayList)
            ' Works in place on the caller's list, which is why it is ByRef. For example,
            ' [whitespace, whitespace, keyword] becomes [keyword]. A list that is empty, or that
            ' already starts with a non-whitespace token, is left unchanged.
            Dim objElement As CodeExtractor.CodeElement2

            Do While tokens.Count > 0
                objElement = CType(tokens(0), CodeExtractor.CodeElement2)
                If objElement.Kind = CodeExtractor.CodeItemKind.Whitespace Then
                    tokens.RemoveAt(0)
                Else
                    Exit Do
                End If
            Loop
        End Sub

        ''' <summary>
        ''' Removes the leading attribute blocks.
        ''' </summary>
        Friend Shared Sub DropFirst(ByRef tokens As ArrayList)
            ' A run starts only when the first token is a Symbol whose text matches the first
            ' looked-up text. That opener is removed, and the inner loop then removes tokens up to
            ' and including the first Symbol matching the second text; if no such Symbol exists,
            ' the rest of the list goes. The outer loop repeats so that back-to-back runs are all
            ' dropped. It stops at any token of another kind, including whitespace between runs.
            Dim objElement As CodeExtractor.CodeElement2

            Do While tokens.Count > 0
                objElement = CType(tokens(0), CodeExtractor.CodeElement2)
                If objElement.Kind <> CodeExtractor.CodeItemKind.Symbol Then
                    Exit Do
                End If
                If Not TraceLogger2.MatchText(objElement.Text, StringDecryptor.LookupString(8, GetType(CodeExtractor.PrintViewType), 272577362), 673, 714) Then
                    Exit Do
                End If
                tokens.RemoveAt(0)

                Do While tokens.Count > 0
                    objElement = CType(tokens(0), CodeExtractor.CodeElement2)
                    If objElement.Kind = CodeExtractor.CodeItemKind.Symbol AndAlso TraceLogger2.MatchText(objElement.Text, SourceCodeRenderer.LookupString(1345251728, 9L, 0), 411, 496) Then
                        tokens.RemoveAt(0)
                        Exit Do
                    End If
                    tokens.RemoveAt(0)
                Loop
            Loop
        End Sub

        ''' <summary>
        ''' handled and checkEnd are ByVal, so the assignments to handled below change only the
        ''' local copy. Returns Nothing for an empty or comment-only line. Otherwise it returns
        ''' Pop(-1), which is the entry just emitted if there is one; when nothing was emitted, that
        ''' pop takes whatever entry earlier calls left on top, or Nothing if the stack is empty.
        ''' </summary>
        Friend Function Resolve(ByRef members As SortedList, ByVal lineKey As Integer, ByVal lineText As String, ByVal tokens As ArrayList, ByVal handled As Boolean, ByVal checkEnd As Boolean, ByVal strictEnd As Boolean) As ParseOptions
            Dim blnHasMember As Boolean
            Dim strMethod As String
            Dim colTokens As ArrayList
            Dim blnNested As Boolean
            Dim intIndex As Integer
            Dim blnIsEnd As Boolean
            Dim objElement As CodeExtractor.CodeElement2
            Dim objFirst As CodeExtractor.CodeElement2
            Dim objMember As CodeExtractor.CodeMember
            Dim strWord As String
            Dim strFirst As String

            blnHasMember = members.ContainsKey(lineKey)
            strMethod = ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2)
            ' ArrayList.Clone makes a shallow copy, so the trimming below shortens only this list
            ' and not the caller's. The token objects themselves are still shared.
            colTokens = CType(tokens.Clone(), ArrayList)

            Try
                CodeExtractor.Logger.Initialize(ResourceLookup.GetString(Nothing, Nothing, 1348464054, 1), StringDecryptor.LookupString(7, GetType(CharBuffer), 272577369), ResourceLookup.GetString(Nothing, Nothing, 1348464050, 6))
                blnNested = False
                intIndex = 0
                blnIsEnd = True
                ' The order matters: leading whitespace goes first, so that DropFirst sees a
                ' Symbol at index 0. Whitespace left after the dropped runs is removed next.
                Normalize(colTokens)
                DropFirst(colTokens)
                Normalize(colTokens)

                ' A line that trims to nothing returns before the stack is touched.
                If colTokens.Count = 0 Then
                    Return Nothing
                End If

                objFirst = CType(colTokens(0), CodeExtractor.CodeElement2)
                If objFirst.Kind = CodeExtractor.CodeItemKind.Comment Then
                    Return Nothing
                End If

                objFirst = CType(colTokens(0), CodeExtractor.CodeElement2)
                ' Only lines whose first real token is a Keyword are examined. Any other kind
                ' skips straight to the final Pop(-1).
                If objFirst.Kind = CodeExtractor.CodeItemKind.Keyword Then
                    'skip whitespace and modifiers
                    Do
                        objElement = CType(colTokens(0), CodeExtractor.CodeElement2)
                        If objElement.Kind = CodeExtractor.CodeItemKind.Whitespace Then
                            colTokens.RemoveAt(0)
                        ElseIf mSkipWords.Contains(PageBuilder.NormalizeText(objElement.Text, 6, 5)) Then
                            colTokens.RemoveAt(0)
                        Else
                            Exit Do
                        End If
                    Loop While colTokens.Count > 0

                    If colTokens.Count > 0 Then
                        objElement = CType(colTokens(0), CodeExtractor.CodeElement2)
                        ' The Emit calls in this branch read Offset and Length from
                        ' CodeExtractor.Buffer after this lookup, and each entry stores them as
                        ' its Width and Limit.
                        If CodeExtractor.Buffer.TryReadEntry(objElement.Text, TokenParser.KeyBeta.Statement) Then
                            strWord = ResourceLookup.GetString(Nothing, Nothing, 1348464050, 6)
                            If mState.items.Contains(PageBuilder.NormalizeText(objElement.Text, 317, 318)) Then
                                strWord = objElement.Text
                                If Not mSuppressBlocks Then
                                    ' When the line has a member, an opening entry is pushed only
                                    ' for a function whose parent key is not in members, or for a
                                    ' property whose StartLine is below its EndLine, that is, one
                                    ' spanning several lines. Either way the word counts as
                                    ' handled.
                                    If members.ContainsKey(lineKey) Then
                                        objMember = CType(members(lineKey), CodeExtractor.CodeMember)
                                        If (objMember.Kind = EnvDTE.vsCMElement.vsCMElementFunction And Not members.ContainsKey(objMember.ParentKey)) OrElse (objMember.Kind = EnvDTE.vsCMElement.vsCMElementProperty And objMember.StartLine < objMember.EndLine) Then
                                            Emit(strWord, True, False, False, blnNested, CInt(CodeExtractor.Buffer.Offset), CInt(CodeExtractor.Buffer.Length))
                                        End If
                                        handled = True
                                    ElseIf String.Equals(strWord, OutlinePrinter.DecodeString(4, Nothing, 2027931975), StringComparison.CurrentCultureIgnoreCase) Then
                                        mSuppressBlocks = TraceLogger2.MatchText(strWord, OutlinePrinter.DecodeString(4, Nothing, 2027931979), 902, 1005)
                                    Else
                                        Emit(strWord, True, False, False, blnNested, CInt(CodeExtractor.Buffer.Offset), CInt(CodeExtractor.Buffer.Length))
                                        handled = True
                                    End If
                                End If
                            End If

                            ' A caller passing handled = True skips this whole stage, as does any
                            ' item word that emitted an entry above.
                            If Not handled Then
                                objElement = CType(colTokens(0), CodeExtractor.CodeElement2)
                                intIndex = 0
                                strFirst = objElement.Text
                                If CodeExtractor.Buffer.TryReadEntry(strFirst, TokenParser.KeyBeta.Statement) Then
                                    ' For this word, an entry is made only when checkEnd is set.
                                    ' With strictEnd as well, a closing keyword followed by a real
                                    ' token cancels it. For example, with [W, ws, K, ws, X],
                                    ' FindKeyword stops at index 2, intIndex becomes 3, and
                                    ' HasFollowingToken skips the whitespace to find X at 4, so
                                    ' blnIsEnd turns False. If only whitespace, a comment or a
                                    ' line break follows K, it stays True.
                                    If String.Equals(strFirst, TokenParser.DecodeCachedString(8, 667824870, Nothing), StringComparison.CurrentCultureIgnoreCase) Then
                                        intIndex = 0
                                        blnIsEnd = False
                                        If checkEnd Then
                                            blnIsEnd = True
                                        End If
                                        If checkEnd And strictEnd Then
                                            If FindKeyword(colTokens, intIndex) Then
                                                intIndex += 1
                                                If HasFollowingToken(colTokens, intIndex) Then
                                                    blnIsEnd = False
                                                End If
                                            End If
                                        End If
                                    ElseIf strFirst = PreviewPresenter.LookupString(1270821901, 4, ChrW(231)) Then
                                        mSuppressBlocks = False
                                    End If
                                End If

                                ' The Buffer flags are tried in order: IsEnabled gives an opening
                                ' entry, then IsVisible a continuing one, then IsLocked a closing
                                ' one. If none of them is set, nothing is emitted.
                                If blnIsEnd Then
                                    If CodeExtractor.Buffer.IsEnabled Then
                                        If Not (strFirst = OutlinePrinter.DecodeString(7, Nothing, 2027931972) And Not blnHasMember) Then
                                            If strFirst = StringDecryptor.LookupString(4, GetType(CodeExtractor.ElementInfo), 272577378) Then
                                                ' With intIndex at 0, this checks colTokens(2), so
                                                ' the line needs at least three tokens before this
                                                ' word can open an entry.
                                                If intIndex + 2 < colTokens.Count Then
                                                    objFirst = CType(colTokens(intIndex + 2), CodeExtractor.CodeElement2)
                                                    If objFirst.Text = ResourceLookup.GetString(Nothing, Nothing, 1348464017, 7) Then
                                                        Emit(strFirst, True, False, False, blnNested, CInt(CodeExtractor.Buffer.Offset), CInt(CodeExtractor.Buffer.Length))
                                                    End If
                                                End If
                                            Else
                                                Emit(strFirst, True, False, False, blnNested, CInt(CodeExtractor.Buffer.Offset), CInt(CodeExtractor.Buffer.Length))
                                            End If
                                        End If
                                    ElseIf CodeExtractor.Buffer.IsVisible Then
                                        Emit(strFirst, False, True, False, blnNested, CInt(CodeExtractor.Buffer.Offset), CInt(CodeExtractor.Buffer.Length))
                                    ElseIf CodeExtractor.Buffer.IsLocked Then
                                        Emit(strFirst, False, False, True, blnNested, CInt(CodeExtractor.Buffer.Offset), CInt(CodeExtractor.Buffer.Length))
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                CodeExtractor.ShowError(ex, strMethod)
            End Try

            Return Pop(-1)
        End Function

        ''' <summary>
        ''' Returns True when a token other than whitespace, comment or line end follows.
        ''' </summary>
        Private Function HasFollowingToken(ByVal tokens As ArrayList, ByRef index As Integer) As Boolean
            ' index is ByRef, so the caller sees where the scan stopped. A start index past the
            ' end gives False, and whitespace alone before a comment, line break or end of file
            ' also gives False.
            Dim blnResult As Boolean = False
            Dim objElement As CodeExtractor.CodeElement2

            Do While index <= tokens.Count - 1
                objElement = CType(tokens(index), CodeExtractor.CodeElement2)
                If objElement.Kind = CodeExtractor.CodeItemKind.Whitespace Then
                    index += 1
                ElseIf objElement.Kind = CodeExtractor.CodeItemKind.Comment Then
                    blnResult = False
                    Exit Do
                ElseIf objElement.Kind = CodeExtractor.CodeItemKind.LineBreak Then
                    Exit Do
                ElseIf objElement.Kind = CodeExtractor.CodeItemKind.EndOfFile Then
                    Exit Do
                Else
                    blnResult = True
                    Exit Do
                End If
            Loop

            Return blnResult
        End Function

        ''' <summary>
        ''' Searches the closing keyword, starting at index.
        ''' </summary>
        Private Function FindKeyword(ByVal tokens As ArrayList, ByRef index As Integer) As Boolean
            ' On success, index is left on the matching token; otherwise it ends at tokens.Count.
            ' A match needs both Keyword kind and a case-insensitive text match.
            Dim blnFound As Boolean = False
            Dim objElement As CodeExtractor.CodeElement2

            Do While index <= tokens.Count - 1
                objElement = CType(tokens(index), CodeExtractor.CodeElement2)
                If objElement.Kind = CodeExtractor.CodeItemKind.Keyword AndAlso String.Equals(objElement.Text, SourceCodeRenderer.LookupString(1345251733, 9L, 1), StringComparison.CurrentCultureIgnoreCase) Then
                    blnFound = True
                    Exit Do
                End If
                index += 1
            Loop

            Return blnFound
        End Function

        ''' <summary>
        ''' Only tokens that pass the Brace lookup and are Keywords take part; ReadValue drops the
        ''' Brace test but otherwise behaves the same. reset reopens the state by setting enabled
        ''' True and index 0, but it leaves count and mBlockOpen as they were. nested is converted
        ''' to Boolean as nested &lt;&gt; 0 before it reaches Emit.
        ''' </summary>
        Friend Function ReadToken(ByVal key As TokenParser.KeyBeta, ByVal tokens As ArrayList, ByVal startIndex As Integer, ByVal nested As Double, ByVal reset As Boolean) As ParseOptions
            Dim objResult As ParseOptions = Nothing
            Dim blnOpened As Boolean
            Dim intIndex As Integer
            Dim objElement As CodeExtractor.CodeElement2
            Dim strText As String
            Dim strMethod As String

            strMethod = ResourceLookup.GetString(Nothing, Nothing, 1348464052, 0)
            Try
                CodeExtractor.Logger.Initialize(ResourceLookup.GetString(Nothing, Nothing, 1348464052, 3), CodeTreeForm.ReadCachedText(0, 1926742259, "g"c), ResourceLookup.GetString(Nothing, Nothing, 1348464060, 8))
                blnOpened = False
                If reset Then
                    mState.enabled = True
                    mState.index = 0
                End If

                ' Worked example: with reset True and tokens [opener, closer], the opener pushes
                ' an entry, sets enabled False and raises count to 1. The closer then lowers count
                ' to 0 and pops that same entry. The final Pop(-1) then returns whatever lay
                ' beneath it. mBlockOpen stays True and enabled stays False afterwards, because
                ' only the closing-entry branch recomputes them.
                For intIndex = startIndex To tokens.Count - 1
                    objElement = CType(tokens(intIndex), CodeExtractor.CodeElement2)
                    strText = objElement.Text
                    If CodeExtractor.Buffer.TryReadEntry(strText, TokenParser.KeyBeta.Brace) Then
                        If objElement.Kind = CodeExtractor.CodeItemKind.Keyword Then
                            ' A keyword whose trimmed text equals this looked-up string is ignored
                            ' entirely.
                            If Trim(strText) <> ResourceLookup.GetString(Nothing, Nothing, 1348464055, 3) Then
                                Select Case strText
                                    Case ResourceLookup.GetString(Nothing, Nothing, 1348464031, 2)
                                        If mState.enabled Then
                                            mBlockOpen = True
                                            mState.enabled = False
                                            Emit(strText, True, False, False, nested <> 0, CInt(CodeExtractor.Buffer.Offset), CInt(CodeExtractor.Buffer.Length))
                                            mState.count += 1
                                            blnOpened = True
                                        Else
                                            ' An opener met while disabled only deepens index. For
                                            ' example, with count 1 and index 0, the tokens
                                            ' [opener, opener, closer, closer] take index to 2 and
                                            ' back to 0, and the outer block stays open.
                                            mState.index += 1
                                        End If
                                    Case CodeTreeForm.ReadCachedText(4, 1926742233, "'"c)
                                        If mBlockOpen And mState.index = 0 Then
                                            mState.count -= 1
                                            ' An opener and its closer found in the same scan
                                            ' cancel out, because the entry this scan pushed is
                                            ' removed. A closer whose opener came from an earlier
                                            ' call instead pushes a closing entry and re-enables
                                            ' opening.
                                            If blnOpened Then
                                                objResult = Pop(-1)
                                            Else
                                                Emit(strText, False, False, True, nested <> 0, CInt(CodeExtractor.Buffer.Offset), CInt(CodeExtractor.Buffer.Length))
                                                mBlockOpen = mState.count > 0
                                                mState.enabled = True
                                            End If
                                        ElseIf mState.index > 0 Then
                                            mState.index -= 1
                                        End If
                                    Case Else
                                        If CodeExtractor.Buffer.TryReadEntry(strText, key) Then
                                            If Not mState.enabled Then
                                                ' A keyword that matches key re-enables opening only
                                                ' when reset was requested or Buffer.IsHidden is
                                                ' set.
                                                mState.enabled = reset Or CodeExtractor.Buffer.IsHidden
                                            End If
                                        End If
                                End Select
                            End If
                        End If
                    End If
                Next
            Catch ex As Exception
                CodeExtractor.ShowError(ex, strMethod)
            End Try

            ' Every path ends with this pop, including after an error, so the result is the top of
            ' the stack at that moment or Nothing.
            objResult = Pop(-1)
            Return objResult
        End Function

        Friend Function ReadValue(ByVal key As TokenParser.KeyBeta, ByVal tokens As ArrayList, ByVal startIndex As Integer, ByVal nested As Double, ByVal reset As Boolean) As ParseOptions
            Dim objResult As ParseOptions = Nothing
            Dim blnOpened As Boolean
            Dim intIndex As Integer
            Dim objElement As CodeExtractor.CodeElement2
            Dim strText As String
            Dim strMethod As String

            strMethod = ResourceLookup.GetString(Nothing, Nothing, 1348464050, 6)
            Try
                CodeExtractor.Logger.Initialize(ResourceLookup.GetString(Nothing, Nothing, 1348464049, 6), Tokenizer.ReadTableString(18, 8849504, Nothing, 8), ResourceLookup.GetString(Nothing, Nothing, 1348464052, 0))
                blnOpened = False
                If reset Then
                    mState.enabled = True
                    mState.index = 0
                End If

                ' Takes every Keyword token into account, whereas ReadToken first requires each
                ' token to pass the Brace lookup.
                For intIndex = startIndex To tokens.Count - 1
                    objElement = CType(tokens(intIndex), CodeExtractor.CodeElement2)
                    strText = objElement.Text
                    If objElement.Kind = CodeExtractor.CodeItemKind.Keyword Then
                        If Trim(strText) <> ResourceLookup.GetString(Nothing, Nothing, 1348464052, 0) Then
                            Select Case strText
                                Case ResourceLookup.GetString(Nothing, Nothing, 1348464024, 5)
                                    If mState.enabled Then
                                        mBlockOpen = True
                                        mState.enabled = False
                                        Emit(strText, True, False, False, nested <> 0, CInt(CodeExtractor.Buffer.Offset), CInt(CodeExtractor.Buffer.Length))
                                        mState.count += 1
                                        blnOpened = True
                                    Else
                                        mState.index += 1
                                    End If
                                Case CodeTreeForm.ReadCachedText(2, 1926742239, "5"c)
                                    If mBlockOpen And mState.index = 0 Then
                                        mState.count -= 1
                                        If blnOpened Then
                                            objResult = Pop(-1)
                                        Else
                                            Emit(strText, False, False, True, nested <> 0, CInt(CodeExtractor.Buffer.Offset), CInt(CodeExtractor.Buffer.Length))
                                            mBlockOpen = mState.count > 0
                                            mState.enabled = True
                                        End If
                                    ElseIf mState.index > 0 Then
                                        mState.index -= 1
                                    End If
                                Case Else
                                    If CodeExtractor.Buffer.TryReadEntry(strText, key) Then
                                        If Not mState.enabled Then
                                            mState.enabled = reset Or CodeExtractor.Buffer.IsHidden
                                        End If
                                    End If
                            End Select
                        End If
                    End If
                Next
            Catch ex As Exception
                CodeExtractor.ShowError(ex, strMethod)
            End Try

            objResult = Pop(-1)
            Return objResult
        End Function

        ''' <summary>
        ''' Removes an entry from the stack and returns it; -1 takes the last one.
        ''' </summary>
        Friend Function Pop(Optional ByVal index As Integer = -1) As ParseOptions
            ' An index equal to or above mEntries.Count returns Nothing and removes nothing. A
            ' negative index other than -1 makes ArrayList throw; that error goes to ShowError and
            ' Nothing is returned.
            Dim intLast As Integer
            Dim objEntry As ParseOptions = Nothing
            Dim strMethod As String

            strMethod = ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4)
            Try
                CodeExtractor.Logger.Initialize(ResourceLookup.GetString(Nothing, Nothing, 1348464051, 4), StringDecryptor.LookupString(1, GetType(IsolatedSettingsStore), 272577295), ResourceLookup.GetString(Nothing, Nothing, 1348464049, 5))
                If index = -1 Then
                    intLast = mEntries.Count - 1
                    If intLast >= 0 Then
                        objEntry = CType(mEntries(intLast), ParseOptions)
                        mEntries(intLast) = Nothing
                        mEntries.RemoveAt(intLast)
                    End If
                Else
                    If index < mEntries.Count Then
                        objEntry = CType(mEntries(index), ParseOptions)
                        mEntries(index) = Nothing
                        mEntries.RemoveAt(index)
                    End If
                End If
            Catch ex As Exception
                CodeExtractor.ShowError(ex, strMethod)
            End Try

            Return objEntry
        End Function

        ''' <summary>
        ''' Adds sixteen skip words and eleven item words. Each call appends to the lists, so
        ''' calling it again adds duplicates, which Contains still matches. If a lookup fails, a
        ''' message box is shown and the words after it are not added.
        ''' </summary>
        Friend Sub Initialize()
            Try
                With mSkipWords
                    .Add(ResourceLookup.GetString(Nothing, Nothing, 1348464013, 2))
                    .Add(Tokenizer.ReadTableString(14, 8849799, Nothing, 2))
                    .Add(CodeTreeForm.ReadCachedText(5, 1926742222, ChrW(136)))
                    .Add(StringDecryptor.LookupString(4, GetType(IsolatedSettingsStore), 272577332))
                    .Add(OutlinePrinter.DecodeString(8, Nothing, 2027932011))
                    .Add(TokenParser.DecodeCachedString(4, 667824717, Nothing))
                    .Add(PreviewPresenter.LookupString(1270821931, 2, ChrW(207)))
                    .Add(SourceCodeRenderer.LookupString(1345251833, 3L, 5))
                    .Add(ResourceLookup.GetString(Nothing, Nothing, 1348464116, 5))
                    .Add(Tokenizer.ReadTableString(20, 8849905, Nothing, 6))
                    .Add(CodeTreeForm.ReadCachedText(7, 1926742203, ChrW(220)))
                    .Add(StringDecryptor.LookupString(7, GetType(StringDecryptor), 272577529))
                    .Add(OutlinePrinter.DecodeString(4, Nothing, 2027932022))
                    .Add(TokenParser.DecodeCachedString(1, 667824691, Nothing))
                    .Add(PreviewPresenter.LookupString(1270821935, 8, ChrW(226)))
                    .Add(SourceCodeRenderer.LookupString(1345251633, 1L, 6))
                End With

                With mState.items
                    .Add(ResourceLookup.GetString(Nothing, Nothing, 1348464122, 1))
                    .Add(Tokenizer.ReadTableString(11, 8849865, Nothing, 8))
                    .Add(OutlinePrinter.DecodeString(6, Nothing, 2027931973))
                    .Add(StringDecryptor.LookupString(4, GetType(OptionDictionary), 272577448))
                    .Add(OutlinePrinter.DecodeString(7, Nothing, 2027931961))
                    .Add(TokenParser.DecodeCachedString(1, 667824649, Nothing))
                    .Add(PreviewPresenter.LookupString(1270821998, 0, ChrW(178)))
                    .Add(SourceCodeRenderer.LookupString(1345251652, 11L, 8))
                    .Add(ResourceLookup.GetString(Nothing, Nothing, 1348464084, 8))
                    .Add(Tokenizer.ReadTableString(4, 8849872, Nothing, 6))
                    .Add(CodeTreeForm.ReadCachedText(6, 1926742181, "v"c))
                End With
            Catch ex As Exception
                MsgBox(StringDecryptor.LookupString(2, GetType(CodeExtractor.SolutionInfo), 272577444), MsgBoxStyle.OkOnly)
            End Try
        End Sub

        ''' <summary>
        ''' The new entry maps opens to IsLocked, continues to IsReadOnly and closes to IsHidden,
        ''' and stores offset and length as Width and Limit. The flag arguments are ByRef, but Emit
        ''' does not assign to them.
        ''' </summary>
        Friend Sub Emit(ByVal text As String, ByRef opens As Boolean, ByRef continues As Boolean, ByRef closes As Boolean, ByVal nested As Boolean, ByVal offset As Integer, ByVal length As Integer)
            Dim blnAdd As Boolean
            Dim intLast As Integer
            Dim objNew As ParseOptions
            Dim objLast As ParseOptions
            Dim strMethod As String

            strMethod = ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4)
            Try
                CodeExtractor.Logger.Initialize(ResourceLookup.GetString(Nothing, Nothing, 1348464052, 3), PreviewPresenter.LookupString(1270822012, 6, ChrW(127)), ResourceLookup.GetString(Nothing, Nothing, 1348464051, 7))
                objNew = New ParseOptions()
                blnAdd = True
                With objNew
                    .IsEnabled = False
                    .Title = text
                    .IsLocked = opens
                    .IsReadOnly = continues
                    .IsHidden = closes
                    .Width = offset
                    .Limit = length
                End With

                intLast = mEntries.Count - 1
                If intLast >= 0 Then
                    objLast = CType(mEntries(intLast), ParseOptions)
                    ' An opening entry whose title is one of three texts replaces an opening entry
                    ' on top whose title is one of three other texts. The old entry is popped and
                    ' the new one pushed, so a pair of such keywords leaves one entry.
                    If opens Then
                        If objLast.IsLocked And (objLast.Title = CodeTreeForm.ReadCachedText(6, 1926742181, "H"c) Or objLast.Title = OutlinePrinter.DecodeString(6, text, 2027931973) Or objLast.Title = SourceCodeRenderer.LookupString(1345251656, 3L, 4)) And (objNew.Title = CodeTreeForm.ReadCachedText(2, 1926742177, ChrW(142)) Or objNew.Title = OutlinePrinter.DecodeString(7, text, 2027931972) Or objNew.Title = SourceCodeRenderer.LookupString(1345251662, 9L, 2)) Then
                            Pop(-1)
                            blnAdd = True
                        ElseIf closes And objNew.Title = TokenParser.DecodeCachedString(5, 667824660, Nothing) Then
                            objLast = CType(mEntries(intLast), ParseOptions)
                            If objLast.IsLocked And (objLast.Title = CodeTreeForm.ReadCachedText(7, 1926742180, ChrW(205)) Or objLast.Title = OutlinePrinter.DecodeString(2, Nothing, 2027931969) Or objLast.Title = SourceCodeRenderer.LookupString(1345251660, 8L, 0)) Then
                                Pop(-1)
                                blnAdd = True
                            End If
                        End If
                    End If
                End If

                If blnAdd Then
                    intLast = mEntries.Count - 1
                    ' In nested mode, a closing or continuing entry cancels an opening or
                    ' continuing entry on top and is not itself pushed. For example, with [open A]
                    ' on the stack, a nested close leaves [], while a close that is not nested
                    ' leaves [open A, close].
                    If (closes Or continues) And intLast >= 0 Then
                        objLast = CType(mEntries(intLast), ParseOptions)
                        If nested And (objLast.IsReadOnly Or objLast.IsLocked) Then
                            Pop(-1)
                            blnAdd = False
                        End If
                    End If
                    If blnAdd Then
                        mEntries.Add(objNew)
                    End If
                End If
            Catch ex As Exception
                CodeExtractor.ShowError(ex, strMethod)
            End Try
        End Sub

        ''' <summary>
        ''' With disposing False, only the item list is cleared, but all three list fields are still
        ''' set to Nothing. mDisposed is set on every call, so a second call does nothing.
        ''' </summary>
        Protected Sub Release(ByVal disposing As Boolean)
            If Not mDisposed Then
                If disposing Then
                    mEntries.Clear()
                    mSkipWords.Clear()
                End If
                mState.items.Clear()
                mEntries = Nothing
                mSkipWords = Nothing
                mState.items = Nothing
            End If
            mDisposed = True
        End Sub

        ''' <summary>
        ''' GC.SuppressFinalize stops the runtime from also running any finalizer for this object
        ''' once the lists have been released.
        ''' </summary>
        Friend Sub Dispose() Implements IDisposable.Dispose
            Release(True)
            GC.SuppressFinalize(Me)
        End Sub

        Friend Shared Sub ApplyLineConnection(Of T0 As S1PrintPreviewControl.S1RenderSourceCode)(ByVal source As T0, ByVal connection As S1PrintPreviewControl.BasPrintPreviewMain.LineConnectionType, ByVal key1 As Char, ByVal key2 As Integer)
            ' key1 and key2 are ignored; only the LineConnection property of source is set.
            source.LineConnection = connection
        End Sub

        ''' <summary>
        ''' The zero-based position of value in text, or -1: 0 (the key pair's XOR less 91) the
        ''' first, 1 the last.
        ''' </summary>
        Friend Shared Function FindIndex(Of T0 As Class, T1 As Class)(ByVal text As T0, ByVal value As T1, ByVal key1 As Integer, ByVal key2 As Integer) As Integer
            ' Worked example: with key1 0 and key2 92, the XOR is 92, and 92 − 91 = 1, so
            ' LastIndexOf is used. With key1 91 and key2 0, the result is 0, and so is any value
            ' other than 1, so IndexOf is used. Both comparisons are culture-sensitive and ignore
            ' case.
            Select Case (key1 Xor key2) - 91
                Case 1
                    Return CStr(CObj(text)).LastIndexOf(CStr(CObj(value)), StringComparison.CurrentCultureIgnoreCase)
                Case Else
                    Return CStr(CObj(text)).IndexOf(CStr(CObj(value)), StringComparison.CurrentCultureIgnoreCase)
            End Select
        End Function

        ''' <summary>
        ''' The lines that follow start on a new page.
        ''' </summary>
        Friend Shared Sub PrintPage(Of T0 As S1PrintPreviewControl.S1RenderSourceCode)(ByVal source As T0, ByVal key1 As Integer, ByVal key2 As Integer)
            ' key1 and key2 are ignored; source is treated as its base render type before NewPage
            ' is called.
            Dim code As S1PrintPreviewControl.S1RenderSourceCode = source
            code.NewPage()
        End Sub

        ''' <summary>
        ''' 0 (the key pair's XOR less 4): the array's upper bound in the rank; 1: its lower bound.
        ''' </summary>
        Friend Shared Function GetBound(ByVal values As Array, ByVal rank As Integer, ByVal key1 As Integer, ByVal key2 As Integer) As Integer
            ' Worked example: with key1 5 and key2 0, 5 − 4 = 1, so LBound is used. Every other
            ' result, for example 4 Xor 0 giving 0, or 7 giving 3, falls to UBound. rank is
            ' 1-based, as it is for LBound and UBound.
            Select Case (key1 Xor key2) - 4
                Case 1
                    Return LBound(values, rank)
                Case Else
                    Return UBound(values, rank)
            End Select
        End Function

        Friend Shared Function GetArrayBound(Of T0 As Class)(ByVal values As T0, ByVal rank As Integer, ByVal key1 As Integer, ByVal key2 As Integer) As Integer
            ' DirectCast throws InvalidCastException when values is not an array, and the key pair
            ' is passed on unchanged to choose the bound.
            Return GetBound(DirectCast(CObj(values), Array), rank, key1, key2)
        End Function

        ''' <summary>
        ''' A known colour name gives that colour; any other name an empty one.
        ''' </summary>
        Friend Shared Function ParseColor(ByVal name As String, ByVal key1 As Char, ByVal key2 As Integer) As System.Drawing.Color
            ' key1 and key2 are ignored; the name is resolved only by Color.FromName.
            Return System.Drawing.Color.FromName(name)
        End Function

        Friend Shared Sub SetHeaderFooter(ByVal area As S1PrintPreviewControl.S1RenderArea, ByVal header As String, ByVal footer As String, ByVal style As C1.C1Preview.Style, ByVal height As Integer, ByVal headerExists As Boolean, ByVal footerExists As Boolean, ByVal key1 As Integer, ByVal key2 As Char)
            ' The key arguments are ignored, and the six header and footer values are passed to
            ' area unchanged.
            area.SetHeaderFooter(header, footer, style, height, headerExists, footerExists)
        End Sub

        Friend Shared Function ReadInput(ByVal fileNumber As Integer, ByVal length As Integer, ByVal key1 As Char, ByVal key2 As Char) As String
            ' Reads length characters from the file opened under fileNumber, using the VB
            ' InputString function; the keys are ignored.
            Return InputString(fileNumber, length)
        End Function

        Friend Shared Function FormatDate(ByVal value As Date, ByVal format As DateFormat, ByVal key1 As Char, ByVal key2 As Char) As String
            ' Formats with the VB FormatDateTime function in the given DateFormat; the keys are
            ' ignored.
            Return FormatDateTime(value, format)
        End Function

        Friend NotInheritable Class Frame
        End Class
    End Class

End Namespace

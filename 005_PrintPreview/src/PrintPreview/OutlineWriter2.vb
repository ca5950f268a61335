' Splits a buffer of source characters into a flat list of typed tokens, such as keywords,
' identifiers, comments, brackets and literals, and tags each token with the caller's line and
' block flags. WriteEntry builds a new TextScanner over the buffer on every call. The
' open-block-comment state lives in the shared data field and outlives the call, so a comment left
' open at the end of one call is resumed at the start of the next; IsActive reports that state.
' Keyword recognition goes through CodeExtractor.Buffer.TryReadEntry, and the Marker token depends
' on IsCollapsedOutline. Option Compare Text makes every Select Case comparison below, including
' the range cases, a case-insensitive text comparison ordered by text sort order rather than by
' code point. The shared helpers at the end are thin generic wrappers whose extra key parameters
' are never read.
Option Compare Text
Imports System.Text
Imports EnvDTE
Imports OutlinesSupport
Imports S1PrintPreviewControl

Namespace PrintPreview
    Friend NotInheritable Class OutlineWriter2
        Dim textpoint As Boolean
        Dim BlueCom As Integer
        Dim Rarrow As Boolean

        ''' <summary>
        ''' Parse state that outlives a single WriteEntry call. Scanner is replaced on every call,
        ''' while InComment carries an unfinished block comment from one call into the next.
        ''' </summary>
        Private data As New ControlOps.ParseData()

        ''' <summary>
        ''' Runs once, before the first instance is created or any shared member is used, so
        ''' Bootstrapper.Initialize has finished before any tokenizing starts.
        ''' </summary>
        Shared Sub New()
            Bootstrapper.Initialize()
        End Sub

        ''' <summary>
        ''' A new writer starts outside any block comment and at nesting level zero, so its first
        ''' WriteEntry call goes straight to the main token loop.
        ''' </summary>
        Sub New()
            BlueCom = 0
            data.InComment = False
            textpoint = False
            Rarrow = False
            data.NestingLevel = 0
            BlueCom = 0
        End Sub

        ''' <summary>
        ''' True while a block comment opened in an earlier WriteEntry call has not yet seen its
        ''' closing sequence. The next call then treats its leading text as comment text until the
        ''' comment closes.
        ''' </summary>
        Friend ReadOnly Property IsActive() As Boolean
            Get
                Return data.InComment
            End Get
        End Property

        ''' <summary>
        ''' Returns False for Nothing. Otherwise it returns True only when the renderer reports the
        ''' outline as collapsed and the command router is not busy. Because And does not
        ''' short-circuit, both conditions are evaluated even when the first is False.
        ''' </summary>
        Private Function IsCollapsedOutline(ByVal c As Outline) As Boolean
            Dim result As Boolean
            result = False
            If c Is Nothing Then
                Return result
            End If
            If PrintPreviewRenderer.GetOutlineCollapsed(c, ChrW(520), 615) And Not CodeExtractor.ConnectContext.CommandRouter.IsBusy Then
                result = True
            End If
            Return result
        End Function

        ''' <summary>
        ''' Appends the tokens of the first count characters of chars to the caller's items list,
        ''' which is not cleared first. lineFlag is passed ByVal, so resetting it inside this method
        ''' affects only the tokens that follow in this call. blockFlag is passed ByRef, so opening
        ''' and closing it here carries over to the caller's next call. The method returns only
        ''' through the Finish label or through the exception handler.
        ''' </summary>
        Friend Sub WriteEntry( _
            ByVal key As TokenParser.KeyBeta, _
            ByRef chars() As Char, _
            ByRef count As Integer, _
            ByRef items As ArrayList, _
            ByVal lineFlag As Boolean, _
            ByRef blockFlag As Boolean, _
            ByVal elementKind As vsCMElement, _
            ByVal skipIndent As Boolean, _
            ByVal outline As Outline, _
            ByVal row As Integer, _
            ByVal column As Integer)

            Dim builder As StringBuilder
            Dim text As String
            Dim leadingSpaces As Integer
            Dim separator As String
            Dim pair As String
            Dim isFirstToken As Boolean
            Dim isSplit As Boolean
            Dim endText As String
            Dim lastIndex As Integer
            Dim combined As String
            Dim previous As CodeExtractor.CodeElement2
            Dim current As CodeExtractor.CodeElement2
            Dim entry As CodeExtractor.CodeElement2
            Dim onlySpaces As Boolean
            Dim index As Integer
            Dim isHex As Boolean
            Dim isPlain As Boolean
            ' errorText is the message passed to CodeExtractor.ShowError if tokenizing throws. It
            ' is reassigned when the identifier branch and the operator-or-Text branch are
            ' entered, so the message reflects the last of those branches that was reached.
            Dim errorText As String = ResourceLookup.GetString(Nothing, Nothing, 1348464050, 6)

            Try
                CodeExtractor.Logger.Write(CodeTreeForm.ReadCachedText(1, 1926744174, ChrW(21)), TokenParser.DecodeCachedString(4, 667825432, Nothing), ResourceLookup.GetString(Nothing, Nothing, 1348464055, 3))
                separator = ResourceLookup.GetString(Nothing, Nothing, 1348464055, 3)
                ' pair must be exactly two characters long for the Marker branch further down to
                ' be taken.
                pair = ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2)
                isFirstToken = True
                isSplit = False
                endText = ResourceLookup.GetString(Nothing, Nothing, 1348464049, 5)
                ' A new scanner over exactly count characters, so any scan position from an
                ' earlier call is discarded. Only data.InComment carries over.
                data.Scanner = New TextScanner(chars, count)
                lastIndex = -1

                ' Resumes a block comment left open by the previous call. Text is collected until
                ' the two-character closing sequence, which clears InComment. On the line-break
                ' case the comment text so far and a NewLine token are emitted and collection
                ' restarts, so a multi-line comment becomes one Comment token per line.
                If data.InComment Then
                    builder = New StringBuilder()
                    Do
                        text = CStr(data.Scanner.Peek())
                        Select Case text
                            Case OutlinePrinter.DecodeString(7, Nothing, 2027932071)
                                items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Comment, builder.ToString(), lineFlag, blockFlag))
                                text = CStr(data.Scanner.Read())
                                items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.NewLine, ResourceLookup.GetString(Nothing, Nothing, 1348464050, 6), lineFlag, blockFlag))
                                builder = New StringBuilder()
                            ' The buffer ends with the comment still open, so InComment stays True
                            ' and the next call starts again in this loop.
                            Case ResourceLookup.GetString(Nothing, Nothing, 1348463454, 0)
                                items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Comment, builder.ToString(), lineFlag, blockFlag))
                                GoTo Finish
                            Case CodeTreeForm.ReadCachedText(1, 1926744158, "ê"c)
                                text = CStr(data.Scanner.Read())
                                builder.Append(text)
                                ' The first closing character counts only when the character after
                                ' it completes the pair. Otherwise both stay in the comment text
                                ' and scanning goes on.
                                If CStr(data.Scanner.Peek()) = TokenParser.DecodeCachedString(8, 667825436, Nothing) Then
                                    text = CStr(data.Scanner.Read())
                                    builder.Append(text)
                                    items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Comment, builder.ToString(), lineFlag, blockFlag))
                                    data.InComment = False
                                    ' Leaves only this resume loop; the rest of the buffer is then
                                    ' tokenized by the main loop below.
                                    Exit Do
                                End If
                            Case Else
                                text = CStr(data.Scanner.Read())
                                builder.Append(text)
                        End Select
                    Loop
                End If

                ' One pass of this outer loop handles one line: it measures the line's
                ' indentation, then reads tokens until the line-break case exits the inner loop.
                ' No branch leaves this loop other than through Finish.
                Do
                    leadingSpaces = 0
                    ' Counts a run of one specific indentation character at the start of the line.
                    ' It is emitted as a single Whitespace token of that many spaces, unless
                    ' skipIndent suppresses it. For example, four such characters give one token
                    ' of four spaces.
                    Do
                        text = CStr(data.Scanner.Peek())
                        Select Case text
                            Case OutlinePrinter.DecodeString(0, Nothing, 2027932056)
                                text = CStr(data.Scanner.Read())
                                leadingSpaces += 1
                            Case Else
                                Exit Do
                        End Select
                    Loop
                    If Not skipIndent Then
                        If leadingSpaces > 0 Then
                            items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Whitespace, New String(" "c, leadingSpaces), lineFlag, blockFlag))
                        End If
                    End If

                    ' Reads one token per pass. Each Case consumes at least one character, or
                    ' jumps to Finish, or exits to the outer loop at a line break, so the scanner
                    ' always moves forward.
                    Do
                        text = CStr(data.Scanner.Peek())
                        ' The end-of-text character is a hidden string: the scanner's own end also takes that branch.
                        If data.Scanner.AtEnd Then text = ResourceLookup.GetString(Nothing, Nothing, 1348463451, 5)
                        Select Case text
                            Case ResourceLookup.GetString(Nothing, Nothing, 1348463451, 5)
                                items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.EndOfText, ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4), lineFlag, blockFlag))
                                GoTo Finish

                            ' A line break emits a NewLine token and returns to the outer loop, so
                            ' the indentation of the next line is measured again.
                            Case OutlinePrinter.DecodeString(8, Nothing, 2027932072)
                                text = CStr(data.Scanner.Read())
                                items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.NewLine, ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2), lineFlag, blockFlag))
                                Exit Do

                            ' A run of whitespace inside a line is kept as one Whitespace token.
                            ' Unlike the indentation run, it is emitted even when skipIndent is
                            ' set.
                            Case OutlinePrinter.DecodeString(7, Nothing, 2027932063)
                                builder = New StringBuilder()
                                text = CStr(data.Scanner.Read())
                                builder.Append(text)
                                Do
                                    text = CStr(data.Scanner.Peek())
                                    Select Case text
                                        Case OutlinePrinter.DecodeString(2, Nothing, 2027932058)
                                            text = CStr(data.Scanner.Read())
                                            builder.Append(text)
                                        Case Else
                                            Exit Do
                                    End Select
                                Loop
                                items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Whitespace, builder.ToString(), lineFlag, blockFlag))

                            ' A word starts with a character in one of these ranges or the single
                            ' extra character, and it may then continue with a wider set of
                            ' characters. The finished word is then classified as either a keyword
                            ' or an identifier.
                            Case StringDecryptor.LookupString(2, GetType(VSNETcodePrint2010.clsMessages), 272579019) To PreviewPresenter.LookupString(1270824396, 8, ChrW(18)), _
                                 OutlinePrinter.DecodeString(1, Nothing, 2027930066) To SourceCodeRenderer.LookupString(1345249512, 3L, 3), _
                                 ResourceLookup.GetString(Nothing, Nothing, 1348462694, 0)
                                builder = New StringBuilder()
                                text = CStr(data.Scanner.Read())
                                builder.Append(text)
                                errorText = ResourceLookup.GetString(Nothing, Nothing, 1348463448, 2)
                                Do
                                    text = CStr(data.Scanner.Peek())
                                    Select Case text
                                        Case StringDecryptor.LookupString(5, GetType(CodeExtractor.ItemState), 272579020) To PreviewPresenter.LookupString(1270824390, 2, "u"c), _
                                             OutlinePrinter.DecodeString(3, Nothing, 2027930064) To SourceCodeRenderer.LookupString(1345249518, 8L, 5), _
                                             Tokenizer.ReadTableString(7, 8851257, Nothing, 1) To TokenParser.DecodeCachedString(3, 667824235, Nothing), _
                                             ResourceLookup.GetString(Nothing, Nothing, 1348462695, 1), _
                                             SourceCodeRenderer.LookupString(1345249513, 4L, 6)
                                            text = CStr(data.Scanner.Read())
                                            builder.Append(text)
                                        Case Else
                                            Exit Do
                                    End Select
                                Loop
                                ' Tries to merge the word with the two items just before it when
                                ' the list holds two or three items, since lastIndex must be 1 or
                                ' 2. For example, with items [A, B] and word w, lastIndex is 1 and
                                ' combined is A & B & w. If TryReadEntry accepts combined, A and B
                                ' are removed and one Keyword token replaces all three. In any
                                ' other case, only the word on its own is looked up.
                                lastIndex = items.Count - 1
                                If lastIndex > 0 And lastIndex <= 2 Then
                                    combined = ResourceLookup.GetString(Nothing, Nothing, 1348464049, 5)
                                    previous = CType(items(lastIndex - 1), CodeExtractor.CodeElement2)
                                    current = CType(items(lastIndex), CodeExtractor.CodeElement2)
                                    combined = previous.GetText() & current.GetText() & builder.ToString()
                                    ' key selects what TryReadEntry checks the text against. A
                                    ' word it rejects becomes an Identifier rather than a Keyword.
                                    If CodeExtractor.Buffer.TryReadEntry(combined, key) Then
                                        items.RemoveRange(lastIndex - 1, 2)
                                        items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Keyword, combined, lineFlag, blockFlag))
                                    Else
                                        If CodeExtractor.Buffer.TryReadEntry(builder.ToString(), key) Then
                                            items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Keyword, builder.ToString(), lineFlag, blockFlag))
                                        Else
                                            items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Identifier, builder.ToString(), lineFlag, blockFlag))
                                        End If
                                    End If
                                Else
                                    If CodeExtractor.Buffer.TryReadEntry(builder.ToString(), key) Then
                                        items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Keyword, builder.ToString(), lineFlag, blockFlag))
                                    Else
                                        items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Identifier, builder.ToString(), lineFlag, blockFlag))
                                    End If
                                End If

                            Case ResourceLookup.GetString(Nothing, Nothing, 1348464030, 3), _
                                 CodeTreeForm.ReadCachedText(7, 1926742234, "±"c)
                                builder = New StringBuilder()
                                text = CStr(data.Scanner.Read())
                                builder.Append(text)
                                ' Only one of the two characters this case accepts turns lineFlag
                                ' off. The change affects this token and every later token in the
                                ' call, but not the caller's value.
                                If text = CodeTreeForm.ReadCachedText(6, 1926742235, "C"c) Then
                                    lineFlag = False
                                End If
                                items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Keyword, builder.ToString(), lineFlag, blockFlag))

                            Case StringDecryptor.LookupString(1, GetType(CodeExtractor.ItemFlags), 272579086)
                                builder = New StringBuilder()
                                text = CStr(data.Scanner.Read())
                                builder.Append(text)
                                ' lineFlag is cleared before the Bracket is created, so this
                                ' bracket already carries False.
                                lineFlag = False
                                items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Bracket, builder.ToString(), lineFlag, blockFlag))

                            Case TokenParser.DecodeCachedString(2, 667825683, Nothing)
                                builder = New StringBuilder()
                                text = CStr(data.Scanner.Read())
                                builder.Append(text)
                                ' When a block is open, the closing bracket is still tagged True,
                                ' because blockFlag is cleared only after the token is added.
                                ' Every later token carries False, and because blockFlag is ByRef
                                ' the caller sees it closed.
                                If blockFlag Then
                                    items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Bracket, builder.ToString(), lineFlag, blockFlag))
                                    blockFlag = False
                                Else
                                    items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Bracket, builder.ToString(), lineFlag, blockFlag))
                                End If

                            ' The bracket opens a block only when every item already in the list
                            ' is Whitespace, or the list is empty, because onlySpaces stays True
                            ' when the loop finds nothing else. In that case blockFlag is set
                            ' before the token is created, so the bracket itself carries True.
                            Case SourceCodeRenderer.LookupString(1345252816, 10L, 0)
                                onlySpaces = True
                                builder = New StringBuilder()
                                text = CStr(data.Scanner.Read())
                                builder.Append(text)
                                ' Walks the list backwards and stops at the first item that is not
                                ' Whitespace, so a long list is only scanned as far as that item.
                                For index = items.Count - 1 To 0 Step -1
                                    entry = CType(items(index), CodeExtractor.CodeElement2)
                                    If entry.GetKind() <> CodeExtractor.CodeItemKind.Whitespace Then
                                        onlySpaces = False
                                        Exit For
                                    End If
                                Next
                                If onlySpaces Then
                                    blockFlag = True
                                    items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Bracket, builder.ToString(), lineFlag, blockFlag))
                                Else
                                    items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Bracket, builder.ToString(), lineFlag, blockFlag))
                                End If

                            ' A run that starts in one range and continues in another range, or
                            ' with one extra character, is emitted as a single Text token.
                            Case Tokenizer.ReadTableString(13, 8851259, Nothing, 3) To TokenParser.DecodeCachedString(4, 667824236, Nothing)
                                builder = New StringBuilder()
                                text = CStr(data.Scanner.Read())
                                builder.Append(text)
                                Do
                                    text = CStr(data.Scanner.Peek())
                                    Select Case text
                                        Case Tokenizer.ReadTableString(14, 8851256, Nothing, 0) To TokenParser.DecodeCachedString(1, 667824233, Nothing), _
                                             CodeTreeForm.ReadCachedText(0, 1926742157, ChrW(13))
                                            text = CStr(data.Scanner.Read())
                                            builder.Append(text)
                                        Case Else
                                            Exit Do
                                    End Select
                                Loop
                                items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Text, builder.ToString(), lineFlag, blockFlag))

                            ' When the next character matches the follow-up character, isHex is
                            ' set and further characters from the listed ranges are appended, and
                            ' the whole run becomes one Text token. Otherwise the single character
                            ' is emitted as an Operator.
                            Case TokenParser.DecodeCachedString(5, 667826152, Nothing)
                                isHex = False
                                errorText = PreviewPresenter.LookupString(1270824410, 5, ChrW(23))
                                builder = New StringBuilder()
                                text = CStr(data.Scanner.Read())
                                builder.Append(text)
                                text = CStr(data.Scanner.Peek())
                                If text = ResourceLookup.GetString(Nothing, Nothing, 1348463279, 8) Then
                                    isHex = True
                                    text = CStr(data.Scanner.Read())
                                    builder.Append(text)
                                    Do
                                        text = CStr(data.Scanner.Peek())
                                        Select Case text
                                            Case StringDecryptor.LookupString(7, GetType(EventHub.StartHandler), 272579022) To TokenParser.DecodeCachedString(4, 667826830, Nothing), _
                                                 OutlinePrinter.DecodeString(3, Nothing, 2027930064) To ResourceLookup.GetString(Nothing, Nothing, 1348462831, 0), _
                                                 TokenParser.DecodeCachedString(2, 667826159, Nothing)
                                                text = CStr(data.Scanner.Read())
                                                builder.Append(text)
                                            Case Tokenizer.ReadTableString(27, 8851262, Nothing, 6) To TokenParser.DecodeCachedString(5, 667824237, Nothing)
                                                text = CStr(data.Scanner.Read())
                                                builder.Append(text)
                                            Case Else
                                                Exit Do
                                        End Select
                                    Loop
                                End If
                                If isHex Then
                                    items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Text, builder.ToString(), lineFlag, blockFlag))
                                Else
                                    items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Operator, builder.ToString(), lineFlag, blockFlag))
                                End If

                            ' A Marker is produced only when the outline is collapsed, pair has
                            ' length 2 and MatchText accepts pair. In that case two more
                            ' characters are read unconditionally, so the Marker token is three
                            ' characters long. Otherwise the single character is an Operator. And
                            ' evaluates all three conditions every time.
                            Case CodeTreeForm.ReadCachedText(4, 1926742153, "ù"c)
                                builder = New StringBuilder()
                                text = CStr(data.Scanner.Read())
                                builder.Append(text)
                                If IsCollapsedOutline(outline) And Len(pair) = 2 And TraceLogger2.MatchText(pair, StringDecryptor.LookupString(0, GetType(OutlineBuilder), 272578959), 244, 159) Then
                                    text = CStr(data.Scanner.Read())
                                    builder.Append(text)
                                    text = CStr(data.Scanner.Read())
                                    builder.Append(text)
                                    items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Marker, builder.ToString(), lineFlag, blockFlag))
                                Else
                                    items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Operator, builder.ToString(), lineFlag, blockFlag))
                                End If

                            Case TokenParser.DecodeCachedString(2, 667825430, Nothing)
                                ' Checks whether the characters ahead start a line comment. If so,
                                ' the fixed prefix is put into the builder and the scanner is
                                ' advanced by the length of a separately looked-up string. The
                                ' rest of the line becomes the comment text.
                                If data.Scanner.StartsWithNext(SourceCodeRenderer.LookupString(1345251392, 9L, 4)) Then
                                    builder = New StringBuilder()
                                    builder.Append(SourceCodeRenderer.LookupString(1345251404, 13L, 8))
                                    data.Scanner.Advance(Len(SourceCodeRenderer.LookupString(1345251404, 5L, 8)))
                                    Do
                                        text = CStr(data.Scanner.Peek())
                                        Select Case text
                                            ' A line comment ends the whole call. After its text,
                                            ' a NewLine token is emitted and control jumps to
                                            ' Finish, so the rest of the buffer is not tokenized.
                                            Case OutlinePrinter.DecodeString(1, Nothing, 2027932065)
                                                items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Comment, builder.ToString(), lineFlag, blockFlag))
                                                text = CStr(data.Scanner.Read())
                                                items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.NewLine, ResourceLookup.GetString(Nothing, Nothing, 1348464049, 5), lineFlag, blockFlag))
                                                GoTo Finish
                                            Case ResourceLookup.GetString(Nothing, Nothing, 1348463454, 0)
                                                items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Comment, builder.ToString(), lineFlag, blockFlag))
                                                GoTo Finish
                                            Case Else
                                                text = CStr(data.Scanner.Read())
                                                builder.Append(text)
                                        End Select
                                    Loop
                                ElseIf data.Scanner.StartsWithNext(SourceCodeRenderer.LookupString(1345251923, 1L, 8)) Then
                                    builder = New StringBuilder()
                                    builder.Append(SourceCodeRenderer.LookupString(1345251928, 12L, 3))
                                    data.Scanner.Advance(Len(SourceCodeRenderer.LookupString(1345251931, 5L, 0)))
                                    data.InComment = True
                                    Do
                                        text = CStr(data.Scanner.Peek())
                                        Select Case text
                                            Case OutlinePrinter.DecodeString(1, Nothing, 2027932065)
                                                items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Comment, builder.ToString(), lineFlag, blockFlag))
                                                text = CStr(data.Scanner.Read())
                                                items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.NewLine, ResourceLookup.GetString(Nothing, Nothing, 1348464052, 0), lineFlag, blockFlag))
                                                builder = New StringBuilder()
                                            Case ResourceLookup.GetString(Nothing, Nothing, 1348463448, 6)
                                                items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Comment, builder.ToString(), lineFlag, blockFlag))
                                                GoTo Finish
                                            Case CodeTreeForm.ReadCachedText(4, 1926744155, "h"c)
                                                text = CStr(data.Scanner.Read())
                                                builder.Append(text)
                                                ' Same two-character closing check as the resume
                                                ' loop. Exit Do leaves only this comment loop, and
                                                ' tokenizing continues on the same line after the
                                                ' comment.
                                                If CStr(data.Scanner.Peek()) = TokenParser.DecodeCachedString(8, 667825436, Nothing) Then
                                                    text = CStr(data.Scanner.Read())
                                                    builder.Append(text)
                                                    items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Comment, builder.ToString(), lineFlag, blockFlag))
                                                    data.InComment = False
                                                    Exit Do
                                                End If
                                            Case Else
                                                text = CStr(data.Scanner.Read())
                                                builder.Append(text)
                                        End Select
                                    Loop
                                Else
                                    builder = New StringBuilder()
                                    text = CStr(data.Scanner.Read())
                                    builder.Append(text)
                                    items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Operator, builder.ToString(), lineFlag, blockFlag))
                                End If

                            Case ResourceLookup.GetString(Nothing, Nothing, 1348463117, 2)
                                builder = New StringBuilder()
                                text = CStr(data.Scanner.Read())
                                builder.Append(text)
                                items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Operator, builder.ToString(), lineFlag, blockFlag))

                            ' A literal runs up to and including its closing character. If a stop
                            ' case comes first, for example the end of the buffer, the literal
                            ' ends without a closing character and the stop character is left
                            ' unread for the token loop.
                            Case PreviewPresenter.LookupString(1270822129, 2, "Ý"c)
                                builder = New StringBuilder()
                                text = CStr(data.Scanner.Read())
                                builder.Append(text)
                                Do
                                    text = CStr(data.Scanner.Peek())
                                    Select Case text
                                        Case PreviewPresenter.LookupString(1270822130, 1, ChrW(14))
                                            text = CStr(data.Scanner.Read())
                                            builder.Append(text)
                                            Exit Do
                                        Case ResourceLookup.GetString(Nothing, Nothing, 1348463450, 4)
                                            Exit Do
                                        Case Else
                                            text = CStr(data.Scanner.Read())
                                            builder.Append(text)
                                    End Select
                                Loop
                                items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.StringLiteral, builder.ToString(), lineFlag, blockFlag))

                            ' Second literal form, with its own opening and closing characters. It
                            ' ends the same way: the closing character is included, and a stop
                            ' character is left unread.
                            Case OutlinePrinter.DecodeString(1, Nothing, 2027932111)
                                builder = New StringBuilder()
                                text = CStr(data.Scanner.Read())
                                builder.Append(text)
                                Do
                                    text = CStr(data.Scanner.Peek())
                                    Select Case text
                                        Case OutlinePrinter.DecodeString(8, Nothing, 2027932102)
                                            text = CStr(data.Scanner.Read())
                                            builder.Append(text)
                                            Exit Do
                                        Case ResourceLookup.GetString(Nothing, Nothing, 1348463449, 7)
                                            Exit Do
                                        Case Else
                                            text = CStr(data.Scanner.Read())
                                            builder.Append(text)
                                    End Select
                                Loop
                                items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.StringLiteral, builder.ToString(), lineFlag, blockFlag))

                            ' Reads a directive made of characters from two sets into one
                            ' Preprocessor token. Meeting the second set clears isPlain, but the
                            ' token kind is Preprocessor either way.
                            Case SourceCodeRenderer.LookupString(1345252002, 7L, 3)
                                isPlain = True
                                builder = New StringBuilder()
                                text = CStr(data.Scanner.Read())
                                builder.Append(text)
                                Do
                                    text = CStr(data.Scanner.Peek())
                                    Select Case text
                                        Case StringDecryptor.LookupString(4, GetType(CodeExtractor.SectionKind), 272579021) To PreviewPresenter.LookupString(1270824386, 6, "l"c), _
                                             OutlinePrinter.DecodeString(0, Nothing, 2027930067) To SourceCodeRenderer.LookupString(1345249517, 10L, 6)
                                            text = CStr(data.Scanner.Read())
                                            builder.Append(text)
                                        Case Tokenizer.ReadTableString(25, 8851262, Nothing, 6) To TokenParser.DecodeCachedString(2, 667824234, Nothing), _
                                             ResourceLookup.GetString(Nothing, Nothing, 1348462693, 3), _
                                             SourceCodeRenderer.LookupString(1345249515, 4L, 4)
                                            text = CStr(data.Scanner.Read())
                                            builder.Append(text)
                                            isPlain = False
                                        Case Else
                                            Exit Do
                                    End Select
                                Loop
                                items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Preprocessor, builder.ToString(), lineFlag, blockFlag))

                            ' Each of these characters is emitted on its own as a one-character
                            ' Operator. Runs of them are never merged into one token.
                            Case Tokenizer.ReadTableString(14, 8850148, Nothing, 5), _
                                 CodeTreeForm.ReadCachedText(5, 1926742152, ChrW(127)), _
                                 StringDecryptor.LookupString(4, GetType(CodeExtractor.PrintMode2), 272578950), _
                                 StringDecryptor.LookupString(2, GetType(OptionDictionary.Entry), 272577368), _
                                 SourceCodeRenderer.LookupString(1345251729, 6L, 1), _
                                 SourceCodeRenderer.LookupString(1345249509, 6L, 2), _
                                 TokenParser.DecodeCachedString(0, 667826157, Nothing), _
                                 TokenParser.DecodeCachedString(6, 667825426, Nothing), _
                                 CodeTreeForm.ReadCachedText(7, 1926743846, "Ù"c), _
                                 SourceCodeRenderer.LookupString(1345252743, 10L, 0), _
                                 StringDecryptor.LookupString(2, GetType(GenericHelpers), 272578948), _
                                 Tokenizer.ReadTableString(30, 8851295, Nothing, 5)
                                builder = New StringBuilder()
                                text = CStr(data.Scanner.Read())
                                builder.Append(text)
                                items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Operator, builder.ToString(), lineFlag, blockFlag))

                            ' These characters become one-character Bracket tokens. Unlike the
                            ' bracket cases above, they leave lineFlag and blockFlag unchanged.
                            Case StringDecryptor.LookupString(5, GetType(CodeExtractor.ValueKind), 272579082), _
                                 ResourceLookup.GetString(Nothing, Nothing, 1348464021, 8), _
                                 CodeTreeForm.ReadCachedText(0, 1926742237, "W"c), _
                                 SourceCodeRenderer.LookupString(1345252816, 12L, 0), _
                                 TokenParser.DecodeCachedString(5, 667825684, Nothing), _
                                 TokenParser.DecodeCachedString(6, 667825105, Nothing), _
                                 PreviewPresenter.LookupString(1270822055, 7, "´"c), _
                                 Tokenizer.ReadTableString(15, 8851126, Nothing, 5)
                                builder = New StringBuilder()
                                text = CStr(data.Scanner.Read())
                                builder.Append(text)
                                items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Bracket, builder.ToString(), lineFlag, blockFlag))

                            ' Any character not matched above becomes a one-character Text token,
                            ' so unknown input is kept rather than dropped.
                            Case Else
                                builder = New StringBuilder()
                                text = CStr(data.Scanner.Read())
                                builder.Append(text)
                                items.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Text, builder.ToString(), lineFlag, blockFlag))
                        End Select
                        isFirstToken = False
                    Loop
                Loop
Finish:
                ' Reached only through GoTo Finish. TrimToSize shrinks the list's capacity to its
                ' count, because no more tokens are added in this call.
                items.TrimToSize()
            Catch ex As Exception
                ' Shows the error with the message from the last branch that set errorText. Tokens
                ' added before the failure stay in items.
                CodeExtractor.ShowError(ex, errorText)
            End Try
        End Sub

        ''' <summary>
        ''' Empties the table. key1 and key2 are not read.
        ''' </summary>
        Friend Shared Sub ClearTable(Of T0 As Hashtable)(ByVal table As T0, ByVal key1 As Integer, ByVal key2 As Integer)
            table.Clear()
        End Sub

        ''' <summary>
        ''' Converts the color with ColorTranslator.ToHtml: a named color gives its name, and an
        ''' unnamed one gives #RRGGBB, so FromArgb(255, 0, 128) gives #FF0080. Alpha is not part of
        ''' the result.
        ''' </summary>
        Friend Shared Function ColorToHtml(ByVal color As System.Drawing.Color, ByVal key1 As Char, ByVal key2 As Char) As String
            Return System.Drawing.ColorTranslator.ToHtml(color)
        End Function

        ''' <summary>
        ''' Returns the node's own child collection, so adding to or removing from the result
        ''' changes the tree itself.
        ''' </summary>
        Friend Shared Function GetChildNodes(Of T0 As System.Windows.Forms.TreeNode)(ByVal node As T0, ByVal key1 As Integer, ByVal key2 As Integer) As System.Windows.Forms.TreeNodeCollection
            Return node.Nodes
        End Function

        ''' <summary>
        ''' Reads the renderer's IndentSize. key1 and key2 are not read.
        ''' </summary>
        Friend Shared Function GetIndentSize(Of T0 As S1RenderSourceCode)(ByVal source As T0, ByVal key1 As Char, ByVal key2 As Integer) As Integer
            Return source.IndentSize
        End Function

        ''' <summary>
        ''' Sets the page-break behavior after the render object. key1 and key2 are not read.
        ''' </summary>
        Friend Shared Sub SetBreakAfter(Of T0 As C1.C1Preview.RenderObject)(ByVal item As T0, ByVal value As C1.C1Preview.BreakEnum, ByVal key1 As Integer, ByVal key2 As Char)
            item.BreakAfter = value
        End Sub

        ''' <summary>
        ''' Sets whether the source renderer indents on the left. key1 and key2 are not read.
        ''' </summary>
        Friend Shared Sub SetIndentLeft(Of T0 As S1RenderSourceCode)(ByVal source As T0, ByVal value As Boolean, ByVal key1 As Char, ByVal key2 As Integer)
            source.IndentLeft = value
        End Sub

        ''' <summary>
        ''' Holds a piece of text together with the render area it belongs to; the class has no
        ''' behavior of its own.
        ''' </summary>
        Friend NotInheritable Class RenderContext
            Friend Text As String
            Friend Area As S1RenderArea

            Friend Sub New()
            End Sub
        End Class
    End Class
End Namespace

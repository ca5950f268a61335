' A state-driven tokenizer that turns text read through _context.Options into typed tokens for the
' preview. Each private routine handles one ParseState: it peeks, reads or advances through the
' input, gathers characters in _context.Builder, emits tokens with EmitToken or the buffer
' emitters, and stores the next state in _state. The Boolean each routine returns means the
' current line or input has ended, which happens at a carriage return or a NUL character. Option
' Compare Text makes the = comparisons on characters below case-insensitive.
Option Compare Text

Namespace PrintPreview
Partial Friend NotInheritable Class TokenParser
   Implements IDisposable

    ''' <summary>
    ''' Reads an attribute value after leading spaces are skipped. If ReadSpacedText already reports
    ''' the end, the loop never runs and True is returned. Characters accepted by IsUrlChar are
    ''' collected into the value. Any other character ends the value without being consumed, and the
    ''' state changes to Text.
    ''' </summary>
    Private Function ReadValue() As Boolean
        Dim current As Char
        Dim ch As Char
        Dim done As Boolean
        done = False
        done = ReadSpacedText()
        ' Starts a new builder after the spaces are skipped, so the value holds none of the
        ' earlier content.
        _context.Builder = New Text.StringBuilder
        Do While Not done
            current = _context.Options.Peek()
            If IsUrlChar(current) Then
                current = _context.Options.Read()
                PrintOptionsForm.AppendChar(_context.Builder, current, ChrW(1002), 977)
            Else
                ch = current
                ' The carriage return is consumed before the buffer is flushed. A NUL below is
                ' left unread, so later reads still see the end marker.
                If ch = ChrW(13) Then
                    current = _context.Options.Read()
                    EmitCharBuffer(ActionKind.Plain, _context.Builder)
                    done = True
                ElseIf ch = ChrW(0) Then
                    EmitBuffer(ActionKind.Plain, _context.Builder)
                    done = True
                ElseIf ch = ">"c Then
                    ' IsActive decides whether '>' counts as part of the value. If it does not,
                    ' the value is emitted and the state moves to Attribute.
                    If IsActive Then
                        current = _context.Options.Read()
                        PrintOptionsForm.AppendChar(_context.Builder, current, ChrW(180), 143)
                    Else
                        EmitToken(ActionKind.Value, OutlineFormatter.GetBuilderText(_context.Builder, ChrW(140), 185))
                        _state = ParseState.Attribute
                        ' This Return only runs inside the loop, where done is still False, so the
                        ' caller carries on parsing.
                        Return done
                    End If
                Else
                    EmitToken(ActionKind.Value, OutlineFormatter.GetBuilderText(_context.Builder, ChrW(893), 840))
                    _state = ParseState.Text
                    Return done
                End If
            End If
        Loop
        Return done
    End Function

    ''' <summary>
    ''' Skips leading spaces, then checks a fixed list of prefixes with StartsWithNext. The first
    ''' prefix that matches wins, so a longer prefix must come before any shorter one it begins
    ''' with. Each branch emits its token, advances by a computed length and picks the next state.
    ''' </summary>
    Private Function ParseTag() As Boolean
        Dim done As Boolean
        Dim matched As Boolean
        done = False
        done = ReadSpacedText()
        ' If skipping spaces reached the end of the line, nothing is matched and _state stays as
        ' it was.
        If Not done Then
            _context.Builder = New Text.StringBuilder
            If _context.Options.StartsWithNext(Tokenizer.ReadTableString(6, 8848102, Nothing, 0)) Then
                EmitToken(ActionKind.Markup, Tokenizer.ReadTableString(30, 8848096, Nothing, 6))
                _context.Options.Advance(MainForm2.GetLength(Tokenizer.ReadTableString(16, 8848099, Nothing, 5), 689, 716))
                _state = ParseState.Content
            ElseIf _context.Options.StartsWithNext(ResourceLookup.GetString(Nothing, Nothing, 1348463560, 0)) Then
                EmitToken(ActionKind.Delimiter, ResourceLookup.GetString(Nothing, Nothing, 1348463566, 6))
                _context.Options.Advance(MainForm2.GetLength(ResourceLookup.GetString(Nothing, Nothing, 1348463566, 6), 974, 947))
                ' Only this branch moves to CloseTag. Every other branch continues in Content.
                _state = ParseState.CloseTag
            ElseIf _context.Options.StartsWithNext(StringDecryptor.LookupString(2, GetType(ActionKind), 272580385)) Then
                EmitToken(ActionKind.Delimiter, StringDecryptor.LookupString(7, GetType(TextScanner.ScanMode), 272580388))
                _context.Options.Advance(MainForm2.GetLength(StringDecryptor.LookupString(3, GetType(VSNETcodePrint2010.Settings), 272580384), 656, 749))
                _state = ParseState.Content
            ElseIf _context.Options.StartsWithNext(SourceCodeRenderer.LookupString(1345251730, 7L, 2)) Then
                EmitToken(ActionKind.Delimiter, SourceCodeRenderer.LookupString(1345251732, 6L, 4))
                _context.Options.Advance(MainForm2.GetLength(SourceCodeRenderer.LookupString(1345251730, 3L, 2), 913, 1004))
                _state = ParseState.Content
            ElseIf _context.Options.StartsWithNext(Tokenizer.ReadTableString(3, 8848103, Nothing, 7)) Then
                EmitToken(ActionKind.Keyword, Tokenizer.ReadTableString(17, 8848102, Nothing, 6))
                _context.Options.Advance(MainForm2.GetLength(Tokenizer.ReadTableString(13, 8848097, Nothing, 1), 292, 345))
                _state = ParseState.Content
            Else
                matched = _context.Options.StartsWithNext(CodeTreeForm.ReadCachedText(7, 1926743883, ChrW(3)))
                If matched Then
                    EmitToken(ActionKind.Markup, CodeTreeForm.ReadCachedText(7, 1926743883, ChrW(245)))
                    _context.Options.Advance(MainForm2.GetLength(CodeTreeForm.ReadCachedText(5, 1926743881, ChrW(225)), 62, 67))
                    _state = ParseState.Content
                ElseIf _context.Options.StartsWithNext(DecodeCachedString(4, 667827102, Nothing)) Then
                    EmitToken(ActionKind.Markup, DecodeCachedString(8, 667827090, Nothing))
                    _context.Options.Advance(MainForm2.GetLength(DecodeCachedString(3, 667827097, Nothing), 833, 828))
                    _state = ParseState.Content
                ElseIf _context.Options.StartsWithNext(CodeTreeForm.ReadCachedText(2, 1926744820, ChrW(220))) Then
                    EmitToken(ActionKind.Delimiter, ResourceLookup.GetString(Nothing, Nothing, 1348463563, 3))
                    EmitToken(ActionKind.Value, Tokenizer.ReadTableString(10, 8850078, Nothing, 8))
                    EmitToken(ActionKind.Delimiter, SourceCodeRenderer.LookupString(1345251731, 15L, 3))
                    _context.Options.Advance(DecodeCachedString(1, 667825574, Nothing).Length)
                    _state = ParseState.Content
                Else
                    ' No prefix matched, so nothing is consumed and Content parsing resumes at the
                    ' same character.
                    _state = ParseState.Content
                End If
            End If
        End If
        Return done
    End Function

    ''' <summary>
    ''' Collects plain text up to '&gt;' or the end of the line. Unlike ReadValue, it does not skip
    ''' leading spaces first, and any character other than CR, NUL or '&gt;' is appended literally.
    ''' </summary>
    Private Function ParseText() As Boolean
        Dim current As Char
        Dim ch As Char
        Dim done As Boolean
        done = False
        _context.Builder = New Text.StringBuilder
        Do While Not done
            current = _context.Options.Peek()
            If IsUrlChar(current) Then
                current = _context.Options.Read()
                PrintOptionsForm.AppendChar(_context.Builder, current, ChrW(238), 213)
            Else
                ch = current
                If ch = ChrW(13) Then
                    current = _context.Options.Read()
                    EmitCharBuffer(ActionKind.Plain, _context.Builder)
                    done = True
                ElseIf ch = ChrW(0) Then
                    EmitBuffer(ActionKind.Plain, _context.Builder)
                    done = True
                ElseIf ch = ">"c Then
                    ' On '>' the gathered text is emitted before the closing markup token, so the
                    ' tokens keep their order in the source. The '>' itself is consumed only after
                    ' both tokens are emitted.
                    EmitToken(ActionKind.Value, OutlineFormatter.GetBuilderText(_context.Builder, ChrW(856), 877))
                    EmitToken(ActionKind.Markup, SourceCodeRenderer.LookupString(1345251730, 8L, 2))
                    current = _context.Options.Read()
                    _state = ParseState.Content
                    Return done
                Else
                    current = _context.Options.Read()
                    _context.Builder.Append(current)
                End If
            End If
        Loop
        Return done
    End Function

    ''' <summary>
    ''' Emits a delimiter and advances past it, then skips spaces and returns to Tag parsing. The
    ''' result of ReadSpacedText is returned, so the end of the line is reported from here as well.
    ''' </summary>
    Private Function ReportFailure() As Boolean
        Dim done As Boolean
        done = False
        EmitToken(ActionKind.Delimiter, SourceCodeRenderer.LookupString(1345249889, 12L, 2))
        _context.Options.Advance(MainForm2.GetLength(SourceCodeRenderer.LookupString(1345249895, 13L, 4), 778, 887))
        done = ReadSpacedText()
        _state = ParseState.Tag
        Return done
    End Function

    ''' <summary>
    ''' With isStart set, reads a header up to a terminator, uses that text to set Target, and emits
    ''' a Processing token made of a prefix, the text and a suffix. Otherwise it emits a Declaration
    ''' token and a Name token and moves to Tag. The result is False in both cases.
    ''' </summary>
    Friend Function Process(ByVal isStart As Boolean) As Boolean
        Dim text As IEnumerable(Of Char)
        Dim result As Boolean
        result = False
        text = ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2)
        _context.Builder = New Text.StringBuilder
        If isStart Then
            _context.Builder = New Text.StringBuilder
            CharBuffer.AppendText(_context.Builder, PreviewPresenter.LookupString(1270824918, 0, "+"c), 14, 43)
            _context.Options.Advance(MainForm2.GetLength(PreviewPresenter.LookupString(1270824926, 8, ChrW(203)), 921, 996))
            ' Mode is set to Source before ReadUntil, so that read runs in this mode.
            _context.Options.Mode = CType(Source, TextScanner.ScanMode)
            text = _context.Options.ReadUntil(CodeTreeForm.ReadCachedText(2, 1926743886, ChrW(23)))
            ' Moves beyond the terminator so it does not begin the next token.
            _context.Options.AdvancePast(CodeTreeForm.ReadCachedText(0, 1926743884, "j"c))
            ' TryCast gives Nothing when ReadUntil did not return a String, and that Nothing is
            ' then what DetectProjectKind receives.
            Target = CodeExtractor.DetectProjectKind(TryCast(text, String))
            EmitToken(ActionKind.Processing, PagePreviewRenderer.JoinStrings(PreviewPresenter.LookupString(1270824917, 3, ChrW(26)), TryCast(text, String), CodeTreeForm.ReadCachedText(1, 1926743885, ChrW(181)), 490, ChrW(489)))
            _state = ParseState.Content
        Else
            EmitToken(ActionKind.Declaration, DecodeCachedString(7, 667825581, Nothing))
            EmitToken(ActionKind.Name, PreviewPresenter.LookupString(1270824942, 2, "0"c))
            _context.Options.Advance(PreviewPresenter.LookupString(1270824926, 8, "&"c).Length)
            _state = ParseState.Tag
        End If
        Return result
    End Function

    ''' <summary>
    ''' Advances past a fixed opening, then finds a token in Source mode and pads it. It emits the
    ''' padded token inside a prefix and suffix as one Doctype token, then continues in Content. It
    ''' always returns False.
    ''' </summary>
    Friend Function Validate() As Boolean
        Dim key As IComparable(Of String) = Nothing
        Dim result As Boolean
        result = False
        _context.Builder = New Text.StringBuilder
        key = ResourceLookup.GetString(Nothing, Nothing, 1348464055, 3)
        _context.Builder = New Text.StringBuilder
        CharBuffer.AppendText(_context.Builder, DecodeCachedString(6, 667825580, Nothing), 319, 282)
        _context.Options.Advance(MainForm2.GetLength(DecodeCachedString(8, 667825570, Nothing), 876, 785))
        key = ProjectItemPrinter.PadText(_context.Options.FindToken(CodeTreeForm.ReadCachedText(5, 1926743881, "("c), CType(Source, TextScanner.ScanMode)), ChrW(247), 243)
        EmitToken(ActionKind.Doctype, String.Concat(DecodeCachedString(4, 667825582, Nothing), DirectCast(key, String), CodeTreeForm.ReadCachedText(8, 1926743876, ChrW(214))))
        _state = ParseState.Content
        Return result
    End Function

    ''' <summary>
    ''' A non-start call first emits a delimiter and advances past it. Both paths then move to Tag
    ''' and return False.
    ''' </summary>
    Private Function Prepare(ByVal isStart As Boolean) As Boolean
        Dim result As Boolean
        result = False
        _context.Builder = New Text.StringBuilder
        If Not isStart Then
            EmitToken(ActionKind.Delimiter, StringDecryptor.LookupString(7, GetType(StyleRegistry), 272577373))
            _context.Options.Advance(MainForm2.GetLength(StringDecryptor.LookupString(3, GetType(My.MyApplication), 272577369), 1019, 902))
        End If
        _state = ParseState.Tag
        Return result
    End Function
End Class

End Namespace

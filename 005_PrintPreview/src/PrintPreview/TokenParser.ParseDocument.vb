' Splits a character buffer into a list of typed tokens (text, whitespace, delimiters, string
' values, line breaks, end of text) with a small state machine. ParseDocument repeatedly runs the
' handler for the current ParseState until one reports that it has finished, and the handlers move
' between states by assigning _state. ReadTextRun gathers plain text and passes control to
' ParseValue when it reaches "<", and ParseValue picks the next state from the prefix that
' follows. Every token goes through EmitToken, which appends it to the shared _items list. The
' scanner and the text builder live in _context and are shared by all the read methods. Option
' Compare Text makes the = and <> string comparisons in this file, such as the filter in
' EmitToken, case-insensitive.
Option Compare Text

Imports System.Text

Namespace PrintPreview

    Partial Friend NotInheritable Class TokenParser
        Implements IDisposable

#Region "members and properties"
        ''' <summary>
        ''' Holds the state that the read methods share: the scanner over the current buffer
        ''' (Options), the text builder being filled, the separator character, and the flag that
        ''' Dispose(Boolean) uses to run only once.
        ''' </summary>
        Private _context As New TraceLogger.FormatState()
#End Region 'members and properties

#Region "constructors"
        ''' <summary>
        ''' Parsing starts in Content, so the first ParseDocument call reads plain text until it
        ''' meets a line break, a NUL or "&lt;".
        ''' </summary>
        Friend Sub New()
            _state = ParseState.Content
            IsActive = False
            _context.Separator = " "c
            _hasError = False
        End Sub
#End Region 'constructors

#Region "public functions"
        ''' <summary>
        ''' splits the text into tokens, starting in the current state
        ''' </summary>
        Friend Function ParseDocument(ByRef buffer As Char(), ByRef position As Integer, ByRef items As List(Of KeyPair), ByVal inline As Boolean, ByVal sourceKey As KeyBeta) As Boolean
            ' The loop keeps going while handlers return False, which means they have only changed
            ' _state. Return True ends the call. For example, in Content the call ends at a CR or
            ' a NUL, but not at "<".
            Dim result As Boolean = False
            Source = sourceKey
            ' Each call wraps the buffer in a new scanner starting at position. _state is not
            ' reset, so a call picks up in whatever state the previous call left.
            _context.Options = New TextScanner(buffer, position)
            ' Each call starts a new list, and items is replaced with it when the call returns, so
            ' tokens from earlier calls are not carried over.
            _items = New List(Of KeyPair)()
            Do While Not result
                Select Case _state
                    Case ParseState.TagName
                        result = ReadTag()
                    Case ParseState.Attribute
                        result = ReadAttribute()
                    Case ParseState.Declaration
                        result = ReadDeclaration(inline)
                    Case ParseState.Comment
                        result = ReadComment(True)
                    Case ParseState.AttributeValue
                        result = ReadAttributeValue()
                    Case ParseState.ElementText
                        result = ReadElementText()
                    Case ParseState.Value
                        result = ReadValue()
                    Case ParseState.Tag
                        result = ParseTag()
                    Case ParseState.Text
                        result = ParseText()
                    Case ParseState.Processing
                        result = Process(inline)
                    Case ParseState.Validation
                        result = Validate()
                    Case ParseState.Markup
                        result = ParseValue(inline)
                    Case ParseState.Content
                        result = ReadTextRun()
                End Select
            Loop
            items = _items
            ' Passing the scanner position back through the ByRef argument lets the caller start
            ' the next call where this one stopped.
            position = _context.Options.Position()
            Return result
        End Function

        ''' <summary>
        ''' Lets the caller choose which handler runs first on the next ParseDocument call.
        ''' </summary>
        Friend Sub SetState(ByVal value As ParseState)
            _state = value
        End Sub

        Friend Sub Dispose() Implements IDisposable.Dispose
            ' Dispose(True) releases the scanner. SuppressFinalize is called because there is
            ' nothing left for a finalizer to do.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region 'public functions

#Region "private/internal functions"
        ''' <summary>
        ''' The first prefix that matches decides the branch, so when the input begins with more
        ''' than one candidate prefix, the order of these tests is what counts. Some branches only
        ''' set _state and return False, so the main loop runs that handler next. Others call their
        ''' handler straight away and return its result.
        ''' </summary>
        Private Function ParseValue(ByVal inline As Boolean) As Boolean
            Dim result As Boolean = False
            If _context.Options.StartsWithNext(SourceCodeRenderer.LookupString(1345249899, 10L, 8)) Then
                result = ReportFailure()
            ElseIf _context.Options.StartsWithNext(PreviewPresenter.LookupString(1270824915, 2, "'"c)) Then
                _state = ParseState.Comment
                result = ReadComment(False)
            ElseIf _context.Options.StartsWithNext(ResourceLookup.GetString(Nothing, Nothing, 1348463564, 4)) Then
                _state = ParseState.Tag
            ElseIf _context.Options.StartsWithNext(PreviewPresenter.LookupString(1270824913, 7, "|"c)) Then
                _state = ParseState.Processing
                result = Process(inline)
            ElseIf _context.Options.StartsWithNext(DecodeCachedString(7, 667825581, Nothing)) Then
                _state = ParseState.Validation
                result = Validate()
            ElseIf _context.Options.StartsWithNext(DecodeCachedString(6, 667827079, Nothing)) Then
                result = Prepare(inline)
            ElseIf _context.Options.StartsWithNext(DecodeCachedString(6, 667827100, Nothing)) Then
                _state = ParseState.Tag
            ElseIf _context.Options.StartsWithNext(ResourceLookup.GetString(Nothing, Nothing, 1348461921, 2)) Then
                _state = ParseState.Declaration
                result = ReadDeclaration(inline)
            ElseIf _context.Options.StartsWithNext(CodeTreeForm.ReadCachedText(2, 1926744809, "q"c)) Then
                result = ParseComment()
            ElseIf _context.Options.StartsWithNext(CodeTreeForm.ReadCachedText(8, 1926744791, "Î"c)) Then
                result = ParseProcessingInstruction()
            ElseIf _context.Options.StartsWithNext(CodeTreeForm.ReadCachedText(1, 1926744786, "¥"c)) Then
                result = ParseCloseTag()
            ElseIf _context.Options.StartsWithNext(CodeTreeForm.ReadCachedText(0, 1926744775, "â"c)) Then
                result = ParseDoctype()
            ElseIf _context.Options.StartsWithNext(CodeTreeForm.ReadCachedText(0, 1926744764, ChrW(&H94))) Then
                result = ParseXmlDeclaration()
            ElseIf _context.Options.StartsWithNext(StringDecryptor.LookupString(0, GetType(CodeExtractor.ContextKind), 272577370)) Then
                result = Prepare(False)
            Else
                ' When no prefix matches, the "<" is taken as text and the state falls back to
                ' Content with result False, so ReadTextRun handles the text next and does not stop
                ' on the same "<" again.
                EmitToken(ActionKind.Text, CStr(_context.Options.Read()))
                _state = ParseState.Content
            End If
            Return result
        End Function

        ''' <summary>
        ''' The builder is created fresh here, so no text from an earlier run leaks into this one.
        ''' </summary>
        Private Function ReadTextRun() As Boolean
            Dim ch As Char
            Dim done As Boolean = False
            _context.Builder = New StringBuilder()
            Do While Not done
                ch = _context.Options.Peek()
                Select Case ch
                    ' The CR is consumed. The text gathered so far is emitted, then a LineBreak
                    ' token, and True ends the ParseDocument call. For example, "ab" followed by
                    ' CR gives Text "ab" and then LineBreak.
                    Case ControlChars.Cr
                        ch = _context.Options.Read()
                        EmitCharBuffer(ActionKind.Text, _context.Builder)
                        done = True
                    ' The NUL is only peeked and not read, so the scanner position stays on it.
                    ' Any pending text is emitted, followed by an EndOfText token.
                    Case ControlChars.NullChar
                        EmitBuffer(ActionKind.Text, _context.Builder)
                        done = True
                    Case Else
                        If ch = "<"c Then
                            ' An empty run before "<" produces no token. The "<" itself is not
                            ' consumed, so ParseValue sees it when it tests its prefixes.
                            If _context.Builder.Length > 0 Then
                                EmitToken(ActionKind.Text, _context.Builder.ToString())
                            End If
                            _state = ParseState.Markup
                            Exit Do
                        Else
                            ch = _context.Options.Read()
                            _context.Builder.Append(ch)
                        End If
                End Select
            Loop
            ' This returns False when the run stopped at "<", so the main loop goes on in Markup
            ' instead of returning.
            Return done
        End Function

        ''' <summary>
        ''' Collects a run of spaces as one Whitespace token. At the first other character it stops
        ''' without consuming it and returns False, leaving _state unchanged. A CR or NUL ends the
        ''' run in the same way as in ReadTextRun, but the text is emitted as Whitespace.
        ''' </summary>
        Private Function ReadSpacedText() As Boolean
            Dim ch As Char
            Dim done As Boolean = False
            _context.Builder = New StringBuilder()
            Do While Not done
                ch = _context.Options.Peek()
                If ch.Equals(" "c) Then
                    ch = _context.Options.Read()
                    _context.Builder.Append(ch)
                Else
                    Select Case ch
                        Case ControlChars.Cr
                            ch = _context.Options.Read()
                            EmitCharBuffer(ActionKind.Whitespace, _context.Builder)
                            done = True
                        Case ControlChars.NullChar
                            EmitBuffer(ActionKind.Whitespace, _context.Builder)
                            done = True
                        Case Else
                            If _context.Builder.Length > 0 Then
                                EmitToken(ActionKind.Whitespace, _context.Builder.ToString())
                            End If
                            Exit Do
                    End Select
                End If
            Loop
            Return done
        End Function

        ''' <summary>
        ''' adds a token to the list; quoted values are split into quote, value and quote
        ''' </summary>
        Private Sub EmitToken(ByVal kind As ActionKind, ByVal text As String)
            Dim item As KeyPair
            Dim ch As Char
            Select Case kind
                Case ActionKind.Literal
                    item = New KeyPair()
                    item.SetKind(kind)
                    item.SetText(text)
                    item.SetSource(Source)
                    _items.Add(item)
                Case ActionKind.QuotedValue
                    ' An opening quote of either recognised kind becomes its own Delimiter token.
                    ' It is then cut off, so the end test below only looks at the rest of the
                    ' text.
                    If text.StartsWith(PreviewPresenter.LookupString(1270822139, 8, "¸"c)) Or text.StartsWith(OutlinePrinter.DecodeString(8, Nothing, 2027932102)) Then
                        ch = CChar(text.Substring(0))
                        item = New KeyPair()
                        item.SetKind(ActionKind.Delimiter)
                        item.SetText(CStr(ch))
                        item.SetSource(Source)
                        _items.Add(item)
                        text = text.Substring(1)
                    End If
                    ' The value token and the closing Delimiter are added only when a recognised
                    ' closing character is present. For example, a text that is just one quote
                    ' character adds only the opening Delimiter.
                    If text.EndsWith(PreviewPresenter.LookupString(1270822131, 0, "õ"c)) Or text.EndsWith(OutlinePrinter.DecodeString(3, text, 2027932109)) Then
                        ch = CChar(text.Substring(text.Length - 1))
                        item = New KeyPair()
                        text = text.Substring(0, text.Length - 1)
                        ' The inner text, with its quotes removed, becomes a Text token when it
                        ' both starts and ends with the two tested strings. Otherwise it becomes a
                        ' StringValue token.
                        If text.StartsWith(DecodeCachedString(5, 667826152, Nothing)) And text.EndsWith(StringDecryptor.LookupString(3, GetType(ReportPrinter), 272579084)) Then
                            item.SetKind(ActionKind.Text)
                            item.SetText(text)
                            item.SetSource(Source)
                        Else
                            item.SetKind(ActionKind.StringValue)
                            item.SetText(text)
                            item.SetSource(Source)
                        End If
                        _items.Add(item)
                        item = New KeyPair()
                        item.SetKind(ActionKind.Delimiter)
                        item.SetText(CStr(ch))
                        item.SetSource(Source)
                        _items.Add(item)
                    End If
                ' Hidden tokens are dropped without adding anything.
                Case ActionKind.Hidden
                Case Else
                    ' Because of Option Compare Text, this filter ignores case when it skips the
                    ' one excluded text.
                    If text <> ResourceLookup.GetString(Nothing, Nothing, 1348464051, 7) Then
                        item = New KeyPair()
                        item.SetKind(kind)
                        item.SetText(text)
                        item.SetSource(Source)
                        _items.Add(item)
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' Flushes any pending text as one token and then adds the EndOfText marker, so the marker
        ''' always comes after the text that preceded the NUL.
        ''' </summary>
        Private Sub EmitBuffer(ByVal kind As ActionKind, ByVal buffer As StringBuilder)
            If buffer.Length > 0 Then
                EmitToken(kind, buffer.ToString())
            End If
            EmitToken(ActionKind.EndOfText, ResourceLookup.GetString(Nothing, Nothing, 1348463453, 3))
        End Sub

        ''' <summary>
        ''' Flushes any pending text and then adds a LineBreak token, so the break comes after the
        ''' text of its line.
        ''' </summary>
        Private Sub EmitCharBuffer(ByVal kind As ActionKind, ByVal buffer As StringBuilder)
            If buffer.Length > 0 Then
                EmitToken(kind, buffer.ToString())
            End If
            EmitToken(ActionKind.LineBreak, OutlinePrinter.DecodeString(7, Nothing, 2027932071))
        End Sub

        Protected Sub Dispose(ByVal disposing As Boolean)
            ' The flag is set even when disposing is False, so after the first call later calls
            ' leave the scanner alone.
            If Not _context.IsActive Then
                If disposing Then
                    If _context.Options IsNot Nothing Then
                        _context.Options.Dispose()
                        ' Clearing the reference means the scanner is disposed at most once.
                        _context.Options = Nothing
                    End If
                End If
            End If
            _context.IsActive = True
        End Sub
#End Region 'private/internal functions

    End Class

End Namespace

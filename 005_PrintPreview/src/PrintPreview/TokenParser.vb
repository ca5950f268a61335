' Splits markup text into a stream of typed tokens (delimiter, keyword, value, error) and tracks a
' parse state that decides which handler runs next. The fixed-prefix handlers emit a delimiter and
' a keyword token, advance the shared `_context.Options` cursor after each one, and set the next
' state. The two value readers collect characters in the shared `_context.Builder`. A quoted mode,
' kept in `IsActive` and `_context.Separator`, lets spaces, '>' and '[' be kept as text inside
' quotes. Outside quotes, these characters end the value or put the parser in the `Failed` state.
Imports System.Text

Namespace PrintPreview
Partial Friend NotInheritable Class TokenParser
    Implements IDisposable

    ''' <summary>
    ''' Set to True only when `ReadAttributeValue` reaches end of input or `ReadElementText` meets
    ''' '['. Other paths that reach `Failed` leave it unchanged.
    ''' </summary>
    Private _hasError As Boolean
    ''' <summary>
    ''' True while inside a quoted run. It is a field, so the quoting mode carries over between
    ''' calls to the value readers rather than restarting at each one.
    ''' </summary>
    Private IsActive As Boolean
    Private Source As KeyBeta
    Private Target As KeyBeta
    ''' <summary>
    ''' The next state. Every handler here assigns it before returning, except on the paths where a
    ''' reader ends with True.
    ''' </summary>
    Private _state As ParseState
    Private _items As List(Of KeyPair)
    Private Shared ReadOnly ErrorEventKey As Object
    Private Shared ReadOnly ParsedEventKey As Object
    Private Shared ReadOnly ClosedEventKey As Object

    ''' <summary>
    ''' Accepts whatever `OutlineBuilder.IsIdentifierChar` accepts, plus '.', '-', '_' and ':'.
    ''' </summary>
    Private Function IsXmlNameSymbol(ByVal c As Char) As Boolean
        Return OutlineBuilder.IsIdentifierChar(c, 647, "ʽ"c) OrElse (c = "."c Or c = "-"c Or c = "_"c Or c = ":"c)
    End Function

    ''' <summary>
    ''' `ReadAttributeValue` uses this test to append a character straight to the builder, without
    ''' checking quotes or delimiters.
    ''' </summary>
    Private Function IsLeadingNameChar(ByVal c As Char) As Boolean
        Return OutlineBuilder.IsIdentifierChar(c, 859, ChrW(&H361)) OrElse c = "_"c
    End Function

    ''' <summary>
    ''' This is the fast-path test for `ReadElementText`. It admits '(', ')', '|', '#', '&amp;', '*'
    ''' and '%', so these pass as text even outside quotes.
    ''' </summary>
    Private Function IsOperatorChar(ByVal c As Char) As Boolean
        Return OutlineBuilder.IsIdentifierChar(c, 251, "Á"c) OrElse (c = "_"c Or c = "-"c Or c = "("c Or c = ")"c Or c = "|"c Or c = "#"c Or c = "&"c Or c = "*"c Or c = "%"c)
    End Function

    Private Function IsUrlChar(ByVal c As Char) As Boolean
        Return OutlineBuilder.IsIdentifierChar(c, 796, ChrW(&H326)) OrElse (c = "."c Or c = "-"c Or c = "_"c Or c = ":"c Or c = "@"c)
    End Function

    ''' <summary>
    ''' Emits a delimiter token and a keyword token, advancing the cursor by a computed length after
    ''' each. The emitted text and the length used to advance come from separate lookups. It returns
    ''' False so the caller keeps parsing.
    ''' </summary>
    Private Function ParseComment() As Boolean
        Dim result As Boolean
        result = False
        Me.EmitToken(ActionKind.Delimiter, Me.DecodeCachedString(2, 667827075, Nothing))
        _context.Options.Advance(MainForm2.GetLength(Me.DecodeCachedString(4, 667827077, Nothing), 16, 109))
        Me.EmitToken(ActionKind.Keyword, StringDecryptor.LookupString(6, GetType(OptionDictionary), 272580371))
        _context.Options.Advance(MainForm2.GetLength(StringDecryptor.LookupString(7, GetType(TextScanner), 272580370), 371, 270))

        ' After this prefix the parser expects attributes, not element content.
        _state = ParseState.Attributes
        Return result
    End Function

    ''' <summary>
    ''' Returns True only when `ReadSpacedText` does, or when a null character is reached. Returning
    ''' False with `_state` changed tells the caller to dispatch on the new state.
    ''' </summary>
    Private Function ReadAttributeValue() As Boolean
        Dim c As Char
        Dim result As Boolean = False
        result = Me.ReadSpacedText()

        ' The builder is replaced even when `ReadSpacedText` already returned True. In that case
        ' the loop is skipped and the new builder stays empty.
        _context.Builder = New StringBuilder()
        While Not result
            ' At end of input, the partial value is flushed as a Value token before the Error
            ' token, so the text read so far is not lost.
            If _context.Options.AtEnd() Then
                _hasError = True
                Me.EmitToken(ActionKind.Value, OutlineFormatter.GetBufferText(_context.Builder, "˔"c, 737))
                Me.EmitToken(ActionKind.Error, SourceCodeRenderer.LookupString(1345252823, 3L, 7))
                _state = ParseState.Failed
                Return result
            End If
            c = _context.Options.Peek()
            If Me.IsLeadingNameChar(c) Then
                _context.Options.Read()
                PrintOptionsForm.AppendChar(_context.Builder, c, "Ƹ"c, 387)
            Else
                Select Case c
                    ' A carriage return is consumed and the text so far is emitted. Reading then
                    ' continues with a fresh builder, so a value spanning two lines gives two
                    ' Value tokens.
                    Case ControlChars.Cr
                        _context.Options.Read()
                        Me.EmitCharBuffer(ActionKind.Value, _context.Builder)
                        _context.Builder = New StringBuilder()
                    ' The null character is not consumed; only the buffer is emitted before ending
                    ' with True.
                    Case ControlChars.NullChar
                        Me.EmitBuffer(ActionKind.Value, _context.Builder)
                        result = True
                    ' An opening quote records itself in `Separator`. Only the same character
                    ' closes the run, so in 'a"b' the inner " is appended as text and quoting
                    ' stays on.
                    Case """"c, "'"c
                        If IsActive Then
                            If c = _context.Separator Then
                                IsActive = Not IsActive
                                _context.Options.Read()
                                PrintOptionsForm.AppendChar(_context.Builder, c, ChrW(&H35C), 871)
                            Else
                                _context.Options.Read()
                                PrintOptionsForm.AppendChar(_context.Builder, c, "Ľ"c, 262)
                            End If
                        Else
                            IsActive = Not IsActive
                            _context.Options.Read()
                            PrintOptionsForm.AppendChar(_context.Builder, c, "ȅ"c, 574)
                            _context.Separator = c
                        End If
                    ' Outside quotes a space ends the value without consuming it, leaving the
                    ' space for the attribute state to read.
                    Case " "c
                        If IsActive Then
                            _context.Options.Read()
                            PrintOptionsForm.AppendChar(_context.Builder, c, "á"c, 218)
                        Else
                            Me.EmitToken(ActionKind.Value, OutlineFormatter.GetBufferText(_context.Builder, ChrW(&H338), 781))
                            _state = ParseState.Attributes
                            Return result
                        End If
                    ' '>' is also left unconsumed, so the attribute state sees the end of the tag.
                    Case ">"c
                        If IsActive Then
                            _context.Options.Read()
                            PrintOptionsForm.AppendChar(_context.Builder, c, "δ"c, 911)
                        Else
                            Me.EmitToken(ActionKind.Value, OutlineFormatter.GetBufferText(_context.Builder, ChrW(&H30A), 831))
                            _state = ParseState.Attributes
                            Return result
                        End If
                    ' Outside quotes '[' fails the parse, but this path does not set `_hasError`.
                    Case "["c
                        If IsActive Then
                            _context.Options.Read()
                            PrintOptionsForm.AppendChar(_context.Builder, c, ChrW(&H36D), 854)
                        Else
                            Me.EmitToken(ActionKind.Error, SourceCodeRenderer.LookupString(1345251728, 6L, 0))
                            _state = ParseState.Failed
                            Return result
                        End If
                    ' Any other character is appended raw, so this reader accepts everything
                    ' except the cases above.
                    Case Else
                        _context.Options.Read()
                        _context.Builder.Append(c)
                End Select
            End If
        End While
        Return result
    End Function

    ''' <summary>
    ''' Same emit-and-advance pattern as `ParseComment`, but it moves to the `Element` state.
    ''' </summary>
    Private Function ParseCloseTag() As Boolean
        Dim result As Boolean
        result = False
        Me.EmitToken(ActionKind.Delimiter, Me.DecodeCachedString(7, 667827078, Nothing))
        _context.Options.Advance(MainForm2.GetLength(Me.DecodeCachedString(0, 667827073, Nothing), 288, 349))
        Me.EmitToken(ActionKind.Keyword, Tokenizer.ReadTableString(2, 8848022, Nothing, 0))
        _context.Options.Advance(MainForm2.GetLength(Tokenizer.ReadTableString(18, 8848021, Nothing, 3), 69, 56))

        _state = ParseState.Element
        Return result
    End Function

    ''' <summary>
    ''' The delimiter emitted and the length advanced come from the same lookup arguments here.
    ''' Afterwards the parser moves to the `Element` state.
    ''' </summary>
    Private Function ParseProcessingInstruction() As Boolean
        Dim result As Boolean
        result = False
        Me.EmitToken(ActionKind.Delimiter, Me.DecodeCachedString(2, 667827075, Nothing))
        _context.Options.Advance(MainForm2.GetLength(Me.DecodeCachedString(2, 667827075, Nothing), 588, 561))
        Me.EmitToken(ActionKind.Keyword, ResourceLookup.GetString(Nothing, Nothing, 1348461949, 4))
        _context.Options.Advance(MainForm2.GetLength(ResourceLookup.GetString(Nothing, Nothing, 1348461950, 7), 38, 91))

        _state = ParseState.Element
        Return result
    End Function

    ''' <summary>
    ''' The delimiter text and the length used to advance come from different lookups. Afterwards
    ''' the parser moves to the `Element` state.
    ''' </summary>
    Private Function ParseDoctype() As Boolean
        Dim result As Boolean
        result = False
        Me.EmitToken(ActionKind.Delimiter, Me.DecodeCachedString(5, 667827076, Nothing))
        _context.Options.Advance(MainForm2.GetLength(Me.DecodeCachedString(2, 667827075, Nothing), 480, 413))
        Me.EmitToken(ActionKind.Keyword, ResourceLookup.GetString(Nothing, Nothing, 1348463422, 3))
        _context.Options.Advance(MainForm2.GetLength(ResourceLookup.GetString(Nothing, Nothing, 1348463416, 5), 374, 267))

        _state = ParseState.Element
        Return result
    End Function

    ''' <summary>
    ''' Follows `ReadAttributeValue` with several differences. It has no end-of-input check. A
    ''' carriage return ends the read. Any character not covered by `IsOperatorChar` or the listed
    ''' cases fails. Space and '&gt;' outside quotes return to `Element` rather than `Attributes`.
    ''' </summary>
    Private Function ReadElementText() As Boolean
        Dim c As Char
        Dim result As Boolean = False
        result = Me.ReadSpacedText()

        _context.Builder = New StringBuilder()
        While Not result
            c = _context.Options.Peek()
            If Me.IsOperatorChar(c) Then
                _context.Options.Read()
                PrintOptionsForm.AppendChar(_context.Builder, c, "ó"c, 200)
            Else
                Select Case c
                    ' Unlike the attribute reader, a carriage return ends the read with True after
                    ' emitting the line.
                    Case ControlChars.Cr
                        _context.Options.Read()
                        Me.EmitCharBuffer(ActionKind.Value, _context.Builder)
                        _context.Builder = New StringBuilder()
                        result = True
                    Case ControlChars.NullChar
                        Me.EmitBuffer(ActionKind.Value, _context.Builder)
                        result = True
                    Case """"c, "'"c
                        If IsActive Then
                            If c = _context.Separator Then
                                IsActive = Not IsActive
                                _context.Options.Read()
                                PrintOptionsForm.AppendChar(_context.Builder, c, "`"c, 91)
                            Else
                                _context.Options.Read()
                                PrintOptionsForm.AppendChar(_context.Builder, c, "ʞ"c, 677)
                            End If
                        Else
                            IsActive = Not IsActive
                            _context.Options.Read()
                            PrintOptionsForm.AppendChar(_context.Builder, c, "Ʒ"c, 396)
                            _context.Separator = c
                        End If
                    ' An unquoted space emits the value and hands control back to the element
                    ' state without consuming the space.
                    Case " "c
                        If IsActive Then
                            _context.Options.Read()
                            PrintOptionsForm.AppendChar(_context.Builder, c, "Ÿ"c, 323)
                        Else
                            Me.EmitToken(ActionKind.Value, OutlineFormatter.GetBufferText(_context.Builder, "ȧ"c, 530))
                            _state = ParseState.Element
                            Return result
                        End If
                    Case ">"c
                        If IsActive Then
                            _context.Options.Read()
                            ' Inside quotes '>' is appended directly, giving the same result as
                            ' the other quoted branches.
                            _context.Builder.Append(c)
                        Else
                            Me.EmitToken(ActionKind.Value, _context.Builder.ToString())
                            _state = ParseState.Element
                            Return result
                        End If
                    ' '[' fails here whether or not a quote is open, and it sets `_hasError`.
                    Case "["c
                        _hasError = True
                        Me.EmitToken(ActionKind.Value, OutlineFormatter.GetBufferText(_context.Builder, "ʨ"c, 669))
                        Me.EmitToken(ActionKind.Error, SourceCodeRenderer.LookupString(1345252816, 9L, 0))
                        _state = ParseState.Failed
                        Return result
                    ' Any unlisted character flushes the partial value and then emits an Error
                    ' token, so the text read before the bad character is still reported.
                    Case Else
                        Me.EmitToken(ActionKind.Value, OutlineFormatter.GetBufferText(_context.Builder, "ɇ"c, 626))
                        Me.EmitToken(ActionKind.Error, SourceCodeRenderer.LookupString(1345251735, 14L, 7))
                        _state = ParseState.Failed
                        Return result
                End Select
            End If
        End While
        Return result
    End Function

    ''' <summary>
    ''' Same emit-and-advance pattern as the other prefix handlers; afterwards the parser moves to
    ''' the `Element` state.
    ''' </summary>
    Private Function ParseXmlDeclaration() As Boolean
        Dim result As Boolean
        result = False
        Me.EmitToken(ActionKind.Delimiter, Me.DecodeCachedString(3, 667827074, Nothing))
        _context.Options.Advance(MainForm2.GetLength(Me.DecodeCachedString(0, 667827073, Nothing), 376, 261))
        Me.EmitToken(ActionKind.Keyword, ResourceLookup.GetString(Nothing, Nothing, 1348463403, 4))
        _context.Options.Advance(MainForm2.GetLength(ResourceLookup.GetString(Nothing, Nothing, 1348463402, 5), 247, 138))

        _state = ParseState.Element
        Return result
    End Function

End Class
End Namespace

Option Compare Text

Namespace PrintPreview

    Partial Friend NotInheritable Class Tokenizer

        ' Stands for a hidden string: the text is made from the numbers that name it.
        Friend Shared Function ReadTableString(ByVal seed As Integer, ByVal id As Integer, ByVal text As Object, ByVal key As Integer) As String
            ' Ignores seed and text; for example id 12 with key 5 gives 12 Xor 5 = 9 and so
            ' returns "s9".
            Return "s" & (id Xor key)
        End Function

        ''' <summary>
        ''' 0 (the key pair's XOR less 85): the text without leading and trailing spaces; any other
        ''' value: the text in capitals.
        ''' </summary>
        Friend Shared Function TransformText(ByVal text As String, ByVal key1 As Char, ByVal key2 As Integer) As String
            ' Worked case: key1 "A" (code 65) with key2 20 gives 65 Xor 20 = 85, minus 85 is 0, so
            ' the text is trimmed; key2 21 gives 84 - 85 = -1 and so capitals.
            Select Case (AscW(key1) Xor key2) - 85
                Case 0
                    Return Trim(text)
                Case Else
                    Return UCase(text)
            End Select
        End Function

        Friend Shared Function ReplaceText(Of T0 As Class, T1 As Class, T2 As Class)(ByVal text As T0, ByVal find As T1, ByVal replacement As T2, ByVal start As Integer, ByVal count As Integer, ByVal compare As CompareMethod, ByVal key1 As Integer, ByVal key2 As Integer) As String
            ' Visual Basic Replace returns only the part of the text from start onward, so start 3
            ' on "abcabc" replacing "a" with "x" gives "cxbc"; a count of -1 replaces every match.
            Return Replace(CStr(CObj(text)), CStr(CObj(find)), CStr(CObj(replacement)), start, count, compare)
        End Function

        Friend Shared Function ShowMessage(Of T0, T1)(ByVal prompt As T0, ByVal buttons As MsgBoxStyle, ByVal title As T1, ByVal key1 As Integer, ByVal key2 As Integer) As MsgBoxResult
            ' Shows a modal message box built from the prompt, button style and title, and hands
            ' back the button the user chose.
            Return MsgBox(prompt, buttons, title)
        End Function

        Friend Shared Function ToDecimalValue(Of T0)(ByVal value As T0, ByVal key1 As Integer, ByVal key2 As Char) As Decimal
            ' Going through Object lets any T0 be passed; a value that cannot become Decimal, such
            ' as a non-numeric string, raises an exception rather than giving a default.
            Return CDec(CObj(value))
        End Function

        Friend Shared Function GetExceptionMessage(Of T0 As Exception)(ByVal ex As T0, ByVal key1 As Integer, ByVal key2 As Integer) As String
            ' The Exception constraint lets Message be read straight from the generic argument.
            Return ex.Message
        End Function

        ''' <summary>
        ''' Quote character that opened the current quoted run in value mode; only the same
        ''' character closes it.
        ''' </summary>
        Private quoteChar As Char
        ''' <summary>
        ''' Selects which scanner Tokenize calls next; Tokenize does not reset it, so a new call
        ''' resumes in the mode the previous one ended in.
        ''' </summary>
        Private mode As ScanMode
        ''' <summary>
        ''' Text gathered for the token being built; the scanners and ScanWhitespace replace it with
        ''' a fresh builder, so it holds only the current scan step.
        ''' </summary>
        Private buffer As System.Text.StringBuilder
        ''' <summary>
        ''' Tokens of the current Tokenize call, handed to the caller when it returns.
        ''' </summary>
        Private tokenList As List(Of Token)
        ''' <summary>
        ''' Holds the TextScanner in table and uses isVisible as the in-quote flag; isEnabled is
        ''' only set to False here.
        ''' </summary>
        Private state As New CodeTreeForm.ResourceTables()

        ''' <summary>
        ''' Starts outside any block and outside quotes.
        ''' </summary>
        Friend Sub New()
            mode = ScanMode.Text
            state.isVisible = False
            quoteChar = " "c
            state.isEnabled = False
        End Sub

        ''' <summary>
        ''' Trace for "ab{k:v}": Text "ab", Delimiter "{", Key "k", Delimiter "", Value "v",
        ''' Delimiter "", then at the end of input EndOfText from ScanWhitespace.
        ''' </summary>
        Friend Function Tokenize(ByRef chars As Char(), ByRef position As Integer, ByRef tokens As List(Of Token)) As Boolean
            Dim result As Boolean = False
            ' A fresh scanner at the given position and a fresh list on every call, so tokens from
            ' earlier calls are not kept.
            state.table = New TextScanner(chars, position)
            tokenList = New List(Of Token)
            Do While Not result
                Select Case mode
                    Case ScanMode.Text
                        result = Me.ScanText()
                    Case ScanMode.Key
                        result = ScanKey()
                    Case ScanMode.Value
                        result = ScanValue()
                End Select
            Loop
            tokens = tokenList
            ' Writes back where the scanner stopped, so the caller sees how far the input was
            ' consumed.
            position = state.table.Position
            Return result
        End Function

        Private Function ScanText() As Boolean
            Dim c As Char
            Dim result As Boolean = False
            ' A True from any of these ends ScanText before any text is read, which in turn ends
            ' Tokenize.
            result = ScanWhitespace() OrElse ScanComment() OrElse ScanWhitespace()
            If Not result Then
                buffer = New System.Text.StringBuilder
                Do While Not result
                    c = state.table.Peek()
                    Select Case c
                        ' Only Cr ends a line; a following Lf is not special and becomes the first
                        ' character of the next text.
                        Case ControlChars.Cr
                            c = state.table.Read()
                            AddLineTokens(TokenKind.Text, buffer)
                            buffer = New System.Text.StringBuilder
                        ' The NullChar is peeked, not read, so the returned position points at it.
                        Case ControlChars.NullChar
                            AddEndTokens(TokenKind.Text, buffer)
                            result = True
                        ' Pending text is flushed first, then '{' is emitted as a Delimiter with
                        ' its own character; leaving with result False makes Tokenize call ScanKey
                        ' next.
                        Case "{"c
                            If buffer.Length > 0 Then
                                AddToken(TokenKind.Text, buffer.ToString())
                            End If
                            c = state.table.Read()
                            AddToken(TokenKind.Delimiter, CStr(c))
                            mode = ScanMode.Key
                            Exit Do
                        Case Else
                            c = state.table.Read()
                            buffer.Append(c)
                    End Select
                Loop
            End If
            Return result
        End Function

        Private Function ScanKey() As Boolean
            Dim c As Char
            Dim result As Boolean = False
            result = ScanWhitespace() OrElse ScanComment() OrElse ScanWhitespace()
            If Not result Then
                buffer = New System.Text.StringBuilder
                ' In a key, quotes and ';' are ordinary characters, and the first ':' or '}' ends
                ' the key.
                state.isVisible = False
                quoteChar = ControlChars.NullChar
                Do While Not result
                    c = state.table.Peek()
                    Select Case c
                        Case ControlChars.Cr
                            c = state.table.Read()
                            AddLineTokens(TokenKind.Key, buffer)
                            buffer = New System.Text.StringBuilder
                        Case ControlChars.NullChar
                            AddEndTokens(TokenKind.Key, buffer)
                            result = True
                            Exit Do
                        Case ":"c
                            If state.isVisible Then
                                c = state.table.Read()
                                buffer.Append(c)
                            Else
                                ' The key is emitted even when empty, as in "{:v}"; the ':'
                                ' delimiter is stored with empty text, unlike '{' and ';'.
                                AddToken(TokenKind.Key, buffer.ToString())
                                c = state.table.Read()
                                AddToken(TokenKind.Delimiter, "")
                                mode = ScanMode.Value
                                Exit Do
                            End If
                        Case "}"c
                            If state.isVisible Then
                                c = state.table.Read()
                                buffer.Append(c)
                            Else
                                AddToken(TokenKind.Key, buffer.ToString())
                                c = state.table.Read()
                                AddToken(TokenKind.Delimiter, "")
                                ' A '}' with no value closes the block straight back to text mode.
                                mode = ScanMode.Text
                                Exit Do
                            End If
                        Case Else
                            c = state.table.Read()
                            buffer.Append(c)
                    End Select
                Loop
            End If
            Return result
        End Function

        Private Function ScanValue() As Boolean
            Dim c As Char
            Dim result As Boolean = False
            result = ScanWhitespace() OrElse ScanComment() OrElse ScanWhitespace()
            If Not result Then
                buffer = New System.Text.StringBuilder
                ' Each value starts outside quotes; the flag then persists across Cr inside this
                ' loop, so a quoted run may span lines.
                state.isVisible = False
                quoteChar = ControlChars.NullChar
                Do
                    c = state.table.Peek()
                    Select Case c
                        Case ControlChars.Cr
                            c = state.table.Read()
                            AddLineTokens(TokenKind.Value, buffer)
                            buffer = New System.Text.StringBuilder
                        Case ControlChars.NullChar
                            AddEndTokens(TokenKind.Value, buffer)
                            result = True
                        ' Trace for x='a;b';y: the first ' opens a run and is stored in quoteChar,
                        ' the ; inside is kept, the second ' closes it, and the next ; emits Value
                        ' "x='a;b'" and turns to Key mode for y. Inside a run the other quote
                        ' character is plain text, and quotes stay in the token text.
                        Case """"c, "'"c
                            If state.isVisible Then
                                If c = quoteChar Then
                                    state.isVisible = Not state.isVisible
                                    c = state.table.Read()
                                    buffer.Append(c)
                                Else
                                    c = state.table.Read()
                                    buffer.Append(c)
                                End If
                            Else
                                state.isVisible = Not state.isVisible
                                c = state.table.Read()
                                buffer.Append(c)
                                quoteChar = c
                            End If
                        Case ";"c
                            If state.isVisible Then
                                c = state.table.Read()
                                buffer.Append(c)
                            Else
                                ' A ';' separates pairs inside one block: the value and a ";"
                                ' Delimiter are emitted and scanning returns to Key mode.
                                AddToken(TokenKind.Value, buffer.ToString())
                                c = state.table.Read()
                                AddToken(TokenKind.Delimiter, CStr(c))
                                mode = ScanMode.Key
                                Exit Do
                            End If
                        Case "}"c
                            If state.isVisible Then
                                c = state.table.Read()
                                buffer.Append(c)
                            Else
                                ' The closing '}' is stored as a Delimiter with empty text, like
                                ' ':'.
                                AddToken(TokenKind.Value, buffer.ToString())
                                c = state.table.Read()
                                AddToken(TokenKind.Delimiter, "")
                                mode = ScanMode.Text
                                Exit Do
                            End If
                        Case Else
                            c = state.table.Read()
                            buffer.Append(c)
                    End Select
                Loop Until result
            End If
            Return result
        End Function

        Private Function ScanComment() As Boolean
            Dim c As Char
            Dim result As Boolean = False
            If state.table.StartsWithNext("/*") Then
                buffer = New System.Text.StringBuilder
                buffer.Append("/*")
                state.table.Advance(Len("/*"))
                Do
                    c = state.table.Peek()
                    Select Case c
                        Case ControlChars.Cr
                            c = state.table.Read()
                            AddLineTokens(TokenKind.Comment, buffer)
                            buffer = New System.Text.StringBuilder
                        Case ControlChars.NullChar
                            ' An unclosed comment runs to the end of input and finishes with
                            ' EndOfText.
                            AddEndTokens(TokenKind.Comment, buffer)
                            result = True
                        Case "*"c
                            ' A '*' not followed by '/' is ordinary comment text.
                            If state.table.StartsWithNext("*/") Then
                                state.table.Advance(Len("*/"))
                                buffer.Append("*/")
                                AddToken(TokenKind.Comment, buffer.ToString())
                                ' Returning True after a closed comment makes the calling scanner,
                                ' and so Tokenize, stop right after it.
                                result = True
                            Else
                                c = state.table.Read()
                                buffer.Append(c)
                            End If
                        Case Else
                            c = state.table.Read()
                            buffer.Append(c)
                    End Select
                Loop Until result
            End If
            Return result
        End Function

        Private Function ScanWhitespace() As Boolean
            Dim c As Char
            Dim result As Boolean = False
            buffer = New System.Text.StringBuilder
            Do While Not result
                c = state.table.Peek()
                ' Only the space character counts; a tab falls to Case Else and ends the run.
                If c.Equals(" "c) Then
                    c = state.table.Read()
                    buffer.Append(c)
                Else
                    Select Case c
                        Case ControlChars.Cr
                            c = state.table.Read()
                            ' Returns True at a line end even with no spaces before it, which
                            ' stops Tokenize.
                            AddLineTokens(TokenKind.Whitespace, buffer)
                            result = True
                        Case ControlChars.NullChar
                            AddEndTokens(TokenKind.Whitespace, buffer)
                            result = True
                        Case Else
                            ' Flushes the spaces and returns False without reading the character
                            ' that stopped them, so the caller scans it next.
                            If buffer.Length > 0 Then
                                AddToken(TokenKind.Whitespace, buffer.ToString())
                            End If
                    End Select
                    Exit Do
                End If
            Loop
            Return result
        End Function

        Private Sub AddToken(kind As TokenKind, text As String)
            Dim item As Token
            ' Token is a structure, so the list stores its own copy of the filled item.
            item = New Token
            item.Kind = kind
            item.Text = text
            tokenList.Add(item)
        End Sub

        Private Sub AddEndTokens(kind As TokenKind, text As System.Text.StringBuilder)
            ' Empty text adds no token: "ab" then NullChar gives Text "ab" and EndOfText, while
            ' NullChar alone gives EndOfText only.
            If text.Length > 0 Then
                AddToken(kind, text.ToString())
            End If
            AddToken(TokenKind.EndOfText, "")
        End Sub

        Private Sub AddLineTokens(kind As TokenKind, text As System.Text.StringBuilder)
            ' Same rule at line ends: "ab" then Cr gives Text "ab" and NewLine, a bare Cr only
            ' NewLine.
            If text.Length > 0 Then
                AddToken(kind, text.ToString())
            End If
            AddToken(TokenKind.NewLine, "")
        End Sub

        ''' <summary>
        ''' The scanners in this class produce the kinds Text through EndOfText.
        ''' </summary>
        Friend Enum TokenKind
            Text
            Key
            Value
            Delimiter
            Comment
            Whitespace
            NewLine
            EndOfText
            Keyword
            StringLiteral
            Identifier
            Number
            [Operator]
            RegionStart
            RegionEnd
        End Enum

        ''' <summary>
        ''' Text applies outside braces, Key after '{' or ';', Value after ':'.
        ''' </summary>
        Friend Enum ScanMode
            Text
            Key
            Value
        End Enum

        ''' <summary>
        ''' A kind and text pair; NewLine and EndOfText carry empty text, and Delimiter text is "{",
        ''' ";" or empty for ':' and '}'.
        ''' </summary>
        Friend Structure Token
            Private kindValue As TokenKind
            Private textValue As String

            Friend Property Text As String
                Get
                    Return textValue
                End Get
                Set(value As String)
                    textValue = value
                End Set
            End Property

            Friend Property Kind As TokenKind
                Get
                    Return kindValue
                End Get
                Set(value As TokenKind)
                    kindValue = value
                End Set
            End Property
        End Structure

    End Class

End Namespace

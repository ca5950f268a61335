Option Compare Text

Imports System.Drawing
Imports System.Windows.Forms

Namespace PrintPreview

    Partial Friend NotInheritable Class TextScanner
        Implements IDisposable

        ' The text being scanned
        Private buffer As Char()

        ' The current language mode
        Private currentMode As ScanMode

        ' Current and end position in the text
        Private state As New Global.s.ScanState()

        Friend Sub New(ByVal text As String)
            buffer = CharBuffer.ToChars(Of String)(text, 620, 577)

            ' Set our current position
            state.CurPos = 0
            state.EndPos = buffer.Length
        End Sub

        Friend Sub New(ByVal text As Char(), ByVal currentIndex As Integer)
            buffer = text

            ' Set our current position
            state.CurPos = currentIndex
            state.EndPos = buffer.Length
        End Sub

        ' Returns true if the text ends with one of the given strings
        Friend Function MatchAny(ByVal tokens As String()) As Boolean
            Dim found As Boolean = False
            If state.EndPos > 0 Then
                For i As Integer = 0 To tokens.Length - 1
                    Dim token As String = tokens(i)
                    If buffer(state.EndPos - 1) = ControlChars.Cr Then
                        token = PrintOptionsForm.JoinStrings(Of String, String)(token, OutlinePrinter.DecodeString(4, Nothing, 2027932068), "ϡ"c, 913)
                    End If
                    If state.EndPos - MainForm2.GetLength(Of String)(token, 448, 445) >= 0 Then
                        If TraceLogger2.MatchText(Of String, String)(New String(buffer, state.EndPos - MainForm2.GetLength(Of String)(token, 109, 16), MainForm2.GetLength(Of String)(token, 20, 105)), token, 0, 107) Then
                            found = True
                        ElseIf state.EndPos >= 2 Then
                            If buffer(state.EndPos - 1).Equals(token) And buffer(state.EndPos - 2).Equals(OutlinePrinter.DecodeString(6, Nothing, 2027932062)) Then
                                found = True
                            End If
                        End If
                    End If
                    If found Then
                        Exit For
                    End If
                Next
            End If
            Return found
        End Function

        ' Returns the char at the current position and advances the position
        Friend Function Read() As Char
            Dim ch As Char
            If state.CurPos < state.EndPos Then
                ch = buffer(state.CurPos)
                state.CurPos = state.CurPos + 1
            Else
                ch = ChrW(0)
            End If
            Return ch
        End Function

        ' Get the text from the current position up to the given string
        ' Does NOT advance current position
        Friend Function ReadUntil(ByVal wordEnd As String) As String
            Dim endIndex As Integer = IndexOf(wordEnd)
            If endIndex = -1 Then
                Return String.Empty
            End If
            Return New String(buffer, state.CurPos, endIndex - state.CurPos)
        End Function

        ' Return the position of the string from the current position
        ' Returns -1 if the string is not found
        Friend Function IndexOf(ByVal text As String) As Integer
            If currentMode <> ScanMode.PlainText Then
                Return FindToken(text, currentMode)
            End If

            Dim textLength As Integer = MainForm2.GetLength(Of String)(text, 672, 733)
            Dim endPos As Integer = state.EndPos
            Dim bufferLength As Integer = buffer.Length
            For index As Integer = state.CurPos To endPos - 1
                If StartsWithAt(text, index) Then
                    Return index
                End If
            Next
            Return -1
        End Function

        ' Find the position of the string from the current position,
        ' skipping comments and quoted text of the given language
        Friend Function FindToken(ByVal text As String, ByVal newMode As ScanMode) As Integer
            Dim textLength As Integer = MainForm2.GetLength(Of String)(text, 520, 629)
            Dim endPos As Integer = state.EndPos
            Dim inComment As Boolean = False
            Dim commentStart As String = ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2)
            Dim bufferLength As Integer = buffer.Length
            Dim inQuote As Boolean = False
            Dim quoteChar As Char = ChrW(0)
            currentMode = newMode

            For index As Integer = state.CurPos To endPos - 1
                Dim found As Boolean = True
                Dim ch As Char = buffer(index)
                Select Case ch
                    Case ControlChars.Cr
                        ' A line break ends a line comment
                        If inComment Then
                            Select Case currentMode
                                Case ScanMode.VisualBasic
                                    If PreviewPresenter.CompareStrings(Of String, String)(commentStart, OutlinePrinter.DecodeString(4, text, 2027932106), True, 415, 476) = 0 Then
                                        inComment = False
                                    End If
                                Case ScanMode.CSharp
                                    If PreviewPresenter.CompareStrings(Of String, String)(commentStart, SourceCodeRenderer.LookupString(1345251399, 12L, 3), True, 722, 657) = 0 Then
                                        inComment = False
                                    End If
                                Case ScanMode.CPlusPlus
                                    If PreviewPresenter.CompareStrings(Of String, String)(commentStart, SourceCodeRenderer.LookupString(1345251397, 8L, 1), True, 552, 619) = 0 Then
                                        inComment = False
                                    End If
                            End Select
                        End If

                    Case "/"c
                        If index + 1 < bufferLength AndAlso buffer(index + 1) = "*"c Then
                            ' Start of a block comment
                            Select Case currentMode
                                Case ScanMode.CSharp, ScanMode.Sql, ScanMode.CPlusPlus
                                    inComment = True
                            End Select
                            commentStart = SourceCodeRenderer.LookupString(1345251928, 11L, 3)
                        ElseIf index + 1 < bufferLength AndAlso buffer(index + 1) = "/"c Then
                            ' Start of a line comment
                            Select Case currentMode
                                Case ScanMode.CSharp, ScanMode.CPlusPlus
                                    inComment = True
                                Case ScanMode.Html, ScanMode.Xml, ScanMode.Sql, ScanMode.Xaml
                                    commentStart = SourceCodeRenderer.LookupString(1345251397, 0L, 1)
                            End Select
                        End If

                    Case "*"c
                        ' End of a block comment
                        If inComment Then
                            If index + 1 < bufferLength AndAlso buffer(index + 1) = "/"c Then
                                commentStart = ResourceLookup.GetString(Nothing, Nothing, 1348464051, 7)
                                Select Case currentMode
                                    Case ScanMode.VisualBasic, ScanMode.CSharp, ScanMode.Sql, ScanMode.CPlusPlus
                                        inComment = False
                                End Select
                            End If
                        End If

                    Case """"c
                        If Not inComment Then
                            If Not inQuote Then
                                inQuote = Not inQuote
                                quoteChar = ch
                            ElseIf ch = quoteChar Then
                                inQuote = Not inQuote
                            End If
                        End If

                    Case "'"c
                        If Not inComment Then
                            If currentMode = ScanMode.VisualBasic Then
                                ' The apostrophe starts a comment
                                commentStart = TraceLogger.ConvertToString(ch, 98, "Q"c)
                                inComment = True
                            ElseIf Not inQuote Then
                                inQuote = Not inQuote
                                quoteChar = ch
                            ElseIf ch = quoteChar Then
                                inQuote = Not inQuote
                            End If
                        Else
                            inComment = False
                        End If
                End Select

                If Not (inQuote Or inComment) Then
                    found = StartsWithAt(text, index)
                    If found Then
                        Return index
                    End If
                End If
            Next

            Return -1
        End Function

        ' Moves the current position forward or backward
        ' by the specified number of chars
        Friend Function Advance(ByVal offset As Integer) As Integer
            If offset < 0 Then
                If state.CurPos + offset > 0 Then
                    state.CurPos = state.CurPos + offset
                Else
                    state.CurPos = 0
                End If
            Else
                If state.CurPos + offset <= state.EndPos Then
                    state.CurPos = state.CurPos + offset
                Else
                    state.CurPos = state.EndPos
                End If
            End If

            Return state.CurPos
        End Function

        ' Moves the current position beyond the given string
        Friend Function AdvancePast(ByVal text As String) As Integer
            Dim index As Integer = IndexOf(text)
            If index = -1 Then
                Return -1
            End If
            state.CurPos = index + MainForm2.GetLength(Of String)(text, 828, 833)
            Return state.CurPos
        End Function

        ' Returns the char at the current position in the file
        ' Does NOT advance the current position in the file
        Friend Function Peek() As Char
            Dim ch As Char
            If state.CurPos < state.EndPos Then
                ch = buffer(state.CurPos)
            Else
                ch = ChrW(0)
            End If
            Return ch
        End Function

        ' Checks whether the text at the current position starts with the given string
        Friend Function StartsWithNext(ByVal text As String) As Boolean
            If state.CurPos + MainForm2.GetLength(Of String)(text, 4, 121) > state.EndPos Then
                Return False
            End If
            Dim part As String = New String(buffer, state.CurPos, MainForm2.GetLength(Of String)(text, 183, 202))
            Return part.StartsWith(text, StringComparison.CurrentCultureIgnoreCase)
        End Function

        ' Checks whether the text at the given position starts with the given string
        Friend Function StartsWithAt(ByVal text As String, ByVal position As Integer) As Boolean
            If position + MainForm2.GetLength(Of String)(text, 727, 682) > state.EndPos Then
                Return False
            End If
            Dim part As String = New String(buffer, position, MainForm2.GetLength(Of String)(text, 4, 121))
            Return part.StartsWith(text, StringComparison.CurrentCultureIgnoreCase)
        End Function

        Public Overrides Function ToString() As String
            If state.CurPos < state.EndPos Then
                Return New String(buffer, state.CurPos, state.EndPos - state.CurPos)
            End If
            Return String.Empty
        End Function

        ' Returns the current position
        Friend ReadOnly Property Position() As Integer
            Get
                Return state.CurPos
            End Get
        End Property

        ' Checks whether we are at or beyond the end of the text
        Friend ReadOnly Property AtEnd() As Boolean
            Get
                Return state.CurPos >= state.EndPos
            End Get
        End Property

        ' Set the language mode
        Friend WriteOnly Property Mode() As ScanMode
            Set(ByVal value As ScanMode)
                currentMode = value
            End Set
        End Property

        Protected Sub ReleaseResources(ByVal disposing As Boolean)
            If Not state.Disposed Then
                state.Disposed = True
            End If
        End Sub

        Friend Sub Dispose() Implements IDisposable.Dispose
            ReleaseResources(True)
            TraceLogger.DisposeObject(Of Object)(Me, 132, "»"c)
        End Sub

        Friend Shared Function LoadImage(Of T0 As Class)(ByVal path As T0, ByVal key1 As Char, ByVal key2 As Char) As Image
            Return Image.FromFile(DirectCast(CObj(path), String))
        End Function

        Friend Shared Sub ApplyBackColor(Of T0 As C1.C1Preview.Style)(ByVal style As T0, ByVal backColor As Color, ByVal key1 As Short, ByVal key2 As Short)
            style.BackColor = backColor
        End Sub

        Friend Shared Sub SetInnerText(Of T0 As Class, T1 As System.Xml.XmlNode)(ByVal node As T1, ByVal value As T0, ByVal key1 As Integer, ByVal key2 As Short)
            node.InnerText = DirectCast(CObj(value), String)
        End Sub

        Friend Shared Function GetLocation(Of T0 As Control)(ByVal control As T0, ByVal key1 As Short, ByVal key2 As Short) As Point
            Return control.Location
        End Function

        Friend Shared Function GetCount(Of T0 As TreeNodeCollection)(ByVal nodes As T0, ByVal key1 As Short, ByVal key2 As Short) As Integer
            Return nodes.Count
        End Function

        Friend Shared Sub SetAutoPopDelay(Of T0 As ToolTip)(ByVal toolTip As T0, ByVal delay As Integer, ByVal key1 As Char, ByVal key2 As Integer)
            toolTip.AutoPopDelay = delay
        End Sub

        Friend Shared Function GetText(Of T0 As TreeNode)(ByVal node As T0, ByVal key1 As Char, ByVal key2 As Char) As String
            Return node.Text
        End Function

        Friend Shared Sub SetRange(Of T0 As NumericUpDown)(ByVal control As T0, ByVal value As Decimal, ByVal key1 As Integer, ByVal key2 As Short)
            Select Case (key1 Xor key2) - 115
                Case 0
                    control.Minimum = value
                Case 1
                    control.Increment = value
            End Select
        End Sub

        ''' <summary>
        ''' The comment and quote rules to scan by. The values are the language values of
        ''' TokenParser.KeyBeta, which callers cast to this type.
        ''' </summary>
        Friend Enum ScanMode
            VisualBasic = TokenParser.KeyBeta.VisualBasic
            CSharp = TokenParser.KeyBeta.CSharp
            Html = TokenParser.KeyBeta.Html
            CPlusPlus = TokenParser.KeyBeta.CPlusPlus
            Xml = TokenParser.KeyBeta.Xml
            Xaml = TokenParser.KeyBeta.Xaml
            Sql = TokenParser.KeyBeta.Sql
            PlainText = TokenParser.KeyBeta.PlainText
        End Enum

        Friend NotInheritable Class AboutFormControls
            Friend HelpLink As LinkLabel
            Friend LogoPicture As PictureBox
            Friend CloseButton As Button
            Friend ContentPanel As Panel
            Friend IconPicture As PictureBox
            Friend TitleLabel As Label

            Friend Sub New()
            End Sub
        End Class

        Friend NotInheritable Class MainFormControls
            Friend Components As System.ComponentModel.IContainer
            Friend SearchBox As TextBox
            Friend SmallImages As ImageList
            Friend LargeImages As ImageList
            Friend PreviewPicture As PictureBox
            Friend BannerPicture As PictureBox

            Friend Sub New()
            End Sub
        End Class

    End Class

End Namespace

Namespace s
    ''' <summary>
    ''' Current and end position of a TextScanner in its text.
    ''' </summary>
    Friend NotInheritable Class ScanState
        Friend CurPos As Integer
        Friend EndPos As Integer
        Friend Disposed As Boolean
    End Class
End Namespace

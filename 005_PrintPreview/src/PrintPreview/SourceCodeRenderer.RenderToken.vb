Option Compare Text

Imports C1.C1Preview
Imports S1PrintPreviewControl
Imports S1PrintPreviewControl.BasPrintPreviewMain
Imports S1PrintPreviewControl.S1PrintDocument

Namespace PrintPreview
Partial Friend Class SourceCodeRenderer
    Inherits OutlineRenderer

    ' Stands for a hidden string: the text is made from the numbers that name it.
    Friend Shared Function LookupString(ByVal id As Integer, ByVal seed As Long, ByVal key As Integer) As String
        Return "s" & (id Xor key)
    End Function

#Region "Procedures"

#Region "Renderer"

    Friend Sub RenderToken(ByVal Scope As TokenParser.KeyBeta, ByVal LineNumber As Integer, ByVal Line As String, ByVal varType As EnvDTE.vsCMElement, _
                 ByVal Token As String, ByRef Obfuscation As Boolean, ByRef Renaming As Boolean, _
                 ByVal IsPublicOrPrivate As Boolean, ByVal IsMember As Boolean, _
                 ByVal IsPublic As Boolean, ByRef TableType As CodeExtractor.ColorItemKind, _
                 ByVal IsOfficeSource As Boolean)

        Dim errorContext As String
        Dim items As ArrayList
        Dim bannerText As String
        Dim options As Object
        Dim renderObject As Object
        Dim text As String
        Dim trimmed As String
        Dim item As CodeExtractor.CodeElement2
        Dim itemIndex As Integer
        Dim isDone As Boolean
        Dim hasConnection As Boolean
        Dim scale As Double
        Dim parts As String()
        Dim lineChars As Char()
        Dim linePosition As Integer
        Dim collector As OutlinePrinter
        Dim keywordText As String
        Dim keyword As String
        Dim marker As String
        Dim pattern As String
        Dim delimiter As String
        Dim fragment As String
        Dim suffix As String
        Dim isKeyword As Boolean
        Dim firstText As String
        Dim commentText As String
        Dim commentChars As Char()
        Dim imagePath As String
        Dim imageText As String
        Dim extracted As String
        Dim hasImage As Boolean
        Dim area As RenderArea
        Dim image As RenderImage
        Dim endOfLine As Boolean

        errorContext = ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4)
        Try
            CodeExtractor.Logger.Write(StringDecryptor.LookupString(1, GetType(CodeExtractor.RenderState), 272579278), TokenParser.DecodeCachedString(8, 667824464, Nothing), ResourceLookup.GetString(Nothing, Nothing, 1348464053, 1))

            items = New ArrayList
            bannerText = ResourceLookup.GetString(Nothing, Nothing, 1348464049, 5)
            options = Nothing
            renderObject = Nothing
            text = ResourceLookup.GetString(Nothing, Nothing, 1348464051, 7)
            trimmed = ResourceLookup.GetString(Nothing, Nothing, 1348464055, 3)
            item = New CodeExtractor.CodeElement2
            Initialize()
            isDone = False

            If CodeExtractor.IsCancelled Then Exit Sub

            text = CodeExtractor.WrapText(Line, CodeExtractor.Provider.TabSize(), TokenParser.KeyBeta.PlainText)
            m_Context.CurrentStyle = GetStyle(enSTYLES.TOKEN_VISIBLE_WHITESPACE)

            If Not IsMember Then
                trimmed = MainForm2.TrimText(text, ChrW(1007), 960)

                If m_IsActive OrElse TraceLogger2.MatchText(trimmed, LookupString(1345251928, 6L, 3), 117, 25) Then
                    TextUtilities.AddToListIndex(m_Context.Tokens, TraceLogger2.JoinLines(New String() {ProjectItemPrinter.PadText(LineNumber, ChrW(683), 687), OutlinePrinter.DecodeString(7, Token, 2027932071), ProjectItemPrinter.PadText(CInt(varType), ChrW(300), 296), OutlinePrinter.DecodeString(6, Token, 2027932070), ProjectItemPrinter.PadText(CInt(Scope), ChrW(775), 771), OutlinePrinter.DecodeString(2, Line, 2027932066), text}, 202, ChrW(130)), ChrW(917), 967)

                    trimmed = ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4)
                    For tokenIndex As Integer = 0 To CodeTreeForm.GetListCount(m_Context.Tokens, 679, 704) - 1
                        parts = TraceLogger.SplitText(My.MyApplication.ToStringValue(SplashForm.GetListItem(m_Context.Tokens, tokenIndex, 516, ChrW(523)), 792, 787), OutlinePrinter.DecodeString(6, Nothing, 2027932070), -1, CompareMethod.Text, 1008, 900)
                        trimmed = PagePreviewRenderer.JoinStrings(trimmed, parts(3), OutlinePrinter.DecodeString(4, Nothing, 2027932068), 926, ChrW(925))
                    Next tokenIndex

                    lineChars = CharBuffer.ToChars(trimmed, 506, 471)
                    linePosition = 0
                    collector = New OutlinePrinter
                    collector.CollectItems(Scope, lineChars, linePosition, items, Obfuscation, Renaming, varType, IsPublic, m_Outline, VSNETcodePrint2010.ColorEventArgs.GetIndentLevel(m_RenderSource, 252, 247), OutlineWriter2.GetIndentSize(m_RenderSource, "~"c, 10))

                    m_IsActive = m_Context.Printer.IsActive()
                    Exit Sub
                End If

                If TraceLogger2.MatchText(trimmed, LookupString(1345251399, 15L, 3), 788, 888) Then
                    TextUtilities.AddToListIndex(m_Context.Tokens, TraceLogger2.JoinLines(New String() {ProjectItemPrinter.PadText(LineNumber, ChrW(550), 546), OutlinePrinter.DecodeString(0, Line, 2027932064), ProjectItemPrinter.PadText(CInt(varType), ChrW(532), 528), OutlinePrinter.DecodeString(3, Line, 2027932067), ProjectItemPrinter.PadText(CInt(Scope), ChrW(174), 170), OutlinePrinter.DecodeString(4, Token, 2027932068), text}, 317, ChrW(373)), ChrW(455), 405)
                    Exit Sub
                End If

                RenderTokens(IsPublic, m_Context.Tokens, TableType, IsOfficeSource)
            End If

            m_IsActive = False
            m_Context.Level = 0

            While PreviewPresenter.CompareStrings(TextUtilities.SliceText(text, m_Context.Level + 1, 1, 144, ChrW(233)), OutlinePrinter.DecodeString(7, Nothing, 2027932063), True, 307, 368) = 0 And MainForm2.GetLength(text, 761, 644) > 0
                m_Context.Level += 1
            End While

            If m_Context.Outlines IsNot Nothing Then
                If OutlineBuilder.ContainsSortedKey(m_Context.Outlines, CObj(LineNumber), 613, 553) Then
                    m_Outline = CType(ConfigReader.LookupSortedValue(m_Context.Outlines, CObj(LineNumber), ChrW(676), ChrW(719)), OutlinesSupport.Outline)
                Else
                    m_Outline = Nothing
                End If
            Else
                m_Outline = Nothing
            End If

            keywordText = TextHelpers.ReplaceText(text, OutlinePrinter.DecodeString(7, Line, 2027932063), ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4), ChrW(404), ChrW(488))
            keyword = ResourceLookup.GetString(Nothing, Nothing, 1348464450, 6)
            isKeyword = CodeExtractor.ContainsText(keywordText, keyword)
            marker = CodeTreeForm.ReadCachedText(6, 1926742976, ChrW(219))
            isKeyword = isKeyword Or CodeExtractor.ContainsText(keywordText, marker)
            pattern = StringDecryptor.LookupString(0, GetType(CodeExtractor.CommandKind), 272576656)
            If Not (isKeyword Or CodeExtractor.ContainsText(keywordText, pattern)) Then
                If Not IsPublicOrPrivate Then
                    ProcessOutline(m_Outline, True)
                End If
            End If

            If TableType <> CodeExtractor.ColorItemKind.None Then
                PrintPageOutline(TableType, m_Context.Level, m_Outline)
                TableType = CodeExtractor.ColorItemKind.None
            End If

            If IsOutlinePrintable(m_Outline) Then
                bannerText = m_Outline.BannerText
                If TraceLogger2.MatchText(bannerText, LookupString(1345251956, 6L, 1), 552, 579) Then
                    bannerText = ResourceLookup.GetString(Nothing, Nothing, 1348464316, 1)
                    text = PrintOptionsForm.JoinStrings(text, ResourceLookup.GetString(Nothing, Nothing, 1348464315, 6), ChrW(173), 221)
                    lineChars = CharBuffer.ToChars(text, 887, 858)
                    linePosition = 0
                    m_Context.Printer.CollectItems(Scope, lineChars, linePosition, items, Obfuscation, Renaming, varType, IsPublic, m_Outline, VSNETcodePrint2010.ColorEventArgs.GetIndentLevel(m_RenderSource, 699, 688), OutlineWriter2.GetIndentSize(m_RenderSource, ChrW(473), 429))
                End If

                If m_Context.Level > 1 Then
                    text = PrintOptionsForm.JoinStrings(ProjectItemPrinter.PadText(m_Context.Level - 1, ChrW(238), 235), bannerText, ChrW(164), 212)
                Else
                    text = bannerText
                End If

                item.SetText(text)
                item.SetKind(CodeExtractor.CodeItemKind.Heading)
                item.SetFlag(False)
                item.SetMarked(False)
                TextUtilities.AddToListIndex(items, item, ChrW(510), 428)
                TrimList(items, ChrW(1020), 980)
            Else
                If PreviewForm.IsBlank(PreviewPresenter.CharTable(text, New Char() {}, 701, ChrW(660)), ChrW(776), ChrW(875)) Then
                    lineChars = CharBuffer.ToChars(StringDecryptor.LookupString(7, GetType(IsolatedSettingsStore), 272576696), 706, 751)
                Else
                    lineChars = CharBuffer.ToChars(PreviewPresenter.CharTable(text, New Char() {}, 977, ChrW(1016)), 965, 1000)
                End If
                linePosition = 0
                m_Context.Printer.CollectItems(Scope, lineChars, linePosition, items, Obfuscation, Renaming, varType, IsPublic, m_Outline, VSNETcodePrint2010.ColorEventArgs.GetIndentLevel(m_RenderSource, 893, 886), OutlineWriter2.GetIndentSize(m_RenderSource, ChrW(380), 264))
            End If

            If Not CodeExtractor.Provider.Router.PrintComments Then
                itemIndex = -1
                Do
                    item = GetRenderItem(items, itemIndex)
                Loop While CInt(item.GetKind()) = 3

                If CInt(item.GetKind()) = 5 Then Exit Sub
            End If

            hasConnection = False
            scale = -1.0
            If OutlinePrinter.CountChars(text, 786, 818) = 0 Then
                text = OutlinePrinter.DecodeString(6, Nothing, 2027932070)
                If isDone Then Exit Sub
            End If

            If m_Context.Session IsNot Nothing AndAlso Not hasConnection AndAlso Not IsOutlinePrintable(m_Outline) Then
                hasConnection = True
                ParseSession.ApplyLineConnection(m_RenderSource, LineConnectionType.None, ChrW(660), 699)
                If OutlineBuilder.ContainsSortedKey(m_Context.CodeLines, CObj(CodeExtractor.PageCount), 462, 386) Then
                    Obfuscation = True
                End If

                options = m_Context.Session.ReadToken(Scope, items, itemIndex, scale, Obfuscation)

                If DirectCast(options, ParseOptions) IsNot Nothing Then
                    If DirectCast(options, ParseOptions).IsLocked Then
                        ParseSession.ApplyLineConnection(m_RenderSource, LineConnectionType.Open, ChrW(906), 933)
                    ElseIf DirectCast(options, ParseOptions).IsReadOnly Then
                        ParseSession.ApplyLineConnection(m_RenderSource, LineConnectionType.OpenClose, ChrW(613), 586)
                        TraceLogger2.SetIndentLevel(m_RenderSource, VSNETcodePrint2010.ColorEventArgs.GetIndentLevel(m_RenderSource, 675, 680) - 1, ChrW(507), ChrW(399))
                    ElseIf DirectCast(options, ParseOptions).IsHidden Then
                        ParseSession.ApplyLineConnection(m_RenderSource, LineConnectionType.Close, ChrW(1005), 962)
                        TraceLogger2.SetIndentLevel(m_RenderSource, VSNETcodePrint2010.ColorEventArgs.GetIndentLevel(m_RenderSource, 729, 722) - 1, ChrW(693), ChrW(705))
                    End If
                End If
            End If

            itemIndex = -1
            m_LastElement = New CodeExtractor.CodeElement2
            OutlineWriter2.SetIndentLeft(m_RenderSource, False, ChrW(773), 852)

            AppendLine(text)
            errorContext = OutlinePrinter.DecodeString(6, Nothing, 2027932314)

            item = GetRenderItem(items, itemIndex)
            firstText = item.GetText()
            If PreviewPresenter.CompareStrings(firstText, ResourceLookup.GetString(Nothing, Nothing, 1348464017, 7), True, 838, 773) = 0 OrElse PreviewPresenter.CompareStrings(firstText, ResourceLookup.GetString(Nothing, Nothing, 1348464012, 3), True, 746, 681) = 0 Then
                OutlineWriter2.SetIndentLeft(m_RenderSource, True, ChrW(949), 996)
            End If
            m_Context.CurrentStyle = GetStyle(enSTYLES.TOKEN_VISIBLE_WHITESPACE)

            endOfLine = False
            Do
                trimmed = item.GetText()
                If item.GetFlag() Then
                    Obfuscation = True
                Else
                    Obfuscation = item.IsMarked()
                End If

                Select Case CInt(item.GetKind())

                    Case 902
                        Exit Sub

                    Case 900, 901
                        If CInt(item.GetKind()) = 900 Then
                            RenderOutline(m_Outline)
                        End If
                        endOfLine = True

                    Case 4
                        m_Context.CurrentStyle = GetStyle(enSTYLES.TOKEN_OUTLINES)
                        renderObject = CreateRenderObject(item.GetText(), m_Context.CurrentStyle)

                    Case 26
                        m_Context.CurrentStyle = GetStyle(enSTYLES.TOKEN_PREPROCESSOR_KEYWORD)
                        renderObject = CreateRenderObject(item.GetText(), m_Context.CurrentStyle)
                        m_Context.CurrentStyle = GetStyle(enSTYLES.TOKEN_TEXT)

                        item = GetRenderItem(items, itemIndex)
                        If CInt(item.GetKind()) = 900 Or CInt(item.GetKind()) = 901 Or CInt(item.GetKind()) = 902 Then
                            RenderOutline(m_Outline)
                            endOfLine = True
                        Else
                            renderObject = CreateRenderObject(item.GetText(), m_Context.CurrentStyle)
                        End If

                    Case 22
                        m_Context.CurrentStyle = GetStyle(enSTYLES.TOKEN_IDENTIFIER)
                        renderObject = CreateRenderObject(item.GetText(), m_Context.CurrentStyle)
                        m_Context.IndexBuilder.AddIndexEntry(item.GetText(), TryCast(renderObject, RenderObject))

                    Case 3
                        renderObject = CreateRenderObject(item.GetText(), m_Context.CurrentStyle)

                    Case 13
                        m_Context.CurrentStyle = GetStyle(enSTYLES.TOKEN_PREPROCESSOR_KEYWORD)
                        renderObject = CreateRenderObject(item.GetText(), m_Context.CurrentStyle)

                    Case 5
                        commentText = ResourceLookup.GetString(Nothing, Nothing, 1348464051, 7)

                        If IsOfficeSource Then
                            commentText = item.GetText()
                            commentText = Tokenizer.ReplaceText(commentText, OutlinePrinter.DecodeString(6, Nothing, 2027932062), ResourceLookup.GetString(Nothing, Nothing, 1348464055, 3), 1, -1, CompareMethod.Text, 53, 125)

                            pattern = ResourceLookup.GetString(Nothing, Nothing, 1348464452, 0)
                            isKeyword = CodeExtractor.ContainsText(commentText, pattern)
                            marker = CodeTreeForm.ReadCachedText(2, 1926742980, "T"c)
                            isKeyword = isKeyword Or CodeExtractor.ContainsText(commentText, marker)
                            keyword = StringDecryptor.LookupString(8, GetType(Bootstrapper.Anchor), 272576664)
                            If isKeyword Or CodeExtractor.ContainsText(commentText, keyword) Then
                                ParseSession.PrintPage(m_RenderSource, 350, 297)
                                ProcessOutline(m_Outline, True)
                            End If

                            m_Context.CurrentStyle = GetStyle(enSTYLES.TOKEN_COMMENT)

                            If PreviewPresenter.CompareStrings(item.GetText(), ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4), True, 1018, 953) <> 0 Then
                                commentChars = CharBuffer.ToChars(item.GetText(), 280, 309)
                                For charIndex As Integer = 0 To commentChars.Length - 1
                                    renderObject = CreateRenderObject(TraceLogger.ConvertToString(commentChars(charIndex), 503, ChrW(452)), m_Context.CurrentStyle)
                                Next charIndex
                            End If
                        End If

                        pattern = item.GetText()
                        marker = StringDecryptor.LookupString(2, GetType(My.MyProject), 272576688)
                        hasImage = CodeExtractor.ContainsText(pattern, marker)
                        item.SetText(pattern)

                        If hasImage Then
                            imagePath = ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4)
                            imageText = ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4)
                            imageText = item.GetText()
                            imageText = TextHelpers.ReplaceText(imageText, OutlinePrinter.DecodeString(8, Line, 2027932048), ResourceLookup.GetString(Nothing, Nothing, 1348464053, 1), ChrW(144), ChrW(236))

                            pattern = item.GetText()
                            marker = ResourceLookup.GetString(Nothing, Nothing, 1348464257, 5)
                            extracted = CodeExtractor.ExtractBetween(pattern, marker)
                            item.SetText(pattern)
                            keyword = extracted

                            delimiter = Tokenizer.ReadTableString(6, 8850576, Token, 4)
                            fragment = CodeExtractor.ExtractBetween(keyword, delimiter)

                            suffix = LookupString(1345251731, 12L, 3)
                            imagePath = CodeExtractor.ExtractBefore(fragment, suffix)

                            suffix = PreviewPresenter.LookupString(1270822131, 0, ChrW(199))
                            If CodeExtractor.EqualsIgnoreCase(imagePath, suffix) Then
                                fragment = PreviewPresenter.LookupString(1270822133, 6, ChrW(27))
                                imagePath = CodeExtractor.ExtractBetween(imagePath, fragment)
                            End If

                            suffix = PreviewPresenter.LookupString(1270822135, 4, "Z"c)
                            If CodeExtractor.MatchesPattern(imagePath, suffix) Then
                                fragment = PreviewPresenter.LookupString(1270822132, 7, "d"c)
                                imagePath = CodeExtractor.ExtractBefore(imagePath, fragment)
                            End If

                            If ConfigReader.MatchesText(CodeExtractor.Provider.Options.ImageFolder, OutlinePrinter.DecodeString(5, Token, 2027932057), 55, "X"c) Then
                                imagePath = PrintOptionsForm.JoinStrings(CodeExtractor.Provider.Options.ImageFolder, imagePath, ChrW(721), 673)
                            Else
                                imagePath = PagePreviewRenderer.JoinStrings(CodeExtractor.Provider.Options.ImageFolder, OutlinePrinter.DecodeString(4, Line, 2027932056), imagePath, 931, ChrW(928))
                            End If

                            If MainForm2.FileExists(imagePath, 909, ChrW(900)) Then
                                EventHub.FlushRender(m_RenderSource, 863, ChrW(776))
                                area = New RenderArea
                                image = New RenderImage
                                PrintPreviewRenderer.SetRenderImage(image, TextScanner.LoadImage(imagePath, ChrW(405), ChrW(442)), 325, 287)

                                Select Case CInt(CodeExtractor.Provider.Options.ImageAlign)
                                    Case 1
                                        SettingsAccess.SetFlowAlign(My.MyComputer.GetRenderObjectStyle(image, 994, ChrW(1011)), CType(1, FlowAlignEnum), ChrW(967), 1018)
                                    Case 2
                                        SettingsAccess.SetFlowAlign(My.MyComputer.GetRenderObjectStyle(image, 444, ChrW(429)), CType(2, FlowAlignEnum), ChrW(363), 342)
                                    Case 3
                                        SettingsAccess.SetFlowAlign(My.MyComputer.GetRenderObjectStyle(image, 961, ChrW(976)), CType(3, FlowAlignEnum), ChrW(256), 317)
                                End Select

                                AddRenderObject(AboutDialog.GetChildren(area, 605, ChrW(586)), image, ChrW(809), 836)
                                AddRenderObject(AboutDialog.GetChildren(m_Context.RenderArea, 927, ChrW(904)), area, ChrW(689), 732)
                            End If
                        End If

                    Case 28
                        m_Context.CurrentStyle = GetStyle(enSTYLES.TOKEN_STRING)
                        renderObject = CreateRenderObject(item.GetText(), m_Context.CurrentStyle)

                    Case 24
                        m_Context.CurrentStyle = GetStyle(enSTYLES.TOKEN_NUMBER)
                        renderObject = CreateRenderObject(item.GetText(), m_Context.CurrentStyle)

                    Case 23
                        If CodeExtractor.Buffer.IsKnownIdentifier(item.GetText(), Scope) And m_LastElement.GetText() <> CodeTreeForm.ReadCachedText(0, 1926742157, "?"c) And m_LastElement.GetText() <> LookupString(1345252743, 9L, 0) Then
                            m_Context.CurrentStyle = GetStyle(enSTYLES.TOKEN_KEYWORD)
                            renderObject = CreateRenderObject(item.GetText(), m_Context.CurrentStyle)
                        Else
                            m_Context.CurrentStyle = GetStyle(enSTYLES.TOKEN_IDENTIFIER)
                            renderObject = CreateRenderObject(item.GetText(), m_Context.CurrentStyle)
                            m_Context.IndexBuilder.AddIndexEntry(item.GetText(), TryCast(renderObject, RenderObject))
                        End If

                    Case 25
                        m_Context.CurrentStyle = GetStyle(enSTYLES.TOKEN_OPERATOR)
                        renderObject = CreateRenderObject(item.GetText(), m_Context.CurrentStyle)

                    Case 29
                        m_Context.CurrentStyle = GetStyle(enSTYLES.TOKEN_TEXT)
                        renderObject = CreateRenderObject(item.GetText(), m_Context.CurrentStyle)

                    Case Else
                        m_Context.CurrentStyle = GetStyle(enSTYLES.TOKEN_IDENTIFIER)
                        If item.GetText() <> ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4) Then
                            renderObject = CreateRenderObject(item.GetText(), m_Context.CurrentStyle)
                        End If

                End Select

                If endOfLine Then Exit Do

                errorContext = OutlinePrinter.DecodeString(4, Line, 2027932312)
                m_LastElement = item
                item = GetRenderItem(items, itemIndex)
            Loop

            If TypeOf options Is ParseOptions Then
                If DirectCast(options, ParseOptions).IsLocked Then
                    TraceLogger2.SetIndentLevel(m_RenderSource, VSNETcodePrint2010.ColorEventArgs.GetIndentLevel(m_RenderSource, 707, 712) + 1, "3"c, "G"c)
                End If
                If DirectCast(options, ParseOptions).IsReadOnly Then
                    TraceLogger2.SetIndentLevel(m_RenderSource, VSNETcodePrint2010.ColorEventArgs.GetIndentLevel(m_RenderSource, 738, 745) + 1, ChrW(569), ChrW(589))
                End If
            End If

        Catch ex As Exception
            CodeExtractor.ShowError(ex, errorContext)
        End Try

    End Sub

#End Region 'Renderer

#End Region 'Procedures

End Class
End Namespace

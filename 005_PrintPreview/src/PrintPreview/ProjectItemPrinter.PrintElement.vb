' Renders one code element into the print preview, one source line at a time, using the renderer
' that fits the kind of item that holds it. The method first stores the element's item, project
' and solution on CodeExtractor's shared fields. It then refills _outlineIndex from the active
' configuration and walks from a start line to the element's last line. For each line it may skip
' a directive block and looks the line up in _elementIndex to set header and colour state. It then
' hands the text to the writer for the chosen mode and jumps past any outline that starts there.
' Option Compare Text makes the string comparisons written in this file ignore case.
Option Compare Text

Imports EnvDTE
Imports C1.C1Preview
Imports S1PrintPreviewControl
Imports OutlinesSupport

Namespace PrintPreview
    Partial Friend NotInheritable Class ProjectItemPrinter

        Friend Sub PrintElement(ByVal c As CodeElement, ByRef PrintLine As Integer, Optional ByVal blnRegion As Boolean = False)
            Dim intMode As CodeExtractor.PrintMode
            Dim intEndLine As Integer
            Dim intStartLine As Integer
            Dim objMember As CodeExtractor.CodeMember
            Dim intLine As Integer
            Dim objEditPoint As EditPoint
            Dim blnComment As Boolean
            Dim blnHeader As Boolean
            Dim enuKind As vsCMElement
            Dim strLine As String
            Dim intCount As Integer
            Dim intStart As Integer
            Dim intTotal As Integer
            Dim objConfig As Object
            Dim strConstants As String
            Dim strParts As String()
            Dim strPair As String()
            Dim i As Integer
            Dim strTrimmed As String
            Dim objRender As RenderObject
            Dim objElement As Object
            Dim objDocument As C1PrintDocument
            Dim strHostVersion As String
            Dim strPart As String
            Dim strVersion As String
            Dim strMarker As String
            Dim strProcName As String

            ' The name is read before the Try so that the handler at the end can pass it to
            ' ShowError.
            strProcName = ResourceLookup.GetText(Nothing, Nothing, 1348464049, 5)
            Try
                CodeExtractor.Logger.Write(TokenParser.DecodeCachedString(6, 667825043, Nothing), PreviewPresenter.LookupString(1270822741, 0, "z"c), ResourceLookup.GetText(Nothing, Nothing, 1348464050, 6))
                strLine = ResourceLookup.GetText(Nothing, Nothing, 1348464050, 6)

                ' Each assignment reads the one before it, so the order is fixed, and later code
                ' that reads CodeExtractor's shared fields sees this element's context.
                CodeExtractor.ActiveItem = c.ProjectItem
                CodeExtractor.ActiveProject = CodeExtractor.ActiveItem.ContainingProject
                CodeExtractor.ActiveSolution = CodeExtractor.ActiveProject.DTE.Solution

                ' The first test that matches wins, so CanPrintItem takes priority over the class,
                ' C#, VB, web and C++ tests. If none matches, intMode keeps its zero-initialized
                ' value.
                If CodeExtractor.CanPrintItem(CodeExtractor.ActiveItem) Then
                    intMode = CodeExtractor.PrintMode.Default
                ElseIf CodeExtractor.IsClassItem(CodeExtractor.ActiveItem) Then
                    intMode = CodeExtractor.PrintMode.ClassView
                ElseIf CodeExtractor.IsCsharpItem(CodeExtractor.ActiveItem) Then
                    intMode = CodeExtractor.PrintMode.Default
                ElseIf CodeExtractor.IsVbItem(CodeExtractor.ActiveItem) Then
                    intMode = CodeExtractor.PrintMode.VisualBasic
                ElseIf CodeExtractor.IsWebItem(CodeExtractor.ActiveItem) Then
                    intMode = CodeExtractor.PrintMode.Web
                ElseIf CodeExtractor.IsCppItem(CodeExtractor.ActiveItem) Then
                    intMode = CodeExtractor.PrintMode.Cpp
                End If

                objEditPoint = c.StartPoint.CreateEditPoint()
                CodeExtractor.SelectedElement = c
                ' The colour cursor is reset so that a member kind left over from a previous
                ' element does not colour this element's first lines.
                CodeExtractor.State = CodeExtractor.ItemState.Printing
                _printCursor = CodeExtractor.ColorItemKind.None

                InitializeSettings()
                objDocument = _state.PreviewDocument
                If PrintLine > 0 And c.StartPoint.Line > 1 Then
                    intStart = PrintLine
                Else
                    intStart = c.StartPoint.Line
                End If

                strHostVersion = CodeExtractor.HostInstance.Version
                strPart = ResourceLookup.GetText(Nothing, Nothing, 1348464462, 4)
                strVersion = CodeExtractor.ExtractBetween(CodeExtractor.SourcePath, strPart)
                strMarker = CodeTreeForm.ReadCachedText(1, 1926742156, ChrW(234))
                ' The version is cut from SourcePath between and then before looked-up markers and
                ' compared with the host's Version. A mismatch only sets IsOutdated, and printing
                ' goes on.
                If Not TraceLogger2.MatchText(strHostVersion, CodeExtractor.ExtractBefore(strVersion, strMarker), 7, 107) Then
                    _state.IsOutdated = True
                End If

                ' _outlineIndex is rebuilt from a configuration property read as comma-separated
                ' name=value pairs. Example: "A=1,B" adds only A with value 1, because entries
                ' without '=' are skipped.
                OutlineBuilder.ClearSortedList(_outlineIndex, 657, ChrW(672))
                ' Any failure reading the configuration is swallowed, which leaves _outlineIndex
                ' with whatever pairs were added before it.
                Try
                    objConfig = CodeExtractor.ActiveProject.ConfigurationManager.ActiveConfiguration
                    strConstants = My.MyApplication.ToStringValue(CType(objConfig, Configuration).Properties.Item(OutlinePrinter.DecodeString(1, Nothing, 2027932352)).Value, 515, 520)
                    strParts = TraceLogger2.SplitText(strConstants, New Char() {","c}, 619, 615)
                    For i = 0 To strParts.Length - 1
                        strPair = TraceLogger2.SplitText(strParts(i), New Char() {"="c}, 657, 669)
                        If strPair.Length > 1 Then
                            TokenParser.FillSortedList(_outlineIndex, strPair(0), strPair(1), 81, "e"c)
                        End If
                    Next
                Catch exConfig As Exception
                End Try

                ' PrintLine is set before the loop, so the caller still gets the next line if the
                ' loop is cancelled or throws.
                PrintLine = c.EndPoint.Line + 1
                intCount = 1
                intTotal = c.EndPoint.Line - intStart
                CodeExtractor.PageCount = intStart
                ' intLine is also advanced inside the body by the directive skip and the outline
                ' skip. The For step then adds one more after those jumps.
                For intLine = intStart To c.EndPoint.Line
                    ' IsCancelled is tested at both the top and the bottom of each pass, so a change
                    ' made during the line's output stops the loop before the next line.
                    If CodeExtractor.IsCancelled Then Exit For

                    GetSessionState().ReportStatus(CodeExtractor.LogLevel.Progress, 0, OutlineWriter.FormatText(Tokenizer.ReadTableString(6, 8850602, Nothing, 8), intCount, intTotal, ChrW(183), 210))
                    intCount += 1

                    ' CurrentOutline is set only when _renderCache has an entry keyed by this
                    ' line. Otherwise it is cleared, so an outline from an earlier line is never
                    ' reused.
                    If _renderCache Is Nothing Then
                        _state.CurrentOutline = Nothing
                    ElseIf OutlineBuilder.ContainsSortedKey(_renderCache, intLine, 727, 667) Then
                        _state.CurrentOutline = CType(ConfigReader.LookupSortedValue(_renderCache, intLine, "o"c, ChrW(4)), Outline)
                    Else
                        _state.CurrentOutline = Nothing
                    End If

                    strLine = GetLineText(objEditPoint, intLine)
                    strLine = NormalizeText(strLine)
                    objEditPoint.MoveToLineAndOffset(intLine, 1)

                    ' When the trimmed line matches either of two looked-up texts, the Do loop
                    ' reads forward, starting with this same line, until a line matches one of two
                    ' closing texts. It then steps one past that line and reads it, so the closing
                    ' line is not printed.
                    If Not CodeExtractor.Provider.Options.IgnoreDirectives Then
                        strTrimmed = PageBuilder.NormalizeText(PreviewPresenter.CharTable(strLine, CodeExtractor.Separators, 145, ChrW(187)), 671, 668)
                        If TraceLogger2.MatchText(strTrimmed, OutlinePrinter.DecodeString(7, Nothing, 2027932392), 969, 933) Or TraceLogger2.MatchText(strTrimmed, PreviewPresenter.LookupString(1270822778, 3, ChrW(10)), 269, 353) Then
                            Do
                                strLine = GetLineText(objEditPoint, intLine)
                                strTrimmed = PageBuilder.NormalizeText(PreviewPresenter.CharTable(strLine, CodeExtractor.Separators, 1021, ChrW(983)), 242, 241)
                                If TraceLogger2.MatchText(strTrimmed, Tokenizer.ReadTableString(12, 8850609, Nothing, 5), 221, 177) Or TraceLogger2.MatchText(strTrimmed, StringDecryptor.LookupString(8, GetType(My.MyProject), 272576676), 729, 693) Then
                                    intLine += 1
                                    objEditPoint.MoveToLineAndOffset(intLine, 1)
                                    strLine = GetLineText(objEditPoint, intLine)
                                    Exit Do
                                End If
                                intLine += 1
                            Loop
                        End If
                    End If

                    ' The reset to -1 happens on every line. Only the header kinds below assign a
                    ' real start line.
                    intStartLine = -1
                    ' _elementIndex is keyed by line number. A member that starts here sets
                    ' enuKind even when it is not a header kind. When no member starts here,
                    ' enuKind keeps the kind from the last member line.
                    If OutlineBuilder.ContainsSortedKey(_elementIndex, intLine, 990, 914) Then
                        objMember = CType(ConfigReader.LookupSortedValue(_elementIndex, intLine, ChrW(730), ChrW(689)), CodeExtractor.CodeMember)
                        enuKind = objMember.Kind
                        Select Case objMember.Kind
                            ' Only these six kinds mark the line as a header and record the
                            ' member's first and last lines.
                            Case vsCMElement.vsCMElementClass, vsCMElement.vsCMElementFunction, vsCMElement.vsCMElementModule, vsCMElement.vsCMElementNamespace, vsCMElement.vsCMElementDelegate, vsCMElement.vsCMElementProperty
                                blnHeader = True
                                intStartLine = objMember.StartLine
                                intEndLine = objMember.EndLine
                        End Select

                        objElement = c
                        objEditPoint.MoveToLineAndOffset(intLine, 1)
                        If TypeOf objElement Is CodeElement Then
                            If intMode = CodeExtractor.PrintMode.Default Then
                                My.MyApplication.SetIndentSize(_renderSource, CodeExtractor.Provider.GetDefaultIndent(), 705, ChrW(760))
                            ElseIf intMode = CodeExtractor.PrintMode.VisualBasic Then
                                My.MyApplication.SetIndentSize(_renderSource, CodeExtractor.Provider.GetVbIndent(), 660, ChrW(685))
                            ElseIf intMode = CodeExtractor.PrintMode.Cpp Then
                                My.MyApplication.SetIndentSize(_renderSource, CodeExtractor.Provider.GetCppIndent(), 125, "D"c)
                            ElseIf intMode = CodeExtractor.PrintMode.Web Or intMode = CodeExtractor.PrintMode.Script Then
                                My.MyApplication.SetIndentSize(_renderSource, CodeExtractor.Provider.GetWebIndent(), 469, ChrW(492))
                            End If

                            ' The last render object of _renderSource is reused, or a text object
                            ' is appended when none exists. Either way, the signature anchor is
                            ' attached to the object that holds the current output.
                            If StyleRegistry.GetLastRenderObject(_renderSource, 402, 452) Is Nothing Then
                                objRender = My.MyApplication.AppendRenderText(_renderSource, 336, 348)
                            Else
                                objRender = StyleRegistry.GetLastRenderObject(_renderSource, 539, 589)
                            End If

                            ApplyStyle(S1PrintDocument.enSTYLES.TOKEN_KEYWORD)
                            ' The member gets an anchor keyed by its signature, placed on
                            ' objRender.
                            AddAnchor(objMember.Signature, objRender)
                            ' _printCursor keeps the kind of the latest member and is passed to
                            ' every later row until another member changes it.
                            Select Case enuKind
                                Case vsCMElement.vsCMElementNamespace
                                    _printCursor = CodeExtractor.ColorItemKind.Namespace
                                Case vsCMElement.vsCMElementClass, vsCMElement.vsCMElementModule
                                    _printCursor = CodeExtractor.ColorItemKind.Type
                                Case vsCMElement.vsCMElementFunction, vsCMElement.vsCMElementProperty
                                    _printCursor = CodeExtractor.ColorItemKind.Member
                                    If CodeExtractor.Provider.Preview.ShowProgress Then
                                        If CodeExtractor.Provider.Preview.Mode = CodeExtractor.PreviewMode.PerElement Then
                                            CodeExtractor.CurrentPage = 1
                                        End If
                                        If enuKind = vsCMElement.vsCMElementFunction Or enuKind = vsCMElement.vsCMElementProperty Then
                                            CodeExtractor.ItemIndex = 1
                                            GetSessionState().BeginProgress(CodeExtractor.LogLevel.Element, intEndLine - intStartLine + 2, objMember.Name)
                                        End If
                                    End If
                            End Select
                        End If
                    Else
                        ' In VisualBasic mode blnHeader keeps its value from earlier lines. Every
                        ' other mode clears it on lines where no member starts.
                        If intMode <> CodeExtractor.PrintMode.VisualBasic Then
                            blnHeader = False
                        End If
                    End If

                    ' Default mode emits strLine as already read, which may be the line after a
                    ' skipped directive block, through _state.Owner.EmitRow, and sets PageCount to
                    ' the line number. The other modes re-read the line from the edit point before
                    ' rendering.
                    If intMode = CodeExtractor.PrintMode.Default Then
                        My.MyApplication.SetIndentSize(_renderSource, CodeExtractor.Provider.GetDefaultIndent(), 324, ChrW(381))
                        CodeExtractor.PageCount = intLine
                        strLine = PrintOptionsForm.JoinStrings(NormalizeText(strLine), OutlinePrinter.DecodeString(5, Nothing, 2027932069), ChrW(543), 623)
                        _state.Owner.EmitRow(strLine, enuKind, ResourceLookup.GetText(Nothing, Nothing, 1348464050, 6), blnHeader, True, False, False, False, False, _printCursor, CodeExtractor.Provider.Options.ColorKeywords)
                    ElseIf intMode = CodeExtractor.PrintMode.VisualBasic Then
                        My.MyApplication.SetIndentSize(_renderSource, CodeExtractor.Provider.GetVbIndent(), 548, ChrW(541))
                        strLine = GetLineText(objEditPoint, intLine)
                        strLine = PrintOptionsForm.JoinStrings(NormalizeText(strLine), OutlinePrinter.DecodeString(3, Nothing, 2027932067), "m"c, 29)
                        _codeWriter.RenderElement(TokenParser.KeyBeta.Basic, intLine, strLine, enuKind, strLine, blnHeader, blnComment, False, False, True, _printCursor, CodeExtractor.Provider.Options.ColorKeywords)
                    ElseIf intMode = CodeExtractor.PrintMode.Web Or intMode = CodeExtractor.PrintMode.Script Then
                        My.MyApplication.SetIndentSize(_renderSource, CodeExtractor.Provider.GetWebIndent(), 536, ChrW(545))
                        strLine = GetLineText(objEditPoint, intLine)
                        strLine = PrintOptionsForm.JoinStrings(NormalizeText(strLine), OutlinePrinter.DecodeString(8, Nothing, 2027932072), ChrW(617), 537)
                        _codeWriter.RenderElement(TokenParser.KeyBeta.Markup, intLine, strLine, enuKind, strLine, blnHeader, blnComment, False, False, True, _printCursor, CodeExtractor.Provider.Options.ColorKeywords)
                    ElseIf intMode = CodeExtractor.PrintMode.Cpp Then
                        ' C++ sets IndentSize directly instead of going through SetIndentSize as
                        ' the other modes do.
                        _renderSource.IndentSize = CodeExtractor.Provider.GetCppIndent()
                        strLine = GetLineText(objEditPoint, intLine)
                        strLine = NormalizeText(strLine) & OutlinePrinter.DecodeString(7, Nothing, 2027932071)
                        _fallbackWriter.RenderToken(TokenParser.KeyBeta.Native, intLine, strLine, enuKind, strLine, blnHeader, blnComment, False, False, True, _printCursor, CodeExtractor.Provider.Options.ColorKeywords)
                    End If

                    If IsOutlineAvailable() Then
                        Do While intLine < _state.CurrentOutline.EndLine
                            intLine += 1
                            CodeExtractor.PageCount += 1
                        Loop
                    End If

                    If CodeExtractor.IsCancelled Then Exit For
                Next

                ' The element-level progress is closed only when c itself is a function or
                ' property.
                If TypeOf c Is CodeFunction Or TypeOf c Is CodeProperty Then
                    GetSessionState().EndProgress(CodeExtractor.LogLevel.Element)
                End If
                objDocument = Nothing
            Catch ex As Exception
                ' The exception is reported, not rethrown, so the caller carries on. PrintLine has
                ' already been updated if the failure came after the loop set it.
                CodeExtractor.ShowError(ex, strProcName)
            End Try
        End Sub

    End Class
End Namespace

' Finds where a code member starts and ends in the active file, gathers a project item's code
' elements into _elementIndex, and prepares the preview's source-code render area before building
' its renderers. FindMemberLines reads the active item's code model through EnvDTE edit points and
' writes its result back into the member passed by reference. ScanProjectItem empties and refills
' _elementIndex and records progress in the session state. PrepareRenderAreas then passes that
' index, the session state, _renderSource, _renderArea and _renderCache to each of the six objects
' it constructs. Option Compare Text makes the InStr searches below ignore case.
Option Compare Text

#Region "Imports statements"

Imports Microsoft.VisualStudio.CommandBars
Imports Extensibility
Imports EnvDTE
Imports EnvDTE80

Imports VSLangProj

#End Region

Namespace PrintPreview

Partial Friend NotInheritable Class ProjectItemPrinter
    Implements IDisposable

#Region "Members"

    ' Code model

#End Region


#Region "Read code"


    ' ----------------------------------------------------------------------------------
    ' ----------------------------------------------------------------------------------
    ' 1) READ CODE
    Public Sub FindMemberLines(ByRef member As CodeExtractor.CodeMember)
        Dim codeElements As System.Collections.IEnumerable
        Dim iLineCount As Integer, currentLine As Integer
        Dim editPoint As EnvDTE.EditPoint, element As EnvDTE.CodeElement
        Dim textPoint As EnvDTE.TextPoint
        Dim kindName As String, keyPrefix As String, keyword As String
        Dim lineText As String, lines As String

        CodeExtractor.Logger.Write(TokenParser.DecodeCachedString(5, 667825040, Nothing), SourceCodeRenderer.LookupString(1345252006, 1L, 3), ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2))
        ' Errors raised outside the inner scan are swallowed silently, and member then keeps
        ' whatever StartLine and EndLine it already had.
        Try
            ' Without a file code model there is nothing to scan, so member is returned unchanged.
            If CodeExtractor.ActiveItem.FileCodeModel Is Nothing Then Exit Sub
            codeElements = CodeExtractor.ActiveItem.FileCodeModel.CodeElements
            If CType(codeElements, EnvDTE.CodeElements) IsNot Nothing Then
                ' whether the selected file contains procedures...
                If CType(codeElements, EnvDTE.CodeElements).Count > 0 Then
                    Try
                        For Each element In CType(codeElements, EnvDTE.CodeElements)
                            ' The line loop starts at 1 rather than at the element's start line.
                            ' For each top-level element, the scanned range therefore runs from
                            ' the top of the file to that element's last line.
                            editPoint = element.StartPoint.CreateEditPoint()
                            ' The scan does not stop at the first hit. Each later header line that
                            ' matches overwrites StartLine, and EndLine too when a closing line is
                            ' found, so the last match in the last scanned element wins.
                            For iLineCount = 1 To element.EndPoint.Line
                                ' keyword comes only from member.Kind, through EnumToName and
                                ' ExtractBetween with keyPrefix, so it is the same on every pass
                                ' of this loop.
                                kindName = PrintPreviewRenderer.EnumToName(member.Kind, 382, "Ē"c)
                                keyPrefix = StringDecryptor.LookupString(5, GetType(CodeExtractor.PageLayout2), 272576832)
                                keyword = CodeExtractor.ExtractBetween(kindName, keyPrefix)
                                lineText = GetLineText(editPoint, iLineCount)
                                ' A header line must contain member.Name and also keyword with the
                                ' same delimiter string on each side. Because of Option Compare
                                ' Text, both tests ignore case. And does not short-circuit, so
                                ' both InStr calls run every time.
                                If InStr(lineText, member.Name) > 0 And InStr(lineText, OutlinePrinter.DecodeString(2, Nothing, 2027932058) & keyword & OutlinePrinter.DecodeString(2, Nothing, 2027932058)) > 0 Then

                                    ' This copies the reference, not the point, so moving
                                    ' textPoint also moves editPoint.
                                    textPoint = editPoint
                                    ' StartLine is set before any closing line is sought. If no
                                    ' closing line turns up before the element ends, EndLine keeps
                                    ' its earlier value.
                                    member.StartLine = iLineCount
                                    CType(textPoint, EnvDTE.EditPoint).MoveToLineAndOffset(iLineCount, 1)

                                    ' The closing search begins on the header line itself. A
                                    ' header that also matches the closing pattern therefore
                                    ' yields EndLine equal to StartLine.
                                    For currentLine = iLineCount To element.EndPoint.Line

                                        lines = CType(textPoint, EnvDTE.EditPoint).GetLines(currentLine, currentLine + 1)

                                        ' The line is trimmed and compared with a fixed prefix
                                        ' followed by keyword. The first line that matches becomes
                                        ' EndLine and ends the search.
                                        If TraceLogger2.MatchText(MainForm2.TrimText(lines, "Ț"c, 565), CodeTreeForm.ReadCachedText(6, 1926742061, "Ï"c) & keyword, 239, 131) Then
                                            member.EndLine = currentLine
                                            Exit For
                                        End If
                                    Next

                                End If
                            Next
                        Next

                    Catch ex As Exception
                        ' A failure here is shown to the user and skips the remaining elements.
                        ' Member keeps whatever lines were already set.
                        MsgBox(ex.Message)
                    End Try
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "Scanner"


    ' ----------------------------------------------------------------------------------
    ' ----------------------------------------------------------------------------------
    ' 2) SCAN CODE
    Private Sub ScanProjectItem(ByVal item As EnvDTE.ProjectItem)
        Dim obj As Object, oCodeElement As EnvDTE.CodeElement
        Dim procName As String

        ' procName is the label passed to ShowError for failures anywhere in this scan.
        procName = ResourceLookup.GetString(Nothing, Nothing, 1348464050, 6)
        ' The index is cleared before any check, so it is empty rather than stale when item is
        ' Nothing or has no code model.
        _elementIndex.Clear()
        Try
            CodeExtractor.Logger.Write(TokenParser.DecodeCachedString(8, 667825053, Nothing), ResourceLookup.GetString(Nothing, Nothing, 1348463757, 0), ResourceLookup.GetString(Nothing, Nothing, 1348464050, 6))
            If Not item Is Nothing Then
                If item.FileCodeModel Is Nothing Then Exit Sub

                ' A session entry is added only once a code model exists, so items without one
                ' leave no trace in the session state.
                GetSessionState().Add(SourceCodeRenderer.LookupString(1345252036, 6L, 5))
                Try
                    obj = item.FileCodeModel.CodeElements
                    If TypeOf obj Is EnvDTE.CodeElements Then

                        If CType(obj, EnvDTE.CodeElements).Count > 0 Then

                            Try


                                ' Only top-level elements are handed to CollectCodeElements, each
                                ' with its owning item. An exception stops the walk at that
                                ' element, and the index keeps what was collected before it.
                                For Each oCodeElement In CType(obj, EnvDTE.CodeElements)
                                    ' once the ProjectItem object is found, we start creating the list
                                    CollectCodeElements(TryCast(oCodeElement, EnvDTE.CodeElement), item)
                                Next

                            Catch ex As Exception
                                CodeExtractor.ShowError(ex, procName)
                            End Try


                        End If


                    End If
                Catch ex As Exception
                End Try

                ' This runs even if reading the code model failed, because that failure is
                ' swallowed above. It records the current size of _elementIndex: for example, 2 if
                ' two entries were collected before an error.
                GetSessionState().Add(String.Format(TokenParser.DecodeCachedString(3, 667824361, Nothing), _elementIndex.Count))
            End If
        Catch ex As Exception
            ' Errors reaching this level include a failure while adding the session entries.
            CodeExtractor.ShowError(ex, procName)

        End Try

    End Sub

#End Region


#Region "Render"

    ' ----------------------------------------------------------------------------------
    ' ----------------------------------------------------------------------------------
    ' 3)  RENDER AREAS
    Friend Sub PrepareRenderAreas(ByVal doc As S1PrintPreviewControl.S1PrintDocument, ByVal previewControl As S1PrintPreviewControl.S1PrintPreviewControl, ByVal renderArea As S1PrintPreviewControl.S1RenderArea, ByVal sourceCode As S1PrintPreviewControl.S1RenderSourceCode)
        Dim stageName As String
        Dim gridLabelStyle As C1.C1Preview.IDictionaryItemLinkOwner = Nothing

        ' stageName is the label passed to ShowError. It is reassigned before each stage, so an
        ' error names the last stage reached.
        stageName = ResourceLookup.GetString(Nothing, Nothing, 1348464060, 8)
        ' stageName starts as the label of the opening stage, so errors from the first log writes
        ' are reported under it.
        Try
            CodeExtractor.Logger.Write(TokenParser.DecodeCachedString(3, 667825046, Nothing), PreviewPresenter.LookupString(1270822014, 4, "Æ"c), ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2))
            CodeExtractor.Logger.Write(AboutDialog.FormatText(Of String, Object)(Tokenizer.ReadTableString(0, 8849981, Nothing, 8), ResourceLookup.GetString(Nothing, Nothing, 1348464055, 3), 244, 230))

            stageName = Tokenizer.ReadTableString(15, 8849971, Nothing, 6)
            ' The document, render area and source-code object are stored in fields first, because
            ' the style calls and constructors below read the fields rather than the parameters.
            _state.PreviewDocument = doc
            CodeExtractor.Logger.Write(AboutDialog.FormatText(Of String, Object)(OutlinePrinter.DecodeString(2, Nothing, 2027931746), ResourceLookup.GetString(Nothing, Nothing, 1348464051, 7), 499, 481))

            stageName = ResourceLookup.GetString(Nothing, Nothing, 1348463843, 6)
            _renderArea = renderArea
            ' This is the last reassignment of stageName. Any error from here on, including in the
            ' constructors, is reported under this label.
            stageName = CodeTreeForm.ReadCachedText(3, 1926742055, ChrW(1))
            _renderSource = sourceCode

            ' If the resolved object is not a Style, TryCast passes Nothing to both calls below.
            gridLabelStyle = VSNETcodePrint2010.ColorEventArgs.ResolveStyle(_state.PreviewDocument, S1PrintPreviewControl.S1PrintDocument.enSTYLES.Stl_GRID_LABEL, 132, "Ï"c)
            ReportPrinter.LinkStyle(ControlHelpers.GetLineNumberStyle(_renderSource, 483, "Ǝ"c), TryCast(gridLabelStyle, C1.C1Preview.Style), "]"c, 54)
            TraceLogger.SetAmbientParent(ControlHelpers.GetLineNumberStyle(_renderSource, 897, "Ϭ"c), TryCast(gridLabelStyle, C1.C1Preview.Style), 703, "ʔ"c)

            ' Line-number settings come from Provider.Borders, while connecting-line settings come
            ' from Provider.Footer.
            SourceCodeRenderer.SetLineNumbers(_renderSource, CodeExtractor.Provider.Borders.ShowLineNumbers, 247, 201)
            SourceCodeRenderer.SetLineNumberIncrement(_renderSource, CodeExtractor.Provider.Borders.LineNumberIncrement, 421, "Ƈ"c)

            CodeTreeForm.SetConnectingLines(_renderSource, CodeExtractor.Provider.Footer.ShowConnectingLines, "Ϸ"c, "Ϯ"c)
            ' IIf evaluates both candidate colors before choosing, so
            ' IsolatedSettingsStore.GetColor runs even when the footer color is used. The Object
            ' it returns is then cast to Color.
            FontColorImporter.SetConnectingLinesColor(_renderSource, CType(IIf(TokenParser.GetColorMode(CodeExtractor.Provider._fonts, 578, 565), CodeExtractor.Provider.Footer.LineStyle.Color, IsolatedSettingsStore.GetColor(309, 315)), Color), "Ϡ"c, "Μ"c)
            OutlineFormatter.SetConnectingLinesThickness(_renderSource, CodeExtractor.Provider.Footer.LineStyle.Thickness, 679, "˴"c)

            ' The indent level is reset to zero each time the render area is prepared.
            TraceLogger2.SetIndentLevel(_renderSource, 0, "ϩ"c, "Ν"c)
            PagePreviewRenderer.ApplyOutlineFlags(_renderSource, True, 582, 604)

            ' Both branches set the alpha blend from Layout and differ only in color. When the
            ' alternative color is off, a fixed named color is used instead.
            If CodeExtractor.Provider.Layout.UseAlternativeColor Then
                ControlHelpers.SetAlternativeLineColor(_renderSource, CodeExtractor.Provider.Layout.AlternativeColor, 840, 882)
                OutlineFormatter.SetAlternativeLineColorAlphaBlend(_renderSource, CodeExtractor.Provider.Layout.AlphaBlend, 621, 517)
            Else
                ControlHelpers.SetAlternativeLineColor(_renderSource, TraceLogger2.GetNamedColor(640, 675), 292, 286)
                OutlineFormatter.SetAlternativeLineColorAlphaBlend(_renderSource, CodeExtractor.Provider.Layout.AlphaBlend, 471, 447)
            End If

            CodeExtractor.Logger.Write(AboutDialog.FormatText(Of String, Object)(Tokenizer.ReadTableString(28, 8849931, Nothing, 7), ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4), 353, 371))

            ' Each of the six objects built from here receives the same arguments: the session
            ' state, _renderSource, the _elementIndex that ScanProjectItem fills, the context, the
            ' render area and the cache.
            _state.Owner = New CodeRenderer(GetSessionState(), _renderSource, _elementIndex, _state.Context, _renderArea, _renderCache)
            CodeExtractor.Logger.Write(AboutDialog.FormatText(Of String, Object)(ResourceLookup.GetString(Nothing, Nothing, 1348463820, 5), ResourceLookup.GetString(Nothing, Nothing, 1348464052, 0), 913, 899))

            _state.Cache = New PrintPreviewRenderer(GetSessionState(), _renderSource, _elementIndex, _state.Context, _renderArea, _renderCache)
            CodeExtractor.Logger.Write(AboutDialog.FormatText(Of String, Object)(SourceCodeRenderer.LookupString(1345252071, 13L, 4), ResourceLookup.GetString(Nothing, Nothing, 1348464051, 7), 731, 713))

            _codeWriter = New PagePreviewRenderer(GetSessionState(), _renderSource, _elementIndex, _state.Context, _renderArea, _renderCache)
            CodeExtractor.Logger.Write(AboutDialog.FormatText(Of String, Object)(OutlinePrinter.DecodeString(2, Nothing, 2027931657), ResourceLookup.GetString(Nothing, Nothing, 1348464052, 0), 803, 817))

            _fallbackWriter = New SourceCodeRenderer(GetSessionState(), _renderSource, _elementIndex, _state.Context, _renderArea, _renderCache)
            CodeExtractor.Logger.Write(String.Format(Tokenizer.ReadTableString(29, 8850021, Nothing, 8), ResourceLookup.GetString(Nothing, Nothing, 1348464052, 0)))

            _displayStyle = New StyleRegistry(GetSessionState(), _renderSource, _elementIndex, _state.Context, _renderArea, _renderCache)
            CodeExtractor.Logger.Write(String.Format(PreviewPresenter.LookupString(1270822261, 4, ChrW(156)), ResourceLookup.GetString(Nothing, Nothing, 1348464053, 1)))

            _state.Lines = New PreviewPresenter(GetSessionState(), _renderSource, _elementIndex, _state.Context, _renderArea, _renderCache)

        Catch ex As Exception
            ' The stored fields keep any values assigned before the failure.
            CodeExtractor.ShowError(ex, stageName)
        End Try
    End Sub
#End Region

End Class
End Namespace

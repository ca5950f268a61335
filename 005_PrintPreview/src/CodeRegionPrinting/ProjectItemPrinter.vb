' Renders one Visual Studio project item into the print preview, then moves on to its sub-project
' or child items. The item is first screened by cancellation, file checks, exclusion patterns and
' name filters. A kept item gets a new render area and source renderer on the shared preview
' document, with indentation chosen by item language. One of several branches then renders it:
' form, C++, resource, plain contents, or a walk of its code model. Every rendering branch ends
' the same way: flush, attach the area, add watermark and table, hand the document to the
' multi-document and clear _state.PreviewDocument. Option Compare Text makes the = and Like
' comparisons below case-insensitive.
Option Compare Text

Imports EnvDTE
Imports S1PrintPreviewControl

Namespace PrintPreview
    Partial Friend NotInheritable Class ProjectItemPrinter

        ''' <summary>
        ''' State is shared through static CodeExtractor members (ActiveItem, ActiveProject,
        ''' ActiveSolution, State, counters) and the instance fields _renderCache, _elementIndex,
        ''' _renderArea, _renderSource and _state. Any exception that escapes the inner handlers is
        ''' reported through CodeExtractor.ShowError together with the current value of location.
        ''' </summary>
        Private Sub PrintProjectItem(ByVal c As ProjectItem)
            Dim location As String = ResourceLookup.GetString(Nothing, Nothing, 1348464060, 8)
            Try
                CodeExtractor.DiagnosticLog.Write(TokenParser.DecodeCachedString(0, 667825045, Nothing), StringDecryptor.LookupString(2, GetType(GenericHelpers), 272578377), ResourceLookup.GetString(Nothing, Nothing, 1348464060, 8))
                ' skip stops this item from rendering but still lets its children be walked at the
                ' end. subProjectPrinted and itemsWalked stop the final step from repeating work
                ' done inside the code-file branch.
                Dim skip As Boolean = False
                Dim subProjectPrinted As Boolean = False
                Dim itemsWalked As Boolean = False
                ' Cancellation is checked before any shared state changes, and this return also
                ' skips the child traversal at the end.
                If CodeExtractor.IsCancelled Then
                    Exit Sub
                End If

                location = Tokenizer.ReadTableString(3, 8850588, Nothing, 1)
                CodeExtractor.State = CodeExtractor.ItemState.Item
                CodeExtractor.ColumnNumber = 1
                ' Progress is reported with the current LineNumber, and the counter is advanced
                ' only afterwards, so each item gets the next number in turn.
                GetSessionState().UpdateProgress(CodeExtractor.LogLevel.Project, CodeExtractor.LineNumber, ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4))
                CodeExtractor.LineNumber += 1
                skip = False
                CodeExtractor.DiagnosticLog.Write(String.Format(Tokenizer.ReadTableString(20, 8850686, Nothing, 7), c Is Nothing))
                location = PreviewPresenter.LookupString(1270822820, 1, "Ô"c)
                ' Per-item caches are emptied so nothing from the previous item carries over.
                ' _renderCache is filled again by PopulateDocumentInfo in the code-file branch.
                _renderCache.Clear()
                _elementIndex.Clear()

                If c IsNot Nothing Then
                    CodeExtractor.DiagnosticLog.Write(String.Format(PreviewPresenter.LookupString(1270822832, 6, ChrW(&H9B)), c.Name, c.Kind))
                    CodeExtractor.GetKindName(c.Kind)
                    Dim fileName As String = ResourceLookup.GetString(Nothing, Nothing, 1348464055, 3)
                    ' The outer handler catches failures while reading FileCount or FileNames and
                    ' shows a message box naming fileName. Only the inner block's failures set
                    ' skip.
                    Try
                        ' These three reads act only as a probe: their results are discarded, and
                        ' if any of them throws, the item is skipped.
                        Try
                            Dim projectPath As String = CodeExtractor.GetProjectPath(c.ContainingProject)
                            Dim itemFileName As String = CodeExtractor.GetItemFileName(c)
                            Dim projectName As String = c.ContainingProject.Name
                        Catch ex As Exception
                            CodeExtractor.DiagnosticLog.Write(String.Format(TokenParser.DecodeCachedString(2, 667825896, Nothing), My.MyComputer.Bootstrap(ex, 593, "ɷ"c)))
                            skip = True
                        End Try

                        ' Because And does not short-circuit, FileCount is read even when skip is
                        ' already True.
                        If Not skip And c.FileCount > 0 Then
                            Try
                                fileName = c.FileNames(0)
                                If CodeExtractor.FileExists(fileName) Or CodeExtractor.DirectoryExists(fileName) Then
                                    Dim pattern As String = ResourceLookup.GetString(Nothing, Nothing, 1348464055, 3)
                                    ' A match against the exclusion pattern is logged and skips
                                    ' the item. Exit Try leaves the inner block before the log box
                                    ' is updated.
                                    If CodeExtractor.MatchesAnyPattern(fileName, pattern) Then
                                        CodeExtractor.DiagnosticLog.Write(fileName & StringDecryptor.LookupString(2, GetType(Global.Bootstrapper.ItemTypeNames), 272578397) & pattern)
                                        skip = True
                                        Exit Try
                                    End If
                                    ' Shows the item's name in the session log box as the item
                                    ' about to be printed.
                                    PagePreviewRenderer.SetTextBoxText(GetSessionState().GetLogBox(), c.Name & Tokenizer.ReadTableString(9, 8850638, Nothing, 2), "Þ"c, 148)
                                Else
                                    skip = True
                                End If
                            Catch ex As Exception
                            End Try
                        End If
                    Catch ex As Exception
                        MsgBox(ex.Message, MsgBoxStyle.Exclamation, TokenParser.DecodeCachedString(1, 667825859, Nothing) & fileName)
                    End Try
                End If

                ' Skipped items are only logged here; they still reach the sub-project or child
                ' traversal at the end.
                If skip Then
                    CodeExtractor.DiagnosticLog.Write(String.Format(Tokenizer.ReadTableString(5, 8850654, Nothing, 6), c.Name))
                ElseIf Not CodeExtractor.ConnectContext.CommandRouter.IncludeAll Then
                    Dim itemName As String = PageBuilder.NormalizeText(c.Name, 828, 831)
                    If itemName Like CodeTreeForm.ReadCachedText(6, 1926742909, ChrW(&H91)) Or itemName Like SourceCodeRenderer.LookupString(1345251962, 8L, 5) Or itemName Like StringDecryptor.LookupString(4, GetType(TokenParser.ParseState), 272578426) Then
                        skip = True
                    End If
                End If

                If Not skip Then
                    CodeExtractor.DiagnosticLog.Write(String.Format(SourceCodeRenderer.LookupString(1345252751, 5L, 4), c.Name))
                    ' The active item, project and solution are set before InitializeSettings.
                    ' Each rendering branch below assigns the same values again just before it
                    ' renders, so later calls cannot leave them pointing elsewhere.
                    CodeExtractor.ActiveItem = c
                    CodeExtractor.ActiveProject = CodeExtractor.ActiveItem.ContainingProject
                    CodeExtractor.ActiveSolution = CodeExtractor.ActiveProject.DTE.Solution
                    CodeExtractor.State = CodeExtractor.ItemState.Item
                    InitializeSettings()
                    CodeExtractor.DiagnosticLog.Write(ResourceLookup.GetString(Nothing, Nothing, 1348464418, 0))
                    location = PreviewPresenter.LookupString(1270822572, 3, "Ú"c)
                    ' An existing preview document is reused. Rendering branches set it back to
                    ' Nothing after handing it off, so a new one is built for the next item. The
                    ' not-printable branch and a code file with no elements leave it in place, and
                    ' the next item reuses it.
                    If _state.PreviewDocument Is Nothing Then
                        _state.PreviewDocument = New S1PrintDocument(CodeExtractor.ConnectContext.PrintSettings)
                        ApplyPrintSettings(_state.PreviewDocument)
                    End If
                    ' A new render area and source renderer are created for every item and bound
                    ' to the current document. The flushes and Body.Children.Add calls below
                    ' target these two fields.
                    _renderArea = New S1RenderArea(_state.PreviewDocument)
                    _renderSource = New S1RenderSourceCode(_renderArea, _state.PreviewDocument)
                    PreviewPresenter.SetMarkupProcessing(_renderSource, False, "<"c, 47)
                    OutlineRenderer.SetTrace(_renderSource, CodeExtractor.ConnectContext.ShowTrace, "ǵ"c, 396)
                    PrepareRenderAreas(_state.PreviewDocument, _previewControl, _renderArea, _renderSource)
                    CodeExtractor.DiagnosticLog.Write(String.Format(ResourceLookup.GetString(Nothing, Nothing, 1348464266, 6), c.Name))

                    ApplyHeaderFooter(_renderArea, CodeExtractor.BuildReportFooter(), CodeExtractor.BuildReportHeader(), 0, False, True)
                    Try
                        ' When the item's Kind equals the looked-up kind, the item is not open in
                        ' the looked-up view, and its first file name is found in ResourceNames,
                        ' the item is opened. The returned window is kept in _selectedItems.
                        ' Array.BinarySearch only gives reliable results if ResourceNames is
                        ' sorted. Any failure in this block is ignored.
                        Dim fileKey As String = MainForm2.ConvertToString(c.FileNames(0), 1001, 961)
                        If c.Kind = StringDecryptor.LookupString(8, GetType(CodeExtractor.NodeTag), 272577533) And Not c.IsOpen(Tokenizer.ReadTableString(19, 8850012, Nothing, 8)) Then
                            If Array.BinarySearch(CodeExtractor.ResourceNames, fileKey) >= 0 Then
                                _selectedItems.Add(c.Open(PreviewPresenter.LookupString(1270822296, 4, "Ç"c)))
                            End If
                        End If
                    Catch ex As Exception
                    End Try

                    CodeExtractor.ProjectKindName = CodeExtractor.GetItemLanguage(CodeExtractor.ActiveItem)
                    ' In print or export mode, CurrentPage restarts at 1 for each item that
                    ' reaches this point.
                    If CodeExtractor.ConnectContext.PreviewOptions.IsActive Then
                        If CodeExtractor.ConnectContext.PreviewOptions.Mode = CodeExtractor.PreviewMode.Print OrElse CodeExtractor.ConnectContext.PreviewOptions.Mode = CodeExtractor.PreviewMode.Export Then
                            CodeExtractor.CurrentPage = 1
                        End If
                    End If
                    CodeExtractor.DiagnosticLog.Write(String.Format(TokenParser.DecodeCachedString(7, 667825836, Nothing), c.Name, c.Kind))

                    ' The first matching test picks the indent, so the order matters. For example,
                    ' a C# item that also satisfies CanPrintItem gets the C# indent. If no test
                    ' matches, the renderer's indent is left unchanged.
                    If CodeExtractor.IsCsharpItem(c) Then
                        My.MyApplication.SetIndentSize(_renderSource, CodeExtractor.ConnectContext.GetCsharpIndent(), 111, "V"c)
                    ElseIf CodeExtractor.IsVbItem(c) Then
                        My.MyApplication.SetIndentSize(_renderSource, CodeExtractor.ConnectContext.GetVbIndent(), 30, "'"c)
                    ElseIf CodeExtractor.IsWebItem(c) Or CodeExtractor.IsResourceItem(c) Then
                        My.MyApplication.SetIndentSize(_renderSource, CodeExtractor.ConnectContext.GetMarkupIndent(), 387, "ƺ"c)
                    ElseIf CodeExtractor.CanPrintItem(c) Then
                        My.MyApplication.SetIndentSize(_renderSource, CodeExtractor.ConnectContext.GetGeneralIndent(), 191, ChrW(&H86))
                    ElseIf CodeExtractor.IsDesignerItem(c) Then
                        My.MyApplication.SetIndentSize(_renderSource, CodeExtractor.ConnectContext.GetGeneralIndent(), 543, "Ȧ"c)
                    ElseIf CodeExtractor.IsBaseItem(c) Then
                        My.MyApplication.SetIndentSize(_renderSource, CodeExtractor.ConnectContext.GetBaseIndent(), 370, "ŋ"c)
                    ElseIf CodeExtractor.IsClassItem(c) Then
                        My.MyApplication.SetIndentSize(_renderSource, CodeExtractor.ConnectContext.GetClassIndent(), 871, "͞"c)
                    ElseIf CodeExtractor.IsFormItem(c) Then
                        My.MyApplication.SetIndentSize(_renderSource, CodeExtractor.ConnectContext.GetFormIndent(), 923, ChrW(&H3A2))
                    ElseIf CodeExtractor.IsCppItem(c) Then
                        My.MyApplication.SetIndentSize(_renderSource, CodeExtractor.ConnectContext.GetCppIndent(), 878, "͗"c)
                    ElseIf CodeExtractor.IsResourceItem(c) Then
                        My.MyApplication.SetIndentSize(_renderSource, CodeExtractor.ConnectContext.GetMarkupIndent(), 206, "÷"c)
                    End If

                    If CodeExtractor.IsFormItem(c) Then
                        CodeExtractor.ActiveItem = c
                        CodeExtractor.ActiveProject = CodeExtractor.ActiveItem.ContainingProject
                        CodeExtractor.ActiveSolution = CodeExtractor.ActiveProject.DTE.Solution
                        CodeExtractor.State = CodeExtractor.ItemState.Item
                        ' Flushing first keeps text already buffered ahead of what
                        ' PrintFormItem renders.
                        _renderSource.Flush()
                        CodeExtractor.DiagnosticLog.Write(String.Format(CodeTreeForm.ReadCachedText(5, 1926742889, "Ø"c), c.Name))
                        PrintFormItem(c)
                        ' A second flush pushes out what PrintFormItem produced before the area is
                        ' attached to the document body.
                        _renderSource.Flush()
                        _state.PreviewDocument.Body.Children.Add(_renderArea)
                        AddWatermark(_state.PreviewDocument)
                        BuildStyledTable(_state.PreviewDocument)
                        GetSessionState().SetStatus(CodeTreeForm.ReadCachedText(2, 1926742479, "¤"c))
                        GetMultiDocument().AddDocument(_state.PreviewDocument)
                        _state.PreviewDocument = Nothing
                        GetSessionState().SetStatus(ResourceLookup.GetString(Nothing, Nothing, 1348464051, 7))
                    ElseIf CodeExtractor.IsCppItem(c) Then
                        CodeExtractor.ActiveItem = c
                        CodeExtractor.ActiveProject = CodeExtractor.ActiveItem.ContainingProject
                        CodeExtractor.ActiveSolution = CodeExtractor.ActiveProject.DTE.Solution
                        CodeExtractor.State = CodeExtractor.ItemState.Item
                        _renderSource.Flush()
                        ' For C++ items, ScanProjectItem runs after the first flush and before
                        ' PrintCppItem.
                        ScanProjectItem(c)
                        CodeExtractor.DiagnosticLog.Write(String.Format(StringDecryptor.LookupString(3, GetType(CodeExtractor.CommandNames), 272578421), c.Name))
                        PrintCppItem(c)
                        _renderSource.Flush()
                        _state.PreviewDocument.Body.Children.Add(_renderArea)
                        AddWatermark(_state.PreviewDocument)
                        BuildStyledTable(_state.PreviewDocument)
                        GetSessionState().SetStatus(CodeTreeForm.ReadCachedText(4, 1926742473, ChrW(&H1E)))
                        GetMultiDocument().AddDocument(_state.PreviewDocument)
                        _state.PreviewDocument = Nothing
                        GetSessionState().SetStatus(ResourceLookup.GetString(Nothing, Nothing, 1348464053, 1))
                    ElseIf CodeExtractor.IsResourceItem(c) Then
                        CodeExtractor.ActiveItem = c
                        CodeExtractor.ActiveProject = CodeExtractor.ActiveItem.ContainingProject
                        CodeExtractor.ActiveSolution = CodeExtractor.ActiveProject.DTE.Solution
                        CodeExtractor.State = CodeExtractor.ItemState.Item
                        ' For resource items, the scan runs before the first flush, the reverse of
                        ' the C++ branch.
                        ScanProjectItem(c)
                        _renderSource.Flush()
                        CodeExtractor.DiagnosticLog.Write(String.Format(OutlinePrinter.DecodeString(7, Nothing, 2027932332), c.Name))
                        PrintResourceItem(c)
                        _renderSource.Flush()
                        _state.PreviewDocument.Body.Children.Add(_renderArea)
                        AddWatermark(_state.PreviewDocument)
                        BuildStyledTable(_state.PreviewDocument)
                        GetSessionState().SetStatus(CodeTreeForm.ReadCachedText(8, 1926742469, "j"c))
                        GetMultiDocument().AddDocument(_state.PreviewDocument)
                        _state.PreviewDocument = Nothing
                        GetSessionState().SetStatus(ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2))
                    ElseIf CodeExtractor.PrintItemText(c) OrElse CodeExtractor.IsClassItem(c) OrElse CodeExtractor.IsDesignerItem(c) OrElse CodeExtractor.CanPrintItem(c) Then
                        CodeExtractor.DiagnosticLog.Write(String.Format(CodeTreeForm.ReadCachedText(0, 1926742862, "|"c), c.Name))
                        CodeExtractor.ActiveItem = c
                        CodeExtractor.ActiveProject = CodeExtractor.ActiveItem.ContainingProject
                        CodeExtractor.ActiveSolution = CodeExtractor.ActiveProject.DTE.Solution
                        CodeExtractor.State = CodeExtractor.ItemState.Item
                        ' This branch renders the item's contents directly, without the leading
                        ' flush the other branches use.
                        PrintProjectItemContents(c)
                        _renderSource.Flush()
                        _state.PreviewDocument.Body.Children.Add(_renderArea)
                        AddWatermark(_state.PreviewDocument)
                        BuildStyledTable(_state.PreviewDocument)
                        GetSessionState().SetStatus(CodeTreeForm.ReadCachedText(5, 1926742472, ChrW(&H90)))
                        GetMultiDocument().AddDocument(_state.PreviewDocument)
                        _state.PreviewDocument = Nothing
                        GetSessionState().SetStatus(ResourceLookup.GetString(Nothing, Nothing, 1348464049, 5))
                    ElseIf CodeExtractor.IsCodeFile(c) Then
                        Try
                            CodeExtractor.DiagnosticLog.Write(String.Format(OutlinePrinter.DecodeString(1, Nothing, 2027933000), c.Name))
                            Dim elements As Object = c.FileCodeModel.CodeElements
                            If Not TypeOf elements Is CodeElements Then
                                Exit Try
                            End If

                            ' A file with no code elements produces no output and keeps the
                            ' current preview document. It still falls through to the traversal at
                            ' the end.
                            If CType(elements, CodeElements).Count > 0 Then
                                CodeExtractor.ActiveItem = c
                                CodeExtractor.ActiveProject = CodeExtractor.ActiveItem.ContainingProject
                                CodeExtractor.ActiveSolution = CodeExtractor.ActiveProject.DTE.Solution
                                CodeExtractor.State = CodeExtractor.ItemState.Item
                                ' The item is opened only when TryReset returns True.
                                If CodeExtractor.TryReset() Then
                                    CodeExtractor.ActiveItem.Open(OutlinePrinter.DecodeString(7, Nothing, 2027933031))
                                End If
                                CodeExtractor.DiagnosticLog.Write(String.Format(OutlinePrinter.DecodeString(7, Nothing, 2027932944)))
                                ' Index 1 is the first element, because EnvDTE collections are
                                ' 1-based. The element's containing project names the session.
                                GetSessionState().SetProjectName(CType(elements, CodeElements).Item(1).ProjectItem.ContainingProject.Name)

                                ' This Exit Sub leaves the whole method. No document is handed off
                                ' and no children are walked, unlike a normal skip.
                                If Not CodeExtractor.ConnectContext.CommandRouter.IncludeAll And ConfigReader.MatchesText(PageBuilder.NormalizeText(c.Name, 509, 510), SourceCodeRenderer.LookupString(1345252781, 12L, 2), 619, "ț"c) Then
                                    Exit Sub
                                End If

                                If c.Kind = SourceCodeRenderer.LookupString(1345251679, 5L, 6) Then
                                    If c.SubProject IsNot Nothing Then
                                        subProjectPrinted = True
                                        Try
                                            CodeExtractor.DiagnosticLog.Write(TokenParser.DecodeCachedString(2, 667825765, Nothing))
                                            PrintProject(c.SubProject)
                                        Catch ex As Exception
                                        End Try
                                    End If
                                End If

                                Dim elementIndex As Integer = 1
                                Dim lineCount As Integer = 0
                                Dim itemPrinted As Boolean = False
                                CodeExtractor.DiagnosticLog.Write(String.Format(ResourceLookup.GetString(Nothing, Nothing, 1348464343, 2), c.Name))
                                For Each element As CodeElement In CType(elements, CodeElements)
                                    lineCount = lineCount + element.EndPoint.Line - element.StartPoint.Line
                                Next

                                ' In print or export mode, PageCount restarts at 1 for each code
                                ' file.
                                If CodeExtractor.ConnectContext.PreviewOptions.Mode = CodeExtractor.PreviewMode.Print Or CodeExtractor.ConnectContext.PreviewOptions.Mode = CodeExtractor.PreviewMode.Export Then
                                    CodeExtractor.PageCount = 1
                                End If
                                If CodeExtractor.ConnectContext.CommandRouter.Kind = CodeExtractor.ProjectKind.Indexed Then
                                    _state.Context.ClearEntries()
                                End If
                                GetSessionState().StartProgress(CodeExtractor.LogLevel.File, lineCount, c.Name)
                                PopulateDocumentInfo(c.Document, _renderCache)

                                ' Cancellation is checked before each element. ScanProjectItem
                                ' runs once, just before the first element is printed, so it is
                                ' not called if the loop never prints an element.
                                For Each element As CodeElement In CType(elements, CodeElements)
                                    If CodeExtractor.IsCancelled Then
                                        Exit For
                                    End If
                                    If Not itemPrinted Then
                                        ScanProjectItem(c)
                                        itemPrinted = True
                                    End If
                                    PrintElement(element, elementIndex, False)
                                Next

                                ' The document is finished and handed off even if the loop stopped
                                ' on cancellation, so partial output is kept.
                                _renderSource.Flush()
                                _state.PreviewDocument.Body.Children.Add(_renderArea)
                                AddWatermark(_state.PreviewDocument)
                                BuildStyledTable(_state.PreviewDocument)
                                GetSessionState().SetStatus(CodeTreeForm.ReadCachedText(1, 1926742476, "®"c))
                                GetMultiDocument().AddDocument(_state.PreviewDocument)
                                _state.PreviewDocument = Nothing
                                GetSessionState().SetStatus(ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4))
                                GetSessionState().CompleteProgress(CodeExtractor.LogLevel.File)

                                If Not CodeExtractor.IsCancelled Then
                                    If CodeExtractor.ConnectContext.CommandRouter.Kind = CodeExtractor.ProjectKind.Indexed Then
                                        ' The index is its own document with the same print
                                        ' settings. It is added after the file's document.
                                        Dim indexDocument As New S1PrintDocument(CodeExtractor.ConnectContext.PrintSettings)
                                        ApplyPrintSettings(indexDocument)
                                        indexDocument.Body.Children.Add(_state.Context.BuildRenderArea(indexDocument))
                                        GetSessionState().SetStatus(CodeTreeForm.ReadCachedText(2, 1926742479, ChrW(&H19)))
                                        GetMultiDocument().AddDocument(indexDocument)
                                        GetSessionState().SetStatus(ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2))
                                    End If
                                    ' The children are walked here, and itemsWalked stops the
                                    ' final step from walking them again.
                                    If c.ProjectItems IsNot Nothing Then
                                        itemsWalked = True
                                        ProcessProjectItems(c.ContainingProject, c.ProjectItems)
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            ' Reports with the stage recorded in location. The failing item's
                            ' partial document remains in _state.PreviewDocument.
                            CodeExtractor.ShowError(ex, location)
                        End Try
                    Else
                        CodeExtractor.DiagnosticLog.Write(String.Format(PreviewPresenter.LookupString(1270822884, 0, "÷"c), c.Name))
                    End If
                End If

                ' The final step runs for skipped, rendered and unprintable items alike. A
                ' sub-project is printed unless it was already printed above. Otherwise the child
                ' items are walked unless that was already done.
                If c.SubProject IsNot Nothing Then
                    If Not subProjectPrinted Then PrintProject(c.SubProject)
                ElseIf Not itemsWalked Then
                    ProcessProjectItems(c.ContainingProject, c.ProjectItems)
                End If
            Catch ex As Exception
                ' Catches anything not handled above, including failures in the final traversal,
                ' and reports it with the last recorded location.
                CodeExtractor.ShowError(ex, location)
            End Try
        End Sub

    End Class
End Namespace

' Turns the nodes a user checked in a code tree into print-preview documents, one pass per node,
' and adds each finished document to the shared multi-document. The type of each node's tag picks
' the branch: solutions and projects hand off to ProcessProjects and PrintProject, project items
' to PrintProjectItem, and single code elements are rendered here through a fresh document, render
' area and source renderer. Every branch first records the node's item, project and solution in
' CodeExtractor's shared Active fields, and the helpers it calls afterwards read those fields.
' ScanProjectItem must run before any lines of an item are printed.
Option Compare Text
Option Strict Off
Option Explicit On

Imports EnvDTE

Namespace PrintPreview

Partial Friend NotInheritable Class ProjectItemPrinter
    Implements IDisposable

    ''' <summary>
    ''' ByRef lets the tree view be stored in _state.Counters at the start. selection is walked with
    ''' For Each and each entry is cast to TreeNode, so it must hold tree nodes whose Tag is a
    ''' CodeExtractor.NodeTag.
    ''' </summary>
    Private Sub PrintCodeElements(ByRef objSender As CheckableTreeView, ByVal selection As Collection)

        ' Starts at -1 and is not reset between nodes, so a later node can see a line number set
        ' by an earlier one. For example, the code element branch sets it and the image index 9
        ' path then passes it on.
        Dim firstprocline As Integer = -1
        Dim lineOffset As Integer = -1
        Dim codeline As String = ResourceLookup.GetString(Nothing, Nothing, 1348464060, 8)
        Dim codCurrentProjectItem As EnvDTE.CodeElement = Nothing
        Dim objLastPrintedProc As EnvDTE.CodeElement = Nothing
        Dim codesnippet As String = ResourceLookup.GetString(Nothing, Nothing, 1348464053, 1)
        Dim printfirstline As Boolean = True
        Dim changeheaderregions As Boolean = False
        Dim documentnamehidden As Boolean = False
        Dim filedate As Boolean = False
        Dim node As System.Windows.Forms.TreeNode
        Dim nodeTag As CodeExtractor.NodeTag
        Dim objCurrentCodeItem As CodeExtractor.NodeTag
        Dim objSourceCodeDocument As S1PrintPreviewControl.S1PrintDocument
        Dim objProjCodeElements As EnvDTE.CodeElements
        Dim codesnippetlines() As String
        Dim codesnippetline As Integer
        Dim lastprocline As Integer
        Dim elementLine As Integer
        Dim lineCount As Integer
        Dim namespaceLineCount As Integer

        ' Clearing ActiveItem makes the comparison in the code element branch reload the item for
        ' the first element, instead of reusing an item left over from an earlier run. The render
        ' area and source are cleared so no earlier renderer is written to before a branch builds
        ' its own.
        CodeExtractor.ActiveItem = Nothing
        CodeExtractor.State = CodeExtractor.ItemState.Started
        _renderArea = Nothing
        _renderSource = Nothing
        _state.Counters = objSender

        ' With nothing checked, only an information box is shown and the method returns before
        ' OpenSolutionItems, so no document is added.
        If selection.Count = 0 Then
            MsgBox(CodeTreeForm.ReadCachedText(7, 1926742702, "?"c), MsgBoxStyle.Information)
            changeheaderregions = True
            Exit Sub
        End If

        ' Runs once, before any node, so the solution's items are open when the branches below
        ' read their code models.
        OpenSolutionItems()

        ' Each node adds zero or more documents. The branches are tested in order, so a project
        ' item whose node has image index 9 skips the project item branch and reaches the later
        ' image index 9 branch.
        For Each node In selection
            nodeTag = CType(node.Tag, CodeExtractor.NodeTag)

            ' Every project of the solution is processed first. A solution-level summary document
            ' is built only when the provider's orientation kind is Solution and TryReset returns
            ' False.
            If TypeOf nodeTag.Value Is EnvDTE.Solution Then
                CodeExtractor.ActiveSolution = CType(nodeTag.Value, EnvDTE.Solution)
                ProcessProjects(CodeExtractor.ActiveSolution.Projects)
                If CodeExtractor.Provider.Orientation.Kind = CodeExtractor.ProjectKind.Solution Then
                    If Not CodeExtractor.TryReset() Then
                        objSourceCodeDocument = New S1PrintPreviewControl.S1PrintDocument(CodeExtractor.Provider._fonts)
                        ApplyPrintSettings(objSourceCodeDocument)
                        PrepareRenderAreas(objSourceCodeDocument, _previewControl, _renderArea, _renderSource)
                        ' The body's content is built by _state.Context from the state left by
                        ' ProcessProjects, so that call must come first.
                        objSourceCodeDocument.Body.Children.Add(_state.Context.BuildRenderArea(objSourceCodeDocument))
                        AddWatermark(objSourceCodeDocument)
                        BuildStyledTable(objSourceCodeDocument)
                        ' The status is set before and after AddDocument, so the first text stays
                        ' visible while the document is added.
                        GetSessionState().SetStatus(CodeTreeForm.ReadCachedText(2, 1926742479, ChrW(140)))
                        GetMultiDocument().AddDocument(objSourceCodeDocument)
                        GetSessionState().SetStatus(ResourceLookup.GetString(Nothing, Nothing, 1348464055, 3))
                    End If
                End If

            ElseIf TypeOf nodeTag.Value Is EnvDTE.Project Then
                ' The solution is taken from the project's DTE, so later helpers that read
                ' ActiveSolution match the chosen project even when no solution node was selected.
                CodeExtractor.ActiveProject = CType(nodeTag.Value, EnvDTE.Project)
                CodeExtractor.ActiveSolution = CodeExtractor.ActiveProject.DTE.Solution
                PrintProject(CodeExtractor.ActiveProject)
                If CodeExtractor.Provider.Orientation.Kind = CodeExtractor.ProjectKind.Project Then
                    objSourceCodeDocument = New S1PrintPreviewControl.S1PrintDocument(CodeExtractor.Provider._fonts)
                    ApplyPrintSettings(objSourceCodeDocument)
                    PrepareRenderAreas(objSourceCodeDocument, _previewControl, _renderArea, _renderSource)
                    ' A new footer area is bound to this document only. It replaces whatever
                    ' footer area an earlier node left in _state.
                    _state.FooterArea = New S1PrintPreviewControl.S1RenderArea(objSourceCodeDocument)
                    objSourceCodeDocument.Body.Children.Add(_state.Context.BuildRenderArea(objSourceCodeDocument))
                    GetMultiDocument().AddDocument(objSourceCodeDocument)
                End If

            ElseIf TypeOf nodeTag.Value Is EnvDTE.ProjectItem And Not node.ImageIndex = 9 Then
                ' Any exception while printing the item shows a warning box and is swallowed, so
                ' the loop goes on to the next node.
                Try
                    CodeExtractor.ActiveItem = CType(nodeTag.Value, EnvDTE.ProjectItem)
                    CodeExtractor.ActiveProject = CodeExtractor.ActiveItem.ContainingProject
                    CodeExtractor.ActiveSolution = CodeExtractor.ActiveProject.DTE.Solution
                    PrintProjectItem(CodeExtractor.ActiveItem)
                Catch ex As Exception
                    MsgBox(StringDecryptor.LookupString(0, GetType(CodeExtractor.PageLayout2), 272576959), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly)
                    changeheaderregions = True
                End Try

            ElseIf TypeOf nodeTag.Value Is EnvDTE.CodeFunction Or TypeOf nodeTag.Value Is EnvDTE.CodeEnum Or TypeOf nodeTag.Value Is EnvDTE.CodeInterface Or TypeOf nodeTag.Value Is EnvDTE.CodeProperty Then
                'print source code of the selected code element
                codCurrentProjectItem = CType(nodeTag.Value, EnvDTE.CodeElement)
                ' The parent node's tag holds the element that encloses the selected member. Its
                ' value becomes the starting point that ExtractCodeBlock reads back from.
                objCurrentCodeItem = CType(node.Parent.Tag, CodeExtractor.NodeTag)

                ' An interface has no enclosing procedure to start from, so Nothing is passed to
                ' ExtractCodeBlock for it.
                If TypeOf nodeTag.Value Is EnvDTE.CodeInterface Then
                    objLastPrintedProc = Nothing
                Else
                    objLastPrintedProc = CType(objCurrentCodeItem.Value, EnvDTE.CodeElement)
                End If

                ' Reference comparison: when several members of the same file are selected one
                ' after another, the language and session names are set only once. Project and
                ' solution are still refreshed from the active item in the else path.
                If CodeExtractor.ActiveItem IsNot codCurrentProjectItem.ProjectItem Then
                    'load current item if different
                    CodeExtractor.ActiveItem = codCurrentProjectItem.ProjectItem
                    CodeExtractor.ActiveProject = CodeExtractor.ActiveItem.ContainingProject
                    CodeExtractor.ActiveSolution = CodeExtractor.ActiveProject.DTE.Solution
                    CodeExtractor.ProjectKindName = CodeExtractor.GetItemLanguage(CodeExtractor.ActiveItem)
                    GetSessionState().SetProjectName(CodeExtractor.ActiveProject.Name)
                    GetSessionState().SetItemName(CodeExtractor.ActiveItem.Name)
                Else
                    CodeExtractor.ActiveProject = CodeExtractor.ActiveItem.ContainingProject
                    CodeExtractor.ActiveSolution = CodeExtractor.ActiveProject.DTE.Solution
                End If
                ' Called for every selected element, even when the item did not change, so the
                ' scan always matches the element being printed.
                ScanProjectItem(CodeExtractor.ActiveItem)

                'init print stuff
                _state.PreviewDocument = New S1PrintPreviewControl.S1PrintDocument(CodeExtractor.Provider._fonts)
                ' Each selected element gets its own document. _renderSource writes into
                ' _renderArea, and both are passed to PrepareRenderAreas after the print settings
                ' are applied.
                _renderArea = New S1PrintPreviewControl.S1RenderArea(_state.PreviewDocument)
                ApplyPrintSettings(_state.PreviewDocument)
                _renderSource = New S1PrintPreviewControl.S1RenderSourceCode(_renderArea, _state.PreviewDocument)
                _renderSource.ProcessingMarkupLanguage = False
                _renderSource.Trace = CodeExtractor.Provider._showHeader
                PrepareRenderAreas(_state.PreviewDocument, _previewControl, _renderArea, _renderSource)

                ' The indent size comes from a different provider value for test, web, model and
                ' folder projects. A project that matches none of these keeps the renderer's own
                ' default.
                If CodeExtractor.IsTestProject(CodeExtractor.ActiveProject) Then
                    _renderSource.IndentSize = CodeExtractor.Provider.LineCount()
                ElseIf CodeExtractor.IsWebProject(CodeExtractor.ActiveProject) Then
                    _renderSource.IndentSize = CodeExtractor.Provider.TabWidth()
                ElseIf CodeExtractor.IsModelProject(CodeExtractor.ActiveProject) Then
                    _renderSource.IndentSize = CodeExtractor.Provider.ItemCount()
                ElseIf CodeExtractor.IsFolderProject(CodeExtractor.ActiveProject) Then
                    _renderSource.IndentSize = CodeExtractor.Provider.SelectionLength()
                End If

                ' The header and footer are attached to the render area before any line is
                ' emitted, so they apply to every page of this element.
                ApplyHeaderFooter(_renderArea, CodeExtractor.BuildReportFooter(), CodeExtractor.BuildReportHeader(), 0, False, True)
                ApplyStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.TOKEN_KEYWORD)
                ' Anchors the document under the display name of the element's project item.
                AddAnchor(CodeExtractor.GetItemDisplayName(codCurrentProjectItem.ProjectItem), CreateRenderObject(ResourceLookup.GetString(Nothing, Nothing, 1348464050, 6)))

                'print the lines in front of the procedure
                codesnippet = ExtractCodeBlock(objLastPrintedProc, codCurrentProjectItem)
                ' The extracted block is split on carriage returns only, so each entry is one
                ' source line as the block holds it.
                codesnippetlines = codesnippet.Split(ControlChars.Cr)
                firstprocline = codCurrentProjectItem.StartPoint.Line
                CodeExtractor.PageCount = firstprocline - codesnippetlines.Length

                For codesnippetline = 0 To codesnippetlines.Length - 1
                    ' Test projects write through _state.Owner.EmitRow. Web, model and setup
                    ' projects go through _state.Cache.RenderItem with their own KeyBeta and wrap
                    ' width. A project that matches none of these four emits no row for the line,
                    ' but PageCount still advances.
                    If CodeExtractor.IsTestProject(CodeExtractor.ActiveProject) Then
                        codeline = CodeExtractor.WrapText(codesnippetlines(codesnippetline), CodeExtractor.Provider.SelectionStart(), TokenParser.KeyBeta.None) & OutlinePrinter.DecodeString(4, Nothing, 2027932068)
                        _state.Owner.EmitRow(codeline, codCurrentProjectItem.Kind, codeline, documentnamehidden, True, False, False, False, False, _printCursor, CodeExtractor.Provider.Orientation.Enabled)
                    ElseIf CodeExtractor.IsWebProject(CodeExtractor.ActiveProject) Then
                        codeline = CodeExtractor.WrapText(codesnippetlines(codesnippetline), CodeExtractor.Provider.CaretColumn(), TokenParser.KeyBeta.None) & OutlinePrinter.DecodeString(3, Nothing, 2027932067)
                        _state.Cache.RenderItem(TokenParser.KeyBeta.Web, CodeExtractor.PageCount, codeline, codCurrentProjectItem.Kind, ResourceLookup.GetString(Nothing, Nothing, 1348464052, 0), documentnamehidden, filedate, False, False, True, _printCursor, CodeExtractor.Provider.Orientation.Enabled)
                    ElseIf CodeExtractor.IsModelProject(CodeExtractor.ActiveProject) Then
                        codeline = CodeExtractor.WrapText(codesnippetlines(codesnippetline), CodeExtractor.Provider.MaxLength(), TokenParser.KeyBeta.None) & OutlinePrinter.DecodeString(4, Nothing, 2027932068)
                        _state.Cache.RenderItem(TokenParser.KeyBeta.Model, CodeExtractor.PageCount, codeline, codCurrentProjectItem.Kind, ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2), documentnamehidden, filedate, False, False, True, _printCursor, CodeExtractor.Provider.Orientation.Enabled)
                    ElseIf CodeExtractor.IsSetupProject(CodeExtractor.ActiveProject) Then
                        codeline = CodeExtractor.WrapText(codesnippetlines(codesnippetline), CodeExtractor.Provider.MaxLength(), TokenParser.KeyBeta.None) & OutlinePrinter.DecodeString(0, Nothing, 2027932064)
                        _state.Cache.RenderItem(TokenParser.KeyBeta.Setup, CodeExtractor.PageCount, codeline, codCurrentProjectItem.Kind, ResourceLookup.GetString(Nothing, Nothing, 1348464053, 1), documentnamehidden, filedate, False, False, True, _printCursor, CodeExtractor.Provider.Orientation.Enabled)
                    End If
                    ' Incremented once per leading line, whether or not a row was emitted.
                    CodeExtractor.PageCount += 1
                Next

                ' The element itself is printed from its start line, after its leading lines. It
                ' is the only call here that passes True.
                PrintElement(codCurrentProjectItem, firstprocline, True)
                ' Flush writes any text the renderer still holds into the render area. This must
                ' happen before the area is added to the body and the document is handed to the
                ' multi-document.
                _renderSource.Flush()
                _state.PreviewDocument.Body.Children.Add(_renderArea)
                AddWatermark(_state.PreviewDocument)
                BuildStyledTable(_state.PreviewDocument)
                GetMultiDocument().AddDocument(_state.PreviewDocument)

            ElseIf node.ImageIndex = 9 Then
                ' Nodes with image index 9 get a document built the same way as a single element,
                ' before the branch decides how to fill it.
                _state.PreviewDocument = New S1PrintPreviewControl.S1PrintDocument(CodeExtractor.Provider._fonts)
                _renderArea = New S1PrintPreviewControl.S1RenderArea(_state.PreviewDocument)
                ApplyPrintSettings(_state.PreviewDocument)
                _renderSource = New S1PrintPreviewControl.S1RenderSourceCode(_renderArea, _state.PreviewDocument)
                _renderSource.ProcessingMarkupLanguage = False
                _renderSource.Trace = CodeExtractor.Provider._showHeader
                PrepareRenderAreas(_state.PreviewDocument, _previewControl, _renderArea, _renderSource)
                ' The project kind is read below, so the node's project is made active first, as the other branches do.
                CodeExtractor.ActiveProject = If(TypeOf nodeTag.Value Is EnvDTE.ProjectItem, CType(nodeTag.Value, EnvDTE.ProjectItem), CType(nodeTag.Value, EnvDTE.CodeElement).ProjectItem).ContainingProject

                If CodeExtractor.IsTestProject(CodeExtractor.ActiveProject) Then
                    _renderSource.IndentSize = CodeExtractor.Provider.LineCount()
                ElseIf CodeExtractor.IsWebProject(CodeExtractor.ActiveProject) Then
                    _renderSource.IndentSize = CodeExtractor.Provider.TabWidth()
                ElseIf CodeExtractor.IsModelProject(CodeExtractor.ActiveProject) Then
                    _renderSource.IndentSize = CodeExtractor.Provider.ItemCount()
                ElseIf CodeExtractor.IsFolderProject(CodeExtractor.ActiveProject) Then
                    _renderSource.IndentSize = CodeExtractor.Provider.SelectionLength()
                End If

                ApplyHeaderFooter(_renderArea, CodeExtractor.BuildReportFooter(), CodeExtractor.BuildReportHeader(), 0, False, True)

                ' The tag holds either a project item or a code element. The item path prints its
                ' top-level elements, and the element path prints the element's lines.
                If TypeOf nodeTag.Value Is EnvDTE.ProjectItem Then
                    CodeExtractor.ActiveItem = CType(nodeTag.Value, EnvDTE.ProjectItem)
                    ApplyStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.TOKEN_PROJECT_INFORMATION)
                    'iterate over elements inside code item:
                    objProjCodeElements = CodeExtractor.ActiveItem.FileCodeModel.CodeElements
                    ScanProjectItem(CodeExtractor.ActiveItem)
                    If TypeOf objProjCodeElements Is EnvDTE.CodeElements Then
                        If objProjCodeElements.Count > 0 Then
                            Try
                                ' The loop stops at the first class, module, namespace or
                                ' other-kind element, so only the top-level elements before it,
                                ' such as imports or attributes, are printed. An exception shows
                                ' its message and ends the loop for this item.
                                For Each codCurrentProjectItem In objProjCodeElements
                                    Select Case codCurrentProjectItem.Kind
                                        Case EnvDTE.vsCMElement.vsCMElementClass
                                            Exit For
                                        Case EnvDTE.vsCMElement.vsCMElementModule
                                            Exit For
                                        Case EnvDTE.vsCMElement.vsCMElementNamespace
                                            Exit For
                                        Case EnvDTE.vsCMElement.vsCMElementOther
                                            Exit For
                                        Case Else
                                            PrintElement(codCurrentProjectItem, elementLine, False)
                                    End Select
                                Next
                            Catch ex As Exception
                                MsgBox(ex.Message)
                            End Try
                        End If
                    End If
                Else
                    codCurrentProjectItem = CType(nodeTag.Value, EnvDTE.CodeElement)
                    CodeExtractor.ActiveItem = codCurrentProjectItem.ProjectItem
                    ApplyStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.TOKEN_PROJECT_INFORMATION)
                    ScanProjectItem(CodeExtractor.ActiveItem)
                    ' Its results feed GetLines on the next line, which reads from firstprocline
                    ' up to, but not including, lastprocline.
                    PrintCodeElementLines(codCurrentProjectItem, firstprocline, lastprocline)
                    codesnippet = codCurrentProjectItem.StartPoint.CreateEditPoint().GetLines(firstprocline, lastprocline)
                    ' The same replacement is applied to every occurrence in the snippet before it
                    ' is split into lines.
                    codesnippet = codesnippet.Replace(Tokenizer.ReadTableString(4, 8849780, Nothing, 0), OutlinePrinter.DecodeString(7, Nothing, 2027932071))
                    CodeExtractor.ActiveProject = CodeExtractor.ActiveItem.ContainingProject
                    CodeExtractor.ActiveSolution = CodeExtractor.ActiveProject.DTE.Solution
                    GetSessionState().SetProjectName(CodeExtractor.ActiveProject.Name)
                    GetSessionState().SetItemName(CodeExtractor.ActiveItem.Name)

                    ' Rows are printed only when the range holds at least one line. With equal or
                    ' reversed bounds, only the flushed render area, watermark and table make up
                    ' the document.
                    If lastprocline > firstprocline Then
                        codesnippetlines = codesnippet.Split(ControlChars.Cr)
                        ' The outline line is printed once, before the snippet rows.
                        PrintOutlineLine()
                        ' In ResetPages mode the page counter starts again at 1 for each printed
                        ' element.
                        If CodeExtractor.Provider.Borders.Mode = CodeExtractor.PreviewMode.ResetPages Then
                            CodeExtractor.CurrentPage = 1
                        End If

                        For codesnippetline = 0 To codesnippetlines.Length - 1
                            ' Each line of the snippet carries its own number; firstprocline 10
                            ' gives 11, 12 and so on.
                            CodeExtractor.PageCount = firstprocline + 1 + codesnippetline
                            ' Same dispatch as the leading-line loop, but no suffix is appended to
                            ' the wrapped line here.
                            If CodeExtractor.IsTestProject(CodeExtractor.ActiveProject) Then
                                codeline = CodeExtractor.WrapText(codesnippetlines(codesnippetline), CodeExtractor.Provider.SelectionStart(), TokenParser.KeyBeta.None)
                                _state.Owner.EmitRow(codeline, codCurrentProjectItem.Kind, codeline, documentnamehidden, True, False, False, False, False, _printCursor, CodeExtractor.Provider.Orientation.Enabled)
                            ElseIf CodeExtractor.IsWebProject(CodeExtractor.ActiveProject) Then
                                codeline = CodeExtractor.WrapText(codesnippetlines(codesnippetline), CodeExtractor.Provider.CaretColumn(), TokenParser.KeyBeta.None)
                                _state.Cache.RenderItem(TokenParser.KeyBeta.Web, CodeExtractor.PageCount, codeline, codCurrentProjectItem.Kind, ResourceLookup.GetString(Nothing, Nothing, 1348464052, 0), documentnamehidden, filedate, False, False, True, _printCursor, CodeExtractor.Provider.Orientation.Enabled)
                            ElseIf CodeExtractor.IsModelProject(CodeExtractor.ActiveProject) Then
                                codeline = CodeExtractor.WrapText(codesnippetlines(codesnippetline), CodeExtractor.Provider.MaxLength(), TokenParser.KeyBeta.None)
                                _state.Cache.RenderItem(TokenParser.KeyBeta.Model, CodeExtractor.PageCount, codeline, codCurrentProjectItem.Kind, ResourceLookup.GetString(Nothing, Nothing, 1348464060, 8), documentnamehidden, filedate, False, False, True, _printCursor, CodeExtractor.Provider.Orientation.Enabled)
                            ElseIf CodeExtractor.IsSetupProject(CodeExtractor.ActiveProject) Then
                                codeline = CodeExtractor.WrapText(codesnippetlines(codesnippetline), CodeExtractor.Provider.MaxLength(), TokenParser.KeyBeta.None)
                                _state.Cache.RenderItem(TokenParser.KeyBeta.Setup, CodeExtractor.PageCount, codeline, codCurrentProjectItem.Kind, ResourceLookup.GetString(Nothing, Nothing, 1348464051, 7), documentnamehidden, filedate, False, False, True, _printCursor, CodeExtractor.Provider.Orientation.Enabled)
                            End If
                        Next
                    End If

                    ' Flush, add the render area to the body, then add the watermark and table,
                    ' the same order the single-element branch uses.
                    _renderSource.Flush()
                    _state.PreviewDocument.Body.Children.Add(_renderArea)
                    AddWatermark(_state.PreviewDocument)
                    BuildStyledTable(_state.PreviewDocument)
                    GetMultiDocument().AddDocument(_state.PreviewDocument)
                End If

            Else
                ' Built for every remaining node before its kind is checked. Only namespace,
                ' module and class elements go on to fill it and add it to the multi-document.
                _state.PreviewDocument = New S1PrintPreviewControl.S1PrintDocument(CodeExtractor.Provider._fonts)
                _renderArea = New S1PrintPreviewControl.S1RenderArea(_state.PreviewDocument)
                ApplyPrintSettings(_state.PreviewDocument)
                _renderSource = New S1PrintPreviewControl.S1RenderSourceCode(_renderArea, _state.PreviewDocument)
                _renderSource.ProcessingMarkupLanguage = False
                _renderSource.Trace = CodeExtractor.Provider._showHeader
                PrepareRenderAreas(_state.PreviewDocument, _previewControl, _renderArea, _renderSource)

                codCurrentProjectItem = CType(nodeTag.Value, EnvDTE.CodeElement)
                If codCurrentProjectItem.Kind = EnvDTE.vsCMElement.vsCMElementNamespace Or codCurrentProjectItem.Kind = EnvDTE.vsCMElement.vsCMElementModule Or codCurrentProjectItem.Kind = EnvDTE.vsCMElement.vsCMElementClass Then
                    codCurrentProjectItem = CType(nodeTag.Value, EnvDTE.CodeElement)
                    Select Case codCurrentProjectItem.Kind
                        ' Class and module share one path. It sets the indent size and header and
                        ' footer as the other element branches do, then prints the whole element.
                        Case EnvDTE.vsCMElement.vsCMElementClass, EnvDTE.vsCMElement.vsCMElementModule
                            CodeExtractor.ActiveItem = codCurrentProjectItem.ProjectItem
                            CodeExtractor.ActiveProject = CodeExtractor.ActiveItem.ContainingProject
                            CodeExtractor.ActiveSolution = CodeExtractor.ActiveProject.DTE.Solution

                            If CodeExtractor.IsTestProject(CodeExtractor.ActiveProject) Then
                                _renderSource.IndentSize = CodeExtractor.Provider.LineCount()
                            ElseIf CodeExtractor.IsWebProject(CodeExtractor.ActiveProject) Then
                                _renderSource.IndentSize = CodeExtractor.Provider.TabWidth()
                            ElseIf CodeExtractor.IsModelProject(CodeExtractor.ActiveProject) Then
                                _renderSource.IndentSize = CodeExtractor.Provider.ItemCount()
                            ElseIf CodeExtractor.IsFolderProject(CodeExtractor.ActiveProject) Then
                                _renderSource.IndentSize = CodeExtractor.Provider.SelectionLength()
                            End If

                            ApplyHeaderFooter(_renderArea, CodeExtractor.BuildReportFooter(), CodeExtractor.BuildReportHeader(), 0, False, True)
                            lineCount = 0
                            lineOffset = 0
                            ScanProjectItem(CodeExtractor.ActiveItem)
                            lineCount = codCurrentProjectItem.EndPoint.Line - codCurrentProjectItem.StartPoint.Line
                            GetSessionState().BeginProgress(CodeExtractor.LogLevel.Info, lineCount, CodeExtractor.ActiveItem.Name)
                            ' Passes False, so the element is printed without the leading-lines
                            ' handling used when a single member is selected.
                            PrintElement(codCurrentProjectItem, firstprocline, False)
                            _renderSource.Flush()
                            AddWatermark(_state.PreviewDocument)
                            BuildStyledTable(_state.PreviewDocument)
                            ' Here the render area is added to the body after the watermark and
                            ' table. The single-member branches add it before them.
                            _state.PreviewDocument.Body.Children.Add(_renderArea)
                            GetMultiDocument().AddDocument(_state.PreviewDocument)
                            ' Progress is closed only after the document has been added.
                            GetSessionState().EndProgress(CodeExtractor.LogLevel.Info)

                        Case EnvDTE.vsCMElement.vsCMElementNamespace
                            CodeExtractor.ActiveItem = codCurrentProjectItem.ProjectItem
                            CodeExtractor.ActiveProject = CodeExtractor.ActiveItem.ContainingProject
                            CodeExtractor.ActiveSolution = CodeExtractor.ActiveProject.DTE.Solution
                            namespaceLineCount = 0
                            lineOffset = 0
                            ScanProjectItem(CodeExtractor.ActiveItem)
                            ' The document created for this node before the Select is replaced
                            ' here, after ScanProjectItem. Unlike the class and module case, no
                            ' indent size or header and footer is applied to this one.
                            _state.PreviewDocument = New S1PrintPreviewControl.S1PrintDocument(CodeExtractor.Provider._fonts)
                            _renderArea = New S1PrintPreviewControl.S1RenderArea(_state.PreviewDocument)
                            ApplyPrintSettings(_state.PreviewDocument)
                            _renderSource = New S1PrintPreviewControl.S1RenderSourceCode(_renderArea, _state.PreviewDocument)
                            _renderSource.ProcessingMarkupLanguage = False
                            _renderSource.Trace = CodeExtractor.Provider._showHeader
                            PrepareRenderAreas(_state.PreviewDocument, _previewControl, _renderArea, _renderSource)
                            namespaceLineCount = codCurrentProjectItem.EndPoint.Line - codCurrentProjectItem.StartPoint.Line
                            GetSessionState().BeginProgress(CodeExtractor.LogLevel.Info, namespaceLineCount, CodeExtractor.ActiveItem.Name)
                            PrintElement(codCurrentProjectItem, firstprocline, False)
                            _renderSource.Flush()
                            AddWatermark(_state.PreviewDocument)
                            BuildStyledTable(_state.PreviewDocument)
                            _state.PreviewDocument.Body.Children.Add(_renderArea)
                            GetMultiDocument().AddDocument(_state.PreviewDocument)
                            ' Ends the progress started for this namespace. Unlike the project
                            ' item branch, an exception here is not caught and leaves the loop.
                            GetSessionState().EndProgress(CodeExtractor.LogLevel.Info)
                    End Select
                End If
            End If
        Next
    End Sub

End Class
End Namespace

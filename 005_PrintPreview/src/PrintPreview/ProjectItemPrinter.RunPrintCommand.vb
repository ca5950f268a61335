' Runs one print, preview or export command against the solution open in the development
' environment host. A busy flag on _state refuses nested runs. Each run resets the shared
' CodeExtractor state and builds a new session state, preview form and multi-document, then
' dispatches on the router's command to gather content into print documents added to the
' multi-document. Unless a step failed, it then adds an index document, an outline tree document
' and a settings report as configured, generates the multi-document, and prints, exports or shows
' it according to the page layout chosen from context. The Finally block tears down the per-run
' objects and opened windows only when IsBusy is False.
Imports System.IO
Imports C1.C1Preview
Imports S1PrintPreviewControl

Namespace PrintPreview
    Partial Friend NotInheritable Class ProjectItemPrinter
        Implements IDisposable

#Region "Cod esegunto"

        ''' <summary>
        ''' The context argument only chooses PageSettings below. The items and treeView arguments
        ''' are used only by the TreeElements command.
        ''' </summary>
        Friend Sub RunPrintCommand(ByVal context As CodeExtractor.ContextKind, ByVal items As Collection, ByVal treeView As CheckableTreeView)
            ' Set by every branch that shows an error message or catches an exception, and by the
            ' result of the Print* helpers for the single-document commands. When True, the index,
            ' rendering, generation and output steps are skipped, and the Finally closes the
            ' preview form.
            Dim failed As Boolean
            ' Assigned only after all early exits. It is read only inside the Not failed block,
            ' which always runs after it has been started.
            Dim watch As Stopwatch = Nothing
            Dim elapsed As TimeSpan
            Dim command As CodeExtractor.CommandKind
            Dim elapsedText As String
            ' Read before the Try so the Catch can pass it to ShowError. A throw from this lookup
            ' is not handled by this method's Catch.
            Dim errorText As String = ResourceLookup.GetText(Nothing, Nothing, 1348464048, 4)

            Try
                CodeExtractor.Logger.Write(TokenParser.DecodeCachedString(3, 667825046, Nothing), TokenParser.DecodeCachedString(1, 667824229, Nothing), ResourceLookup.GetText(Nothing, Nothing, 1348464055, 3))

                ' Exit Sub inside a Try still runs the Finally. IsBusy has not been set yet, so
                ' its cleanup runs against whatever per-run objects are left.
                If CodeExtractor.HostInstance Is Nothing Then Exit Sub

                If _state.IsBusy Then
                    MsgBox(CodeTreeForm.ReadCachedText(4, 1926742527, ChrW(12)), MsgBoxStyle.Information)
                    Exit Sub
                End If

                ' Set before any per-run object is built, so a nested call made during the long
                ' work below is refused at the check above.
                _state.IsBusy = True

                ' When TryReset returns True, the open-solution check is skipped. Otherwise a
                ' solution must be open and have a nonzero Count, or the run stops here. Or
                ' evaluates both operands, so Count is read even when the solution is closed.
                If Not CodeExtractor.TryReset() Then
                    Dim solution As EnvDTE80.Solution2 = CType(CodeExtractor.HostInstance.Solution, EnvDTE80.Solution2)
                    If solution.Count = 0 Or Not solution.IsOpen Then
                        MsgBox(ResourceLookup.GetText(Nothing, Nothing, 1348463733, 3), MsgBoxStyle.Exclamation)
                        ' Cleared before leaving, so the Finally cleanup runs for this early exit.
                        _state.IsBusy = False
                        Exit Sub
                    End If
                End If

                ' Every path back to the user sets Cursors.Default, either at the end of the
                ' dispatch, on each early exit, or in the Finally.
                Cursor.Current = Cursors.WaitCursor
                failed = False

                ' Each setter replaces the previous run's object. The Finally and the end of the
                ' run dispose the session state and the form and set them back to Nothing.
                SetSessionState(New ResourceLookup())
                SetDocumentSource(New PreviewForm())
                SetMultiDocument(New S1MultiDocument())
                ' The new multi-document uses temporary-file storage for the pages it generates.
                ReportPrinter.ApplyStorage(GetMultiDocument(), StorageType.TempFile, 320, 352)

                ' The preview control of the new form is kept in a field. The output steps at the
                ' end set its document, zoom, print and export settings through it.
                _previewControl = GetDocumentSource().PreviewControl

                ' The settings document and its render area are created here but filled only in
                ' the report step near the end, which tests the same Enabled flag and uses these
                ' objects.
                If CodeExtractor.ConnectContext.SettingsPage.Enabled Then
                    _state.SettingsDocument = New S1PrintDocument(CodeExtractor.ConnectContext.DocumentSettings)
                    ApplyPrintSettings(_state.SettingsDocument)
                    _state.SettingsArea = New S1RenderArea(_state.SettingsDocument)
                End If

                ' The tree document and _mainRenderArea are created only when PrintTree is set.
                ' The outline step later requires PrintTree as well, so it never meets these
                ' objects missing.
                If CodeExtractor.ConnectContext.CommandRouter.PrintTree Then
                    _state.TreeDocument = New S1PrintDocument(CodeExtractor.ConnectContext.DocumentSettings)
                    ApplyPrintSettings(_state.TreeDocument)
                    _mainRenderArea = New S1RenderArea(_state.TreeDocument)
                End If

                ' Shared extraction state goes back to its starting values before any content is
                ' collected. Page and position counters start at 1, the local page counter at 0,
                ' and no active project is known yet.
                CodeExtractor.IsRunning = False
                CodeExtractor.PageCount = 1
                CodeExtractor.CurrentPage = 1
                CodeExtractor.State = CodeExtractor.ItemState.Idle
                CodeExtractor.ActiveProject = Nothing

                CodeExtractor.LineNumber = 1
                CodeExtractor.ColumnNumber = 1
                CodeExtractor.HasErrors = False
                CodeExtractor.IsCancelled = False
                _currentPage = 0

                ' The page count per document is fixed once for the whole run.
                _pageCount = GetPagesPerDocument()
                CodeExtractor.ProjectKindName = ResourceLookup.GetText(Nothing, Nothing, 1348464048, 4)

                ' _selectedItems is the list of windows that the Finally closes. Clearing it here
                ' limits that list to windows added during this run. ClearEntries empties the
                ' index entries that BuildRenderArea turns into the index document later.
                _selectedItems.Clear()
                _state.Context.ClearEntries()

                ' IsCancelled was cleared just above, so this branch runs only if
                ' GetPagesPerDocument, the resource lookup or the clearing calls set it again. A
                ' set IsCancelled ends the command here and stops the selected-items loop early.
                If CodeExtractor.IsCancelled Then
                    CodeExtractor.PageSettings = CodeExtractor.PageLayout2.None
                    CodeExtractor.Logger.Write(ResourceLookup.GetText(Nothing, Nothing, 1348464575, 6))
                    Cursor.Current = Cursors.Default
                    _state.IsBusy = False
                    Exit Sub
                End If

                ' Called again after each case's preparation, so state changed while items are
                ' opened does not leak into the collection step.
                CodeExtractor.ResetState()

                ' A context outside these three leaves PageSettings as it was. Unless that value
                ' is Print or Export, the end of the run shows the preview window.
                Select Case context
                    Case CodeExtractor.ContextKind.Export
                        CodeExtractor.PageSettings = CodeExtractor.PageLayout2.Export
                    Case CodeExtractor.ContextKind.Print
                        CodeExtractor.PageSettings = CodeExtractor.PageLayout2.Print
                    Case CodeExtractor.ContextKind.Preview
                        CodeExtractor.PageSettings = CodeExtractor.PageLayout2.Preview
                End Select

                ' The Select below uses this local copy. The index and tree steps later read
                ' Command from the router again.
                command = CodeExtractor.ConnectContext.CommandRouter.Command
                ' Three log lines record the page layout, the command and the item state at the
                ' start of collection.
                CodeExtractor.Logger.Write(OutlinePrinter.DecodeString(2, Nothing, 2027931849) & CodeExtractor.PageSettings.ToString())
                CodeExtractor.Logger.Write(Tokenizer.ReadTableString(30, 8850360, Nothing, 7) & command.ToString())
                CodeExtractor.Logger.Write(SourceCodeRenderer.LookupString(1345251840, 9L, 2) & CodeExtractor.State.ToString())

                ' This stopwatch covers collection, the index, the tree outline and the settings
                ' report, up to the first Elapsed read.
                watch = New Stopwatch()
                watch.Start()
                InitializeSettings()

                ' When the host is gone at this point, only a message is shown. failed stays
                ' False, so the index and output steps still run.
                If CodeExtractor.HostInstance Is Nothing Then
                    MsgBox(OutlinePrinter.DecodeString(8, Nothing, 2027931869), MsgBoxStyle.Exclamation)
                Else
                    ' Counters is built from the whole solution only when it is still Nothing.
                    ' Once set, it is reused by later runs, and the tree outline step reads it.
                    If _state.Counters Is Nothing Then
                        _state.Counters = CodeExtractor.Translator.BuildTree(CodeExtractor.HostInstance.Solution, True)
                    End If

                    Select Case command
                        Case CodeExtractor.CommandKind.ProjectPage
                            Dim activeDocument As Object = Nothing
                            ' Reading ActiveDocument can throw in the host. A throw leaves
                            ' activeDocument as Nothing, so the selected-project branch below is
                            ' taken.
                            Try
                                activeDocument = CodeExtractor.HostInstance.ActiveDocument
                            Catch ex As Exception
                            End Try

                            ' Tree nodes are built before either branch, whether a document is
                            ' active or not.
                            BuildTreeNodes()

                            If Not TypeOf activeDocument Is EnvDTE.Document Then
                                Dim project As EnvDTE.Project = GetSelectedProject()
                                If project IsNot Nothing Then
                                    ' Each branch builds one page document for a single project.
                                    ' The page is added to the multi-document between two status
                                    ' updates, and the builder is disposed at once.
                                    Dim builder As PageBuilder = New PageBuilder()
                                    _state.PreviewDocument = New S1PrintDocument(CodeExtractor.ConnectContext.DocumentSettings)
                                    ApplyPrintSettings(_state.PreviewDocument)
                                    builder.BuildPage(project, _state.PreviewDocument)
                                    GetSessionState().SetStatus(CodeTreeForm.ReadCachedText(2, 1926742479, "l"c))
                                    PreviewForm.AddDocument(GetMultiDocument(), _state.PreviewDocument, ChrW(253), 221)
                                    GetSessionState().SetStatus(ResourceLookup.GetText(Nothing, Nothing, 1348464055, 3))
                                    builder.Dispose()
                                    builder = Nothing
                                Else
                                    MsgBox(TokenParser.DecodeCachedString(4, 667824249, Nothing), MsgBoxStyle.Exclamation)
                                    failed = True
                                End If
                            Else
                                ' When the active document's ProjectItem is not a ProjectItem,
                                ' neither branch runs. Nothing is added and failed stays False.
                                If TypeOf CodeExtractor.HostInstance.ActiveDocument.ProjectItem Is EnvDTE.ProjectItem Then
                                    Try
                                        Dim project As EnvDTE.Project = CodeExtractor.HostInstance.ActiveDocument.ProjectItem.ContainingProject
                                        Dim builder As PageBuilder = New PageBuilder()
                                        _state.PreviewDocument = New S1PrintDocument(CodeExtractor.ConnectContext.DocumentSettings)
                                        ApplyPrintSettings(_state.PreviewDocument)
                                        builder.BuildPage(project, _state.PreviewDocument)
                                        GetSessionState().SetStatus(CodeTreeForm.ReadCachedText(0, 1926742477, ChrW(22)))
                                        PreviewForm.AddDocument(GetMultiDocument(), _state.PreviewDocument, ChrW(170), 138)
                                        GetSessionState().SetStatus(ResourceLookup.GetText(Nothing, Nothing, 1348464060, 8))
                                        builder.Dispose()
                                        builder = Nothing
                                    Catch ex As Exception
                                        MsgBox(CodeTreeForm.ReadCachedText(4, 1926742463, ChrW(29)), MsgBoxStyle.Exclamation)
                                        failed = True
                                    End Try
                                End If
                            End If

                        ' Unlike the other cases, this one checks the host for Nothing itself and
                        ' then checks its Solution before building the preview document.
                        Case CodeExtractor.CommandKind.PreviewDocument
                            If CodeExtractor.HostInstance Is Nothing Then
                                MsgBox(OutlinePrinter.DecodeString(0, Nothing, 2027931861), MsgBoxStyle.Exclamation)
                                failed = True
                            ElseIf CodeExtractor.HostInstance.Solution Is Nothing Then
                                MsgBox(Tokenizer.ReadTableString(4, 8850315, Nothing, 1), MsgBoxStyle.Exclamation)
                                failed = True
                            Else
                                BuildPreviewDocument()
                            End If

                        Case CodeExtractor.CommandKind.Solution
                            ' Most cases prepare in the same order before collecting:
                            ' OpenSolutionItems, show the session state, refresh the form, then
                            ' ResetState.
                            If CodeExtractor.HostInstance.Solution Is Nothing Then
                                MsgBox(Tokenizer.ReadTableString(1, 8850317, Nothing, 7), MsgBoxStyle.Exclamation)
                                failed = True
                            Else
                                OpenSolutionItems()
                                GetSessionState().Show()
                                GetDocumentSource().Refresh()
                                CodeExtractor.ResetState()
                                ' Projects are processed in the order the solution's Projects
                                ' collection returns them.
                                ProcessProjects(CodeExtractor.HostInstance.Solution.Projects)
                                ' For the Solution command an index is added here, right after the
                                ' projects. The block below then adds no second index for
                                ' Solution.
                                If CodeExtractor.ConnectContext.CommandRouter.Kind = CodeExtractor.ProjectKind.Index Then
                                    If CodeExtractor.ConnectContext.CommandRouter.Kind <> CodeExtractor.ProjectKind.None Then
                                        Dim indexDocument As S1PrintDocument = New S1PrintDocument(CodeExtractor.ConnectContext.DocumentSettings)
                                        ApplyPrintSettings(indexDocument)
                                        ' The index is built from the entries _state.Context
                                        ' gathered while the projects were processed.
                                        indexDocument.Body.Children.Add(_state.Context.BuildRenderArea(indexDocument))
                                        GetSessionState().SetStatus(CodeTreeForm.ReadCachedText(2, 1926742479, "m"c))
                                        PreviewForm.AddDocument(GetMultiDocument(), indexDocument, ChrW(1011), 979)
                                        GetSessionState().SetStatus(ResourceLookup.GetText(Nothing, Nothing, 1348464060, 8))
                                    End If
                                End If
                            End If

                        Case CodeExtractor.CommandKind.Selection
                            ' The Selection case and the four similar cases below share one
                            ' pattern. Each records the active item, its project and solution,
                            ' marks the state as Collecting, prepares, and takes failed from its
                            ' Print* helper. Any exception raised inside sets failed, including
                            ' one from a document that has no ProjectItem.
                            If CodeExtractor.HostInstance.ActiveDocument Is Nothing Then
                                MsgBox(CodeTreeForm.ReadCachedText(4, 1926742382, ChrW(215)), MsgBoxStyle.Exclamation)
                                failed = True
                            Else
                                ' CType throws when Selection is not a TextSelection. That throw
                                ' is outside the inner Try, so it ends the run through the outer
                                ' Catch. A Nothing selection passes CType and fails the TypeOf
                                ' test, which shows the message below.
                                Dim selection As EnvDTE.TextSelection = CType(CodeExtractor.HostInstance.ActiveDocument.Selection, EnvDTE.TextSelection)
                                If TypeOf selection Is EnvDTE.TextSelection Then
                                    Try
                                        CodeExtractor.ActiveItem = CodeExtractor.HostInstance.ActiveDocument.ProjectItem
                                        CodeExtractor.ActiveProject = CodeExtractor.ActiveItem.ContainingProject
                                        CodeExtractor.ActiveSolution = CodeExtractor.ActiveProject.DTE.Solution
                                        CodeExtractor.State = CodeExtractor.ItemState.Collecting
                                        OpenSolutionItems()
                                        GetSessionState().Show()
                                        GetDocumentSource().Refresh()
                                        CodeExtractor.ResetState()
                                        failed = PrintSelection(selection)
                                    Catch ex As Exception
                                        MsgBox(CodeTreeForm.ReadCachedText(2, 1926742457, "R"c), MsgBoxStyle.Exclamation)
                                        failed = True
                                    End Try
                                Else
                                    MsgBox(CodeTreeForm.ReadCachedText(8, 1926742328, ChrW(158)), MsgBoxStyle.Exclamation)
                                    failed = True
                                End If
                            End If

                        Case CodeExtractor.CommandKind.SelectedLines
                            If CodeExtractor.HostInstance.ActiveDocument Is Nothing Then
                                MsgBox(CodeTreeForm.ReadCachedText(5, 1926742383, ")"c), MsgBoxStyle.Exclamation)
                                failed = True
                            Else
                                Dim selection As EnvDTE.TextSelection = CType(CodeExtractor.HostInstance.ActiveDocument.Selection, EnvDTE.TextSelection)
                                If TypeOf selection Is EnvDTE.TextSelection Then
                                    Try
                                        CodeExtractor.ActiveItem = CodeExtractor.HostInstance.ActiveDocument.ProjectItem
                                        CodeExtractor.ActiveProject = CodeExtractor.ActiveItem.ContainingProject
                                        CodeExtractor.ActiveSolution = CodeExtractor.ActiveProject.DTE.Solution
                                        CodeExtractor.State = CodeExtractor.ItemState.Collecting
                                        OpenSolutionItems()
                                        GetSessionState().Show()
                                        GetDocumentSource().Refresh()
                                        CodeExtractor.ResetState()
                                        ' Differs from the Selection case only in the helper
                                        ' called, which also receives the active item.
                                        failed = PrintSelectedLines(CodeExtractor.ActiveItem, selection)
                                    Catch ex As Exception
                                        MsgBox(CodeTreeForm.ReadCachedText(3, 1926742456, ChrW(158)), MsgBoxStyle.Exclamation)
                                        failed = True
                                    End Try
                                Else
                                    MsgBox(ResourceLookup.GetText(Nothing, Nothing, 1348464517, 6), MsgBoxStyle.Exclamation)
                                    failed = True
                                End If
                            End If

                        Case CodeExtractor.CommandKind.CodeElement
                            If CodeExtractor.HostInstance.ActiveDocument Is Nothing Then
                                MsgBox(CodeTreeForm.ReadCachedText(5, 1926742383, "8"c), MsgBoxStyle.Exclamation)
                                failed = True
                            Else
                                Dim selection As EnvDTE.TextSelection = CType(CodeExtractor.HostInstance.ActiveDocument.Selection, EnvDTE.TextSelection)
                                If TypeOf selection Is EnvDTE.TextSelection Then
                                    Try
                                        CodeExtractor.ActiveItem = CodeExtractor.HostInstance.ActiveDocument.ProjectItem
                                        CodeExtractor.ActiveProject = CodeExtractor.ActiveItem.ContainingProject
                                        CodeExtractor.ActiveSolution = CodeExtractor.ActiveProject.DTE.Solution
                                        CodeExtractor.State = CodeExtractor.ItemState.Collecting
                                        OpenSolutionItems()
                                        GetSessionState().Show()
                                        GetDocumentSource().Refresh()
                                        CodeExtractor.ResetState()
                                        ' Prints the code element at the selection within the
                                        ' active item.
                                        failed = PrintCodeElement(CodeExtractor.ActiveItem, selection)
                                    Catch ex As Exception
                                        MsgBox(CodeTreeForm.ReadCachedText(0, 1926742459, "g"c), MsgBoxStyle.Exclamation)
                                        failed = True
                                    End Try
                                Else
                                    MsgBox(Tokenizer.ReadTableString(29, 8850428, Nothing, 6), MsgBoxStyle.Exclamation)
                                    failed = True
                                End If
                            End If

                        Case CodeExtractor.CommandKind.FileCodeModel
                            If CodeExtractor.HostInstance.ActiveDocument Is Nothing Then
                                MsgBox(CodeTreeForm.ReadCachedText(4, 1926742382, ChrW(173)), MsgBoxStyle.Exclamation)
                                failed = True
                            Else
                                Dim selection As EnvDTE.TextSelection = CType(CodeExtractor.HostInstance.ActiveDocument.Selection, EnvDTE.TextSelection)
                                ' After the CType above, this Nothing test has the same effect as
                                ' the TypeOf test used in the other cases.
                                If selection IsNot Nothing Then
                                    Try
                                        CodeExtractor.ActiveItem = CodeExtractor.HostInstance.ActiveDocument.ProjectItem
                                        CodeExtractor.ActiveProject = CodeExtractor.ActiveItem.ContainingProject
                                        CodeExtractor.ActiveSolution = CodeExtractor.ActiveProject.DTE.Solution
                                        CodeExtractor.State = CodeExtractor.ItemState.Collecting
                                        OpenSolutionItems()
                                        GetSessionState().Show()
                                        GetDocumentSource().Refresh()
                                        CodeExtractor.ResetState()
                                        failed = PrintFileCodeModel(CodeExtractor.ActiveItem, selection)
                                    Catch ex As Exception
                                        MsgBox(CodeTreeForm.ReadCachedText(2, 1926742457, ChrW(30)), MsgBoxStyle.Exclamation)
                                        failed = True
                                    End Try
                                Else
                                    MsgBox(CodeTreeForm.ReadCachedText(3, 1926742783, ChrW(166)), MsgBoxStyle.Exclamation)
                                    failed = True
                                End If
                            End If

                        Case CodeExtractor.CommandKind.DocumentItem
                            If CodeExtractor.HostInstance.ActiveDocument Is Nothing Then
                                MsgBox(CodeTreeForm.ReadCachedText(5, 1926742383, ChrW(224)), MsgBoxStyle.Exclamation)
                                failed = True
                            Else
                                Dim selection As EnvDTE.TextSelection = CType(CodeExtractor.HostInstance.ActiveDocument.Selection, EnvDTE.TextSelection)
                                If TypeOf selection Is EnvDTE.TextSelection Then
                                    Try
                                        CodeExtractor.ActiveItem = CodeExtractor.HostInstance.ActiveDocument.ProjectItem
                                        CodeExtractor.ActiveProject = CodeExtractor.ActiveItem.ContainingProject
                                        CodeExtractor.ActiveSolution = CodeExtractor.ActiveProject.DTE.Solution
                                        CodeExtractor.State = CodeExtractor.ItemState.Collecting
                                        OpenSolutionItems()
                                        GetSessionState().Show()
                                        GetDocumentSource().Refresh()
                                        CodeExtractor.ResetState()
                                        ' Prints the whole active project item. The selection is
                                        ' passed along as well.
                                        failed = PrintProjectItem(CodeExtractor.ActiveItem, selection)
                                    Catch ex As Exception
                                        MsgBox(CodeTreeForm.ReadCachedText(3, 1926742456, ChrW(228)), MsgBoxStyle.Exclamation)
                                        failed = True
                                    End Try
                                Else
                                    MsgBox(StringDecryptor.LookupString(0, GetType(CodeExtractor.ContextKind), 272576891), MsgBoxStyle.Exclamation)
                                    failed = True
                                End If
                            End If

                        Case CodeExtractor.CommandKind.SelectedItems
                            ' SelectedItems covers whatever is selected in the host. Entries with
                            ' no ProjectItem, such as project or solution nodes, are skipped
                            ' below.
                            Dim selected As IEnumerable = CodeExtractor.HostInstance.SelectedItems
                            If TypeOf selected Is EnvDTE.SelectedItems Then
                                CodeExtractor.State = CodeExtractor.ItemState.Collecting
                                OpenSolutionItems()
                                GetSessionState().Show()
                                GetDocumentSource().Refresh()
                                CodeExtractor.ResetState()

                                ' The key is project name, separator and item name, so items print
                                ' grouped by project and then by item name. SortedList.Add throws
                                ' ArgumentException on a duplicate key, so two selected items with
                                ' the same project and item name end the run through the outer
                                ' Catch.
                                Dim sortedItems As SortedList = New SortedList()
                                For Each selectedItem As EnvDTE.SelectedItem In CType(selected, EnvDTE.SelectedItems)
                                    If TypeOf selectedItem.ProjectItem Is EnvDTE.ProjectItem Then
                                        Dim item As EnvDTE.ProjectItem = selectedItem.ProjectItem
                                        sortedItems.Add(item.ContainingProject.Name & CodeTreeForm.ReadCachedText(4, 1926742153, "w"c) & item.Name, item)
                                    End If
                                Next

                                ' The result of PrintProjectItem is not used here, so one failing
                                ' item does not set failed. When IsCancelled becomes set, the
                                ' remaining items are not printed.
                                For index As Integer = 0 To sortedItems.Count - 1
                                    Dim item As EnvDTE.ProjectItem = CType(sortedItems.GetByIndex(index), EnvDTE.ProjectItem)
                                    PrintProjectItem(item)
                                    If CodeExtractor.IsCancelled Then Exit For
                                Next
                            Else
                                MsgBox(OutlinePrinter.DecodeString(4, Nothing, 2027931784), MsgBoxStyle.Exclamation)
                                failed = True
                            End If

                        Case CodeExtractor.CommandKind.ProjectItem
                            ' A project item comes from the host's selection when no document is
                            ' open, or else from the active document. When the active document's
                            ' ProjectItem is not a ProjectItem, item stays Nothing and the message
                            ' below is shown.
                            Dim item As Object = Nothing
                            If CodeExtractor.HostInstance.ActiveDocument Is Nothing Then
                                item = GetSelectedProjectItem()
                            ElseIf TypeOf CodeExtractor.HostInstance.ActiveDocument.ProjectItem Is EnvDTE.ProjectItem Then
                                item = CodeExtractor.HostInstance.ActiveDocument.ProjectItem
                            End If

                            If TypeOf item Is EnvDTE.ProjectItem Then
                                ' In this case the item is printed before the session state is
                                ' shown and the form refreshed, the reverse of the order used by
                                ' the other cases.
                                CodeExtractor.ResetState()
                                OpenSolutionItems()
                                Try
                                    PrintProjectItem(CType(item, EnvDTE.ProjectItem))
                                    GetSessionState().Show()
                                    GetDocumentSource().Refresh()
                                    CodeExtractor.ResetState()
                                Catch ex As Exception
                                    MsgBox(CodeTreeForm.ReadCachedText(3, 1926742456, "c"c), MsgBoxStyle.Exclamation)
                                    failed = True
                                End Try
                            Else
                                MsgBox(StringDecryptor.LookupString(7, GetType(FormControls), 272576973), MsgBoxStyle.Exclamation)
                                failed = True
                            End If

                        Case CodeExtractor.CommandKind.SelectedProjects
                            ' ActiveSolutionProjects holds the projects selected in the host.
                            If CodeExtractor.HostInstance.ActiveSolutionProjects Is Nothing Then
                                MsgBox(Tokenizer.ReadTableString(9, 8850228, Nothing, 6), MsgBoxStyle.Exclamation)
                                failed = True
                            Else
                                Dim sortedProjects As SortedList = New SortedList()
                                OpenSolutionItems()
                                GetSessionState().Show()
                                GetDocumentSource().Refresh()
                                CodeExtractor.ResetState()

                                ' Nothing entries in the array are skipped. The rest are keyed by
                                ' Name, so they print in name order. A duplicate project name
                                ' makes SortedList.Add throw, which reaches the outer Catch.
                                Dim projectArray As Array = CType(CodeExtractor.HostInstance.ActiveSolutionProjects, Array)
                                For index As Integer = 0 To projectArray.Length - 1
                                    Dim project As EnvDTE.Project = CType(projectArray.GetValue(index), EnvDTE.Project)
                                    If project IsNot Nothing Then
                                        sortedProjects.Add(project.Name, project)
                                    End If
                                Next

                                ' The result of PrintProject is not used, and IsCancelled is not
                                ' checked, so every listed project is printed.
                                For index As Integer = 0 To sortedProjects.Count - 1
                                    Dim project As EnvDTE.Project = CType(sortedProjects.GetByIndex(index), EnvDTE.Project)
                                    PrintProject(project)
                                Next
                            End If

                        Case CodeExtractor.CommandKind.ActiveProject
                            Dim targetProject As Object = Nothing
                            ' The host's active project is preferred. When there is none, the
                            ' active document's containing project is used. When a document is
                            ' open but its ProjectItem is not a ProjectItem, nothing is printed
                            ' and failed stays False.
                            targetProject = GetActiveProject()
                            If TypeOf targetProject Is EnvDTE.Project Then
                                OpenSolutionItems()
                                GetSessionState().Show()
                                GetDocumentSource().Refresh()
                                CodeExtractor.ResetState()
                                PrintProject(CType(targetProject, EnvDTE.Project))
                            ElseIf CodeExtractor.HostInstance.ActiveDocument Is Nothing Then
                                MsgBox(OutlinePrinter.DecodeString(1, Nothing, 2027931834), MsgBoxStyle.Exclamation)
                                failed = True
                            ElseIf TypeOf CodeExtractor.HostInstance.ActiveDocument.ProjectItem Is EnvDTE.ProjectItem Then
                                Try
                                    targetProject = CodeExtractor.HostInstance.ActiveDocument.ProjectItem.ContainingProject
                                    OpenSolutionItems()
                                    GetSessionState().Show()
                                    GetDocumentSource().Refresh()
                                    CodeExtractor.ResetState()
                                    PrintProject(CType(targetProject, EnvDTE.Project))
                                Catch ex As Exception
                                    MsgBox(PreviewPresenter.LookupString(1270822327, 0, ChrW(220)), MsgBoxStyle.Exclamation)
                                    failed = True
                                End Try
                            End If

                        Case CodeExtractor.CommandKind.TreeElements
                            ' This is the only case that uses the treeView and items arguments. It
                            ' skips the common preparation sequence.
                            PrintCodeElements(treeView, items)

                    End Select
                End If

                ' Runs after every case, including one that set failed.
                CodeExtractor.ResetState()
                Cursor.Current = Cursors.Default

                If Not failed Then
                    ' An index document is appended for every multi-item command unless Kind is
                    ' NoIndex, or Solution already added one for Kind Index. ProjectPage,
                    ' PreviewDocument and Selection never get one from this block.
                    If CodeExtractor.ConnectContext.CommandRouter.Kind <> CodeExtractor.ProjectKind.NoIndex Then
                        ' Or evaluates every operand, so Command is read once for each comparison.
                        If (CodeExtractor.ConnectContext.CommandRouter.Command = CodeExtractor.CommandKind.Solution AndAlso CodeExtractor.ConnectContext.CommandRouter.Kind <> CodeExtractor.ProjectKind.Index) Or
                           CodeExtractor.ConnectContext.CommandRouter.Command = CodeExtractor.CommandKind.SelectedProjects Or
                           CodeExtractor.ConnectContext.CommandRouter.Command = CodeExtractor.CommandKind.ActiveProject Or
                           CodeExtractor.ConnectContext.CommandRouter.Command = CodeExtractor.CommandKind.SelectedItems Or
                           CodeExtractor.ConnectContext.CommandRouter.Command = CodeExtractor.CommandKind.CodeElement Or
                           CodeExtractor.ConnectContext.CommandRouter.Command = CodeExtractor.CommandKind.FileCodeModel Or
                           CodeExtractor.ConnectContext.CommandRouter.Command = CodeExtractor.CommandKind.SelectedLines Or
                           CodeExtractor.ConnectContext.CommandRouter.Command = CodeExtractor.CommandKind.DocumentItem Or
                           CodeExtractor.ConnectContext.CommandRouter.Command = CodeExtractor.CommandKind.TreeElements Or
                           CodeExtractor.ConnectContext.CommandRouter.Command = CodeExtractor.CommandKind.ProjectItem Then

                            ' The index lists the entries gathered in _state.Context by the
                            ' commands that ran.
                            Dim indexDocument As S1PrintDocument = New S1PrintDocument(CodeExtractor.ConnectContext.DocumentSettings)
                            ApplyPrintSettings(indexDocument)
                            indexDocument.Body.Children.Add(_state.Context.BuildRenderArea(indexDocument))
                            GetSessionState().SetStatus(CodeTreeForm.ReadCachedText(2, 1926742479, "<"c))
                            PreviewForm.AddDocument(GetMultiDocument(), indexDocument, "u"c, 85)
                            GetSessionState().SetStatus(ResourceLookup.GetText(Nothing, Nothing, 1348464050, 6))
                        End If
                    End If

                    ' Cleared before rendering, so a cancel during collection does not by itself
                    ' stop the tree outline, report and generation steps.
                    CodeExtractor.IsCancelled = False
                    CodeExtractor.State = CodeExtractor.ItemState.Rendering
                    Cursor.Current = OutlineFormatter.GetHandCursor(416, 480)

                    ' The outline needs a render source, PrintTree set, no cancel and a command
                    ' other than the three single-document ones. It relies on the TreeDocument and
                    ' _mainRenderArea made at the start under the same PrintTree flag.
                    If _renderSource IsNot Nothing AndAlso
                       CodeExtractor.ConnectContext.CommandRouter.Command <> CodeExtractor.CommandKind.ProjectPage AndAlso
                       CodeExtractor.ConnectContext.CommandRouter.Command <> CodeExtractor.CommandKind.PreviewDocument AndAlso
                       CodeExtractor.ConnectContext.CommandRouter.Command <> CodeExtractor.CommandKind.Selection AndAlso
                       Not CodeExtractor.IsCancelled AndAlso
                       CodeExtractor.ConnectContext.CommandRouter.PrintTree Then

                        GetSessionState().BeginProgress(CodeExtractor.LogLevel.Normal, 0L, Tokenizer.ReadTableString(27, 8850207, Nothing, 2))
                        CodeExtractor.State = CodeExtractor.ItemState.Rendering
                        Dim builder As OutlineBuilder = New OutlineBuilder()
                        ' The outline fills _mainRenderArea from the shared Counters. The area is
                        ' attached to the tree document body only after it is filled, and that
                        ' document is then added to the multi-document.
                        builder.BuildOutline(_state.Counters, _mainRenderArea, GetDocumentSource())
                        _state.TreeDocument.Body.Children.Add(_mainRenderArea)
                        GetSessionState().SetStatus(CodeTreeForm.ReadCachedText(8, 1926742469, "P"c))
                        OptionHelpers.AddDocumentToPreview(GetMultiDocument(), _state.TreeDocument, 0, 224, ChrW(234))
                        GetSessionState().SetStatus(ResourceLookup.GetText(Nothing, Nothing, 1348464054, 2))
                        GetSessionState().EndProgress(CodeExtractor.LogLevel.Normal)
                    End If

                    If CodeExtractor.ConnectContext.SettingsPage.Enabled Then
                        ' The report fills the settings area created at the start. The area is
                        ' added to the settings document body, and that document joins the
                        ' multi-document last, after the content, the index and the outline.
                        Dim report As ReportPrinter = New ReportPrinter()
                        CodeExtractor.State = CodeExtractor.ItemState.Reporting
                        report.BuildReport(_state.SettingsDocument, _state.SettingsArea)
                        _state.SettingsDocument.Body.Children.Add(_state.SettingsArea)
                        GetSessionState().SetStatus(CodeTreeForm.ReadCachedText(0, 1926742477, "o"c))
                        OptionHelpers.AddDocumentToPreview(GetMultiDocument(), _state.SettingsDocument, 0, 228, ChrW(238))
                        GetSessionState().SetStatus(ResourceLookup.GetText(Nothing, Nothing, 1348464048, 4))
                    End If

                    GetSessionState().EndProgress(CodeExtractor.LogLevel.Normal)
                    ' The format receives hours, minutes, seconds and hundredths. VB's / returns a
                    ' Double, so 1 h 2 min 3 s 456 ms gives 1, 2, 3 and 45.6.
                    elapsed = watch.Elapsed
                    elapsedText = String.Format(StringDecryptor.LookupString(5, GetType(My.MyComputer), 272576920), elapsed.Hours, elapsed.Minutes, elapsed.Seconds, elapsed.Milliseconds / 10)

                    ' A new stopwatch times only the generation step, and elapsedText is
                    ' overwritten with that time.
                    watch = New Stopwatch()
                    watch.Start()
                    GetSessionState().BeginProgress(CodeExtractor.LogLevel.Normal, 0L, CodeTreeForm.ReadCachedText(2, 1926742721, "8"c))
                    ' Generate must come after every AddDocument call, because it lays out the
                    ' documents added so far.
                    GetMultiDocument().Generate()
                    GetSessionState().EndProgress(CodeExtractor.LogLevel.Normal)
                    elapsed = watch.Elapsed
                    elapsedText = String.Format(StringDecryptor.LookupString(6, GetType(CodeExtractor.ElapsedFormat), 272576923), elapsed.Hours, elapsed.Minutes, elapsed.Seconds, elapsed.Milliseconds / 10)
                End If

                ' Disposed and set to Nothing here, so the Finally's Nothing check skips a second
                ' Dispose on this path.
                GetSessionState().Dispose()
                SetSessionState(Nothing)

                If Not failed Then
                    If CodeExtractor.ActiveProject IsNot Nothing Then
                        ' The dialog is shown only for a successful run whose active project is a
                        ' test project and which raised no warnings.
                        If CodeExtractor.IsTestProject(CodeExtractor.ActiveProject) Then
                            If Not CodeExtractor.HasWarnings Then
                                Dim about As AboutDialog = New AboutDialog()
                                about.ShowDialog()
                                about.Dispose()
                                about = Nothing
                            End If
                        End If
                    End If

                    ' Or evaluates both comparisons. For Print and Export, the generated
                    ' multi-document and the configured zoom go to the preview control, which then
                    ' prints or saves. The form is disposed afterwards, so a successful Print or
                    ' Export leaves no open preview.
                    If CodeExtractor.PageSettings = CodeExtractor.PageLayout2.Print Or CodeExtractor.PageSettings = CodeExtractor.PageLayout2.Export Then
                        CodeExtractor.State = CodeExtractor.ItemState.Idle
                        CodeExtractor.IsCancelled = False
                        CodeExtractor.State = CodeExtractor.ItemState.Collecting
                        Cursor.Current = Cursors.Default
                        _previewControl.Document = GetMultiDocument()
                        _previewControl.ZoomMode = CodeExtractor.ConnectContext.Zoom.Mode
                        _previewControl.ZoomFactor = CodeExtractor.ConnectContext.Zoom.Factor

                        If CodeExtractor.PageSettings = CodeExtractor.PageLayout2.Print Then
                            Cursor.Current = Cursors.WaitCursor
                            ' Printing goes to the printer set in the configured print job. The
                            ' wait cursor is shown during the call.
                            _previewControl.Print(True, CodeExtractor.ConnectContext.PrintJob.Printer)
                            Cursor.Current = Cursors.Default
                            GetDocumentSource().Dispose()
                            SetDocumentSource(Nothing)
                        ElseIf CodeExtractor.PageSettings = CodeExtractor.PageLayout2.Export Then
                            Cursor.Current = Cursors.WaitCursor
                            ' When TryReset succeeds, the export name comes from a fixed lookup.
                            ' Otherwise it is the solution file name without its extension, so
                            ' App.sln gives App. With no solution, nothing is saved, but the form
                            ' is still disposed.
                            If CodeExtractor.HostInstance.Solution IsNot Nothing Then
                                If CodeExtractor.TryReset() Then
                                    _previewControl.ExportFileName = PreviewPresenter.LookupString(1270822422, 6, ":"c)
                                    _previewControl.Save(PreviewPresenter.LookupString(1270822424, 8, "-"c))
                                Else
                                    _previewControl.ExportFileName = Path.GetFileNameWithoutExtension(CodeExtractor.HostInstance.Solution.FullName)
                                    _previewControl.Save(Path.GetFileNameWithoutExtension(CodeExtractor.HostInstance.Solution.FullName))
                                End If
                            End If
                            Cursor.Current = Cursors.Default
                            GetDocumentSource().Dispose()
                            SetDocumentSource(Nothing)
                        End If
                    Else
                        ' Preview path: the form is shown non-modally and stays open. The Finally
                        ' keeps it, because context is not Print and failed is False.
                        GetDocumentSource().Text = ResourceLookup.GetText(Nothing, Nothing, 1348464577, 2)
                        GetDocumentSource().Show()
                        CodeExtractor.ResetState()
                        _previewControl.ShowDocument(GetMultiDocument())
                        GetDocumentSource().ShowInTaskbar = True
                    End If
                End If

                ' Cleared on a normal finish so the Finally cleanup runs.
                _state.IsBusy = False

            Catch ex As Exception

                ' IsBusy is cleared here, so the Finally cleanup runs and later calls are not
                ' refused at the busy check.
                CodeExtractor.ShowError(ex, errorText)
                _state.IsBusy = False

            Finally

                ' Cleanup runs only when IsBusy is False, which holds after a normal finish and
                ' after the early exits that clear it. A call refused by the busy check leaves
                ' IsBusy True, so it never tears down the objects of the command still running. An
                ' exception before the end of the Try clears IsBusy in the Catch, so this block
                ' runs.
                If Not _state.IsBusy Then

                    ' The session state can still exist here when an exception was raised before
                    ' its disposal at the end of the Try.
                    If GetSessionState() IsNot Nothing Then
                        GetSessionState().Dispose()
                        SetSessionState(Nothing)
                    End If

                    ' The form is closed for every Print context and every failed run. After a
                    ' successful Export it is already Nothing. After a successful Preview it stays
                    ' open for the user.
                    If context = CodeExtractor.ContextKind.Print Or failed Then
                        If GetDocumentSource() IsNot Nothing Then
                            GetDocumentSource().Close()
                            GetDocumentSource().Dispose()
                            SetDocumentSource(Nothing)
                        End If
                    End If

                    Cursor.Current = Cursors.Default

                    ' The render cache and the base folder are reset after every run that reaches
                    ' cleanup.
                    _renderCache.Clear()
                    CodeExtractor.BaseFolder = ResourceLookup.GetText(Nothing, Nothing, 1348464054, 2)

                    ' Shared flags return to their idle values, so the next run's busy and
                    ' TryReset checks start from the same point.
                    CodeExtractor.IsCancelled = False
                    CodeExtractor.State = CodeExtractor.ItemState.Idle
                    CodeExtractor.PageSettings = CodeExtractor.PageLayout2.None

                    ' The windows listed during the run are closed. A window whose document is
                    ' already saved closes without saving, and any other is saved as it closes.
                    For Each window As EnvDTE.Window In _selectedItems
                        If window IsNot Nothing Then
                            If window.Document.Saved Then
                                window.Close(EnvDTE.vsSaveChanges.vsSaveChangesNo)
                            Else
                                window.Close(EnvDTE.vsSaveChanges.vsSaveChangesYes)
                            End If
                        End If
                    Next

                End If
            End Try

        End Sub
#End Region

    End Class
End Namespace

' Decides whether the printer should flag warnings from the connection settings, then opens
' matching solution items and prepares the checkable tree. InitializeSettings normalizes the key,
' version and argument text, checks the version, and sets CodeExtractor.HasWarnings from the match
' status. OpenSolutionItems opens qualifying project items, collects their windows in
' _selectedItems, may rebuild _state.Counters, and then always calls BuildTreeNodes. Option
' Compare Text makes the = and <> string comparisons here case-insensitive.
Option Compare Text

Namespace PrintPreview
Partial Friend NotInheritable Class ProjectItemPrinter
    Implements IDisposable

#Region " Methods "
    Private Sub InitializeSettings()
        Dim version As String
        Dim arguments As String
        Dim key As String
        Dim status As CodeExtractor.ConnectStatus
        Dim result As CodeExtractor.ConnectStatus

        key = ResourceLookup.GetString(Nothing, Nothing, 1348464055, 3)
        version = ResourceLookup.GetString(Nothing, Nothing, 1348464051, 7)

        key = PageBuilder.NormalizeText(CodeExtractor.ConnectContext.ResourceKeys.Key, 68, 64)
        version = PageBuilder.NormalizeText(CodeExtractor.ConnectContext.ResourceKeys.Version, 432, 436)
        arguments = PageBuilder.NormalizeText(CodeExtractor.ConnectContext.ResourceKeys.Arguments, 386, 390)

        ' A nonzero comparison means the version differs from the looked-up value. Only then is
        ' the key and version pair checked.
        If PreviewPresenter.CompareStrings(version, ResourceLookup.GetString(Nothing, Nothing, 1348464052, 0), True, 281, 346) <> 0 Then
            result = CheckVersionMatch(key, version)

            ' Statuses other than Matched and Mismatched leave HasWarnings as it was.
            Select Case result
                Case CodeExtractor.ConnectStatus.Matched
                    ' Warnings are set when the host version matches any of the three patterns. Or
                    ' evaluates all three calls, with no short-circuit.
                    If TraceLogger2.MatchText(CodeExtractor.HostInstance.Version, ResourceLookup.GetString(Nothing, Nothing, 1348463798, 5), 796, 880) Or
                       TraceLogger2.MatchText(CodeExtractor.HostInstance.Version, TokenParser.DecodeCachedString(1, 667824233, Nothing), 410, 502) Or
                       TraceLogger2.MatchText(CodeExtractor.HostInstance.Version, ResourceLookup.GetString(Nothing, Nothing, 1348463628, 6), 401, 509) Then
                        CodeExtractor.HasWarnings = True
                    Else
                        CodeExtractor.HasWarnings = False
                    End If
                Case CodeExtractor.ConnectStatus.Mismatched
                    ' If the arguments equal the looked-up value, HasWarnings is left unchanged.
                    If arguments <> ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2) Then
                        If TryParseArguments(key, Trim(arguments), status) Then
                            CodeExtractor.HasWarnings = True
                        Else
                            CodeExtractor.HasWarnings = False
                        End If
                    End If
            End Select
        End If
    End Sub

    Private Sub SetCurrentName(ByRef name As String)
        _state.Text = name
    End Sub

    Private Sub OpenSolutionItems()
        Dim project As EnvDTE.Project
        Dim fileName As String
        Dim item As EnvDTE.ProjectItem
        Dim openedWindow As Object
        Dim tree As TreeView

        ' Only each project's top-level ProjectItems are visited, so nested items are never
        ' opened.
        For Each project In CodeExtractor.HostInstance.Solution.Projects
            If project.ProjectItems IsNot Nothing Then
                For Each item In project.ProjectItems
                    ' A failure on one item, such as reading FileNames, skips only that item.
                    Try
                        fileName = MainForm2.ConvertToString(item.FileNames(0), 934, 910)
                        If PreviewPresenter.CompareStrings(item.Kind, StringDecryptor.LookupString(0, GetType(My.MyApplication), 272577525), True, 687, 748) = 0 And
                           Not item.IsOpen(Tokenizer.ReadTableString(1, 8850003, Nothing, 7)) Then
                            ' BinarySearch needs CodeExtractor.ResourceNames to be sorted. A
                            ' non-negative index means the file name was found.
                            If Array.BinarySearch(CodeExtractor.ResourceNames, fileName) >= 0 Then
                                openedWindow = item.Open(PreviewPresenter.LookupString(1270822302, 2, "4"c))
                                _selectedItems.Add(openedWindow)
                            End If
                        End If
                    Catch ex As Exception
                    End Try
                Next
            End If
        Next

        ' The tree is rebuilt only when the router is enabled and either the dialog flag is set or
        ' no counters exist yet.
        If (CodeExtractor.ShowDialog OrElse _state.Counters Is Nothing) And CodeExtractor.ConnectContext.CommandRouter.IsEnabled Then
            tree = CodeExtractor.SolutionSource.BuildTree(CodeExtractor.HostInstance.Solution, True)
            ' The cast throws if BuildTree returns a TreeView that is not a CheckableTreeView.
            _state.Counters = CType(tree, CheckableTreeView)
        End If

        BuildTreeNodes()
    End Sub
#End Region
End Class
End Namespace

' Adds one Visual Studio project item to the code tree, routing it to one of several outcomes:
' skip it, add a gray container node and recurse into its children, hand a subproject to
' PopulateTreeNode, or add a file node. File nodes get an icon chosen by CodeExtractor's
' printable-kind checks or by code language, and with loadChildren set, their code elements are
' expanded through PopulateElementNodes. CodeExtractor.ProjectKindName is shared state: it is
' written for each non-skipped item and read later when picking the file node's icon. Option
' Compare Text makes every = comparison of strings here case-insensitive, including the Kind and
' language checks.
Option Compare Text

Imports System.IO
Imports EnvDTE

Namespace PrintPreview
    Partial Friend NotInheritable Class CodeTreeForm
        Inherits Form

        ''' <summary>
        ''' Builds the node or nodes for item under parentNode and recurses through AddProjectItems
        ''' or PopulateTreeNode. loadChildren is passed unchanged to every recursive call, so one
        ''' flag controls the depth of the whole subtree.
        ''' </summary>
        Private Sub AddProjectItemNodes(ByVal parentNode As TreeNode, ByVal project As Project, ByVal item As ProjectItem, ByVal loadChildren As Boolean)
            ' Passed to ShowError in both handlers. Only the code-file branch assigns it, so
            ' failures elsewhere are reported with its initial value.
            Dim errorContext As String = ""
            Try
                CodeExtractor.Logger.Log("", "", "")
                ' A single NodeTag is created per call and filled in place by whichever branch
                ' adds a node, so each call attaches at most one tag instance.
                Dim tag As New CodeExtractor.NodeTag
                ' Items with no files return before the status text changes and add nothing to the
                ' tree.
                If item Is Nothing Then
                    Exit Sub
                End If
                If item.FileCount = 0 Then
                    Exit Sub
                End If

                Dim itemText As String = ""
                Dim skipItem As Boolean = False
                InputBox.Text = "" & item.Name & ""
                ' These lookups act as a probe. If any of them throws for the item's project or
                ' file name, the item is logged and marked to be skipped.
                Try
                    Dim projectPath As String = CodeExtractor.GetProjectPath(item.ContainingProject)
                    Dim itemFileName As String = CodeExtractor.GetItemFileName(item)
                    Dim projectName As String = item.ContainingProject.Name
                Catch ex As Exception
                    CodeExtractor.Logger.Log(itemText & "" & ex.Message)
                    skipItem = True
                End Try

                ' If the first file path exists on disk as a file or a directory and matches a
                ' configured pattern, the item is excluded. Any exception here is swallowed and
                ' leaves the item included.
                If Not skipItem And item.FileCount > 0 Then
                    Try
                        itemText = item.FileNames(0)
                        Dim fileInfo As New FileInfo(itemText)
                        Dim directoryInfo As New DirectoryInfo(itemText)
                        If fileInfo.Exists Or directoryInfo.Exists Then
                            Dim pattern As String = ""
                            If CodeExtractor.MatchesAnyPattern(itemText, pattern) Then
                                CodeExtractor.Logger.Log(itemText & "" & pattern)
                                skipItem = True
                            End If
                        End If
                    Catch ex As Exception
                    End Try
                End If

                ' A skipped item only updates the status text and clears CodeExtractor's state, so
                ' it adds no nodes.
                If skipItem Then
                    InputBox.Text = String.Format("", item.Name)
                    CodeExtractor.ResetState()
                Else
                    ' Recorded before any node is built, because the code-file branch picks its
                    ' icon from this value rather than from the item's FileCodeModel.
                    CodeExtractor.ProjectKindName = CodeExtractor.GetItemLanguage(item)
                    Try
                        Dim fileName As String = item.FileNames(0).ToString
                        ' Opens a matching item that is not yet open so its contents become
                        ' available. Array.BinarySearch requires ResourceNames to be sorted and
                        ' uses the default comparer, not Option Compare Text. Any failure here is
                        ' ignored and processing continues.
                        If item.Kind = "" And Not item.IsOpen("") Then
                            If Array.BinarySearch(CodeExtractor.ResourceNames, fileName) >= 0 Then
                                Dim itemWindow As Window = item.Open("")
                            End If
                        End If
                    Catch ex As Exception
                    End Try

                    ' Non-code items become container nodes when they have child items. Otherwise
                    ' they are treated as a subproject if one is present.
                    If Not CodeExtractor.IsCodeFile(item) Then
                        CodeExtractor.Logger.Log("" & item.Name)
                        If item.ProjectItems IsNot Nothing Then
                            Try
                                CodeExtractor.Logger.Log("")
                                ' Exit Try leaves the block before any node is added, so an item
                                ' with this ending is dropped together with all of its children.
                                If item.FileNames(0).ToLower.EndsWith("") Then
                                    Exit Try
                                End If
                                Dim directoryInfo As New DirectoryInfo(item.FileNames(0))
                                ' The node is added before its tag and icon are set. If a later
                                ' step in this block throws, the gray node stays in the tree
                                ' without children, because the handler below only logs.
                                Dim node As TreeNode = treeView.AddNode(parentNode.Nodes, item.Name, 0, TreeLoadMode.Checked)
                                node.ForeColor = Color.Gray
                                ' An item whose path is a real directory always gets the paired
                                ' folder images: 10 when selected, 11 otherwise.
                                If directoryInfo.Exists Then
                                    CodeExtractor.Logger.Log(String.Format("", directoryInfo.FullName))
                                    tag.Name = item.Name
                                    tag.Kind = vsCMElement.vsCMElementOther
                                    tag.KindName = CodeExtractor.GetKindName(item.Kind)
                                    tag.Value = item
                                    tag.IsSelected = True
                                    tag.Key = CodeExtractor.GetItemDisplayName(item)
                                    tag.Tag = Nothing
                                    node.Tag = tag
                                    node.SelectedImageIndex = 10
                                    node.ImageIndex = 11
                                Else
                                    CodeExtractor.Logger.Log(String.Format("", item.Name))
                                    tag.Name = item.Name
                                    tag.Kind = vsCMElement.vsCMElementOther
                                    tag.KindName = CodeExtractor.GetKindName(item.Kind)
                                    tag.Value = item
                                    tag.Key = CodeExtractor.GetItemDisplayName(item)
                                    tag.IsSelected = True
                                    tag.Tag = Nothing
                                    node.Tag = tag
                                    ' The first matching test sets the icon. Reading
                                    ' FileCodeModel.Language throws when the item has no code
                                    ' model, and that jumps to the handler and skips the recursion
                                    ' at the end of this block.
                                    If item.FileNames(0).ToLower.EndsWith("") Or item.FileNames(0).ToLower.EndsWith("") Then
                                        node.ImageIndex = 13
                                        node.SelectedImageIndex = 13
                                    ElseIf item.Kind = "" Or item.Kind = "" Or item.Kind = "" Or item.Kind = "" Then
                                        node.SelectedImageIndex = 10
                                        node.ImageIndex = 11
                                    ElseIf item.FileCodeModel.Language = CodeExtractor.VbKindId Then
                                        node.ImageIndex = 12
                                        node.SelectedImageIndex = 12
                                    ElseIf item.FileCodeModel.Language = CodeExtractor.CsKindId Then
                                        node.ImageIndex = 1
                                        node.SelectedImageIndex = 1
                                    ElseIf item.FileCodeModel.Language = CodeExtractor.WebKindId Then
                                        node.ImageIndex = 17
                                        node.SelectedImageIndex = 17
                                    Else
                                        node.ImageIndex = 1
                                        node.SelectedImageIndex = 1
                                    End If
                                End If
                                CodeExtractor.Logger.Log(String.Format(""))
                                ' The children of a container are placed under its own node, one
                                ' level deeper.
                                AddProjectItems(node, project, item.ProjectItems, loadChildren)
                            Catch ex As Exception
                                CodeExtractor.Logger.Log(String.Format("", item.Name))
                            End Try
                        ElseIf item.SubProject IsNot Nothing Then
                            Try
                                If item.SubProject IsNot Nothing Then
                                    CodeExtractor.Logger.Log(String.Format("", item.Name))
                                    ' A subproject's contents are attached directly to parentNode,
                                    ' without an extra node for this item.
                                    PopulateTreeNode(parentNode, item.SubProject, loadChildren)
                                End If
                            Catch ex As Exception
                            End Try
                        End If
                    Else
                        CodeExtractor.Logger.Log(String.Format("", item.Name))
                        ' The item is skipped only when the command router is disabled and its
                        ' name has this ending. If either condition is false, it is processed.
                        If Not (Not CodeExtractor.ConnectContext.CommandRouter.Enabled And item.Name.ToLower.EndsWith("")) Then
                            Try
                                errorContext = String.Format("", item.Name)
                                ' These checks run in order, and the first match decides the icon:
                                ' 19 for CanPrintItem, 14 for PrintItemText, 20 for IsFormItem.
                                ' All three add a gray node with no code-element children.
                                If CodeExtractor.CanPrintItem(item) Then
                                    Dim node As TreeNode = treeView.AddNode(parentNode.Nodes, item.Name, 0, TreeLoadMode.Checked)
                                    node.ForeColor = Color.Gray
                                    tag.Name = item.Name
                                    tag.Kind = vsCMElement.vsCMElementOther
                                    tag.KindName = ""
                                    tag.Value = item
                                    tag.IsSelected = True
                                    tag.Key = CodeExtractor.GetItemDisplayName(item)
                                    tag.Tag = Nothing
                                    node.Tag = tag
                                    node.ImageIndex = 19
                                    node.SelectedImageIndex = 19
                                ElseIf CodeExtractor.PrintItemText(item) Then
                                    Dim node As TreeNode = treeView.AddNode(parentNode.Nodes, item.Name, 0, TreeLoadMode.Checked)
                                    node.ForeColor = Color.Gray
                                    tag.Name = item.Name
                                    tag.Kind = vsCMElement.vsCMElementOther
                                    tag.KindName = ""
                                    tag.Value = item
                                    tag.IsSelected = True
                                    tag.Key = CodeExtractor.GetItemDisplayName(item)
                                    tag.Tag = Nothing
                                    node.Tag = tag
                                    node.ImageIndex = 14
                                    node.SelectedImageIndex = 14
                                ElseIf CodeExtractor.IsFormItem(item) Then
                                    Dim node As TreeNode = treeView.AddNode(parentNode.Nodes, item.Name, 0, TreeLoadMode.Checked)
                                    node.ForeColor = Color.Gray
                                    tag.Name = item.Name
                                    tag.Kind = vsCMElement.vsCMElementOther
                                    tag.KindName = ""
                                    tag.Value = item
                                    tag.IsSelected = True
                                    tag.Key = CodeExtractor.GetItemDisplayName(item)
                                    tag.Tag = Nothing
                                    node.Tag = tag
                                    node.ImageIndex = 20
                                    node.SelectedImageIndex = 20
                                Else
                                    ' Held as Object so that a failed FileCodeModel read leaves
                                    ' Nothing. TypeOf Nothing Is CodeElements is False, so such an
                                    ' item, like one with zero elements, gets no node at all.
                                    Dim codeElements As Object = Nothing
                                    Try
                                        codeElements = item.FileCodeModel.CodeElements
                                    Catch ex As Exception
                                    End Try
                                    If TypeOf codeElements Is CodeElements Then
                                        If DirectCast(codeElements, CodeElements).Count > 0 Then
                                            Dim firstLine As Long = GetFirstCodeLine(item)
                                            Dim node As TreeNode = treeView.AddNode(parentNode.Nodes, item.Name, 0, TreeLoadMode.Checked)
                                            ' Blue marks a file whose code elements were found,
                                            ' which separates it from the gray non-code and
                                            ' special-kind nodes.
                                            node.ForeColor = Color.Blue
                                            tag.Name = item.Name
                                            tag.Kind = vsCMElement.vsCMElementOther
                                            tag.KindName = ""
                                            tag.Value = item
                                            tag.IsSelected = True
                                            tag.Key = CodeExtractor.GetItemDisplayName(item)
                                            tag.Tag = Nothing
                                            node.Tag = tag
                                            ' Same mapping as the container branch, with one extra
                                            ' case: a C++ kind id gives image 22. Any kind that is
                                            ' not listed falls back to image 1.
                                            If CodeExtractor.ProjectKindName = CodeExtractor.VbKindId Then
                                                node.ImageIndex = 12
                                                node.SelectedImageIndex = 12
                                            ElseIf CodeExtractor.ProjectKindName = CodeExtractor.CsKindId Then
                                                node.ImageIndex = 1
                                                node.SelectedImageIndex = 1
                                            ElseIf CodeExtractor.ProjectKindName = CodeExtractor.WebKindId Then
                                                node.ImageIndex = 17
                                                node.SelectedImageIndex = 17
                                            ElseIf CodeExtractor.ProjectKindName = CodeExtractor.CppKindId Then
                                                node.ImageIndex = 22
                                                node.SelectedImageIndex = 22
                                            Else
                                                node.ImageIndex = 1
                                                node.SelectedImageIndex = 1
                                            End If
                                            ' With loadChildren False, the code node is added
                                            ' without any child nodes.
                                            If loadChildren Then
                                                If firstLine <> 0 Then
                                                    ' The empty-text child appears only when
                                                    ' GetFirstCodeLine returned a nonzero line. Its Tag
                                                    ' points to the same NodeTag as node, so the
                                                    ' KindName assigned here is also what node.Tag
                                                    ' shows.
                                                    Dim childNode As TreeNode = node.Nodes.Add("")
                                                    tag.Name = item.Name
                                                    tag.Kind = vsCMElement.vsCMElementOther
                                                    tag.KindName = CodeExtractor.GetKindName(item.Kind)
                                                    tag.Value = item
                                                    tag.IsSelected = True
                                                    tag.Key = CodeExtractor.GetItemDisplayName(item)
                                                    tag.Tag = Nothing
                                                    childNode.Tag = tag
                                                    childNode.ImageIndex = 9
                                                    childNode.SelectedImageIndex = 9
                                                End If
                                                Try
                                                    ' Each top-level code element is handed to
                                                    ' PopulateElementNodes under node. If one throws, a
                                                    ' message box is shown, the remaining elements are
                                                    ' not visited, and execution continues at the
                                                    ' child-item step below.
                                                    For Each element As CodeElement In DirectCast(codeElements, CodeElements)
                                                        PopulateElementNodes(node, project, item, element)
                                                    Next
                                                Catch ex As Exception
                                                    MsgBox(ex.Message)
                                                End Try
                                            End If
                                        End If
                                    End If
                                End If
                                ' Unlike the container branch, the nested items of a code file are
                                ' added under parentNode, so they appear as siblings of the file
                                ' node.
                                If item.ProjectItems IsNot Nothing Then
                                    AddProjectItems(parentNode, project, item.ProjectItems, loadChildren)
                                End If
                            Catch ex As Exception
                                ' Failures in the code-file branch report the item context stored
                                ' in errorContext.
                                CodeExtractor.ShowError(ex, errorContext)
                            End Try
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Catches anything thrown outside the inner handlers, such as a failure in the
                ' early checks or the status update.
                CodeExtractor.ShowError(ex, errorContext)
            End Try
        End Sub
    End Class
End Namespace

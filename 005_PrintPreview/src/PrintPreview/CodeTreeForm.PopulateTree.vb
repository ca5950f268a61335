' Fills a project tree from the Visual Studio automation model, clears per-node print state, and
' lets the form be dragged by its logo, panel and title. AddProjects and AddProjectItems each copy
' a 1-based DTE collection into a SortedList keyed by name. They then pass the entries in name
' order to PopulateTreeNode or AddProjectItemNodes and expand the parent node. PopulateTree resets
' the Anchor and IsPrinted values of the first root node's whole subtree. Failures are reported
' through CodeExtractor.ShowError instead of being thrown.
Imports Microsoft.VisualStudio.CommandBars
Imports EnvDTE80
Imports System.Resources
Imports System.Runtime.InteropServices

Namespace PrintPreview
Partial Friend NotInheritable Class CodeTreeForm
    Inherits System.Windows.Forms.Form

    Private Sub AddProjectItems(ByVal projectTreeNode As System.Windows.Forms.TreeNode, ByVal currentProject As EnvDTE.Project, ByVal projectItems As EnvDTE.ProjectItems, ByVal showNoneItems As Boolean)
        Try
            CodeExtractor.Logger.Log("CodeTreeForm", "AddProjectItems", "Enter")
            If Not projectItems Is Nothing Then
                ' Items are keyed by name, so reading by index gives sorted order; for example,
                ' items named Form1.vb and App.config come out with App.config first.
                Dim nk As New SortedList

                For i As Int32 = 1 To projectItems.Count
                    Dim projectItem As EnvDTE.ProjectItem = projectItems.Item(i)
                    If Not projectItem Is Nothing Then
                        Try
                            Dim name As String = projectItem.Name
                            ' A duplicate name makes Add throw, and the empty catch drops that
                            ' item. The first item with that name is kept and the loop goes on.
                            nk.Add(name, projectItem)
                        Catch ex As Exception
                        End Try
                    End If
                Next
                For i As Int32 = 0 To nk.Count - 1
                    Dim nodeProjectItem As EnvDTE.ProjectItem = CType(nk.GetByIndex(i), EnvDTE.ProjectItem)

                    ' Items whose Collection is not this same collection object are skipped, so
                    ' only direct members of projectItems get nodes at this level.
                    If nodeProjectItem.Collection Is projectItems Then
                        Me.AddProjectItemNodes(projectTreeNode, currentProject, nodeProjectItem, showNoneItems)
                        projectTreeNode.Expand()
                    End If
                Next
            End If
        Catch ex As Exception
            CodeExtractor.ShowError(ex, "AddProjectItems")
        End Try
    End Sub

    Private Sub AddProjects(ByVal projectTreeNode As System.Windows.Forms.TreeNode, ByVal currentProjects As EnvDTE.Projects, ByVal showNoneItems As Boolean)

        Try
            CodeExtractor.Logger.Log("CodeTreeForm", "AddProjects", "Enter")

            If currentProjects.Count > 0 Then
                Dim nk As New SortedList

                For i As Int32 = 1 To currentProjects.Count
                    Dim currentProject As EnvDTE.Project = currentProjects.Item(i)
                    If Not currentProject Is Nothing Then
                        ' This Add has no inner Try, so a duplicate project name jumps to the
                        ' outer catch before the second loop runs, and no project nodes are added.
                        nk.Add(currentProject.Name, currentProject)
                    End If
                Next

                For i As Int32 = 0 To nk.Count - 1
                    Dim currentProject As EnvDTE.Project = CType(nk.GetByIndex(i), EnvDTE.Project)
                    If Not currentProject Is Nothing Then

                        PopulateTreeNode(projectTreeNode, currentProject, showNoneItems)

                    End If
                    projectTreeNode.Expand()
                Next
            End If
        Catch ex As Exception
            CodeExtractor.ShowError(ex, "AddProjects")
        End Try
    End Sub

    Private Sub HandleNonClientMouseDown(ByVal sender As System.Windows.Forms.Control, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            ' Mouse capture is released before the built message is passed straight to DefWndProc,
            ' which bypasses any WndProc override on this form.
            sender.Capture = False
            Dim wm As Message = Message.Create(Handle, &HA1, New IntPtr(2), IntPtr.Zero)
            DefWndProc(wm)
        End If
    End Sub

    Private Sub HandleMouseEvent(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LogoBox.MouseDown, ContentPanel.MouseDown, TitleLabel.MouseDown
        ' All three controls route through LogoBox, so LogoBox's capture is released whichever
        ' control raised the event.
        HandleNonClientMouseDown(LogoBox, e)
    End Sub

    Private Sub ResetNodeData(ByVal node As System.Windows.Forms.TreeNode)
        Try
            CodeExtractor.Logger.Log("CodeTreeForm", "ResetNodeData", "Enter")
            Dim tag As CodeExtractor.NodeTag = CType(node.Tag, CodeExtractor.NodeTag)
            tag.Anchor = Nothing
            tag.IsPrinted = False
            ' Writing the tag back matters if NodeTag is a structure, because CType would then
            ' have returned a copy.
            node.Tag = tag

            For Each childNode As System.Windows.Forms.TreeNode In node.Nodes
                ' Each recursive call has its own Try, so a failure in one subtree is reported and
                ' its sibling nodes are still reset.
                Me.ResetNodeData(childNode)
            Next
        Catch ex As Exception
            CodeExtractor.ShowError(ex, "ResetNodeData")
        End Try
    End Sub

    Private Sub PopulateTree()
        Try
            CodeExtractor.Logger.Log("CodeTreeForm", "PopulateTree", "Enter")
            If treeView IsNot Nothing Then
                ' An empty tree is left alone; only the first root and its descendants are reset,
                ' and any other root nodes keep their state.
                If treeView.Nodes.Count > 0 Then
                    Dim rootNode As System.Windows.Forms.TreeNode = treeView.Nodes.Item(0)
                    Dim tag As CodeExtractor.NodeTag = CType(rootNode.Tag, CodeExtractor.NodeTag)
                    tag.Anchor = Nothing
                    rootNode.Tag = tag
                    Me.ResetNodeData(rootNode)
                End If
            End If
        Catch ex As Exception
            CodeExtractor.ShowError(ex, "PopulateTree")
        End Try
    End Sub
End Class
End Namespace

' Adds a tree node for a Visual Studio automation project under a given node, attaches a
' CodeExtractor.NodeTag describing it, picks its icons from the project's kind, then calls
' AddProjectItems to fill in the node's children. Any exception is caught and passed to
' CodeExtractor.ShowError with a message loaded before the work starts. Option Compare Text makes
' the Kind string comparisons below case-insensitive.
Option Compare Text

Imports EnvDTE80
Imports EnvDTE

Namespace PrintPreview
    Partial Friend NotInheritable Class CodeTreeForm
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' ChooseFolder is not used here; it is only passed on unchanged to AddProjectItems.
        ''' </summary>
        Private Sub PopulateTreeNode(ByVal tn As TreeNode, ByVal myProject As EnvDTE.Project, ByVal ChooseFolder As Boolean)

            ' Loaded outside the Try so the Catch block still has it when the failure happens on
            ' the first step.
            Dim context As IEnumerable = ResourceLoader.LoadString(Nothing, Nothing, 1348464049, 5)
            Try
                CodeExtractor.Logger.Log(SourceCodeRenderer.LookupString(1345249347, 8L, 6), Tokenizer.ReadTableString(19, 8853943, Nothing, 4), ResourceLoader.LoadString(Nothing, Nothing, 1348464049, 5))
                Me.InputBox.Text = Tokenizer.ReadTableString(9, 8853888, Nothing, 1) & myProject.Name

                Dim nodoProject As TreeNode = treeView.AddNode(tn.Nodes, myProject.Name, 0, TreeNodeKind.Project)

                Dim tag As New CodeExtractor.NodeTag()
                tag.Name = myProject.Name
                tag.Kind = EnvDTE.vsCMElement.vsCMElementOther
                tag.IsSelected = True
                ' Key comes from CodeExtractor.GetProjectUniqueName rather than from the display
                ' name used for tag.Name.
                tag.Key = CodeExtractor.GetProjectUniqueName(myProject)
                ' KindName takes one of two looked-up strings, depending on whether Kind equals a
                ' looked-up value.
                If myProject.Kind = SourceCodeRenderer.LookupString(1345251519, 15L, 3) Then
                    tag.KindName = StringDecryptor.LookupString(7, GetType(GenericHelpers), 272577981)
                Else
                    tag.KindName = ResourceLoader.LoadString(Nothing, Nothing, 1348468169, 0)
                End If
                tag.Value = myProject
                ' Value holds the project itself; no element list hangs on a project node.
                tag.Tag = Nothing
                nodoProject.Tag = tag

                ' The checks run in order and the first match wins, so a project matching both the
                ' web and test checks gets icon 15. Only the first branch uses a different
                ' selected icon (23, then 16 when selected); model, test and setup projects all
                ' share 16, and any other project gets 5.
                If myProject.Kind = SourceCodeRenderer.LookupString(1345251512, 15L, 4) Then
                    nodoProject.ImageIndex = 23
                    nodoProject.SelectedImageIndex = 16
                ElseIf CodeExtractor.IsWebProject(myProject) Then
                    nodoProject.ImageIndex = 15
                    nodoProject.SelectedImageIndex = 15
                ElseIf CodeExtractor.IsModelProject(myProject) Then
                    nodoProject.ImageIndex = 16
                    nodoProject.SelectedImageIndex = 16
                ElseIf CodeExtractor.IsTestProject(myProject) Then
                    nodoProject.ImageIndex = 16
                    nodoProject.SelectedImageIndex = 16
                ElseIf CodeExtractor.IsSetupProject(myProject) Then
                    nodoProject.ImageIndex = 16
                    nodoProject.SelectedImageIndex = 16
                Else
                    nodoProject.ImageIndex = 5
                    nodoProject.SelectedImageIndex = 5
                End If

                ' Children are added only after the project node's tag and icons are set.
                AddProjectItems(nodoProject, myProject, myProject.ProjectItems, ChooseFolder)

            Catch ex As Exception
                CodeExtractor.ShowError(ex, TryCast(context, String))
            End Try

        End Sub

    End Class
End Namespace

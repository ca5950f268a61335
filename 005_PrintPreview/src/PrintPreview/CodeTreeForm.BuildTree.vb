' Builds a checkable tree of the host IDE's open solution, with a root node for the solution and
' child nodes for its projects and code elements. BuildTree shows the form and resets the
' extractor state. It clears and refills the tree between BeginUpdate and EndUpdate, then hides
' the form and returns the tree control, which the form keeps in a field until DisposeTree
' releases it. AddCodeElementNodes finds the earliest function or property in a code type and adds
' a declarations child node depending on where that member starts. Each method passes a context
' string, updated as its work proceeds, to CodeExtractor.ShowError when an exception escapes.
Option Strict Off
Option Explicit On
Imports EnvDTE
Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms
Namespace PrintPreview
Partial Friend Class CodeTreeForm
	Inherits System.Windows.Forms.Form
	Private statusLabel As Label
	''' <summary>
	''' Returns the smallest start line among the top-level classes and namespaces in the item's
	''' code model, or 0 when the item is not a code file or none is found. Exceptions raised while
	''' reading the code model are swallowed, so the lowest line found before the failure is still
	''' returned.
	''' </summary>
	Private Function GetFirstCodeLine(ByVal item As EnvDTE.ProjectItem) As Long
		Dim context As String = ResourceLookup.GetString(Nothing, Nothing, 1348464051, 7)
		Try
			CodeExtractor.Logger.Write(SourceCodeRenderer.LookupString(1345249347, 4L, 6), OutlinePrinter.DecodeString(3, Nothing, 2027936745), ResourceLookup.GetString(Nothing, Nothing, 1348464050, 6))
			Dim firstLine As Long = 999999
			Try
				If CodeExtractor.IsCodeFile(item) Then
					Dim elements As Object = item.FileCodeModel.CodeElements
					If TypeOf elements Is CodeElements Then
						If (CType(elements, CodeElements).Count > 0) Then
							Try
								For Each element As CodeElement In CType(elements, CodeElements)
									If TypeOf element Is CodeClass Or TypeOf element Is CodeNamespace Then
										' Elements with no start point are skipped rather than
										' ending the scan.
										If element.StartPoint Is Nothing Then Continue For
										If firstLine > element.StartPoint.Line Then firstLine = CType(element, CodeElement).StartPoint.Line
									End If
								Next element
							Catch ex As Exception
							End Try
						End If
					End If
				End If
			Catch ex As Exception
			End Try
			If firstLine = 999999 Then
				Return 0
			Else
				Return firstLine
			End If
		Catch ex As Exception
			' After the error is reported, the function ends without a Return and so yields 0.
			CodeExtractor.ShowError(ex, context)
		End Try
	End Function
	Friend Function BuildTree(ByVal solution As EnvDTE.Solution, ByVal showAll As Boolean) As CheckableTreeView

        Dim context As String
        Dim solutionName As String
        Dim fileName As String
        Dim position As Integer
        Dim rootNode As TreeNode
        Dim rootTag As CodeExtractor.NodeTag
        '*******************************************************************************************
        'Purpose:  Display the code elements list
        '*******************************************************************************************
        context = ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2)
        solutionName = ResourceLookup.GetString(Nothing, Nothing, 1348464055, 3)
        rootTag = New CodeExtractor.NodeTag()
        ' The form stays visible while the tree is built and is hidden again before returning.
        Me.Show()
        CodeExtractor.ResetState()
        CodeExtractor.IsCancelled = False
        ' The tree control is created once and reused by later calls until the form's Disposed
        ' handler clears it.
        If treeView Is Nothing Then
            treeView = New CheckableTreeView(Me.ThumbList)
            treeView.ImageList = Me.IconList
        End If
        Me.TitleLabel.Text = SourceCodeRenderer.LookupString(1345256925, 9L, 3)
        ' Show the Trees before updating
        Me.PopulateTree()

        Try
            CodeExtractor.Logger.Write(SourceCodeRenderer.LookupString(1345249347, 6L, 6), ReadCachedText(2, 1926746671, "Ì"c), ResourceLookup.GetString(Nothing, Nothing, 1348464055, 3))

            With treeView
                ' Painting is suspended during the rebuild; the Catch block also calls EndUpdate
                ' so the control is not left frozen after an error.
                .BeginUpdate()
                .Nodes.Clear()

                Me.InputBox.Text = PreviewPresenter.LookupString(1270817569, 5, "Þ"c) & solution.FullName

                ' When TryReset succeeds, the root label comes from a looked-up string instead of
                ' the solution's path.
                If CodeExtractor.TryReset() Then
                    solutionName = PreviewPresenter.LookupString(1270822424, 8, "ä"c)
                Else
                    solutionName = solution.FullName
                End If

                ' The label keeps the text after the last separator, cut before a second marker;
                ' if the separator is absent, the whole name is used.
                position = solutionName.LastIndexOf(OutlinePrinter.DecodeString(5, Nothing, 2027932057))
                If position <> -1 Then
                    fileName = solutionName.Substring(position + 1)
                    solutionName = CodeExtractor.ExtractBefore(fileName, ReadCachedText(6, 1926742155, "¬"c))
                End If

                ' Add a root node
                rootNode = treeView.AddNode(.Nodes, solutionName, 10, TreeLoadMode.Checked)

                rootTag.Name = solutionName
                rootTag.Kind = vsCMElement.vsCMElementOther
                rootTag.KindName = ResourceLookup.GetString(Nothing, Nothing, 1348468097, 2)
                rootTag.Value = solution
                ' The root's key is the solution path, while Value keeps the solution object
                ' itself.
                rootTag.Key = CodeExtractor.GetSolutionPath(solution)
                rootTag.IsSelected = True
                rootTag.Tag = Nothing
                rootNode.Tag = rootTag

                ' Load the code elements for the project and expand it
                Me.AddProjects(rootNode, CodeExtractor.HostInstance.Solution.Projects, showAll)
                ' Only the root is expanded, so project nodes show but stay collapsed.
                rootNode.Expand()

                'Update the treeview control
                .EndUpdate()
                .Update()
                .Visible = True
            End With

        Catch ex As Exception

            ' Mirrors the normal EndUpdate and Update so the tree repaints even when loading fails
            ' partway.
            treeView.EndUpdate()
            treeView.Update()
            CodeExtractor.ShowError(ex, context)
        End Try

        Me.Hide()

        ' Clears the extractor's dialog flag before handing back the same tree instance the form
        ' keeps.
        CodeExtractor.ShowDialog = False
        Return treeView

    End Function
	''' <summary>
	''' The tree of the host's open solution down to its code elements, as the print commands use it.
	''' </summary>
	Friend Function BuildTree() As CheckableTreeView
		Return BuildTree(CodeExtractor.HostInstance.Solution, True)
	End Function
	''' <summary>
	''' Runs when the form is disposed; it releases the tree and clears the field, so a later
	''' BuildTree would create a new control.
	''' </summary>
	Private Sub DisposeTree(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Disposed
		If treeView Is Nothing Then Return
		treeView.Dispose()
		treeView = Nothing
	End Sub
	Private Sub OnFormLoad(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        CodeExtractor.Messages.DisplayMessage(CodeExtractor.ActionKind.SelectElements, Me, True)
	End Sub
	''' <summary>
	''' For a code type, finds the earliest start line among its functions and properties. Depending
	''' on how that line relates to the type's own start, it may add a declarations node under a
	''' class or namespace parent. Calls for anything other than a code type return at once.
	''' </summary>
	Private Sub AddCodeElementNodes(ByVal parentNode As TreeNode, ByVal project As Project, ByVal item As ProjectItem, ByVal element As CodeElement)

        Dim context As String = ResourceLookup.GetString(Nothing, Nothing, 1348464049, 5)

        Try

            CodeExtractor.Logger.Write(SourceCodeRenderer.LookupString(1345249357, 14L, 8), ReadCachedText(6, 1926746648, ChrW(132)), ResourceLookup.GetString(Nothing, Nothing, 1348464060, 8))

            ' If called with a code type, expand the code elements inside it.
            If Not element.IsCodeType Then Exit Sub

            Dim codeType As CodeType = CType(element, CodeType)
            ' 999999 marks that no function or property has been seen yet.
            Dim firstLine As Integer = 999999
            Dim elementTag As CodeExtractor.NodeTag = New CodeExtractor.NodeTag()

            If Not element.IsCodeType Then Exit Sub

            context = SourceCodeRenderer.LookupString(1345256802, 2L, 3) & element.FullName

            Dim hasStartPoint As Boolean
            Dim startPoint As Object
            ' Reading StartPoint can throw for some elements; a throw is treated the same as a
            ' missing start point and the method returns.
            Try
                hasStartPoint = True
                startPoint = element.StartPoint
            Catch ex As Exception
                hasStartPoint = False
            End Try

            If Not hasStartPoint Then Exit Sub
            If element.StartPoint Is Nothing Then Exit Sub

            context = ReadCachedText(7, 1926746636, "È"c) & element.FullName & ResourceLookup.GetString(Nothing, Nothing, 1348468211, 5) & element.ProjectItem.Name & OutlinePrinter.DecodeString(1, Nothing, 2027932111)
            Dim startLine As Integer = element.StartPoint.Line

            ' Loop thru all the elements
            For Each member As CodeElement In codeType.Members

                ' Only functions and properties move firstLine; other member kinds are passed
                ' over.
                If member.Kind = vsCMElement.vsCMElementFunction Then

                    Dim func As CodeFunction = CType(member, CodeFunction)

                    context = OutlinePrinter.DecodeString(2, Nothing, 2027936643) & member.FullName & ResourceLookup.GetString(Nothing, Nothing, 1348468214, 0) & element.ProjectItem.Name & OutlinePrinter.DecodeString(6, Nothing, 2027932104)

                    If firstLine > member.StartPoint.Line Then
                        context = ReadCachedText(5, 1926747104, "»"c) & element.FullName & ResourceLookup.GetString(Nothing, Nothing, 1348468212, 2) & element.ProjectItem.Name & OutlinePrinter.DecodeString(3, Nothing, 2027932109)
                        firstLine = member.StartPoint.Line
                    End If

                ElseIf member.Kind = vsCMElement.vsCMElementProperty Then

                    Dim prop As CodeProperty = CType(member, CodeProperty)

                    context = ResourceLookup.GetString(Nothing, Nothing, 1348468223, 1) & element.FullName & PreviewPresenter.LookupString(1270817612, 4, "G"c) & firstLine.ToString() & ResourceLookup.GetString(Nothing, Nothing, 1348468208, 6) & element.ProjectItem.Name & OutlinePrinter.DecodeString(8, Nothing, 2027932102)

                    If CType(member, CodeElement).StartPoint.Line < firstLine Then
                        context = OutlinePrinter.DecodeString(1, Nothing, 2027936327) & element.FullName & ResourceLookup.GetString(Nothing, Nothing, 1348468210, 4) & element.ProjectItem.Name & OutlinePrinter.DecodeString(2, Nothing, 2027932108)
                        firstLine = CType(member, CodeElement).StartPoint.Line
                    End If

                End If

            Next member

            If firstLine <> 999999 Then
                startLine += 1
                firstLine -= 1
                If firstLine = startLine Then Exit Sub
            End If

            ' The node is added only when the parent's NodeTag holds a class or namespace; the
            ' parent's Tag must be a NodeTag for this cast to succeed.
            If TypeOf CType(parentNode.Tag, CodeExtractor.NodeTag).Value Is CodeClass Or TypeOf CType(parentNode.Tag, CodeExtractor.NodeTag).Value Is CodeNamespace Then

                ' The element is stored as this node's Tag for now; it is replaced by the NodeTag
                ' below, and the image index is changed to 9.
                Dim declarationsNode As TreeNode = treeView.AddNode(parentNode.Nodes, TokenParser.DecodeCachedString(4, 667820277, Nothing), 0, TreeLoadMode.Checked)
                declarationsNode.Tag = element
                elementTag.Name = element.Name
                elementTag.Kind = element.Kind
                elementTag.KindName = element.Kind.ToString()
                elementTag.Value = element
                ' The key is built from both the project and the element.
                elementTag.Key = CodeExtractor.BuildElementSignature(project, element)
                elementTag.Tag = Nothing

                declarationsNode.Tag = elementTag
                declarationsNode.ImageIndex = 9
                declarationsNode.SelectedImageIndex = 9

            End If

        Catch ex As Exception
            ' The context names the last element or member being processed, which helps place the
            ' failure.
            CodeExtractor.ShowError(ex, context)
        End Try

    End Sub
End Class
End Namespace

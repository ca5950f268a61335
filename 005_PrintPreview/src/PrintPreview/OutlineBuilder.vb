' Builds a linked table of contents for the print preview document from a checkable tree of code
' nodes. BuildOutline stores the tree and the document in fields, sets the page header and units,
' creates the RenderToc and adds it to the render area, then starts AddNodes at the first root
' node. AddNodes walks the tree depth-first, and for each node with an anchor it adds one entry
' that links to that anchor's name. FindFirstAnchorNode supplies an anchor for nodes that have
' none. Because of Option Compare Text, the caption tests with = and Like ignore case.
Option Compare Text

Imports EnvDTE
Imports System.Text
Imports System.Windows.Forms
Imports C1.C1Preview

Namespace PrintPreview

    Friend NotInheritable Class OutlineBuilder

        ''' <summary>
        ''' Set once in the constructor and passed as the source name to each Logger.Trace call.
        ''' </summary>
        Private moduleName As String

        ''' <summary>
        ''' Set or filled by BuildOutline and read by AddNodes, so AddNodes relies on BuildOutline
        ''' having prepared them first.
        ''' </summary>
        Private document As S1PrintPreviewControl.S1PrintDocument
        Private outlineTree As CheckableTreeView
        Private tocHolder As TextHelpers.TocHolder

        Public Sub New()
            moduleName = "Print Preview"
        End Sub

        ''' <summary>
        ''' Adds the TOC entry for one node and then recurses into its children in tree order, so
        ''' entries appear in the same order as the tree. The caption, the wrapping literals and the
        ''' link target all come from the node's NodeTag.
        ''' </summary>
        Private Sub AddNodes(ByVal outlineNode As OutlineNode, ByRef treeView As CheckableTreeView, ByVal node As TreeNode, ByVal checkedState As Boolean)
            Const procName As String = "OutlineBuilder.AddNodes(OutlineNode,CheckableTreeView,TreeNode,Boolean)"
            Try

                CodeExtractor.Logger.Trace(moduleName, "ADD_NODES", "TRACE_TEXT")
                Dim entryText As New StringBuilder
                Dim level As Integer = 1
                Dim separator As String = "SEPARATOR_TEXT"
                Dim target As Object = Nothing
                Dim tag As CodeExtractor.NodeTag = CType(node.Tag, CodeExtractor.NodeTag)

                ' A node without an anchor takes the anchor of the first descendant, in
                ' depth-first order, that has one. If no descendant has an anchor, the node gets
                ' no entry, but its children are still visited.
                If tag.Anchor Is Nothing Then
                    Dim anchorNode As TreeNode = FindFirstAnchorNode(node)
                    If anchorNode IsNot Nothing Then
                        Dim anchorTag As CodeExtractor.NodeTag = CType(anchorNode.Tag, CodeExtractor.NodeTag)
                        tag.Anchor = anchorTag.Anchor
                    End If
                End If

                If tag.Anchor IsNot Nothing Then
                    With document
                        entryText.Append(tag.Prefix)
                        ' Group captions get their own prefix and suffix. Because of Option
                        ' Compare Text, "kind_a" also matches here.
                        If tag.Caption = "KIND_A" Or tag.Caption = "KIND_B" Then
                            entryText.Append("GROUP_PREFIX")
                            entryText.Append(tag.Caption)
                            entryText.Append("GROUP_SUFFIX")
                            ' A group node with no children adds no entry, even when it has an
                            ' anchor.
                            If node.FirstNode IsNot Nothing Then
                                If tag.Anchor IsNot Nothing Then
                                    ' The TOC level is one deeper than the tree level. For
                                    ' example, the root (Level 0) becomes TOC level 1 and its
                                    ' children become level 2.
                                    tocHolder.Toc.AddItem(entryText.ToString(), New C1Hyperlink(New C1LinkTargetAnchor(tag.Anchor.Name)), node.Level + 1)
                                End If
                            End If
                        ElseIf TypeOf tag.Target Is Solution Then
                            entryText.Append("SOLUTION_PREFIX")
                            entryText.Append(tag.Caption)
                            entryText.Append("SOLUTION_SUFFIX")
                            tocHolder.Toc.AddItem(entryText.ToString(), New C1Hyperlink(New C1LinkTargetAnchor(tag.Anchor.Name)), node.Level + 1)
                        Else
                            entryText.Append("ITEM_PREFIX")
                            ' When the caption matches the pattern, only the text that
                            ' ExtractBetween returns for the delimiter is shown. Otherwise the
                            ' whole caption is used.
                            If tag.Caption Like "ITEM_PATTERN" Then
                                entryText.Append(CodeExtractor.ExtractBetween(tag.Caption, "ITEM_DELIMITER"))
                            Else
                                entryText.Append(tag.Caption)
                            End If
                            entryText.Append("ITEM_SUFFIX")
                            tocHolder.Toc.AddItem(entryText.ToString(), New C1Hyperlink(New C1LinkTargetAnchor(tag.Anchor.Name)), node.Level + 1)
                        End If
                    End With
                End If

                ' Each recursive call has its own Try, so an exception in one child's subtree is
                ' reported and the remaining siblings are still processed.
                For Each child As TreeNode In node.Nodes
                    AddNodes(outlineNode, treeView, child, checkedState)
                Next

            Catch ex As Exception

                ' Errors are reported through ShowError rather than rethrown, so the outline is
                ' built as far as it can go.
                CodeExtractor.ShowError(ex, procName)

            End Try

        End Sub

        ''' <summary>
        ''' Prepares the render area and its TOC, then fills the TOC from the tree. It must run
        ''' before AddNodes because it sets document, outlineTree and tocHolder.Toc.
        ''' </summary>
        Friend Sub BuildOutline(ByVal c As CheckableTreeView, ByRef e As S1PrintPreviewControl.S1RenderArea, ByVal [as] As PreviewForm)
            Const procName As String = "OutlineBuilder.BuildOutline"
            Dim ownerItem As IOwnedCollectionItem
            Try

                Dim rootNode As TreeNode
                CodeExtractor.Logger.Trace(moduleName, "BUILD_OUTLINE", "TRACE_TEXT")
                Dim caption As String = "SEPARATOR_TEXT"
                outlineTree = c
                ' Only the first root node is walked. An empty tree makes Nodes(0) throw, and the
                ' Catch below reports that exception.
                rootNode = c.Nodes(0)
                document = e.CodePrint
                e.SetHeaderFooter("HEADER_TITLE", CodeExtractor.BuildReportHeader(), document.GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.TOKEN_PAGE_HEADER), 0, False, True)
                document.DefaultUnit = CType(7, UnitTypeEnum)
                document.ResolvedUnit = CType(7, UnitTypeEnum)
                Dim tocStyle As Style = document.GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.TOKEN_TABLE_OF_CONTENTS)
                ' A new RenderToc replaces any earlier one on each call. It is added to e.Children
                ' before it has entries, and AddNodes fills that same object afterwards.
                tocHolder.Toc = New RenderToc()
                tocHolder.Toc.Style.Parent = tocStyle


                ' Setting both Parent and AmbientParent makes the TOC take its regular and its
                ' ambient style properties from the document's TOC style.
                tocHolder.Toc.Style.AmbientParent = tocStyle
                tocHolder.Toc.LevelSpacing = CType("LEVEL_SPACING", Unit)
                e.Children.Add(tocHolder.Toc)
                AddNodes(ownerItem, c, rootNode, rootNode.Checked)

            Catch ex As Exception
                CodeExtractor.ShowError(ex, procName)
            End Try

        End Sub

        ''' <summary>
        ''' Does a pre-order search: the node itself is checked before its children, and the first
        ''' match found is returned. Every node reached must carry a NodeTag in Tag.
        ''' </summary>
        Friend Function FindFirstAnchorNode(ByVal c As TreeNode) As TreeNode
            With c
                'es un anchor
                If TypeOf CType(.Tag, CodeExtractor.NodeTag).Anchor Is C1Anchor Then Return c
                For Each child As TreeNode In .Nodes
                    Dim found = FindFirstAnchorNode(child)
                    ' TypeOf returns False for Nothing, so a subtree with no anchor lets the loop
                    ' move on to the next child.
                    If TypeOf (found) Is TreeNode Then Return found
                Next

            End With
            Return Nothing

        End Function

        Friend Shared Sub ClearSortedList(Of T0 As SortedList)(ByVal list As T0, ByVal key1 As Integer, ByVal key2 As Char)
            list.Clear()
        End Sub

        ''' <summary>
        ''' The result depends only on list and key.
        ''' </summary>
        Friend Shared Function ContainsSortedKey(Of T0 As SortedList, T1)(ByVal list As T0, ByVal key As T1, ByVal key1 As Integer, ByVal key2 As Integer) As Boolean
            Return list.ContainsKey(key)
        End Function

        Friend Shared Function GetAssemblyVersion(Of T0 As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo)(ByVal info As T0, ByVal key1 As Integer, ByVal key2 As Char) As Version
            Return info.Version
        End Function

        ''' <summary>
        ''' Returns True for Unicode letters and digits only. For example, 'a' and '7' give True,
        ''' while '_' gives False.
        ''' </summary>
        Friend Shared Function IsIdentifierChar(ByVal c As Char, ByVal key1 As Integer, ByVal key2 As Char) As Boolean
            Return Char.IsLetterOrDigit(c)
        End Function

        Friend Shared Sub SetSelectedTab(Of T0 As TabControl)(ByVal tabs As T0, ByVal index As Integer, ByVal key1 As Integer, ByVal key2 As Integer)
            tabs.SelectedIndex = index
        End Sub

        Friend NotInheritable Class PreviewOptionsForm
            Friend components As System.ComponentModel.IContainer
            Friend filterTextBox As TextBox
            Friend valueTextBox As TextBox
            Friend statusLabel As Label
            Friend contentPanel As Panel
            Friend okButton As Button

            Friend Sub New()
            End Sub
        End Class

        ''' <summary>
        ''' Empty interface used as the type of the first parameter of AddNodes.
        ''' </summary>
        Friend Interface OutlineNode
        End Interface
    End Class

End Namespace

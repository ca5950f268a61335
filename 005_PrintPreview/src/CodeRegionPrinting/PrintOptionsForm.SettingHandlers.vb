' Event handlers for the print options form copy values from its toolbar, tree and input controls
' into the settings held by CodeExtractor.Provider, and most of them then rebuild the preview
' through BuildPrintPreview. Most handlers do nothing while CodeExtractor.IsUpdatingControls is
' set, so filling the controls from code does not write values back or trigger rebuilds. The two
' tree handlers share the rootNode field, which holds the last node handled by UpdateNodeImages.
' Text comparison is case-insensitive, which affects the toolbar tag checks and the blank-size
' test.
Option Compare Text
Imports EnvDTE

Namespace PrintPreview
    Partial Friend NotInheritable Class PrintOptionsForm
        Inherits Form

#Region "toolbar"

        ''' <summary>
        ''' Sets the header kind from the clicked button's Tag and presses only the matching button
        ''' among the first three. A Tag that matches none of the three strings changes nothing. Any
        ''' exception is reported through CodeExtractor.ShowError.
        ''' </summary>
        Private Sub OnToolBarButtonClick(ByVal c As Object, ByVal e As ToolBarButtonClickEventArgs)
            ' Loaded before the Try block so the Catch block can pass it as context for the error
            ' message.
            Dim context As Object = ResourceLoader.GetString(Nothing, Nothing, 1348464052, 0)
            Try
                If Not CodeExtractor.IsUpdatingControls Then
                    If e.Button.Tag = OutlinePrinter.DecodeString(5, Nothing, 2027929728) Then
                        CodeExtractor.Provider.Header.Kind = CodeExtractor.ValueKind.TextSettings
                        GetToolBar().Buttons(0).Pushed = True
                        GetToolBar().Buttons(1).Pushed = False
                        GetToolBar().Buttons(2).Pushed = False
                    ElseIf e.Button.Tag = SourceCodeRenderer.LookupString(1345250147, 12L, 3) Then
                        CodeExtractor.Provider.Header.Kind = CodeExtractor.ValueKind.Formatting
                        GetToolBar().Buttons(0).Pushed = False
                        GetToolBar().Buttons(1).Pushed = True
                        GetToolBar().Buttons(2).Pushed = False
                    ElseIf e.Button.Tag = Tokenizer.ReadTableString(0, 8847598, Nothing, 0) Then
                        CodeExtractor.Provider.Header.Kind = CodeExtractor.ValueKind.LinesAndPages
                        GetToolBar().Buttons(0).Pushed = False
                        GetToolBar().Buttons(1).Pushed = False
                        GetToolBar().Buttons(2).Pushed = True
                    End If
                End If
            Catch ex As Exception
                CodeExtractor.ShowError(ex, TryCast(context, String))
            End Try
        End Sub

#End Region

        ''' <summary>
        ''' Follows FirstNode down from the clicked node until it reaches a node with no
        ''' descendants. If that node shares a parent with rootNode, rootNode is selected instead.
        ''' For example, clicking a group whose first leaf is a sibling of rootNode leaves rootNode
        ''' selected. Two top-level nodes also count as siblings, because both parents are Nothing.
        ''' </summary>
        Private Sub SelectMatchingNode(ByVal c As Object, ByVal e As TreeViewEventArgs)
            Dim node As TreeNode = e.Node

            Do While node.GetNodeCount(True) <> 0
                node = node.FirstNode
            Loop

            If rootNode IsNot Nothing Then
                If node.Parent Is rootNode.Parent Then
                    GetAdvancedTree().SelectedNode = rootNode
                Else
                    GetAdvancedTree().SelectedNode = node
                End If
            Else
                GetAdvancedTree().SelectedNode = node
            End If
        End Sub

        ''' <summary>
        ''' Finds the top-level ancestor of the new node and of rootNode. If they differ, the old
        ''' branch is toggled and given image 1. The new node is then expanded, its tab is chosen,
        ''' and its parent chain is expanded.
        ''' </summary>
        Private Sub UpdateNodeImages(ByVal c As Object, ByVal e As TreeViewEventArgs)
            Dim selected As TreeNode = e.Node
            Dim topNode As TreeNode = selected
            Dim previousTop As TreeNode

            Do While topNode.Parent IsNot Nothing
                topNode = topNode.Parent
            Loop

            If rootNode IsNot Nothing Then
                previousTop = rootNode
                Do While previousTop.Parent IsNot Nothing
                    previousTop = previousTop.Parent
                Loop
                If topNode IsNot previousTop Then
                    ' A top-level node with no descendants has nothing to toggle, so it is left as
                    ' it is.
                    If previousTop.GetNodeCount(True) > 0 Then
                        ' Toggle flips the expansion state. Image 1 is the one used below for a
                        ' node that is not expanded.
                        previousTop.Toggle()
                        previousTop.ImageIndex = 1
                    End If
                End If
            End If

            If Not selected.IsExpanded Then
                selected.Toggle()
            End If

            SelectTabForNode(selected)
            ' Only image indices 0 and 1 follow the expansion state. Nodes with any other image
            ' keep it.
            Select Case selected.ImageIndex
                Case 0, 1
                    If selected.IsExpanded Then
                        selected.ImageIndex = 0
                    Else
                        selected.ImageIndex = 1
                    End If
            End Select

            ' Stored after the comparison above, so the next event compares against this node.
            rootNode = selected
            If selected.Parent IsNot Nothing Then
                ExpandNodeChain(selected.Parent)
            End If
        End Sub

        ''' <summary>
        ''' Unlike the other setters, this one is not blocked during control updates and does not
        ''' rebuild the preview.
        ''' </summary>
        Private Sub LoadTextBoxSetting(ByVal c As Object, ByVal e As EventArgs)
            CodeExtractor.Provider.Header.Value = GetCaptionTextBox().Text
        End Sub

        Private Sub ApplyDecimalSetting(ByVal c As Object, ByVal e As EventArgs)
            Dim value As Decimal
            If Not CodeExtractor.IsUpdatingControls Then
                value = GetLineHeightUpDown().Value
                ' Writes and rebuilds only when the value has actually changed, which avoids a
                ' layout pass on a repeated event.
                If CodeExtractor.Provider.Watermark.Metrics.LineHeight <> value Then
                    CodeExtractor.Provider.Watermark.Metrics.LineHeight = value
                    BuildPrintPreview(False, TokenParser.KeyBeta.Layout)
                End If
            End If
        End Sub

        Private Sub ApplyTextSetting(ByVal c As Object, ByVal e As EventArgs)
            If Not CodeExtractor.IsUpdatingControls Then
                CodeExtractor.Provider.Margins.Text = GetHeaderFooterTextBox().Text
                BuildPrintPreview(False, TokenParser.KeyBeta.Layout)
            End If
        End Sub

        Private Sub ReadTextInput(ByVal c As Object, ByVal e As EventArgs)
            If Not CodeExtractor.IsUpdatingControls Then
                ' Leading and trailing spaces are trimmed. Changing the printer name does not
                ' rebuild the preview.
                CodeExtractor.Provider._printerName = Trim(GetPrinterNameTextBox().Text)
            End If
        End Sub

        Private Sub ApplyByteDecimalSetting(ByVal c As Object, ByVal e As EventArgs)
            Dim value As Decimal
            If Not CodeExtractor.IsUpdatingControls Then
                value = GetHorizontalLineUpDown().Value
                If CodeExtractor.Provider.Watermark.Metrics.HorizontalLineLength <> value Then
                    CodeExtractor.Provider.Watermark.Metrics.HorizontalLineLength = value
                    BuildPrintPreview(False, TokenParser.KeyBeta.Layout)
                End If
            End If
        End Sub

        Private Sub ApplyCountSetting(ByVal c As Object, ByVal e As EventArgs)
            Dim value As Decimal
            If Not CodeExtractor.IsUpdatingControls Then
                value = GetSymbolGapUpDown().Value
                ' There is no change check here, so every event rebuilds the layout even when the
                ' increment is unchanged.
                CodeExtractor.Provider.Borders.LineNumberIncrement = value
                BuildPrintPreview(False, TokenParser.KeyBeta.Layout)
            End If
        End Sub

        Private Sub ApplyIndexSetting(ByVal c As Object, ByVal e As EventArgs)
            Dim value As Decimal
            If Not CodeExtractor.IsUpdatingControls Then
                value = GetFillCharsUpDown().Value
                If CodeExtractor.Provider.Watermark.Metrics.FillChars <> value Then
                    CodeExtractor.Provider.Watermark.Metrics.FillChars = value
                    BuildPrintPreview(False, TokenParser.KeyBeta.Layout)
                End If
            End If
        End Sub

        Private Sub ApplyLevelSetting(ByVal c As Object, ByVal e As EventArgs)
            Dim value As Decimal
            If Not CodeExtractor.IsUpdatingControls Then
                value = GetHeaderFillCharsUpDown().Value
                If CodeExtractor.Provider.Watermark.Metrics.HeaderFillChars <> value Then
                    CodeExtractor.Provider.Watermark.Metrics.HeaderFillChars = value
                    BuildPrintPreview(False, TokenParser.KeyBeta.Layout)
                End If
            End If
        End Sub

        Private Sub ApplyAndResetTextSetting(ByVal c As Object, ByVal e As EventArgs)
            If Not CodeExtractor.IsUpdatingControls Then
                CodeExtractor.Provider.Paper.Text = GetDescriptionTextBox().Text
                BuildPrintPreview(False, TokenParser.KeyBeta.Layout)
            End If
        End Sub

        ''' <summary>
        ''' Styles the sample label from the font, size, bold and colour controls. The foreground
        ''' colour comes from the background picker and the back colour from the text picker.
        ''' </summary>
        Private Sub InitializeLabelStyles()
            Dim scaleLabel As Label
            scaleLabel = GetScaleLabel()
            scaleLabel.BorderStyle = BorderStyle.FixedSingle
            ' The size list's entries are blank here: a blank size keeps the label's own.
            scaleLabel.Font = New Font(GetFontCombo().Text, CSng(IIf(GetOrientationCombo().Text = "", scaleLabel.Font.Size, GetOrientationCombo().Text)))
            If GetBoldCheck().Checked Then
                ' A font built from a name and size starts as Regular, so the Xor adds Bold.
                scaleLabel.Font = New Font(GetScaleLabel().Font.FontFamily, GetScaleLabel().Font.Size, GetScaleLabel().Font.Style Xor FontStyle.Bold)
            End If
            scaleLabel.ForeColor = GetBackgroundColorPicker().Color
            scaleLabel.BackColor = GetTextColorPicker().Color
            scaleLabel = Nothing
        End Sub

        Friend Sub PopulateSortedList(ByVal ParamArray lines As Integer())
            Dim member As CodeExtractor.CodeMember
            recentFiles.Clear()
            ' Both ends of the index range come from ParseSession.GetBound applied to the same
            ' array.
            For index As Integer = ParseSession.GetBound(lines, 1, 238, 235) To ParseSession.GetBound(lines, 1, 380, 376)
                member = New CodeExtractor.CodeMember()
                member.Name = ResourceLoader.GetString(Nothing, Nothing, 1348464060, 8)
                member.StartLine = lines(index)
                member.EndLine = lines(index) + 10
                member.Kind = vsCMElement.vsCMElementFunction
                member.Element = Nothing
                member.Prefix = ResourceLoader.GetString(Nothing, Nothing, 1348464050, 6)
                member.Suffix = ResourceLoader.GetString(Nothing, Nothing, 1348464051, 7)
                recentFiles.Add(lines(index), member)
            Next
        End Sub

    End Class
End Namespace

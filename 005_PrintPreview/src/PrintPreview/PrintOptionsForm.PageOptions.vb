' Page-setup handling for the print options form: it rescales the four margin boxes between two
' units and stores them in the provider's watermark margins, turns the border radio buttons into a
' preview mode, selects paper entries by name or kind, and loads one font entry's style into the
' radio buttons and custom panel. The form's controls and CodeExtractor.Provider are the shared
' state, guarded by the IsUpdatingControls flag and _settings.HasChanges. Option Compare Text
' makes every string = and Select Case in the file ignore case.
Option Compare Text

Imports System.Drawing.Printing

Namespace PrintPreview
Partial Friend NotInheritable Class PrintOptionsForm
    Inherits System.Windows.Forms.Form

    Private Sub ApplyMarginSettings()
        Dim methodName As String = ResourceLookup.GetString(Nothing, Nothing, 1348464060, 8)
        Try
            CodeExtractor.Logger.Write(SourceCodeRenderer.LookupString(1345249343, 8L, 5), SourceCodeRenderer.LookupString(1345255438, 3L, 2), ResourceLookup.GetString(Nothing, Nothing, 1348464052, 0))

            ' The unit name picks which scaling runs; if it matches neither case, the boxes keep
            ' their values and are stored unchanged below.
            Select Case CodeExtractor.Provider.Watermark.Margins.UnitName
                Case TokenParser.DecodeCachedString(6, 667824341, Nothing)
                    Try
                        ' The Value setter throws when the product lies outside Minimum..Maximum,
                        ' and the catch then leaves the value as it was.
                        TopMarginUpDown.Value = TopMarginUpDown.Value * 0.394
                    Catch ex As Exception
                        TopMarginUpDown.Value = TopMarginUpDown.Value
                    End Try
                    Try
                        BottomMarginUpDown.Value = BottomMarginUpDown.Value * 0.394
                    Catch ex As Exception
                        BottomMarginUpDown.Value = BottomMarginUpDown.Value
                    End Try
                    Try
                        LeftMarginUpDown.Value = LeftMarginUpDown.Value * 0.394
                    Catch ex As Exception
                        LeftMarginUpDown.Value = LeftMarginUpDown.Value
                    End Try
                    Try
                        RightMarginUpDown.Value = RightMarginUpDown.Value * 0.394
                    Catch ex As Exception
                        RightMarginUpDown.Value = RightMarginUpDown.Value
                    End Try

                    ' Maximum is lowered after converting. NumericUpDown clamps a current value
                    ' above the new maximum, so lowering it first would turn a 12 cm margin into 5
                    ' before scaling.
                    TopMarginUpDown.Maximum = 5
                    ' Example: 12.7 * 0.394 = 5.0038, which NumericUpDown clamps to the new
                    ' maximum of 5.
                    BottomMarginUpDown.Maximum = 5
                    LeftMarginUpDown.Maximum = 5
                    RightMarginUpDown.Maximum = 5

                Case OutlinePrinter.DecodeString(7, Nothing, 2027929753)
                    ' The maximum is raised before scaling so that results up to 12.7 fit; 5 *
                    ' 2.54 = 12.7 matches the other branch's limit.
                    TopMarginUpDown.Maximum = 12.7D
                    BottomMarginUpDown.Maximum = 12.7D
                    LeftMarginUpDown.Maximum = 12.7D
                    RightMarginUpDown.Maximum = 12.7D

                    Try
                        TopMarginUpDown.Value = TopMarginUpDown.Value * 2.54
                    Catch ex As Exception
                        ' A product above 12.7, such as 6 * 2.54 = 15.24, throws, and the box
                        ' falls back to its Minimum.
                        TopMarginUpDown.Value = TopMarginUpDown.Minimum
                    End Try
                    Try
                        BottomMarginUpDown.Value = BottomMarginUpDown.Value * 2.54
                    Catch ex As Exception
                        BottomMarginUpDown.Value = BottomMarginUpDown.Minimum
                    End Try
                    Try
                        LeftMarginUpDown.Value = LeftMarginUpDown.Value * 2.54
                    Catch ex As Exception
                        LeftMarginUpDown.Value = LeftMarginUpDown.Minimum
                    End Try
                    Try
                        RightMarginUpDown.Value = RightMarginUpDown.Value * 2.54
                    Catch ex As Exception
                        RightMarginUpDown.Value = RightMarginUpDown.Minimum
                    End Try
            End Select

            ' The provider receives the converted values in all cases, so the stored margins match
            ' the units the boxes now show.
            With CodeExtractor.Provider
                .Watermark.Margins.TopMargin = TopMarginUpDown.Value
                .Watermark.Margins.BottomMargin = BottomMarginUpDown.Value
                .Watermark.Margins.LeftMargin = LeftMarginUpDown.Value
                .Watermark.Margins.RightMargin = RightMarginUpDown.Value
            End With

        Catch ex As Exception
            ' Any other failure in the method is reported under methodName, and the margins set up
            ' to that point stay as they are.
            CodeExtractor.ShowError(ex, methodName)
        End Try
    End Sub


    Private Sub RadioButtonChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim radio As RadioButton
        radio = sender

        ' Handler changes made while the form fills its own controls are ignored, so loading
        ' settings does not rebuild the preview.
        If CodeExtractor.IsUpdatingControls = True Then
            Exit Sub
        End If

        ' Switching radios raises this event for the radio turned off and for the one turned on;
        ' only the checked one goes on.
        If Not radio.Checked Then
            Exit Sub
        End If

        ' The checks run in order, so if more than one radio were checked, Lined would win.
        If NormalRadio.Checked Then CodeExtractor.Provider.Borders.Mode = CodeExtractor.PreviewMode.Normal
        If FramedRadio.Checked Then CodeExtractor.Provider.Borders.Mode = CodeExtractor.PreviewMode.Framed
        If LinedRadio.Checked Then CodeExtractor.Provider.Borders.Mode = CodeExtractor.PreviewMode.Lined

        BuildPrintPreview(False, TokenParser.KeyBeta.Layout)


    End Sub


    Private Sub SelectComboItem(ByVal itemText As String)

        ' The combo is set only when the text equals one fixed string, compared without case.
        If itemText = ResourceLookup.GetString(Nothing, Nothing, 1348464049, 5) Then

            ItemCombo.SelectedItem = itemText

        End If
    End Sub

    Private Sub SelectPaperByName(ByVal paperName As String)
        Dim item As PaperSizeItem
        Dim index As Integer
        With PaperNameCombo

            ' When nothing matches, the For loop ends with index equal to Items.Count, which the
            ' test below uses to detect no match.
            For index = 0 To .Items.Count - 1
                item = .Items(index)
                If item.GetText() = paperName Then
                    Exit For
                End If
            Next

            If index <> .Items.Count Then
                .SelectedIndex = index
            Else
                ' With no match, the first paper is selected. An empty list leaves the selection
                ' alone.
                If .Items.Count > 0 Then
                    .SelectedIndex = 0
                End If
            End If

        End With
    End Sub

    Private Sub SelectPaperKind(ByVal paperKind As Drawing.Printing.PaperKind)
        Dim item As PaperSizeItem
        Dim index As Integer
        With PaperKindCombo
            For index = 0 To .Items.Count - 1
                item = .Items(index)
                ' CInt parses each item's text, so every item in this combo needs numeric text for
                ' the kind to be compared.
                If CInt(item.GetText()) = paperKind Then
                    Exit For
                End If
            Next

            If index <> .Items.Count Then
                .SelectedIndex = index
            Else
                If .Items.Count > 0 Then
                    .SelectedIndex = 0
                End If
            End If

        End With
    End Sub

    Private Sub ApplyPageOption(ByVal colorKind As CodeExtractor.ColorItemKind)
        Dim methodName As String = ResourceLookup.GetString(Nothing, Nothing, 1348464051, 7)

        Try

            CodeExtractor.Logger.Write(SourceCodeRenderer.LookupString(1345249339, 13L, 1), CodeTreeForm.ReadCachedText(8, 1926746315, "Ô"c), ResourceLookup.GetString(Nothing, Nothing, 1348464051, 7))

            ' HasChanges stays True while the controls are set and goes back to False after. If an
            ' exception stops the method, it is left True.
            _settings.HasChanges = True
            With CodeExtractor.Provider.FontEntries(colorKind)

                Select Case .Style
                    Case CodeExtractor.FontStyleFlag.Custom
                        CustomRadio.Checked = True
                        DefaultRadio.Checked = False
                        CustomPanel.Visible = True
                        ' Only the Custom style copies the entry's size and color into the panel.
                        ' The other styles hide the panel and leave its contents as they were.
                        FontSizeCombo.Text = .FontInfo.Size
                        FontColorPicker.Color = .FontInfo.Color
                        FontSizeCombo.Refresh()
                    Case CodeExtractor.FontStyleFlag.Plain
                        CustomRadio.Checked = False
                        DefaultRadio.Checked = False
                        ' Plain clears both Custom and Default and checks the radio returned by
                        ' GetPlainRadio.
                        GetPlainRadio.Checked = True
                        CustomPanel.Visible = False
                        FontSizeCombo.Refresh()
                    ' Any style other than Custom or Plain is shown as Default.
                    Case Else
                        CustomRadio.Checked = False
                        DefaultRadio.Checked = True
                        CustomPanel.Visible = False
                End Select

            End With
            _settings.HasChanges = False

        Catch ex As Exception
            CodeExtractor.ShowError(ex, methodName)
        End Try
    End Sub


End Class
End Namespace

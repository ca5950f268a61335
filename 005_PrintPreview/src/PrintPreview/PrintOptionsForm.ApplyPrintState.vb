' Loads the settings of one named font entry from the provider's font collection into this form's
' controls: the font and orientation combos, the bold check, two color pickers and two labels. A
' shared flag on CodeExtractor guards the whole update, so a call made while another is still
' applying state returns at once. When the font collection reports itself locked, the editing
' controls are disabled instead of enabled. The flag is cleared before label styles are reset and,
' unless bRebuild is False, the preview is rebuilt.
Option Compare Text
Imports S1PrintPreviewControl

Namespace PrintPreview
Partial Friend NotInheritable Class PrintOptionsForm
    Inherits System.Windows.Forms.Form

    'Requerido por el Diseñador de Windows Forms

    Private Sub ApplyPrintState(ByVal fontName As String, Optional ByVal bRebuild As Boolean = True)
        Dim f As clsFont
        Dim sValue As String
        Dim idx As Integer
        Dim bOwnsFlag As Boolean
        Dim sProc As String = ResourceLookup.GetString(Nothing, Nothing, 1348464049, 5)

        Try
            CodeExtractor.Logger.Write(SourceCodeRenderer.LookupString(1345249343, 7L, 5), Tokenizer.ReadTableString(7, 8848938, Nothing, 1), ResourceLookup.GetString(Nothing, Nothing, 1348464055, 3))
            ' An inner call exits here with bOwnsFlag still False, so its Catch never clears the
            ' flag that the outer call owns.
            If CodeExtractor.IsApplyingPrintState Then Exit Sub

            CodeExtractor.IsApplyingPrintState = True
            bOwnsFlag = True
            f = PagePreviewRenderer.GetClipFont(CodeExtractor.Provider.Fonts, fontName, ChrW(&H20D), 583)

            sValue = PageBuilder.NormalizeText(PagePreviewRenderer.GetFontProperty(f, ChrW(&HD2), ChrW(&H87)), 411, 415)
            idx = My.MyComputer.FindComboItemIndex(GetFontCombo(), sValue, 414, 509)
            EventHub.SetComboIndex(GetFontCombo(), idx, 217, ChrW(&H9A))
            ' If no item matched and the selection is -1, the first item is selected so the combo
            ' is not left empty.
            If TokenParser.GetSelectedIndex(GetFontCombo(), 176, 220) = -1 Then
                EventHub.SetComboIndex(GetFontCombo(), 0, 917, ChrW(&H3D6))
            End If

            sValue = ProjectItemPrinter.PadText(AboutDialog.GetFontSize(f, 950, 992), ChrW(&H149), 333)
            idx = My.MyComputer.FindComboItemIndex(GetOrientationCombo(), sValue, 359, 260)
            ' Unlike the font combo, there is no fallback here, so an unmatched size keeps
            ' whatever index the search returned.
            EventHub.SetComboIndex(GetOrientationCombo(), idx, 207, ChrW(&H8C))

            PrintPreviewRenderer.SetControlVisible(GetLineNumberLabel(), True, 39, 101)
            PrintPreviewRenderer.SetControlVisible(GetLayoutLabel(), True, 875, 809)

            ControlHelpers.SetChecked(GetBoldCheck(), ControlHelpers.IsBold(f, 66, "&"c), 1012, 944)
            GetBackgroundColorPicker().Color = CodeExtractor.ParseColor(PagePreviewRenderer.GetFontProperty(f, ChrW(&H3ED), ChrW(&H3BB)))
            GetTextColorPicker().Color = CodeExtractor.ParseColor(PrintPreviewRenderer.GetFontBackground(f, 571, 522))

            If Bootstrapper.IsLocked(CodeExtractor.Provider.Fonts, 160, ChrW(&HE3)) Then
                Bootstrapper.SetEnabled(GetBackgroundColorPicker(), False, ChrW(&H26A), 602)
                Bootstrapper.SetEnabled(GetTextColorPicker(), False, ChrW(&HC1), 241)
                Bootstrapper.SetEnabled(GetOrientationCombo(), False, ChrW(&H1DC), 492)
                GetFontCombo().Enabled = False
                GetBoldCheck().Enabled = False
            Else
                GetBackgroundColorPicker().Enabled = True
                GetTextColorPicker().Enabled = True
                GetOrientationCombo().Enabled = True
                GetFontCombo().Enabled = True
                GetBoldCheck().Enabled = True
            End If

            ' Runs after both branches, so each label follows its picker's enabled state whether
            ' or not the fonts are locked.
            GetLineNumberLabel().Enabled = GetBackgroundColorPicker().Enabled
            GetLayoutLabel().Enabled = GetTextColorPicker().Enabled

            ' Cleared before the rebuild, so the rebuild runs outside the guard; if it throws, the
            ' Catch clears the flag again.
            CodeExtractor.IsApplyingPrintState = False
            InitializeLabelStyles()
            If bRebuild Then
                BuildPrintPreview(False, TokenParser.KeyBeta.Refresh)
            End If
        Catch ex As Exception
            If bOwnsFlag Then CodeExtractor.IsApplyingPrintState = False
            CodeExtractor.ShowError(ex, sProc)
        End Try
    End Sub
End Class
End Namespace

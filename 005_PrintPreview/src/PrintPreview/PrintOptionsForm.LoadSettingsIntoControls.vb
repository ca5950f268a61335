' Copies the stored print settings held by CodeExtractor.Provider into the controls of the print
' options form. The single method first sets the ranges of the copies spinner and the four margin
' spinners. It then checks the radio buttons that match the stored scope, output mode, orientation
' and zoom, and fills the paper lists. Finally it copies texts, flags and colors, and enables each
' group of dependent controls from the flag that owns it. isLoaded stays False while the controls
' are filled, and it is set to True afterwards even when an exception interrupted the fill.
Namespace PrintPreview
Partial Friend NotInheritable Class PrintOptionsForm
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' A wait cursor is shown during the load. If any step throws, the Catch restores the cursor
	''' and reports the exception under the name OptionsDlg_Load. Execution then continues past End
	''' Try, so the controls after the failing step keep whatever they held before.
	''' </summary>
	Private Sub LoadSettingsIntoControls()
		Cursor = Cursors.WaitCursor
		isLoaded = False
		Try
			Dim j As NumericUpDown
			j = GetCopiesUpDown()
			With j
				' The copies spinner gets SetRange with 1 both before and after its Maximum is
				' fixed at 100, so the second call runs against the new upper bound.
				TextScanner.SetRange(j, 1D, 231, 148)
				.Maximum = 100D
				TextScanner.SetRange(j, 1D, 259, 375)
			End With

			j = Nothing
			j = GetLeftMarginUpDown()
			With j
				' Every margin spinner follows the same pattern: SetRange with 0.3, then Maximum
				' fixed at 10.5, then SetRange with 0.01. The right, top and bottom spinners
				' repeat this with different number pairs.
				TextScanner.SetRange(j, 0.3D, 17, 98)
				.Maximum = 10.5D
				TextScanner.SetRange(j, 0.01D, 919, 995)
			End With

			j = Nothing
			j = GetRightMarginUpDown()
			With j
				TextScanner.SetRange(j, 0.3D, 54, 69)
				.Maximum = 10.5D
				TextScanner.SetRange(j, 0.01D, 139, 255)
			End With

			j = Nothing
			j = GetTopMarginUpDown()
			With j
				TextScanner.SetRange(j, 0.3D, 461, 446)
				.Maximum = 10.5D
				TextScanner.SetRange(j, 0.01D, 864, 788)
			End With

			j = Nothing
			j = GetBottomMarginUpDown()
			With j
				TextScanner.SetRange(j, 0.3D, 510, 397)
				.Maximum = 10.5D
				TextScanner.SetRange(j, 0.01D, 317, 329)
			End With

			j = Nothing

			' An unrecognized scope Kind falls through to the Solution radio, which is the same
			' result as the explicit Solution case.
			If CodeExtractor.Provider.Orientation.Kind = CodeExtractor.ProjectKind.Document Then
				GetDocumentRadio().Checked = True
			ElseIf CodeExtractor.Provider.Orientation.Kind = CodeExtractor.ProjectKind.Project Then
				GetProjectRadio().Checked = True
			ElseIf CodeExtractor.Provider.Orientation.Kind = CodeExtractor.ProjectKind.Solution Then
				GetSolutionRadio().Checked = True
			ElseIf CodeExtractor.Provider.Orientation.Kind = CodeExtractor.ProjectKind.OpenDocuments Then
				GetOpenDocumentsRadio().Checked = True
			ElseIf CodeExtractor.Provider.Orientation.Kind = CodeExtractor.ProjectKind.Selection Then
				GetSelectionRadio().Checked = True
			Else
				GetSolutionRadio().Checked = True
			End If

			' An output mode other than the three listed falls back to Preview.
			If CodeExtractor.Provider.Borders.Mode = CodeExtractor.PreviewMode.Preview Then
				GetPreviewRadio().Checked = True
			ElseIf CodeExtractor.Provider.Borders.Mode = CodeExtractor.PreviewMode.Print Then
				GetPrintRadio().Checked = True
			ElseIf CodeExtractor.Provider.Borders.Mode = CodeExtractor.PreviewMode.Export Then
				GetExportRadio().Checked = True
			Else
				GetPreviewRadio().Checked = True
			End If

			' The paper list is filled first so the selection calls that follow have items to
			' search. Selection by kind runs before selection by name.
			PopulatePaperSizes()
			SelectComboItem(PageBuilder.NormalizeText(CodeExtractor.Provider.Date.Name, 290, 294))
			SelectPaperKind(CodeExtractor.Provider.Watermark.Paper)
			SelectPaperByName(CodeExtractor.Provider.Watermark.Margins.PaperName)

			' A stored margin below the spinner's current Value, or above its Maximum, is replaced
			' in the provider by that Value and then shown. Otherwise the stored value is shown as
			' is. For example, stored 12 with Maximum 10.5 is replaced, while stored 0.5 against a
			' Value of 0.3 is kept. Or evaluates both comparisons.
			If Decimal.Compare(CodeExtractor.Provider.Watermark.Margins.LeftMargin, GetLeftMarginUpDown().Value) < 0 Or Decimal.Compare(CodeExtractor.Provider.Watermark.Margins.LeftMargin, GetLeftMarginUpDown().Maximum) > 0 Then
				CodeExtractor.Provider.Watermark.Margins.LeftMargin = GetLeftMarginUpDown().Value
				GetLeftMarginUpDown().Value = CodeExtractor.Provider.Watermark.Margins.LeftMargin
			Else
				GetLeftMarginUpDown().Value = CodeExtractor.Provider.Watermark.Margins.LeftMargin
			End If

			If Decimal.Compare(CodeExtractor.Provider.Watermark.Margins.RightMargin, GetRightMarginUpDown().Value) < 0 Or Decimal.Compare(CodeExtractor.Provider.Watermark.Margins.RightMargin, GetRightMarginUpDown().Maximum) > 0 Then
				CodeExtractor.Provider.Watermark.Margins.RightMargin = GetRightMarginUpDown().Value
				GetRightMarginUpDown().Value = CodeExtractor.Provider.Watermark.Margins.RightMargin
			Else
				GetRightMarginUpDown().Value = CodeExtractor.Provider.Watermark.Margins.RightMargin
			End If

			If Decimal.Compare(CodeExtractor.Provider.Watermark.Margins.TopMargin, GetTopMarginUpDown().Value) < 0 Or Decimal.Compare(CodeExtractor.Provider.Watermark.Margins.TopMargin, GetTopMarginUpDown().Maximum) > 0 Then
				CodeExtractor.Provider.Watermark.Margins.TopMargin = GetTopMarginUpDown().Value
				GetTopMarginUpDown().Value = CodeExtractor.Provider.Watermark.Margins.TopMargin
			Else
				GetTopMarginUpDown().Value = CodeExtractor.Provider.Watermark.Margins.TopMargin
			End If

			If Decimal.Compare(CodeExtractor.Provider.Watermark.Margins.BottomMargin, GetBottomMarginUpDown().Value) < 0 Or Decimal.Compare(CodeExtractor.Provider.Watermark.Margins.BottomMargin, GetBottomMarginUpDown().Maximum) > 0 Then
				CodeExtractor.Provider.Watermark.Margins.BottomMargin = GetBottomMarginUpDown().Value
				GetBottomMarginUpDown().Value = CodeExtractor.Provider.Watermark.Margins.BottomMargin
			Else
				GetBottomMarginUpDown().Value = CodeExtractor.Provider.Watermark.Margins.BottomMargin
			End If

			' The combo and the paper kind are selected again after the margins, this time with a
			' different number pair passed to NormalizeText.
			SelectComboItem(PageBuilder.NormalizeText(CodeExtractor.Provider.Date.Name, 262, 258))
			SelectPaperKind(CodeExtractor.Provider.Watermark.Paper)

			' Any orientation other than Landscape shows Portrait.
			Select Case CodeExtractor.Provider.Watermark.Orientation
				Case CodeExtractor.ResourceMarker.Portrait
					GetPortraitRadio().Checked = True
				Case CodeExtractor.ResourceMarker.Landscape
					GetLandscapeRadio().Checked = True
				Case Else
					GetPortraitRadio().Checked = True
			End Select

			' Each zoom radio is checked only on an exact match. A percent such as 75 leaves all
			' four unchecked.
			GetZoom100Radio().Checked = (CodeExtractor.Provider.Options.ZoomPercent = 100)
			GetZoom150Radio().Checked = (CodeExtractor.Provider.Options.ZoomPercent = 150)
			GetZoom200Radio().Checked = (CodeExtractor.Provider.Options.ZoomPercent = 200)
			GetZoom50Radio().Checked = (CodeExtractor.Provider.Options.ZoomPercent = 50)

			' The copies spinner and its label are fed from the Borders line-number settings, and
			' their Enabled state follows the checkbox.
			GetCopiesCheck().Checked = CodeExtractor.Provider.Borders.ShowLineNumbers
			GetCopiesUpDown().Value = CodeExtractor.Provider.Borders.LineNumberIncrement
			GetCopiesUpDown().Enabled = GetCopiesCheck().Checked
			GetCopiesLabel().Enabled = GetCopiesCheck().Checked
			GetCopiesLabel().Enabled = GetCopiesCheck().Checked

			GetFileNameCheck().Checked = CodeExtractor.Provider.Margins.Enabled
			GetPageNumberCheck().Checked = CodeExtractor.Provider.Paper.Enabled
			GetPageNumberTextBox().Text = CodeExtractor.Provider.Paper.Text
			GetFileNameTextBox().Text = CodeExtractor.Provider.Margins.Text

			' Every footer line control is enabled or disabled together with ShowConnectingLines.
			GetFooterCheck().Checked = CodeExtractor.Provider.Footer.ShowConnectingLines
			GetFooterColorPicker().Enabled = CodeExtractor.Provider.Footer.ShowConnectingLines
			GetFooterFontLabel().Enabled = CodeExtractor.Provider.Footer.ShowConnectingLines
			GetFooterSizeTextBox().Enabled = CodeExtractor.Provider.Footer.ShowConnectingLines
			GetFooterFontButton().Enabled = CodeExtractor.Provider.Footer.ShowConnectingLines

			GetIncludeOutlineCheck().Checked = CodeExtractor.Provider.Orientation.IncludeOutline
			GetIncludeCommentsCheck().Checked = CodeExtractor.Provider.Orientation.IncludeComments
			GetIncludeRegionsCheck().Checked = CodeExtractor.Provider.Orientation.IncludeRegions
			GetPrintBackgroundCheck().Checked = CodeExtractor.Provider.Orientation.PrintBackground
			GetPrinterTextBox().Text = CodeExtractor.Provider._printerName

			' The fonts are read under a hidden path: with none listed, no font is shown.
			Dim selectedItem As Object = Nothing
			If GetStyleList().Items.Count > 0 Then
				selectedItem = CType(GetStyleList().Items(0), PaperSizeItem)
				ApplyPrintState(CType(selectedItem, PaperSizeItem).GetText(), True)
			End If

			' The italic check shows the inverse of ColorMode, while both color pickers are
			' enabled by ColorMode itself.
			GetItalicCheck().Checked = Not CodeExtractor.Provider._fonts.ColorMode
			GetLineNumberCheck().Checked = CodeExtractor.Provider._fonts.UseEditorFonts
			GetBackgroundColorPicker().Enabled = CodeExtractor.Provider._fonts.ColorMode
			GetTextColorPicker().Enabled = CodeExtractor.Provider._fonts.ColorMode

			With GetBorderColorPicker()
				.Color = CodeExtractor.Provider.Layout.AlternativeColor
			End With

			With GetBorderWidthUpDown()
				.Value = CodeExtractor.Provider.Layout.AlphaBlend
				.Refresh()
			End With

			' The border color, width and their labels all follow UseAlternativeColor.
			GetShowHeaderCheck().Checked = CodeExtractor.Provider.Layout.UseAlternativeColor
			GetBorderColorPicker().Enabled = CodeExtractor.Provider.Layout.UseAlternativeColor
			GetBorderWidthUpDown().Enabled = CodeExtractor.Provider.Layout.UseAlternativeColor
			GetBorderWidthLabel().Enabled = CodeExtractor.Provider.Layout.UseAlternativeColor
			GetBorderColorLabel().Enabled = CodeExtractor.Provider.Layout.UseAlternativeColor
			GetBorderColorLabel().Enabled = CodeExtractor.Provider.Layout.UseAlternativeColor

			' The header's left, center and right texts go into three combos in that order, and
			' the footer block below does the same.
			Dim titleBlock As CodeExtractor.HeaderBlock = CodeExtractor.Provider.Colors.Header
			GetColumnCombo().Text = titleBlock.LeftText
			GetHeaderCombo().Text = titleBlock.CenterText
			GetOptionsCombo().Text = titleBlock.RightText

			Dim bodyBlock As CodeExtractor.TitleBlock = CodeExtractor.Provider.Colors.Footer
			GetLineSpacingCombo().Text = bodyBlock.LeftText
			GetZoomCombo().Text = bodyBlock.CenterText
			GetFontNameCombo().Text = bodyBlock.RightText

			GetCopiesUpDown().Value = CodeExtractor.Provider.Borders.LineNumberIncrement
			GetHeaderTextBox().Text = CodeExtractor.Provider.Header.Value
			' Kind can equal only one alignment value, so at most one button is pushed. If Kind
			' matches none of the three, no button is pushed.
			GetAlignmentToolBar().Buttons(0).Pushed = (CodeExtractor.Provider.Header.Kind = CodeExtractor.ValueKind.Left)
			GetAlignmentToolBar().Buttons(1).Pushed = (CodeExtractor.Provider.Header.Kind = CodeExtractor.ValueKind.Center)
			GetAlignmentToolBar().Buttons(2).Pushed = (CodeExtractor.Provider.Header.Kind = CodeExtractor.ValueKind.Right)

			' The first page option's text is converted with CInt and cast to ColorItemKind. Text
			' that CInt cannot convert throws, and the Catch handles it.
			selectedItem = CType(GetPageOptionList().Items(0), PaperSizeItem)
			ApplyPageOption(CType(CInt(CType(selectedItem, PaperSizeItem).GetText()), CodeExtractor.ColorItemKind))

			GetFooterColorPicker().Color = CodeExtractor.Provider.Footer.LineStyle.Color
			' The thickness is shown as text through CStr.
			GetFooterSizeTextBox().Text = CStr(CodeExtractor.Provider.Footer.LineStyle.Thickness)

			Dim currentStyle = CodeExtractor.Provider.CurrentIndentStyle()
			' The reset button is disabled only when editor fonts are used. Otherwise its Enabled
			' state is left unchanged.
			If CodeExtractor.Provider._fonts.UseEditorFonts Then
				GetResetButton().Enabled = False
			End If
		Catch ex As Exception
			Cursor = Cursors.Default
			CodeExtractor.ShowError(ex, "OptionsDlg_Load")
		End Try
		' This runs after both success and failure, so the form always leaves loading mode and the
		' extractor state is reset.
		isLoaded = True
		CodeExtractor.ResetState()
		Cursor = Cursors.Default
	End Sub
End Class
End Namespace

' Event handlers of the print options form copy each control's new state into the shared
' CodeExtractor.ConnectContext settings, then enable or disable the dependent controls, and many
' of them rebuild the preview with BuildPrintPreview(False, TokenParser.KeyBeta.Preview). Every
' handler first checks CodeExtractor.IsUpdatingControls, so filling the controls from the settings
' does not write those values back. The color handlers also check
' CodeExtractor.IsApplyingPrintState or _settings.HasChanges before rebuilding. The handlers that
' can throw report the error through CodeExtractor.ShowError, so an exception does not escape the
' event.
Option Compare Text

Namespace PrintPreview
    Partial Friend NotInheritable Class PrintOptionsForm
        Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
#End Region

#Region "code"

        ''' <summary>
        ''' The fonts check box value is inverted before it is stored through
        ''' PageBuilder.SetColorMode, so a checked box stores False.
        ''' </summary>
        Private Sub OnFontsToggled(ByVal c As System.Object, ByVal e As System.EventArgs)
            ' Each handler does nothing while IsUpdatingControls is true, so option changes are
            ' only taken up otherwise.
            If Not CodeExtractor.IsUpdatingControls Then
                PageBuilder.SetColorMode(Of S1PrintPreviewControl.clsFonts)(CodeExtractor.ConnectContext.Fonts, Not VSNETcodePrint2010.ColorPicker.IsChecked(Of System.Windows.Forms.CheckBox)(GetItalicCheck(), 760, 680), ChrW(864), 775)
                ' The background color picker's Enabled state is read back from Fonts after the
                ' write above, so it follows the value that was actually stored, not the raw check
                ' box.
                GetBackgroundColorPicker().Enabled = TokenParser.GetColorMode(Of S1PrintPreviewControl.clsFonts)(CodeExtractor.ConnectContext.Fonts, 915, 996)
                BuildPrintPreview(False, TokenParser.KeyBeta.Preview)
            End If
        End Sub

        Private Sub OnHeaderOptionChanged(ByVal c As System.Object, ByVal e As System.EventArgs)
            If Not CodeExtractor.IsUpdatingControls Then
                ' Only ShowHeader changes here, and the preview is not rebuilt.
                CodeExtractor.ConnectContext.CommandRouter.ShowHeader = VSNETcodePrint2010.ColorPicker.IsChecked(Of System.Windows.Forms.CheckBox)(GetHeaderCheck(), 759, 679)
            End If
        End Sub

        Private Sub OnFooterOptionChanged(ByVal c As System.Object, ByVal e As System.EventArgs)
            If Not CodeExtractor.IsUpdatingControls Then
                ' Although the handler is named for the footer, it stores the print background
                ' check box in PrintBackground and then rebuilds the preview.
                CodeExtractor.ConnectContext.CommandRouter.PrintBackground = VSNETcodePrint2010.ColorPicker.IsChecked(Of System.Windows.Forms.CheckBox)(GetPrintBackgroundCheck(), 377, 297)
                BuildPrintPreview(False, TokenParser.KeyBeta.Preview)
            End If
        End Sub

        Private Sub OnBreakOptionChanged(ByVal c As System.Object, ByVal e As System.EventArgs)
            If Not CodeExtractor.IsUpdatingControls Then
                ' The highlight state is stored in ConnectContext.Highlight and its Checked value
                ' is written to DiagnosticLog, with no preview rebuild.
                CodeExtractor.ConnectContext.Highlight = VSNETcodePrint2010.ColorPicker.IsChecked(Of System.Windows.Forms.CheckBox)(GetHighlightCheck(), 297, 377)
                CodeExtractor.DiagnosticLog.Write(GetHighlightCheck().Checked)
            End If
        End Sub

        Private Sub OnValidateAndApply(ByVal c As System.Object, ByVal e As System.EventArgs)
            If Not CodeExtractor.IsUpdatingControls Then
                ' The indent guide state is stored first, because the four SetEnabled calls below
                ' read it back from Indent.Enabled.
                CodeExtractor.ConnectContext.Indent.Enabled = VSNETcodePrint2010.ColorPicker.IsChecked(Of System.Windows.Forms.CheckBox)(GetIndentGuideCheck(), 55, 103)
                Bootstrapper.SetEnabled(Of System.Windows.Forms.Control)(GetIndentColorLabel(), CodeExtractor.ConnectContext.Indent.Enabled, ChrW(488), 472)
                Bootstrapper.SetEnabled(Of System.Windows.Forms.Control)(GetIndentColorButton(), CodeExtractor.ConnectContext.Indent.Enabled, ChrW(150), 166)
                Bootstrapper.SetEnabled(Of System.Windows.Forms.Control)(GetIndentColorPreview(), CodeExtractor.ConnectContext.Indent.Enabled, "g"c, 87)
                Bootstrapper.SetEnabled(Of System.Windows.Forms.Control)(GetIndentStyleCombo(), CodeExtractor.ConnectContext.Indent.Enabled, ChrW(800), 784)

                ' Warnings appear only when guides are being turned on. Each language whose indent
                ' style is vsIndentStyleNone gets its own exclamation box, so up to five boxes can
                ' show in a row before the rebuild.
                If CodeExtractor.ConnectContext.Indent.Enabled Then
                    If CodeExtractor.ConnectContext.GetBasicIndentStyle() = EnvDTE.vsIndentStyle.vsIndentStyleNone Then
                        Tokenizer.ShowMessage(Of Object, Object)(SourceCodeRenderer.LookupString(1345251000, 14L, 3), MsgBoxStyle.Exclamation, Nothing, 452, 390)
                    End If
                    If CodeExtractor.ConnectContext.GetCSharpIndentStyle() = EnvDTE.vsIndentStyle.vsIndentStyleNone Then
                        Tokenizer.ShowMessage(Of Object, Object)(CodeTreeForm.ReadCachedText(3, 1926745720, "Z"c), MsgBoxStyle.Exclamation, Nothing, 260, 326)
                    End If
                    If CodeExtractor.ConnectContext.GetCppIndentStyle() = EnvDTE.vsIndentStyle.vsIndentStyleNone Then
                        Tokenizer.ShowMessage(Of Object, Object)(TokenParser.DecodeCachedString(0, 667828097, Nothing), MsgBoxStyle.Exclamation, Nothing, 960, 898)
                    End If
                    If CodeExtractor.ConnectContext.GetJScriptIndentStyle() = EnvDTE.vsIndentStyle.vsIndentStyleNone Then
                        MsgBox(ResourceLookup.GetString(Nothing, Nothing, 1348462185, 2), MsgBoxStyle.Exclamation)
                    End If
                    If CodeExtractor.ConnectContext.GetXmlIndentStyle() = EnvDTE.vsIndentStyle.vsIndentStyleNone Then
                        MsgBox(StringDecryptor.LookupString(3, GetType(Bootstrapper.ResourceAnchor), 272573300), MsgBoxStyle.Exclamation)
                    End If
                End If

                ' The preview is rebuilt whether the guides were turned on or off, and after any
                ' warnings are closed.
                BuildPrintPreview(False, TokenParser.KeyBeta.Preview)
            End If
        End Sub

        Private Sub OnBorderOptionChanged(ByVal c As System.Object, ByVal e As System.EventArgs)
            If Not CodeExtractor.IsUpdatingControls Then
                CodeExtractor.ConnectContext.CommandRouter.ShowBorder = VSNETcodePrint2010.ColorPicker.IsChecked(Of System.Windows.Forms.CheckBox)(GetBorderCheck(), 774, 854)
            End If
        End Sub

        Private Sub OnColorOptionChanged(ByVal c As System.Object, ByVal e As System.EventArgs)
            If Not CodeExtractor.IsUpdatingControls Then
                ' Color printing is stored in ColorSettings.Enabled, and the label and panel below
                ' are enabled to match.
                CodeExtractor.ConnectContext.ColorSettings.Enabled = VSNETcodePrint2010.ColorPicker.IsChecked(Of System.Windows.Forms.CheckBox)(GetColorCheck(), 512, 592)
                Bootstrapper.SetEnabled(Of System.Windows.Forms.Control)(GetColorLabel(), CodeExtractor.ConnectContext.ColorSettings.Enabled, ChrW(938), 922)
                Bootstrapper.SetEnabled(Of System.Windows.Forms.Control)(GetColorPanel(), CodeExtractor.ConnectContext.ColorSettings.Enabled, ChrW(831), 783)
                ' The panel's Enabled property is also set directly, after the SetEnabled call
                ' above has run.
                GetColorPanel().Enabled = CodeExtractor.ConnectContext.ColorSettings.Enabled
                BuildPrintPreview(False, TokenParser.KeyBeta.Preview)
            End If
        End Sub

        Private Sub OnCaptionOptionChanged(ByVal c As System.Object, ByVal e As System.EventArgs)
            If Not CodeExtractor.IsUpdatingControls Then
                CodeExtractor.ConnectContext.CommandRouter.ShowCaption = VSNETcodePrint2010.ColorPicker.IsChecked(Of System.Windows.Forms.CheckBox)(GetCaptionCheck(), 814, 894)
            End If
        End Sub

        Private Sub OnListSelectionChanged(ByVal c As System.Object, ByVal e As System.EventArgs)
            If Not CodeExtractor.IsUpdatingControls Then
                ' The stored editor-fonts flag comes from the line number check box, and that box
                ' also chooses below whether to load editor fonts or restore the saved ones.
                TokenParser.SetUseEditorFonts(Of S1PrintPreviewControl.clsFonts)(CodeExtractor.ConnectContext.Fonts, VSNETcodePrint2010.ColorPicker.IsChecked(Of System.Windows.Forms.CheckBox)(GetLineNumberCheck(), 300, 380), 740, 659)
                ' A wait cursor is shown and the whole form is disabled while fonts and colors are
                ' reloaded. Both are undone at the end of this handler.
                ReportPrinter.SetControlCursor(Of System.Windows.Forms.Control, System.Windows.Forms.Cursor)(Me, SourceCodeRenderer.GetWaitCursor(412, ChrW(490)), 154, ChrW(255))
                Bootstrapper.SetEnabled(Of System.Windows.Forms.Control)(Me, False, ChrW(1016), 968)

                ' When checked, fonts come from the editor and the reset button is disabled.
                ' Otherwise the reset button is enabled and the saved fonts and colors are
                ' restored.
                If VSNETcodePrint2010.ColorPicker.IsChecked(Of System.Windows.Forms.CheckBox)(GetLineNumberCheck(), 80, 0) Then
                    CodeExtractor.ConnectContext.LoadEditorFonts()
                    Bootstrapper.SetEnabled(Of System.Windows.Forms.Control)(GetResetButton(), False, "K"c, 123)
                Else
                    Bootstrapper.SetEnabled(Of System.Windows.Forms.Control)(GetResetButton(), True, ChrW(303), 287)
                    CodeExtractor.ConnectContext.RestoreFonts()
                    CodeExtractor.ConnectContext.RestoreColors()
                End If

                ' The first entry of the style list is read here, before the selection is checked.
                Dim item As PaperSizeItem = CType(GenericHelpers.GetListItems(Of System.Windows.Forms.ListBox)(GetStyleList(), 13, "J"c)(0), PaperSizeItem)
                ' ApplyPrintState runs only when exactly one style is selected, passing that
                ' item's text. With no selection or several, the controls keep their current
                ' values.
                If GetStyleList().SelectedItems.Count = 1 Then
                    item = CType(GetStyleList().SelectedItem, PaperSizeItem)
                    ApplyPrintState(item.GetText(), True)
                End If

                ' The form is re-enabled and the default cursor restored, undoing the state set
                ' before the reload.
                Me.Enabled = True
                Me.Cursor = System.Windows.Forms.Cursors.Default
            End If
        End Sub

        Private Sub OnColorChanged(ByVal c As System.Object, ByVal e As VSNETcodePrint2010.ColorEventArgs)
            ' The error text is looked up before the Try so the Catch can pass it to ShowError.
            Dim message As String = ResourceLookup.GetString(Nothing, Nothing, 1348464060, 8)
            Try
                If Not CodeExtractor.IsUpdatingControls Then
                    ' The color preview control is refreshed before the styles change.
                    CodeTreeForm.RefreshControl(Of System.Windows.Forms.Control)(GetColorPreview(), ChrW(217), 245)
                    ' The text of each selected entry in the color list is parsed as an integer
                    ' that indexes ConnectContext.Styles, and the new color goes into that style's
                    ' Shade. For example, selected items "2" and "5" update Styles(2) and
                    ' Styles(5).
                    For Each item As PaperSizeItem In ProjectItemPrinter.GetSelectedItems(Of System.Windows.Forms.ListBox)(GetColorList(), ChrW(415), 387)
                        CodeExtractor.ConnectContext.Styles(PreviewForm.ParseInteger(Of String)(item.GetText(), "C"c, 14)).Shade.Color = e.color
                    Next
                    ' The preview is rebuilt only when _settings.HasChanges is false.
                    If Not _settings.HasChanges Then
                        BuildPrintPreview(False, TokenParser.KeyBeta.Preview)
                    End If
                End If
            Catch ex As Exception
                CodeExtractor.ShowError(ex, message)
            End Try
        End Sub

        Private Sub OnFontColorApplied(ByVal c As System.Object, ByVal e As VSNETcodePrint2010.ColorEventArgs)
            Dim message As String = ResourceLookup.GetString(Nothing, Nothing, 1348464049, 5)
            Try
                If Not CodeExtractor.IsUpdatingControls Then
                    ' Each selected style's font is looked up by the item's text in
                    ' ConnectContext.Fonts. The new color is turned into an HTML color string with
                    ' OutlineWriter2.ColorToHtml and stored as that font's foreground.
                    For Each item As PaperSizeItem In ProjectItemPrinter.GetSelectedItems(Of System.Windows.Forms.ListBox)(GetStyleList(), ChrW(938), 950)
                        Dim font As Object = PagePreviewRenderer.GetClipFont(Of S1PrintPreviewControl.clsFonts, String)(CodeExtractor.ConnectContext.Fonts, item.GetText(), ChrW(311), 381)
                        ' If the looked-up object is not a clsFont, TryCast yields Nothing and
                        ' that value is what SetForeground receives.
                        TraceLogger2.SetForeground(Of S1PrintPreviewControl.clsFont, String)(TryCast(font, S1PrintPreviewControl.clsFont), OutlineWriter2.ColorToHtml(e.color, "d"c, "x"c), ChrW(195), 246)
                    Next
                    ' While ApplyPrintState sets the controls, the foreground change is stored but
                    ' the preview is not rebuilt here.
                    If Not CodeExtractor.IsApplyingPrintState Then
                        BuildPrintPreview(False, TokenParser.KeyBeta.Preview)
                    End If
                End If
            Catch ex As Exception
                CodeExtractor.ShowError(ex, message)
            End Try
        End Sub

        Private Sub OnTextColorApplied(ByVal c As System.Object, ByVal e As VSNETcodePrint2010.ColorEventArgs)
            Dim message As String = ResourceLookup.GetString(Nothing, Nothing, 1348464049, 5)
            Try
                If Not CodeExtractor.IsUpdatingControls Then
                    ' The loop follows the foreground handler, but the HTML color string is stored
                    ' as the font's background through SetFontBackground.
                    For Each item As PaperSizeItem In ProjectItemPrinter.GetSelectedItems(Of System.Windows.Forms.ListBox)(GetStyleList(), ChrW(778), 790)
                        Dim font As Object = PagePreviewRenderer.GetClipFont(Of S1PrintPreviewControl.clsFonts, String)(CodeExtractor.ConnectContext.Fonts, item.GetText(), ChrW(401), 475)
                        VSNETcodePrint2010.ColorEventArgs.SetFontBackground(Of String, S1PrintPreviewControl.clsFont)(TryCast(font, S1PrintPreviewControl.clsFont), OutlineWriter2.ColorToHtml(e.color, ChrW(269), ChrW(273)), ChrW(621), 559)
                    Next
                    ' As in the foreground handler, the preview is not rebuilt while
                    ' ApplyPrintState sets the controls.
                    If Not CodeExtractor.IsApplyingPrintState Then
                        BuildPrintPreview(False, TokenParser.KeyBeta.Preview)
                    End If
                End If
            Catch ex As Exception
                CodeExtractor.ShowError(ex, message)
            End Try
        End Sub

        Private Sub OnBackColorChanged(ByVal c As System.Object, ByVal e As VSNETcodePrint2010.ColorEventArgs)
            If Not CodeExtractor.IsUpdatingControls Then
                ' The indent guide color is stored and its preview swatch is refreshed, so the
                ' swatch and the rebuilt preview both show the new color.
                CodeExtractor.ConnectContext.Indent.Guide.Color = e.color
                CodeTreeForm.RefreshControl(Of System.Windows.Forms.Control)(GetIndentColorPreview(), ChrW(923), 951)
                BuildPrintPreview(False, TokenParser.KeyBeta.Preview)
            End If
        End Sub

        Private Sub OnComboSelectionChanged(ByVal c As System.Object, ByVal e As System.EventArgs)
            If Not CodeExtractor.IsUpdatingControls Then
                ' The text of the selected paper combo entry is stored as
                ' Watermark.Margins.PaperName. PopulatePaperSizes then runs after that name is
                ' stored and before the preview is rebuilt.
                CodeExtractor.ConnectContext.Watermark.Margins.PaperName = My.MyApplication.ToStringValue(Of Object)(PageBuilder.GetSelectedItem(Of System.Windows.Forms.ComboBox)(GetPaperCombo(), 712, ChrW(679)), 294, 301)
                PopulatePaperSizes()
                BuildPrintPreview(False, TokenParser.KeyBeta.Preview)
            End If
        End Sub

#End Region
    End Class
End Namespace

' Event handlers for the print options form. Each handler reads a control, writes the value onto
' the shared CodeExtractor.Provider settings, and then mostly rebuilds the preview through
' BuildPrintPreview. The handlers share the CodeExtractor.IsUpdatingControls flag: they return
' early while it is set, and most of them set it around their own work. The handlers that set it
' also clear it in their Catch, so a failed rebuild does not leave the form ignoring input.
' Exceptions go to CodeExtractor.ShowError instead of escaping the event. ApplySettings pulls
' stored margins back inside the range of their numeric inputs.
Option Compare Text

Namespace PrintPreview
    Partial Friend NotInheritable Class PrintOptionsForm
        Inherits System.Windows.Forms.Form

        'Required by the Windows Form Designer

#Region "Form Events"
        ''' <summary>
        ''' Any margin outside its input's Minimum..Maximum is replaced by a default: 2 when
        ''' UnitName is empty, otherwise 0.5. For example, TopMargin 40 with a Maximum of 10 and an
        ''' empty UnitName becomes 2. Because of Option Compare Text, the UnitName check is a text
        ''' comparison. IIf returns Object, so CDec converts the result back to Decimal.
        ''' </summary>
        Private Sub ApplySettings()
            With CodeExtractor.Provider.Watermark.Margins
                If .TopMargin < TopMarginInput.Minimum Or .TopMargin > TopMarginInput.Maximum Then
                    .TopMargin = CDec(IIf(.UnitName = "", 2, 0.5))
                End If
                If .LeftMargin < LeftMarginInput.Minimum Or .LeftMargin > LeftMarginInput.Maximum Then
                    .LeftMargin = CDec(IIf(.UnitName = "", 2, 0.5))
                End If
                If .RightMargin < RightMarginInput.Minimum Or .RightMargin > RightMarginInput.Maximum Then
                    .RightMargin = CDec(IIf(.UnitName = "", 2, 0.5))
                End If
                If .BottomMargin < BottomMarginInput.Minimum Or .BottomMargin > BottomMarginInput.Maximum Then
                    .BottomMargin = CDec(IIf(.UnitName = "", 2, 0.5))
                End If
            End With
        End Sub

        Private Sub OnFontSelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Dim procName As String = ""
            ' IsUpdatingControls acts as a reentrancy guard. Handlers set it while they change
            ' controls or rebuild the preview, so change events raised by that work return here
            ' without doing anything.
            If Not CodeExtractor.IsUpdatingControls Then
                ' The checkbox state is stored on the provider before the Try, so it is kept even
                ' if the import or preview work fails.
                CodeExtractor.Provider._fonts.UseEditorFonts = GetLineNumberCheck.Checked
                ' The form is disabled and shows a wait cursor during the work; the Finally block
                ' restores both, even after an exception.
                Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Me.Enabled = False
                Try
                    ' Fonts and colours are imported and settings written only when the checkbox
                    ' is cleared.
                    If Not GetLineNumberCheck.Checked Then
                        CodeExtractor.Provider.ImportFontsAndColors()
                        CodeExtractor.Provider.WriteSettings()
                    End If
                    ' o starts as the first list item, but print state is applied only when
                    ' exactly one style is selected; with none or several selected, nothing is
                    ' applied. An empty list makes Items(0) throw, and ShowError reports it.
                    Dim o As Object = CType(GetStyleList.Items(0), PaperSizeItem)
                    If GetStyleList.SelectedItems.Count = 1 Then
                        o = CType(GetStyleList.SelectedItem, PaperSizeItem)
                        ApplyPrintState(CType(o, PaperSizeItem).GetText(), True)
                    End If
                Catch ex As Exception
                    CodeExtractor.ShowError(ex, procName)
                Finally
                    Me.Enabled = True
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                End Try
            End If
        End Sub

        Private Sub OnApplyFontsClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Dim procName As String = ""
            Try
                If Not CodeExtractor.IsUpdatingControls Then
                    ' Each selected style's font entry is looked up by the item's text and gets
                    ' the Bold checkbox state; the preview is then rebuilt once, after the loop.
                    For Each item As PaperSizeItem In GetStyleList.SelectedItems
                        Dim oFont As Object = CodeExtractor.Provider._fonts.Item(item.GetText())
                        CType(oFont, S1PrintPreviewControl.clsFont).Bold = GetBoldCheck.Checked
                    Next
                    BuildPrintPreview(False, CType(3, TokenParser.KeyBeta))
                End If
            Catch ex As Exception
                CodeExtractor.ShowError(ex, procName)
            End Try
        End Sub

        Private Sub OnFontComboChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Dim mode As TokenParser.KeyBeta
            Dim o As Object
            Dim procName As String = ""
            If Not CodeExtractor.IsUpdatingControls Then
                Try
                    o = CType(ColorModeCombo.SelectedItem, PaperSizeItem)
                    ' The guard is set before the mode is applied, so control changes made during
                    ' the rebuild do not re-enter this handler.
                    CodeExtractor.IsUpdatingControls = True
                    ' The selected item's text must parse as an integer. For example, "2" becomes
                    ' KeyBeta value 2, while non-numeric text makes CInt throw into the Catch
                    ' below.
                    mode = CType(CInt(CType(o, PaperSizeItem).GetText()), TokenParser.KeyBeta)
                    CodeExtractor.Provider.Logo.Language = mode
                    BuildPrintPreview(False, mode)
                    CodeExtractor.IsUpdatingControls = False
                Catch ex As Exception
                    ' Clearing the guard here keeps the form responsive after a failed rebuild.
                    CodeExtractor.IsUpdatingControls = False
                    CodeExtractor.ShowError(ex, procName)
                End Try
            End If
        End Sub

        Private Sub OnResetClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
            ' The guard is held while settings are reloaded, so change events raised by the
            ' repopulated controls return immediately.
            CodeExtractor.IsUpdatingControls = True
            LoadSettingsIntoControls()
            CodeExtractor.IsUpdatingControls = False
        End Sub

        Private Sub OnColorReset(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Dim procName As String = ""
            If Not CodeExtractor.IsUpdatingControls Then
                Try
                    CodeExtractor.IsUpdatingControls = True
                    ' The controls are reset to a fixed colour and the value 30. Those control
                    ' values are then copied to the layout, so the provider matches what the
                    ' controls show.
                    LineColorPicker.Color = IsolatedSettingsStore.GetColor(187, 170)
                    LineWidthInput.Value = 30
                    CodeExtractor.Provider.Layout.AlternativeColor = LineColorPicker.Color
                    CodeExtractor.Provider.Layout.AlphaBlend = LineWidthInput.Value
                    BuildPrintPreview(False, CType(3, TokenParser.KeyBeta))
                    CodeExtractor.IsUpdatingControls = False
                Catch ex As Exception
                    CodeExtractor.IsUpdatingControls = False
                    CodeExtractor.ShowError(ex, procName)
                End Try
            End If
        End Sub

        Private Sub OnMarginChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Dim value As Decimal
            Dim procName As String = ""
            If Not CodeExtractor.IsUpdatingControls Then
                Try
                    value = LineWidthInput.Value
                    ' The preview is rebuilt only when the value really differs from the stored
                    ' one, so events that report an unchanged value cost nothing.
                    If CodeExtractor.Provider.Layout.AlphaBlend <> value Then
                        CodeExtractor.Provider.Layout.AlphaBlend = value
                        CodeExtractor.IsUpdatingControls = True
                        BuildPrintPreview(False, CType(3, TokenParser.KeyBeta))
                        CodeExtractor.IsUpdatingControls = False
                    End If
                Catch ex As Exception
                    CodeExtractor.IsUpdatingControls = False
                    CodeExtractor.ShowError(ex, procName)
                End Try
            End If
        End Sub

        Private Sub OnAlternativeColorChanged(ByVal sender As System.Object, ByVal e As VSNETcodePrint2010.ColorEventArgs)
            Dim procName As String = ""
            If Not CodeExtractor.IsUpdatingControls Then
                Try
                    ' The colour comes from the event arguments rather than from reading the
                    ' picker control.
                    CodeExtractor.Provider.Layout.AlternativeColor = e.color
                    CodeExtractor.IsUpdatingControls = True
                    BuildPrintPreview(False, CType(3, TokenParser.KeyBeta))
                    CodeExtractor.IsUpdatingControls = False
                Catch ex As Exception
                    CodeExtractor.IsUpdatingControls = False
                    CodeExtractor.ShowError(ex, procName)
                End Try
            End If
        End Sub

        Private Sub OnOrientationChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Dim procName As String = ""
            If Not CodeExtractor.IsUpdatingControls Then
                Try
                    ' The checkbox drives UseAlternativeColor, and the colour and width controls
                    ' and their labels are enabled only while it is on.
                    CodeExtractor.Provider.Layout.UseAlternativeColor = GetShowHeaderCheck.Checked
                    CodeExtractor.IsUpdatingControls = True
                    LineColorPicker.Enabled = CodeExtractor.Provider.Layout.UseAlternativeColor
                    LineWidthInput.Enabled = CodeExtractor.Provider.Layout.UseAlternativeColor
                    LineColorLabel.Enabled = CodeExtractor.Provider.Layout.UseAlternativeColor
                    LineWidthLabel.Enabled = CodeExtractor.Provider.Layout.UseAlternativeColor
                    LineWidthLabel.Enabled = CodeExtractor.Provider.Layout.UseAlternativeColor
                    BuildPrintPreview(False, CType(3, TokenParser.KeyBeta))
                    CodeExtractor.IsUpdatingControls = False
                Catch ex As Exception
                    CodeExtractor.IsUpdatingControls = False
                    CodeExtractor.ShowError(ex, procName)
                End Try
            End If
        End Sub

#End Region

    End Class
End Namespace

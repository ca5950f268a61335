' Event handlers for a print options form: two owner-draw routines paint sample lines in width
' lists, and the other handlers copy control values into CodeExtractor.Provider's settings. Every
' handler that writes settings first checks CodeExtractor.IsUpdatingControls, so values loaded
' into the controls by code are not written back. Most writers then call BuildPrintPreview(False,
' TokenParser.KeyBeta.Refresh) after the settings change, so the preview shows the new values. The
' font handlers also walk the shared pendingJobs collection and skip fonts marked IndividuallySet.
#Region "Imports"

Imports EnvDTE
Imports System.Windows.Forms

Imports System.Runtime.InteropServices


#End Region


Namespace PrintPreview

    Partial Friend NotInheritable Class PrintOptionsForm
        Inherits System.Windows.Forms.Form


        ''' <summary>
        ''' Owner-draw handler for the border width list. It paints each item as a horizontal line
        ''' in the border colour picker's colour, with a highlight frame when the item is selected
        ''' and a white frame otherwise, so an earlier highlight is painted over.
        ''' </summary>
        Private Sub DrawFontListItem(ByVal c As Object, ByVal e As DrawItemEventArgs)
            Dim highlightPen As Pen = Nothing
            Dim linePen As Pen = Nothing
            Dim lineWidth As Single
            Dim bounds As Rectangle
            Dim rect As Rectangle
            Dim x1 As Single
            Dim x2 As Single
            Dim y1 As Single
            Dim y2 As Single

            ' An index of -1 means there is no item to paint, so the handler leaves before
            ' Items(e.Index) is read.
            If e.Index = -1 Then Exit Sub
            bounds = e.Bounds
            rect = bounds
            'set the pen and width
            lineWidth = CSng(GetBorderWidthCombo().Items(e.Index) / 2)
            highlightPen = New Pen(TraceLogger2.GetNamedColor(346, 370))
            ' The pen is half the item's value wide, so an item of 4 draws a 2-pixel line.
            linePen = New Pen(GetBorderColorPicker().Color, lineWidth)

            x1 = OptionHelpers.GetRectangleMeasure(bounds, 130, ChrW(255)) + 5
            x2 = OptionHelpers.GetRectangleMeasure(bounds, 735, ChrW(674)) + bounds.Width - 5
            y1 = CSng(ControlOps.GetRectangleValue(bounds, 378, 341) + OptionHelpers.GetRectangleMeasure(bounds, 631, ChrW(520)) / 2)

            y2 = y1
            ' Working through bounds of 100x20 at (0,0): the frame rectangle becomes 96x16 at
            ' (2,2).
            rect.Inflate(-2, -2)
            If (e.State And DrawItemState.Selected) <> 0 Then
                e.Graphics.DrawRectangle(highlightPen, rect)
            Else
                e.Graphics.DrawRectangle(Pens.White, rect)
            End If

            ' Shrinking by 4 more gives 88x8 at (6,6), so the line runs from x=6 to x=94 at
            ' y=6+8/2=10, inside the frame.
            rect.Inflate(-4, -4)
            x1 = rect.X
            x2 = rect.X + rect.Width
            y1 = CSng(rect.Y + rect.Height / 2)
            y2 = y1
            e.Graphics.DrawLine(linePen, x1, y1, x2, y2)
            e.DrawFocusRectangle()
            ' Both pens are created on every paint, so they are disposed here, after the focus
            ' rectangle is drawn.
            highlightPen.Dispose()
            linePen.Dispose()

        End Sub

        ''' <summary>
        ''' Applies the chosen border width to every selected entry and reports any exception
        ''' through CodeExtractor.ShowError under procName.
        ''' </summary>
        Private Sub ApplySettings(ByVal c As Object, ByVal e As EventArgs)
            Dim procName As String = ResourceLookup.GetString(Nothing, Nothing, 1348464049, 5)

            Try
                If Not CodeExtractor.IsUpdatingControls Then
                    For Each item As PaperSizeItem In GetEntryList().SelectedItems
                        ' Each entry's text is parsed as an integer index into FontEntries. The
                        ' width goes through CDbl and then CShort, so "2.0" is accepted and 2.5
                        ' rounds to the even value 2.
                        CodeExtractor.Provider.FontEntries(CInt(item.GetText())).Border.Width = CShort(CDbl(GetBorderWidthCombo().SelectedItem.ToString()))
                    Next

                    ' The preview is rebuilt only when _settings reports no pending changes.
                    If Not _settings.HasChanges Then
                        BuildPrintPreview(False, TokenParser.KeyBeta.Refresh)
                    End If
                End If
            Catch ex As Exception
                CodeExtractor.ShowError(ex, procName)
            End Try

        End Sub

        ''' <summary>
        ''' Copies the font combo's text as the font name, first onto each selected style and then
        ''' onto each pending font that was not set individually.
        ''' </summary>
        Private Sub SaveFontSettings(ByVal c As Object, ByVal e As EventArgs)
            Dim selectedFont As S1PrintPreviewControl.clsFont = Nothing
            Dim font As S1PrintPreviewControl.clsFont

            ' Font names are not applied while the controls are being set.
            If CodeExtractor.IsUpdatingControls Then Exit Sub
            ' Nothing is written while print state is being applied, so the later check at the
            ' rebuild always passes when it is reached.
            If CodeExtractor.IsApplyingPrintState Then Exit Sub

            For Each item As PaperSizeItem In GetStyleList().SelectedItems
                ' Selected styles take the name whether or not they are IndividuallySet.
                selectedFont = PagePreviewRenderer.GetClipFont(CodeExtractor.Provider._fonts, item.GetText(), ChrW(748), 678)
                selectedFont.Name = GetFontCombo().Text
            Next

            ' pendingJobs is read from index 1 up to Count, and each element's text names a font
            ' in Provider._fonts.
            For index As Integer = 1 To pendingJobs.Count
                font = PagePreviewRenderer.GetClipFont(CodeExtractor.Provider._fonts, CStr(pendingJobs(index)), ChrW(550), 620)
                If Not font.IndividuallySet Then
                    font.Name = GetFontCombo().Text
                End If
            Next

            If Not CodeExtractor.IsApplyingPrintState Then
                BuildPrintPreview(False, TokenParser.KeyBeta.Refresh)
            End If

        End Sub

        ''' <summary>
        ''' Logs an entry, then sets the font size from the orientation combo's text. A text that is
        ''' not numeric makes CInt throw, and the Catch block reports it.
        ''' </summary>
        Private Sub ApplyFontSelections(ByVal c As Object, ByVal e As EventArgs)
            Dim procName As String = ResourceLookup.GetString(Nothing, Nothing, 1348464051, 7)
            Dim selectedFont As S1PrintPreviewControl.clsFont
            Dim font As S1PrintPreviewControl.clsFont

            Try
                CodeExtractor.Logger.WriteEntry(SourceCodeRenderer.LookupString(1345249338, 4L, 0), CodeTreeForm.ReadCachedText(7, 1926745753, ChrW(236)), ResourceLookup.GetString(Nothing, Nothing, 1348464060, 8))

                If Not CodeExtractor.IsUpdatingControls Then
                    If Not CodeExtractor.IsApplyingPrintState Then
                        selectedFont = Nothing

                        ' selectedFont ends up holding the last selected style's font, or stays
                        ' Nothing when nothing is selected. That value is passed to the flag test
                        ' below.
                        For Each item As PaperSizeItem In GetStyleList().SelectedItems
                            selectedFont = PagePreviewRenderer.GetClipFont(CodeExtractor.Provider._fonts, item.GetText(), ChrW(39), 109)
                            selectedFont.Size = CInt(GetOrientationCombo().Text)
                        Next

                        If Not CharBuffer.GetFontFlag(selectedFont, 402, 404) Then
                            ' Pending fonts are resized only when the flag test is false, and
                            ' those set individually keep their size.
                            For index As Integer = 1 To pendingJobs.Count
                                font = PagePreviewRenderer.GetClipFont(CodeExtractor.Provider._fonts, CStr(pendingJobs(index)), ChrW(952), 1010)
                                If Not font.IndividuallySet Then
                                    font.Size = CInt(GetOrientationCombo().Text)
                                End If
                            Next
                        End If
                    End If

                    If Not CodeExtractor.IsApplyingPrintState Then
                        BuildPrintPreview(False, TokenParser.KeyBeta.Refresh)
                    End If
                End If
            Catch ex As Exception
                CodeExtractor.ShowError(ex, procName)
            End Try

        End Sub

        ''' <summary>
        ''' Same drawing as the border list, but for the footer width list: the pen uses the full
        ''' item value (4 draws a 4-pixel line) and the footer colour picker's colour.
        ''' </summary>
        Private Sub DrawPreviewItem(ByVal c As Object, ByVal e As DrawItemEventArgs)
            Dim highlightPen As Pen = Nothing
            Dim linePen As Pen = Nothing
            Dim lineWidth As Single
            Dim bounds As Rectangle
            Dim rect As Rectangle
            Dim x1 As Single
            Dim x2 As Single
            Dim y1 As Single
            Dim y2 As Single

            If e.Index = -1 Then Exit Sub
            bounds = e.Bounds
            rect = bounds
            'set the pen and width
            lineWidth = CSng(GetFooterWidthCombo().Items(e.Index))
            highlightPen = New Pen(TraceLogger2.GetNamedColor(978, 1018))
            linePen = New Pen(GetFooterColorPicker().Color, lineWidth)

            x1 = OptionHelpers.GetRectangleMeasure(bounds, 276, ChrW(361)) + 5
            x2 = OptionHelpers.GetRectangleMeasure(bounds, 346, ChrW(295)) + bounds.Width - 5
            y1 = CSng(ControlOps.GetRectangleValue(bounds, 271, 288) + OptionHelpers.GetRectangleMeasure(bounds, 231, ChrW(152)) / 2)

            y2 = y1
            rect.Inflate(-2, -2)
            If (e.State And DrawItemState.Selected) <> 0 Then
                e.Graphics.DrawRectangle(highlightPen, rect)
            Else
                e.Graphics.DrawRectangle(Pens.White, rect)
            End If

            rect.Inflate(-4, -4)
            x1 = rect.X
            x2 = rect.X + rect.Width
            y1 = CSng(rect.Y + rect.Height / 2)
            y2 = y1
            e.Graphics.DrawLine(linePen, x1, y1, x2, y2)
            e.DrawFocusRectangle()
            highlightPen.Dispose()
            linePen.Dispose()

        End Sub

        Private Sub ApplyPaperWidth(ByVal c As Object, ByVal e As EventArgs)
            If Not CodeExtractor.IsUpdatingControls Then
                ' The selected footer width goes through CDbl and then CShort, so a fractional
                ' entry is rounded before it is stored as the thickness.
                CodeExtractor.Provider.Footer.LineStyle.Thickness = CShort(CDbl(GetFooterWidthCombo().SelectedItem.ToString()))
                BuildPrintPreview(False, TokenParser.KeyBeta.Refresh)
            End If

        End Sub

        Private Sub ApplyDocumentTitle(ByVal c As Object, ByVal e As EventArgs)
            Dim item As PaperSizeItem

            If Not CodeExtractor.IsUpdatingControls Then
                ' The cast fails if the selected item is not a PaperSizeItem.
                item = DirectCast(GetTitleCombo().SelectedItem, PaperSizeItem)
                CodeExtractor.Provider.Watermark.Margins.UnitName = item.GetText()
                ' ApplyMarginSettings runs after the unit name is stored and before the rebuild,
                ' so the rebuild follows it.
                ApplyMarginSettings()
                BuildPrintPreview(False, TokenParser.KeyBeta.Refresh)
            End If

        End Sub

        ''' <summary>
        ''' Stores only the grid check state and does not rebuild, so the preview reflects it on the
        ''' next rebuild started by another handler.
        ''' </summary>
        Private Sub ApplyGridOption(ByVal c As Object, ByVal e As EventArgs)
            If Not CodeExtractor.IsUpdatingControls Then
                CodeExtractor.Provider.Margins.ShowGrid = GetGridCheck().Checked
            End If

        End Sub

        ''' <summary>
        ''' Like the grid option, this only stores the check state in Margins.Enabled and triggers
        ''' no rebuild.
        ''' </summary>
        Private Sub ApplyHeaderOption(ByVal c As Object, ByVal e As EventArgs)
            If Not CodeExtractor.IsUpdatingControls Then
                CodeExtractor.Provider.Margins.Enabled = GetShowPreviewCheck().Checked
            End If

        End Sub

        ''' <summary>
        ''' Stores the footer check state as ShowConnectingLines without rebuilding the preview.
        ''' </summary>
        Private Sub ApplyFooterOption(ByVal c As Object, ByVal e As EventArgs)
            If Not CodeExtractor.IsUpdatingControls Then
                CodeExtractor.Provider.Footer.ShowConnectingLines = GetFooterCheck().Checked
            End If

        End Sub

    End Class
End Namespace

' Handles the paper, folder, image-file and color-style controls of the print options form,
' writing each choice into the shared settings under CodeExtractor.Provider and rebuilding the
' preview for paper and style changes. PrintDocument loads the stored settings, fills the controls
' while IsUpdatingControls is raised, and then builds the preview once. The change handlers check
' that flag, so filling the controls does not feed back into the settings. PopulatePaperSizes
' fills the paper list with each paper's RawKind number kept as item text, which LoadPaperSettings
' later parses back into a PaperKind.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Microsoft.VisualStudio.CommandBars
Imports VSLangProj
Imports Extensibility

Namespace PrintPreview
Partial Friend NotInheritable Class PrintOptionsForm
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Skipped while IsUpdatingControls is True, which PrintDocument sets while it fills the
	''' controls, so loading values does not write them back or rebuild the preview.
	''' </summary>
	Private Sub LoadPaperSettings(ByVal c As System.Object, ByVal e As System.EventArgs)
        If PrintPreview.CodeExtractor.IsUpdatingControls = False Then
            ' Each paper item's text is a RawKind number stored as a string by PopulatePaperSizes;
            ' CInt turns it back into a number and it is cast to PaperKind, so text "9" becomes
            ' PaperKind value 9.
            Dim item As PaperSizeItem = CType(Me.GetPaperSizeCombo().SelectedItem, PaperSizeItem)
            PrintPreview.CodeExtractor.Provider.Watermark.Paper = CType(CInt(item.GetText()), System.Drawing.Printing.PaperKind)
            Me.BuildPrintPreview(False, PrintPreview.TokenParser.KeyBeta.Normal)
        End If
    End Sub

	Private Sub BrowseFolderClick(ByVal c As System.Object, ByVal e As System.EventArgs)
        ' p stays empty when the dialog is cancelled, so the check below leaves both the text box
        ' and the stored folder unchanged.
        Dim p As String = ""
        Dim fd As System.Windows.Forms.FolderBrowserDialog = CType(Me.GetFolderDialog(), System.Windows.Forms.FolderBrowserDialog)

        fd.Description = "Output folder to save the file."
        fd.ShowNewFolderButton = False
        ' The dialog opens at the folder already stored, so browsing again starts from the last
        ' folder chosen.
        fd.SelectedPath = PrintPreview.CodeExtractor.Provider.Settings.ImageFolder
        If fd.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            p = fd.SelectedPath()
        End If
        fd = Nothing
        If p <> "" Then
            ' The text box and Settings.ImageFolder are updated together so the form and the
            ' settings show the same path.
            Me.GetFolderTextBox().Text() = p
            PrintPreview.CodeExtractor.Provider.Settings.ImageFolder = p
        End If
    End Sub


    Private Sub BrowseFileClick(ByVal c As System.Object, ByVal e As System.EventArgs)
        Dim f As System.Windows.Forms.OpenFileDialog = CType(Me.GetOpenDialog(), System.Windows.Forms.OpenFileDialog)

        f.Multiselect = True
        f.Filter = "Images (*.GIF,*.JPG,*.JPEG,*.BMP)|*.GIF; *.JPG; *.JPEG; *.BMP"
        f.Title = "Select the image to insert."
        f.FilterIndex = 2
        f.RestoreDirectory = True
        f.FileName = ""

        If f.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            ' Only FileName, the first selected path, is kept. It is stored in the image settings
            ' and shown in the image text box; a cancel changes neither.
            PrintPreview.CodeExtractor.Provider.ImageSettings.FileName = f.FileName()
            Me.GetImageTextBox().Text() = f.FileName
        Else
            'nothing to do
            f = Nothing
            Exit Sub
        End If
        f = Nothing
    End Sub

    Private Sub ShowPreviewClick(ByVal c As System.Object, ByVal e As System.EventArgs)
        Dim st As String = ""
        Try
            PrintPreview.CodeExtractor.Logger.WriteEntry("", "", "")
            st = ""
            ' SaveSettings runs before the form is hidden, so if it throws, ShowError reports it
            ' and the form stays visible.
            PrintPreview.CodeExtractor.Provider.SaveSettings()
            ' The form is hidden rather than closed, so the same instance keeps its controls and
            ' can be shown again.
            Me.Visible = False
        Catch ex As Exception
            PrintPreview.CodeExtractor.ShowError(ex, st)
        End Try
    End Sub

    Private Sub OpenSettingsDialog(ByVal c As System.Object, ByVal e As System.EventArgs)
        Try
            Dim f As New MainForm
            ' The current choices are saved before the modal MainForm is built from this form and
            ' its project tree.
            PrintPreview.CodeExtractor.Provider.SaveSettings()
            f.BuildTree(Me, Me.GetProjectTree())
            f.ShowDialog(Me)
            ' Dispose is reached only when building and showing the dialog succeed; any exception
            ' goes to a message box instead.
            f.Dispose()
        Catch exp As Exception
            MsgBox(exp.Message)
        End Try
    End Sub

	Friend Sub PrintDocument()
        Try

            ' When LoadSettings(False) returns False, the controls and the preview are left as
            ' they were.
            If PrintPreview.CodeExtractor.Provider.LoadSettings(False) = True Then

                ' IsUpdatingControls stays True only while the controls are filled, so the change
                ' handlers return early. It is cleared before the single preview rebuild below.
                PrintPreview.CodeExtractor.IsUpdatingControls = True
                Me.LoadSettingsIntoControls()
                PrintPreview.CodeExtractor.IsUpdatingControls = False
                Me.BuildPrintPreview(False, PrintPreview.TokenParser.KeyBeta.Normal)
            End If

        Catch ex As Exception
            ' Clearing the flag here keeps an error during filling from leaving every change
            ' handler disabled.
            PrintPreview.CodeExtractor.IsUpdatingControls = False
            Dim x As Exception
            x = ex
            MsgBox(x.Message)
        End Try
	End Sub

	Private Sub BrowseOutputFile(ByVal c As System.Object, ByVal e As System.EventArgs)
        Dim f As System.Windows.Forms.OpenFileDialog = CType(Me.GetOpenDialog(), System.Windows.Forms.OpenFileDialog)
        f.Multiselect = True
        f.Filter = "Images (*.GIF,*.JPG,*.JPEG,*.BMP)|*.GIF; *.JPG; *.JPEG; *.BMP"
        f.FilterIndex = 2
        f.Title = "Select the image to insert."
        f.FileName = ""
        f.RestoreDirectory = True

        If f.ShowDialog() = System.Windows.Forms.DialogResult.OK Then

            ' The chosen file goes into Settings.HeaderFile and is shown in the output text box.
            ' Only FileName, the first selection, is used, and a cancel changes nothing.
            PrintPreview.CodeExtractor.Provider.Settings.HeaderFile = f.FileName()
            Me.GetOutputTextBox().Text() = f.FileName

        Else
            'nothing to do
            f = Nothing
            Exit Sub
        End If

        f = Nothing
	End Sub

    Private Sub PopulatePaperSizes()
        Try

            PrintPreview.CodeExtractor.Logger.WriteEntry("", "", "")
            Dim dv As S1PrintPreviewControl.S1MultiDocument = CType(Me.GetPreviewControl().Document, S1PrintPreviewControl.S1MultiDocument)

            'default the list
            If Me.GetPrinterCombo().Items.Count = 0 Then
                ' The printer list is filled only while it is empty, so repeated calls keep its
                ' existing entries.
                Dim oName As Collection = dv.Printers

                Dim i As Integer
                ' Collection indexes start at 1, so the loop runs from 1 to Count.
                For i = 1 To oName.Count
                    Me.GetPrinterCombo().Items.Add(oName.Item(i))
                Next
            End If

            ' Paper sizes are listed only when at least one printer is in the list. With no
            ' printer the paper list is left as it was.
            If Me.GetPrinterCombo().Items.Count > 0 Then
                Me.GetPaperSizeCombo().Items.Clear()

                ' Sizes are read for the printer named in PrinterSettings, not the combo's current
                ' selection. Each size pairs its PaperName with its RawKind as a string.
                For Each pksize As System.Drawing.Printing.PaperSize In dv.GetPaperSizes(PrintPreview.CodeExtractor.Provider.PrinterSettings.PrinterName)
                    Try
                        Me.GetPaperSizeCombo().Items.Add(New PaperSizeItem(pksize.PaperName, CStr(pksize.RawKind)))
                    Catch ex As Exception
                        MsgBox(ex.ToString())
                    End Try
                Next pksize
            End If

            dv = Nothing
        Catch ex As Exception
            PrintPreview.CodeExtractor.ShowError(ex, "")
        End Try

    End Sub


    Private Sub OnColorModeChanged(ByVal c As Object, ByVal e As System.EventArgs)
        ' Three radio buttons share this handler, and c is compared by reference to tell which one
        ' fired. It acts only when the controls are not being filled, _settings has no pending
        ' changes, and exactly one color item is selected.
        If PrintPreview.CodeExtractor.IsUpdatingControls = False And _settings.HasChanges = False Then

            If Me.GetColorItemList().SelectedItems.Count = 1 Then
                Dim item As PaperSizeItem = CType(Me.GetColorItemList().SelectedItem, PaperSizeItem)
                ' The selected item's text is a ColorItemKind number, which picks the entry in
                ' FontEntries that is restyled.
                Dim ps As PrintPreview.CodeExtractor.ColorItemKind = CType(CInt(item.GetText()), PrintPreview.CodeExtractor.ColorItemKind)

                Select Case True

                    Case Me.GetStandardRadio() Is c
                        ' Only a button that is now checked writes the style, so an event from a
                        ' button being cleared does nothing.
                        If Me.GetStandardRadio().Checked = True Then
                            PrintPreview.CodeExtractor.Provider.FontEntries(ps).Style = PrintPreview.CodeExtractor.FontStyleFlag.Standard
                            Me.GetCustomPanel().Visible() = False
                            If _settings.HasChanges = False Then
                                Me.BuildPrintPreview(False, PrintPreview.TokenParser.KeyBeta.Normal)
                            End If
                        End If

                    Case Me.GetCustomRadio() Is c
                        If Me.GetCustomRadio().Checked = True Then
                            PrintPreview.CodeExtractor.Provider.FontEntries(ps).Style = PrintPreview.CodeExtractor.FontStyleFlag.Custom
                            Me.GetCustomPanel().Visible() = True
                            ' For Custom, the panel is shown and filled from that entry's stored
                            ' size and color.
                            Dim entry As PrintPreview.CodeExtractor.FontEntry2 = PrintPreview.CodeExtractor.Provider.FontEntries(ps)
                            Me.GetSizeCombo().Text = CStr(entry.Format.Size)
                            Me.GetColorPicker().Color = entry.Format.Color
                            Me.GetSizeCombo().Refresh()
                            If _settings.HasChanges = False Then
                                Me.BuildPrintPreview(False, PrintPreview.TokenParser.KeyBeta.Normal)
                            End If
                        End If

                    Case Me.GetPlainRadio() Is c
                        If Me.GetPlainRadio().Checked = True Then
                            PrintPreview.CodeExtractor.Provider.FontEntries(ps).Style = PrintPreview.CodeExtractor.FontStyleFlag.Plain
                            ' Plain hides the custom panel the same way Standard does, leaving the
                            ' stored size and color untouched.
                            Me.GetCustomPanel().Visible() = False
                            Me.GetSizeCombo().Refresh()
                            If _settings.HasChanges = False Then
                                Me.BuildPrintPreview(False, PrintPreview.TokenParser.KeyBeta.Normal)
                            End If
                        End If
                End Select
            End If
        End If
    End Sub

End Class 'class close
End Namespace

' Keeps the options form's main tab control sized to its layout and records which print mode radio
' button is selected. Layout changes call AdjustTabSize, which applies a tab item size and then
' recomputes the tab control's height. The radio handler stores the chosen mode in a shared
' setting.
Namespace PrintPreview
    Partial Friend NotInheritable Class PrintOptionsForm
        Inherits System.Windows.Forms.Form

#Region "Resize TabControl"
        Private Sub OnLayoutChanged(ByVal c As Object, ByVal e As System.EventArgs)
            Call AdjustTabSize()
        End Sub

        Friend Sub AdjustTabSize()
            Dim tabSize As System.Drawing.Size
            Dim tabs As System.Windows.Forms.TabControl = GetMainTabs()
            tabSize = New System.Drawing.Size(1, 1)
            ApplyTabItemSize(tabs, tabSize, 454, 414)

            ' The height comes from the value returned by Bootstrapper.GetTop, plus 10.
            GetMainTabs().Height = Bootstrapper.GetTop(GetMainTabs(), 1012, 1020) + 10
        End Sub
#End Region

        Private Sub OnRadioChecked(ByVal c As Object, ByVal e As System.EventArgs)
            Dim rb As System.Windows.Forms.RadioButton = CType(c, System.Windows.Forms.RadioButton)

            ' Calls where the sender is not checked are skipped, so a button being cleared cannot
            ' overwrite the current choice.
            If OptionDictionary.GetChecked(rb, 389, 494) Then
                ' The radios are tested in a fixed order, and the first checked one sets the mode.
                ' If none matches, the previous setting stays.
                If OptionDictionary.GetChecked(GetRawCodeRadio(), 350, 309) Then
                    CodeExtractor.Provider.Orientation.PrintFromClipboard = CodeExtractor.ProjectKind.RawTextNoColor
                ElseIf OptionDictionary.GetChecked(GetSmartPrintRadio(), 112, 27) Then
                    CodeExtractor.Provider.Orientation.PrintFromClipboard = CodeExtractor.ProjectKind.SmartColor
                ElseIf OptionDictionary.GetChecked(GetPreviewRadio(), 221, 182) Then
                    CodeExtractor.Provider.Orientation.PrintFromClipboard = CodeExtractor.ProjectKind.UsePreview
                ElseIf OptionDictionary.GetChecked(GetCmdPromptRadio(), 718, 677) Then
                    CodeExtractor.Provider.Orientation.PrintFromClipboard = CodeExtractor.ProjectKind.UseCmdLine
                ElseIf GetCrystalReportRadio().Checked Then
                    CodeExtractor.Provider.Orientation.PrintFromClipboard = CodeExtractor.ProjectKind.UseCrystalReport
                End If
            End If

        End Sub

    End Class
End Namespace

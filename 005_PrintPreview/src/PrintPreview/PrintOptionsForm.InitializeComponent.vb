Imports System.Drawing.Text

Namespace PrintPreview
Partial Friend NotInheritable Class PrintOptionsForm
    Inherits Form

#Region "Initialization"

    Friend Sub InitializeComponent()
        Dim procName As String = ""
        Try
            CodeExtractor.Logger.Write("", "", "")
            CodeExtractor.IsUpdatingControls = True
            isBuildingPreview = False
            Height = Height + 5
            Height = Height - 5
            Text = CodeExtractor.OutputFolder

            OptionsTree.Nodes.Clear()

            Dim node As TreeNode = OptionsTree.Nodes.Add("")
            node.ImageIndex = 3
            node.SelectedImageIndex = 2
            node.Tag = CodeExtractor.OptionPage.Page11

            node = OptionsTree.Nodes.Add("")
            node.ImageIndex = 3
            node.SelectedImageIndex = 2
            node.Tag = CodeExtractor.OptionPage.Page17

            node = OptionsTree.Nodes.Add("")
            With node
                .ImageIndex = 3
                .SelectedImageIndex = 2
                .Tag = CodeExtractor.OptionPage.Page13
            End With

            node = OptionsTree.Nodes.Add("")
            With node
                .ImageIndex = 3
                .SelectedImageIndex = 2
                .Tag = CodeExtractor.OptionPage.Page1
            End With

            node = OptionsTree.Nodes.Add("")
            With node
                .ImageIndex = 3
                .SelectedImageIndex = 2
                .Tag = CodeExtractor.OptionPage.Page5
            End With

            node = OptionsTree.Nodes.Add("")
            With node
                .ImageIndex = 3
                .SelectedImageIndex = 2
                .Tag = CodeExtractor.OptionPage.Page16
            End With

            node = OptionsTree.Nodes.Add("")
            With node
                .ImageIndex = 3
                .SelectedImageIndex = 2
                .Tag = CodeExtractor.OptionPage.Page9
            End With

            node = OptionsTree.Nodes.Add("")
            node.ImageIndex = 1
            node.Tag = CodeExtractor.OptionPage.Page2

            Dim child As TreeNode
            If CodeExtractor.ProjectFlags.ShowPage2 Then
                child = node.Nodes.Add("")
                child.ImageIndex = 3
                child.SelectedImageIndex = 2
                child.Tag = CodeExtractor.OptionPage.Page2
            End If
            If CodeExtractor.ProjectFlags.ShowPage7 Then
                child = node.Nodes.Add("")
                child.ImageIndex = 3
                child.SelectedImageIndex = 2
                child.Tag = CodeExtractor.OptionPage.Page7
            End If
            If CodeExtractor.ProjectFlags.ShowPage15 Then
                child = node.Nodes.Add("")
                child.ImageIndex = 3
                child.SelectedImageIndex = 2
                child.Tag = CodeExtractor.OptionPage.Page15
            End If

            node = OptionsTree.Nodes.Add("")
            With node
                .ImageIndex = 3
                .SelectedImageIndex = 2
                .Tag = CodeExtractor.OptionPage.Page3
            End With

            node = OptionsTree.Nodes.Add("")
            With node
                .ImageIndex = 3
                .SelectedImageIndex = 2
                .Tag = CodeExtractor.OptionPage.Page6
            End With

            node = OptionsTree.Nodes.Add("")
            With node
                .ImageIndex = 3
                .SelectedImageIndex = 2
                .Tag = CodeExtractor.OptionPage.Page18
            End With

            node = OptionsTree.Nodes.Add("")
            With node
                .ImageIndex = 3
                .SelectedImageIndex = 2
                .Tag = CodeExtractor.OptionPage.Page10
            End With

            node = OptionsTree.Nodes.Add("")
            With node
                .ImageIndex = 3
                .SelectedImageIndex = 2
                .Tag = CodeExtractor.OptionPage.Page12
            End With

            OptionsTree.ExpandAll()

            AddHandler ColorResetButton.Click, AddressOf OnColorReset
            AddHandler ColorResetButton.Click, AddressOf OnColorReset
            AddHandler FontPreviewCombo.DrawItem, AddressOf DrawFontListItem
            AddHandler FontPreviewCombo.SelectedIndexChanged, AddressOf ApplySettings
            AddHandler GetFontCombo.SelectedIndexChanged, AddressOf SaveFontSettings
            AddHandler GetOrientationCombo.SelectedIndexChanged, AddressOf ApplyFontSelections
            AddHandler PaperSizeCombo.DrawItem, AddressOf DrawPreviewItem
            AddHandler PaperSizeCombo.SelectedIndexChanged, AddressOf ApplyPaperWidth
            AddHandler DocumentTitleCombo.SelectedIndexChanged, AddressOf ApplyDocumentTitle
            AddHandler ModeCombo.SelectedIndexChanged, AddressOf OnFontComboChanged
            AddHandler GetBoldCheck.CheckedChanged, AddressOf OnApplyFontsClick
            AddHandler GetItalicCheck.CheckedChanged, AddressOf OnFontsToggled
            AddHandler HeaderCheck.CheckedChanged, AddressOf OnHeaderOptionChanged
            AddHandler GetPrintBackgroundCheck.CheckedChanged, AddressOf OnFooterOptionChanged
            AddHandler GetHighlightCheck.CheckedChanged, AddressOf OnBreakOptionChanged
            AddHandler ApplyCheck.CheckedChanged, AddressOf OnValidateAndApply
            AddHandler BorderCheck.CheckedChanged, AddressOf OnBorderOptionChanged
            AddHandler CaptionCheck.CheckedChanged, AddressOf OnCaptionOptionChanged
            AddHandler ColorCheck.CheckedChanged, AddressOf OnColorOptionChanged
            AddHandler ShadingCheck.CheckedChanged, AddressOf OnOrientationChanged
            AddHandler GridCheck.CheckedChanged, AddressOf ApplyGridOption
            AddHandler GetShowPreviewCheck.CheckedChanged, AddressOf ApplyHeaderOption
            AddHandler FooterCheck.CheckedChanged, AddressOf ApplyFooterOption
            AddHandler GetLineNumberCheck.CheckedChanged, AddressOf OnListSelectionChanged
            AddHandler ForeColorPicker.ColorChanged, AddressOf OnAlternativeColorChanged
            AddHandler HighlightColorPicker.ColorChanged, AddressOf OnColorChanged
            AddHandler GetTextColorPicker.ColorChanged, AddressOf OnTextColorApplied
            AddHandler GetBackgroundColorPicker.ColorChanged, AddressOf OnFontColorApplied
            AddHandler BackColorPicker.ColorChanged, AddressOf OnBackColorChanged
            AddHandler UnitCombo.SelectedIndexChanged, AddressOf OnComboSelectionChanged
            AddHandler GetZoomCombo.TextChanged, AddressOf OnLoad
            AddHandler GetLineSpacingCombo.TextChanged, AddressOf OnLoad
            AddHandler GetFontNameCombo.TextChanged, AddressOf OnLoad
            AddHandler GetHeaderCombo.TextChanged, AddressOf OnComboChanged
            AddHandler GetColumnCombo.TextChanged, AddressOf OnComboChanged
            AddHandler GetOptionsCombo.TextChanged, AddressOf OnComboChanged
            AddHandler PaperCombo.SelectedIndexChanged, AddressOf LoadPaperSettings
            AddHandler GetResetButton.Click, AddressOf OnFontSelectionChanged
            AddHandler BrowseFileButton.Click, AddressOf BrowseFileClick
            AddHandler PreviewButton.Click, AddressOf ShowPreviewClick
            AddHandler SettingsButton.Click, AddressOf OpenSettingsDialog
            AddHandler BrowseOutputButton.Click, AddressOf BrowseOutputFile
            AddHandler BrowseFolderButton.Click, AddressOf BrowseFolderClick
            AddHandler Me.Resize, AddressOf OnLayoutChanged
            AddHandler Me.Closed, AddressOf OnResetClick
            AddHandler LevelList.SelectedIndexChanged, AddressOf SyncListSelection
            AddHandler GetStyleList.SelectedIndexChanged, AddressOf UpdateListSelection
            AddHandler ModeRadio1.CheckedChanged, AddressOf OnRadioChecked
            AddHandler ModeRadio2.CheckedChanged, AddressOf OnRadioChecked
            AddHandler ModeRadio3.CheckedChanged, AddressOf OnRadioChecked
            AddHandler ModeRadio4.CheckedChanged, AddressOf OnRadioChecked
            AddHandler ViewRadio1.CheckedChanged, AddressOf SwitchPanelView
            AddHandler ZoomRadio1.CheckedChanged, AddressOf ApplyZoomChange
            AddHandler ZoomRadio2.CheckedChanged, AddressOf ApplyZoomChange
            AddHandler ZoomRadio3.CheckedChanged, AddressOf ApplyZoomChange
            AddHandler ZoomRadio4.CheckedChanged, AddressOf ApplyZoomChange
            AddHandler ViewRadio2.CheckedChanged, AddressOf SwitchPanelView
            AddHandler LayoutRadio1.CheckedChanged, AddressOf RadioButtonChanged
            AddHandler LayoutRadio2.CheckedChanged, AddressOf RadioButtonChanged
            AddHandler LayoutRadio3.CheckedChanged, AddressOf RadioButtonChanged
            AddHandler ColorModeRadio1.CheckedChanged, AddressOf OnColorModeChanged
            AddHandler GetPlainRadio.CheckedChanged, AddressOf OnColorModeChanged
            AddHandler ColorModeRadio2.CheckedChanged, AddressOf OnColorModeChanged
            AddHandler OptionsToolBar.ButtonClick, AddressOf OnToolBarButtonClick
            AddHandler OptionsTree.AfterSelect, AddressOf UpdateNodeImages
            AddHandler OptionsTree.AfterExpand, AddressOf SelectMatchingNode
            AddHandler MarginUpDown.ValueChanged, AddressOf OnMarginChanged
            AddHandler MarginUpDown.ValueChanged, AddressOf OnMarginChanged
            AddHandler TitleTextBox.TextChanged, AddressOf ApplyTextSetting
            AddHandler InputTextBox.TextChanged, AddressOf ReadTextInput
            AddHandler DecimalUpDown.ValueChanged, AddressOf ApplyDecimalSetting
            AddHandler ByteUpDown.ValueChanged, AddressOf ApplyByteDecimalSetting
            AddHandler CountUpDown.ValueChanged, AddressOf ApplyCountSetting
            AddHandler IndexUpDown.ValueChanged, AddressOf ApplyIndexSetting
            AddHandler LevelUpDown.ValueChanged, AddressOf ApplyLevelSetting
            AddHandler ResetTextBox.TextChanged, AddressOf ApplyAndResetTextSetting
            AddHandler SettingTextBox.TextChanged, AddressOf LoadTextBoxSetting

            CodeExtractor.ResetState()
            Dim i As Integer
            Dim item As Object
            With GetColumnCombo
                .Items.Clear()
                .Items.Add("")
                .Items.Add("")
                .Items.Add("")
                .Items.Add("")
                .Items.Add("")
                .Items.Add("")
                .Items.Add("")
                .Items.Add("")
                .Items.Add("")
                .Items.Add("")
                .Items.Add("")
                .Items.Add("")
                .Items.Add("")
                .Items.Add("")
                .Items.Add("")

                GetHeaderCombo.Items.Clear()
                GetOptionsCombo.Items.Clear()
                GetLineSpacingCombo.Items.Clear()
                GetZoomCombo.Items.Clear()
                GetFontNameCombo.Items.Clear()

                For i = 0 To .Items.Count - 1
                    item = .Items(i)
                    GetHeaderCombo.Items.Add(DirectCast(item, String))
                    GetOptionsCombo.Items.Add(DirectCast(item, String))
                    GetLineSpacingCombo.Items.Add(DirectCast(item, String))
                    GetZoomCombo.Items.Add(DirectCast(item, String))
                    GetFontNameCombo.Items.Add(DirectCast(item, String))
                Next
            End With

            ApplySettings()
            CodeExtractor.ResetState()

            Dim fonts As New InstalledFontCollection()
            GetFontCombo.Items.Clear()
            For i = 0 To fonts.Families.Length - 1
                Try
                    Dim testFont As New Font(fonts.Families(i).Name, 10.0F)
                    GetFontCombo.Items.Add(fonts.Families(i).Name)
                Catch ex As Exception
                End Try
            Next

            CodeExtractor.ResetState()
            With LevelList
                .Items.Clear()
                .Items.Add(New PaperSizeItem("", CStr(3)))
                .Items.Add(New PaperSizeItem("", CStr(2)))
                .Items.Add(New PaperSizeItem("", CStr(1)))
                .SelectedIndex = 0
            End With

            Dim sorted As New SortedList()
            Dim font As S1PrintPreviewControl.clsFont
            With GetStyleList
                .Items.Clear()
                Dim fontEnumerator As IDictionaryEnumerator = CType(CodeExtractor.Provider.Fonts, DictionaryBase).GetEnumerator()
                For i = 1 To pendingJobs.Count
                    pendingJobs.Remove(1)
                Next
                Do While fontEnumerator.MoveNext()
                    font = CType(fontEnumerator.Value, S1PrintPreviewControl.clsFont)
                    pendingJobs.Add(font.FontFor, font.FontFor)
                    sorted.Add(font.ID, font)
                Loop
                For i = 0 To sorted.Count - 1
                    font = CType(sorted.GetByIndex(i), S1PrintPreviewControl.clsFont)
                    CodeExtractor.ResetState()
                    .Items.Add(New PaperSizeItem(font.DisplayName, font.FontFor))
                Next
                If .Items.Count > 0 Then
                    .SelectedIndex = 0
                End If
            End With

            With DocumentTitleCombo
                .Items.Clear()
                CodeExtractor.ResetState()
                .Items.Add(New PaperSizeItem("", ""))
                .Items.Add(New PaperSizeItem("", ""))
                .SelectedIndex = 0
            End With

            With GetOrientationCombo
                .Items.Clear()
                .Items.AddRange(New Object() {"", "", "", "", "", "", "", "", "", "", "", ""})
                .SelectedIndex = 2
            End With

            CodeExtractor.ResetState()
            With ModeCombo
                .Items.Clear()
                .Items.Add(New PaperSizeItem("", CStr(0)))
                .Items.Add(New PaperSizeItem("", CStr(1)))
                .Items.Add(New PaperSizeItem("", CStr(5)))
                .Items.Add(New PaperSizeItem("", CStr(8)))
                .Items.Add(New PaperSizeItem("", CStr(3)))
                .Items.Add(New PaperSizeItem("", CStr(7)))
                .Items.Add(New PaperSizeItem("", CStr(6)))
                .Items.Add(New PaperSizeItem("", CStr(2)))
                Select Case CodeExtractor.Provider.Logo.Language
                    Case TokenParser.KeyBeta.Mode0
                        .SelectedIndex = 0
                    Case TokenParser.KeyBeta.Mode1
                        .SelectedIndex = 1
                    Case TokenParser.KeyBeta.Mode5
                        .SelectedIndex = 2
                    Case TokenParser.KeyBeta.Mode8
                        .SelectedIndex = 3
                    Case TokenParser.KeyBeta.Mode3
                        .SelectedIndex = 4
                    Case TokenParser.KeyBeta.Mode7
                        .SelectedIndex = 5
                    Case TokenParser.KeyBeta.Mode6
                        .SelectedIndex = 6
                    Case TokenParser.KeyBeta.Mode2
                        .SelectedIndex = 7
                End Select
            End With

            PopulateComboBox()
            CodeExtractor.ResetState()
            OptionsTree.SelectedNode = OptionsTree.Nodes(0)
            PreviewPane.ZoomMode = C1.Win.C1Preview.ZoomModeEnum.Custom
            CodeExtractor.IsUpdatingControls = False
        Catch ex As Exception
            CodeExtractor.ShowError(ex, procName)
        End Try
    End Sub

#End Region

End Class
End Namespace

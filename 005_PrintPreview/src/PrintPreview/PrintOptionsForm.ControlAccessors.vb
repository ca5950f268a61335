Namespace PrintPreview
Partial Friend NotInheritable Class PrintOptionsForm
    Inherits System.Windows.Forms.Form

    ' The names the parts give the controls: one control can stand under several names, as the
    ' handlers wired to it and the code that loads it name it.

    Private Function GetAdvancedTab() As TabPage
        Return advancedTab
    End Function

    Private Function GetAdvancedTree() As TreeView
        Return optionsTree
    End Function

    Private Function GetAlignmentToolBar() As ToolBar
        Return OptionsToolBar
    End Function

    Private Function GetBackgroundColorPicker() As VSNETcodePrint2010.ColorPicker
        Return BackgroundColorPicker
    End Function

    Private Function GetBoldCheck() As CheckBox
        Return BoldCheck
    End Function

    Private Function GetBorderCheck() As CheckBox
        Return BorderCheck
    End Function

    Private Function GetBorderColorLabel() As Label
        Return LineColorLabel
    End Function

    Private Function GetBorderColorPicker() As VSNETcodePrint2010.ColorPicker
        Return LineColorPicker
    End Function

    Private Function GetBorderWidthCombo() As ComboBox
        Return FontPreviewCombo
    End Function

    Private Function GetBorderWidthLabel() As Label
        Return LineWidthLabel
    End Function

    Private Function GetBorderWidthUpDown() As NumericUpDown
        Return LineWidthInput
    End Function

    Private Function GetBottomMarginUpDown() As NumericUpDown
        Return BottomMarginUpDown
    End Function

    Private Function GetCaptionCheck() As CheckBox
        Return CaptionCheck
    End Function

    Private Function GetCaptionTextBox() As TextBox
        Return SettingTextBox
    End Function

    Private Function GetCmdPromptRadio() As RadioButton
        Return ModeRadio3
    End Function

    Private Function GetColorCheck() As CheckBox
        Return ColorCheck
    End Function

    Private Function GetColorItemList() As ListBox
        Return LevelList
    End Function

    Private Function GetColorLabel() As Label
        Return colorLabel
    End Function

    Private Function GetColorList() As ListBox
        Return LevelList
    End Function

    Private Function GetColorPanel() As Panel
        Return ColorPanel
    End Function

    Private Function GetColorPicker() As VSNETcodePrint2010.ColorPicker
        Return colorPicker
    End Function

    Private Function GetColorPreview() As Panel
        Return ColorPreview
    End Function

    Private Function GetColorTab() As TabPage
        Return ColorTab
    End Function

    Private Function GetColumnCombo() As ComboBox
        Return ColumnCombo
    End Function

    Private Function GetCopiesCheck() As CheckBox
        Return CopiesCheck
    End Function

    Private Function GetCopiesLabel() As Label
        Return copiesLabel
    End Function

    Private Function GetCopiesUpDown() As NumericUpDown
        Return CountUpDown
    End Function

    Private Function GetCrystalReportRadio() As RadioButton
        Return ModeRadio4
    End Function

    Private Function GetCustomPanel() As Panel
        Return CustomPanel
    End Function

    Private Function GetCustomRadio() As RadioButton
        Return CustomRadio
    End Function

    Private Function GetDescriptionTextBox() As TextBox
        Return ResetTextBox
    End Function

    Private Function GetDocumentRadio() As RadioButton
        Return DocumentRadio
    End Function

    Private Function GetEntryList() As ListBox
        Return LevelList
    End Function

    Private Function GetExportRadio() As RadioButton
        Return LayoutRadio3
    End Function

    Private Function GetFileNameCheck() As CheckBox
        Return ShowPreviewCheck
    End Function

    Private Function GetFileNameTextBox() As TextBox
        Return TitleTextBox
    End Function

    Private Function GetFillCharsUpDown() As NumericUpDown
        Return IndexUpDown
    End Function

    Private Function GetFilterTab() As TabPage
        Return FilterTab
    End Function

    Private Function GetFolderDialog() As FolderBrowserDialog
        Return folderBrowser
    End Function

    Private Function GetFolderTextBox() As TextBox
        Return pathTextBox
    End Function

    Private Function GetFontCombo() As ComboBox
        Return FontCombo
    End Function

    Private Function GetFontNameCombo() As ComboBox
        Return FontNameCombo
    End Function

    Private Function GetFontTab() As TabPage
        Return FontTab
    End Function

    Private Function GetFooterCheck() As CheckBox
        Return FooterCheck
    End Function

    Private Function GetFooterColorPicker() As VSNETcodePrint2010.ColorPicker
        Return FooterColorPicker
    End Function

    Private Function GetFooterFontButton() As Button
        Return FooterFontButton
    End Function

    Private Function GetFooterFontLabel() As Label
        Return FooterLabel
    End Function

    Private Function GetFooterSizeTextBox() As TextBox
        Return footerTextBox
    End Function

    Private Function GetFooterTab() As TabPage
        Return FooterTab
    End Function

    Private Function GetFooterWidthCombo() As ComboBox
        Return PaperSizeCombo
    End Function

    Private Function GetGridCheck() As CheckBox
        Return GridCheck
    End Function

    Private Function GetHeaderCheck() As CheckBox
        Return HeaderCheck
    End Function

    Private Function GetHeaderCombo() As ComboBox
        Return HeaderCombo
    End Function

    Private Function GetHeaderFillCharsUpDown() As NumericUpDown
        Return LevelUpDown
    End Function

    Private Function GetHeaderFooterTextBox() As TextBox
        Return TitleTextBox
    End Function

    Private Function GetHeaderTab() As TabPage
        Return HeaderTab
    End Function

    Private Function GetHeaderTextBox() As TextBox
        Return SettingTextBox
    End Function

    Private Function GetHighlightCheck() As CheckBox
        Return HighlightCheck
    End Function

    Private Function GetHorizontalLineUpDown() As NumericUpDown
        Return ByteUpDown
    End Function

    Private Function GetImageTextBox() As TextBox
        Return ImageTextBox
    End Function

    Private Function GetIncludeCommentsCheck() As CheckBox
        Return IncludeCommentsCheck
    End Function

    Private Function GetIncludeOutlineCheck() As CheckBox
        Return IncludeOutlineCheck
    End Function

    Private Function GetIncludeRegionsCheck() As CheckBox
        Return IncludeRegionsCheck
    End Function

    Private Function GetIndentColorButton() As VSNETcodePrint2010.ColorPicker
        Return BackColorPicker
    End Function

    Private Function GetIndentColorLabel() As Label
        Return IndentColorLabel
    End Function

    Private Function GetIndentColorPreview() As Panel
        Return IndentColorPreview
    End Function

    Private Function GetIndentGuideCheck() As CheckBox
        Return ApplyCheck
    End Function

    Private Function GetIndentStyleCombo() As ComboBox
        Return IndentStyleCombo
    End Function

    Private Function GetIndexTab() As TabPage
        Return IndexTab
    End Function

    Private Function GetItalicCheck() As CheckBox
        Return ItalicCheck
    End Function

    Private Function GetLandscapeRadio() As RadioButton
        Return landscapeRadio
    End Function

    Private Function GetLanguageCombo() As ComboBox
        Return ModeCombo
    End Function

    Private Function GetLayoutLabel() As Label
        Return LayoutLabel
    End Function

    Private Function GetLeftMarginUpDown() As NumericUpDown
        Return LeftMarginUpDown
    End Function

    Private Function GetLineHeightUpDown() As NumericUpDown
        Return DecimalUpDown
    End Function

    Private Function GetLineNumberCheck() As CheckBox
        Return LineNumberCheck
    End Function

    Private Function GetLineNumberLabel() As Label
        Return LineNumberLabel
    End Function

    Private Function GetLineSpacingCombo() As ComboBox
        Return LineSpacingCombo
    End Function

    Private Function GetListPanel() As Panel
        Return ListPanel
    End Function

    Private Function GetListViewRadio() As RadioButton
        Return ViewRadio1
    End Function

    Private Function GetMainTabs() As TabControl
        Return MainTabs
    End Function

    Private Function GetMarginsTab() As TabPage
        Return MarginsTab
    End Function

    Private Function GetNumberingTab() As TabPage
        Return NumberingTab
    End Function

    Private Function GetOpenDialog() As OpenFileDialog
        Return openFileDialog
    End Function

    Private Function GetOpenDocumentsRadio() As RadioButton
        Return OpenDocumentsRadio
    End Function

    Private Function GetOptionsCombo() As ComboBox
        Return OptionsCombo
    End Function

    Private Function GetOrientationCombo() As ComboBox
        Return OrientationCombo
    End Function

    Private Function GetOutlineTab() As TabPage
        Return OutlineTab
    End Function

    Private Function GetOutputTextBox() As TextBox
        Return OutputTextBox
    End Function

    Private Function GetPageNumberCheck() As CheckBox
        Return PageNumberCheck
    End Function

    Private Function GetPageNumberTextBox() As TextBox
        Return ResetTextBox
    End Function

    Private Function GetPageOptionList() As ListBox
        Return LevelList
    End Function

    Private Function GetPageSetupTab() As TabPage
        Return PageSetupTab
    End Function

    Private Function GetPaperCombo() As ComboBox
        Return UnitCombo
    End Function

    Private Function GetPaperSizeCombo() As ComboBox
        Return PaperCombo
    End Function

    Private Function GetPlainRadio() As RadioButton
        Return PlainRadio
    End Function

    Private Function GetPortraitRadio() As RadioButton
        Return portraitRadio
    End Function

    Private Function GetPreviewControl() As S1PrintPreviewControl.S1PrintPreviewControl
        Return previewControl
    End Function

    Private Function GetPreviewRadio() As RadioButton
        Return LayoutRadio1
    End Function

    Private Function GetPrintBackgroundCheck() As CheckBox
        Return PrintBackgroundCheck
    End Function

    Private Function GetPrintRadio() As RadioButton
        Return LayoutRadio2
    End Function

    Private Function GetPrintTab() As TabPage
        Return PrintTab
    End Function

    Private Function GetPrinterCombo() As ComboBox
        Return PrinterCombo
    End Function

    Private Function GetPrinterNameTextBox() As TextBox
        Return InputTextBox
    End Function

    Private Function GetPrinterTextBox() As TextBox
        Return InputTextBox
    End Function

    Private Function GetProjectRadio() As RadioButton
        Return ProjectRadio
    End Function

    Private Function GetProjectTree() As TreeView
        Return optionsTree
    End Function

    Private Function GetRawCodeRadio() As RadioButton
        Return ModeRadio1
    End Function

    Private Function GetResetButton() As Button
        Return ResetButton
    End Function

    Private Function GetRightMarginUpDown() As NumericUpDown
        Return RightMarginUpDown
    End Function

    Private Function GetScaleLabel() As Label
        Return ScaleLabel
    End Function

    Private Function GetSelectionRadio() As RadioButton
        Return SelectionRadio
    End Function

    Private Function GetShowHeaderCheck() As CheckBox
        Return ShowHeaderCheck
    End Function

    Private Function GetShowPreviewCheck() As CheckBox
        Return ShowPreviewCheck
    End Function

    Private Function GetSizeCombo() As ComboBox
        Return sizeCombo
    End Function

    Private Function GetSmartPrintRadio() As RadioButton
        Return ModeRadio2
    End Function

    Private Function GetSolutionRadio() As RadioButton
        Return SolutionRadio
    End Function

    Private Function GetStandardRadio() As RadioButton
        Return DefaultRadio
    End Function

    Private Function GetStyleList() As ListBox
        Return StyleList
    End Function

    Private Function GetSymbolGapUpDown() As NumericUpDown
        Return CountUpDown
    End Function

    Private Function GetTextColorPicker() As VSNETcodePrint2010.ColorPicker
        Return TextColorPicker
    End Function

    Private Function GetThemeCombo() As ComboBox
        Return IndentStyleCombo
    End Function

    Private Function GetTitleCombo() As ComboBox
        Return DocumentTitleCombo
    End Function

    Private Function GetToolBar() As ToolBar
        Return OptionsToolBar
    End Function

    Private Function GetTopMarginUpDown() As NumericUpDown
        Return TopMarginUpDown
    End Function

    Private Function GetTreePanel() As Panel
        Return TreePanel
    End Function

    Private Function GetTreeViewRadio() As RadioButton
        Return ViewRadio2
    End Function

    Private Function GetZoom100Radio() As RadioButton
        Return ZoomRadio1
    End Function

    Private Function GetZoom150Radio() As RadioButton
        Return ZoomRadio2
    End Function

    Private Function GetZoom200Radio() As RadioButton
        Return ZoomRadio3
    End Function

    Private Function GetZoom50Radio() As RadioButton
        Return ZoomRadio4
    End Function

    Private Function GetZoomCombo() As ComboBox
        Return ZoomCombo
    End Function

    Private ReadOnly Property ColorModeCombo() As ComboBox
        Get
            Return ModeCombo
        End Get
    End Property

    Private ReadOnly Property ColorModeRadio1() As RadioButton
        Get
            Return DefaultRadio
        End Get
    End Property

    Private ReadOnly Property ColorModeRadio2() As RadioButton
        Get
            Return CustomRadio
        End Get
    End Property

    Private ReadOnly Property FontColorPicker() As VSNETcodePrint2010.ColorPicker
        Get
            Return colorPicker
        End Get
    End Property

    Private ReadOnly Property FontSizeCombo() As ComboBox
        Get
            Return sizeCombo
        End Get
    End Property

    Private ReadOnly Property ForeColorPicker() As VSNETcodePrint2010.ColorPicker
        Get
            Return LineColorPicker
        End Get
    End Property

    Private ReadOnly Property FramedRadio() As RadioButton
        Get
            Return LayoutRadio2
        End Get
    End Property

    Private ReadOnly Property NormalRadio() As RadioButton
        Get
            Return LayoutRadio1
        End Get
    End Property

    Private ReadOnly Property LinedRadio() As RadioButton
        Get
            Return LayoutRadio3
        End Get
    End Property

    Private ReadOnly Property ItemCombo() As ComboBox
        Get
            Return PrinterCombo
        End Get
    End Property

    Private ReadOnly Property MarginUpDown() As NumericUpDown
        Get
            Return LineWidthInput
        End Get
    End Property

    Private ReadOnly Property PaperKindCombo() As ComboBox
        Get
            Return PaperCombo
        End Get
    End Property

    Private ReadOnly Property PaperNameCombo() As ComboBox
        Get
            Return PaperCombo
        End Get
    End Property

    Private ReadOnly Property PreviewPane() As S1PrintPreviewControl.S1PrintPreviewControl
        Get
            Return previewControl
        End Get
    End Property

    Private ReadOnly Property ShadingCheck() As CheckBox
        Get
            Return ShowHeaderCheck
        End Get
    End Property

    Private ReadOnly Property TopMarginInput() As NumericUpDown
        Get
            Return TopMarginUpDown
        End Get
    End Property

    Private ReadOnly Property BottomMarginInput() As NumericUpDown
        Get
            Return BottomMarginUpDown
        End Get
    End Property

    Private ReadOnly Property LeftMarginInput() As NumericUpDown
        Get
            Return LeftMarginUpDown
        End Get
    End Property

    Private ReadOnly Property RightMarginInput() As NumericUpDown
        Get
            Return RightMarginUpDown
        End Get
    End Property

    ''' <summary>
    ''' Loads the saved settings into the controls and builds the sample when the form first
    ''' shows.
    ''' </summary>
    Private Sub OnFormLoad(ByVal c As Object, ByVal e As EventArgs) Handles MyBase.Load
        PrintDocument()
    End Sub

    ''' <summary>
    ''' Stores the three header templates as the header combos edit them.
    ''' </summary>
    Private Sub OnComboChanged(ByVal c As Object, ByVal e As EventArgs)
        If Not CodeExtractor.IsUpdatingControls Then
            CodeExtractor.Provider.Colors.Header.LeftText = GetColumnCombo().Text
            CodeExtractor.Provider.Colors.Header.CenterText = GetHeaderCombo().Text
            CodeExtractor.Provider.Colors.Header.RightText = GetOptionsCombo().Text
        End If
    End Sub

    ''' <summary>
    ''' Stores the three footer templates as the footer combos edit them.
    ''' </summary>
    Private Overloads Sub OnLoad(ByVal c As Object, ByVal e As EventArgs)
        If Not CodeExtractor.IsUpdatingControls Then
            CodeExtractor.Provider.Colors.Footer.LeftText = GetLineSpacingCombo().Text
            CodeExtractor.Provider.Colors.Footer.CenterText = GetZoomCombo().Text
            CodeExtractor.Provider.Colors.Footer.RightText = GetFontNameCombo().Text
        End If
    End Sub

    Friend Shared Function JoinStrings(Of T0, T1)(ByVal first As T0, ByVal second As T1, ByVal key As Char, ByVal check As Integer) As String
        Return CStr(CObj(first)) & CStr(CObj(second))
    End Function

    Friend Shared Sub AppendChar(ByVal builder As System.Text.StringBuilder, ByVal c As Char, ByVal key As Char, ByVal check As Integer)
        builder.Append(c)
    End Sub

    Friend Shared Sub SetPaperKind(ByVal document As S1PrintPreviewControl.S1PrintDocument, ByVal kind As System.Drawing.Printing.PaperKind, ByVal key As Char, ByVal check As Integer)
        document.PageLayouts.Default.PageSettings.PaperKind = kind
    End Sub

    Private Shared Sub ClearCollection(Of T0 As IList)(ByVal items As T0, ByVal key As Char, ByVal check As Char)
        items.Clear()
    End Sub

End Class
End Namespace

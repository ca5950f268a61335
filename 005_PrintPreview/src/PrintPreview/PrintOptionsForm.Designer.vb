Option Compare Text

Namespace PrintPreview
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend NotInheritable Class PrintOptionsForm
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    Private previewControl As S1PrintPreviewControl.S1PrintPreviewControl
    Private toolTip As System.Windows.Forms.ToolTip
    Private closeButton As System.Windows.Forms.Button
    Private folderBrowser As System.Windows.Forms.FolderBrowserDialog
    Private openFileDialog As System.Windows.Forms.OpenFileDialog

    Private portraitRadio2 As System.Windows.Forms.RadioButton
    Private landscapeRadio2 As System.Windows.Forms.RadioButton
    Private orientationGroup As System.Windows.Forms.GroupBox
    Private previousToolButton As System.Windows.Forms.ToolBarButton
    Private headerTextBox As System.Windows.Forms.TextBox
    Private generalTab2 As System.Windows.Forms.TabPage
    Private ValueSelector As System.Windows.Forms.Label
    Private copiesLabel As System.Windows.Forms.Label
    Private layoutTab2 As System.Windows.Forms.TabPage
    Private grayscaleCheck As System.Windows.Forms.CheckBox
    Private fontLabel As System.Windows.Forms.Label
    Private generalTab As System.Windows.Forms.TabPage
    Private groupMargins As System.Windows.Forms.GroupBox
    Private defaultPaperRadio As System.Windows.Forms.RadioButton
    Private colorLabel3 As System.Windows.Forms.Label
    Private layoutTab As System.Windows.Forms.TabPage
    Private colorLabel As System.Windows.Forms.Label
    Private portraitRadio As System.Windows.Forms.RadioButton
    Private landscapeRadio As System.Windows.Forms.RadioButton
    Private alignmentTab As System.Windows.Forms.TabPage
    Private alignmentGroup As System.Windows.Forms.GroupBox
    Private autoSizeRadio As System.Windows.Forms.RadioButton
    Private scalingGroup As System.Windows.Forms.GroupBox
    Private pagesGroup As System.Windows.Forms.GroupBox
    Private allPagesRadio As System.Windows.Forms.RadioButton
    Private rangeRadio As System.Windows.Forms.RadioButton
    Private logoPicture As System.Windows.Forms.PictureBox
    Private widthLabel As System.Windows.Forms.Label
    Private widthUpDown As System.Windows.Forms.NumericUpDown
    Private advancedTab As System.Windows.Forms.TabPage
    Private advancedGroup As System.Windows.Forms.GroupBox
    Private dpiLabel As System.Windows.Forms.Label
    Private copiesCaption As System.Windows.Forms.Label
    Private statusLabel As System.Windows.Forms.Label
    Private duplexCheck As System.Windows.Forms.CheckBox
    Private duplexLabel As System.Windows.Forms.Label
    Private profileList As System.Windows.Forms.ListBox
    Private profileLabel As System.Windows.Forms.Label
    Private nameLabel As System.Windows.Forms.Label
    Private autoSaveCheck As System.Windows.Forms.CheckBox
    Private autoSaveGroup As System.Windows.Forms.GroupBox
    Private rememberFolderCheck As System.Windows.Forms.CheckBox
    Private defaultFolderRadio As System.Windows.Forms.RadioButton
    Private recentFiles As SortedList
    Private rootNode As TreeNode
    Private pendingJobs As Microsoft.VisualBasic.Collection = New Microsoft.VisualBasic.Collection
    Private completedJobs As Microsoft.VisualBasic.Collection = New Microsoft.VisualBasic.Collection
    Private isLoaded As Boolean = False
    Private isBuildingPreview As Boolean
    Private _settings As TraceLogger2.OptionsControls = New TraceLogger2.OptionsControls

    ' Controls the form's parts use that no other part declares.
    Private PageSetupTab, HeaderTab, FooterTab, FontTab, OutlineTab, MarginsTab, NumberingTab, FilterTab, IndexTab As TabPage
    Private PaperCombo, PrinterCombo, UnitCombo, DocumentTitleCombo, ModeCombo, IndentStyleCombo, FontPreviewCombo, PaperSizeCombo As ComboBox
    Private TopMarginUpDown, BottomMarginUpDown, LeftMarginUpDown, RightMarginUpDown, LineWidthInput, CountUpDown As NumericUpDown
    Private DecimalUpDown, ByteUpDown, IndexUpDown, LevelUpDown As NumericUpDown
    Private HeaderCheck, FooterCheck, GridCheck, BorderCheck, ColorCheck, ApplyCheck, CaptionCheck, CopiesCheck, PageNumberCheck As CheckBox
    Private IncludeOutlineCheck, IncludeCommentsCheck, IncludeRegionsCheck As CheckBox
    Private ZoomRadio1, ZoomRadio2, ZoomRadio3, ZoomRadio4, ViewRadio1, ViewRadio2, LayoutRadio1, LayoutRadio2, LayoutRadio3 As RadioButton
    Private ModeRadio1, ModeRadio2, ModeRadio3, ModeRadio4, DefaultRadio, CustomRadio As RadioButton
    Private DocumentRadio, ProjectRadio, SolutionRadio, OpenDocumentsRadio, SelectionRadio As RadioButton
    Private LineColorPicker, HighlightColorPicker, BackColorPicker, FooterColorPicker As VSNETcodePrint2010.ColorPicker
    Private LineColorLabel, LineWidthLabel, IndentColorLabel As Label
    Private CustomPanel, ColorPanel, ColorPreview, IndentColorPreview, TreePanel, ListPanel As Panel
    Private TitleTextBox, InputTextBox, ResetTextBox, SettingTextBox, ImageTextBox, OutputTextBox As TextBox
    Private ColorResetButton, PreviewButton, SettingsButton, BrowseFileButton, BrowseFolderButton, BrowseOutputButton, FooterFontButton As Button
    Private LevelList As ListBox
    Private OptionsToolBar As ToolBar

    ''' <summary>
    ''' Lays the form out: the options tree on the left selects one tab page per options page
    ''' (AdjustTabSize shrinks the tab strip away), the sample preview lies under the pages and
    ''' the buttons at the bottom. Each control is named after its field and shows that name
    ''' until the messages give it a text.
    ''' </summary>
    Private Sub CreateControls()
        components = New System.ComponentModel.Container()
        toolTip = New ToolTip(components)
        folderBrowser = New FolderBrowserDialog()
        openFileDialog = New OpenFileDialog()
        imageList = New ImageList(components)
        ' Blank art for the four node images the tree uses.
        For index As Integer = 0 To 3
            imageList.Images.Add(New Bitmap(16, 16))
        Next

        optionsTree = Make(New TreeView(), "OptionsTree")
        optionsTree.Dock = DockStyle.Left
        optionsTree.Width = 200
        optionsTree.HideSelection = False
        optionsTree.ImageList = imageList
        previewControl = Make(New S1PrintPreviewControl.S1PrintPreviewControl(), "PreviewPane")
        previewControl.Dock = DockStyle.Fill
        MainTabs = Make(New TabControl(), "MainTabs")
        MainTabs.Dock = DockStyle.Fill

        ' Page setup: paper, printer, paper list and orientation.
        PaperCombo = MakeCombo("PaperCombo", ComboBoxStyle.DropDownList)
        PrinterCombo = MakeCombo("PrinterCombo", ComboBoxStyle.DropDownList)
        UnitCombo = MakeCombo("UnitCombo", ComboBoxStyle.DropDownList)
        portraitRadio = Make(New RadioButton(), "PortraitRadio")
        landscapeRadio = Make(New RadioButton(), "LandscapeRadio")
        PageSetupTab = MakePage("PageSetupTab", PaperCombo, PrinterCombo, UnitCombo, MakeGroup("OrientationGroup", portraitRadio, landscapeRadio))

        ' Header: the three template combos, the header text and its alignment.
        HeaderCombo = MakeCombo("HeaderCombo", ComboBoxStyle.DropDown)
        ColumnCombo = MakeCombo("ColumnCombo", ComboBoxStyle.DropDown)
        OptionsCombo = MakeCombo("OptionsCombo", ComboBoxStyle.DropDown)
        HeaderCheck = Make(New CheckBox(), "HeaderCheck")
        CaptionCheck = Make(New CheckBox(), "CaptionCheck")
        SettingTextBox = Make(New TextBox(), "SettingTextBox")
        TitleTextBox = Make(New TextBox(), "TitleTextBox")
        ShowPreviewCheck = Make(New CheckBox(), "ShowPreviewCheck")
        OptionsToolBar = Make(New ToolBar(), "OptionsToolBar")
        OptionsToolBar.Dock = DockStyle.None
        ' The buttons are told apart by these tags in the toolbar handler.
        OptionsToolBar.Buttons.Add(New ToolBarButton(OutlinePrinter.DecodeString(5, Nothing, 2027929728)))
        OptionsToolBar.Buttons.Add(New ToolBarButton(SourceCodeRenderer.LookupString(1345250147, 12L, 3)))
        OptionsToolBar.Buttons.Add(New ToolBarButton(Tokenizer.ReadTableString(0, 8847598, Nothing, 0)))
        For Each button As ToolBarButton In OptionsToolBar.Buttons
            button.Tag = button.Text
            button.Style = ToolBarButtonStyle.ToggleButton
        Next
        HeaderTab = MakePage("HeaderTab", HeaderCheck, HeaderCombo, ColumnCombo, OptionsCombo, SettingTextBox, OptionsToolBar, CaptionCheck, ShowPreviewCheck, TitleTextBox)

        ' Footer: the three template combos, the page number and the connecting lines.
        LineSpacingCombo = MakeCombo("LineSpacingCombo", ComboBoxStyle.DropDown)
        ZoomCombo = MakeCombo("ZoomCombo", ComboBoxStyle.DropDown)
        FontNameCombo = MakeCombo("FontNameCombo", ComboBoxStyle.DropDown)
        PageNumberCheck = Make(New CheckBox(), "PageNumberCheck")
        ResetTextBox = Make(New TextBox(), "ResetTextBox")
        GridCheck = Make(New CheckBox(), "GridCheck")
        FooterCheck = Make(New CheckBox(), "FooterCheck")
        PaperSizeCombo = MakeWidthCombo("PaperSizeCombo")
        FooterColorPicker = Make(New VSNETcodePrint2010.ColorPicker(), "FooterColorPicker")
        FooterLabel = Make(New Label(), "FooterLabel")
        footerTextBox = Make(New TextBox(), "FooterTextBox")
        FooterFontButton = Make(New Button(), "FooterFontButton")
        FooterTab = MakePage("FooterTab", LineSpacingCombo, ZoomCombo, FontNameCombo, PageNumberCheck, ResetTextBox, GridCheck, FooterCheck, PaperSizeCombo, FooterColorPicker, FooterLabel, footerTextBox, FooterFontButton)

        ' Colours: the element kinds, their style and border width, and their shading.
        LevelList = Make(New ListBox(), "LevelList")
        DefaultRadio = Make(New RadioButton(), "DefaultRadio")
        CustomRadio = Make(New RadioButton(), "CustomRadio")
        PlainRadio = Make(New RadioButton(), "PlainRadio")
        sizeCombo = MakeCombo("SizeCombo", ComboBoxStyle.DropDown)
        colorPicker = Make(New VSNETcodePrint2010.ColorPicker(), "ColorPicker")
        CustomPanel = MakeGroup("CustomPanel", sizeCombo, colorPicker)
        FontPreviewCombo = MakeWidthCombo("FontPreviewCombo")
        ColorCheck = Make(New CheckBox(), "ColorCheck")
        colorLabel = Make(New Label(), "ColorLabel")
        HighlightColorPicker = Make(New VSNETcodePrint2010.ColorPicker(), "HighlightColorPicker")
        ColorPreview = Make(New Panel(), "ColorPreview")
        ColorPanel = MakeGroup("ColorPanel", HighlightColorPicker, ColorPreview)
        ColorTab = MakePage("ColorTab", LevelList, MakeGroup("StyleGroup", DefaultRadio, CustomRadio, PlainRadio), CustomPanel, FontPreviewCombo, ColorCheck, colorLabel, ColorPanel)

        ' Fonts: the print fonts, their face, size, bold and colours, and the editor's fonts.
        StyleList = Make(New ListBox(), "StyleList")
        StyleList.SelectionMode = SelectionMode.MultiExtended
        FontCombo = MakeCombo("FontCombo", ComboBoxStyle.DropDownList)
        OrientationCombo = MakeCombo("OrientationCombo", ComboBoxStyle.DropDown)
        BoldCheck = Make(New CheckBox(), "BoldCheck")
        ItalicCheck = Make(New CheckBox(), "ItalicCheck")
        LineNumberLabel = Make(New Label(), "LineNumberLabel")
        BackgroundColorPicker = Make(New VSNETcodePrint2010.ColorPicker(), "BackgroundColorPicker")
        LayoutLabel = Make(New Label(), "LayoutLabel")
        TextColorPicker = Make(New VSNETcodePrint2010.ColorPicker(), "TextColorPicker")
        LineNumberCheck = Make(New CheckBox(), "LineNumberCheck")
        ResetButton = Make(New Button(), "ResetButton")
        ScaleLabel = Make(New Label(), "ScaleLabel")
        FontTab = MakePage("FontTab", StyleList, FontCombo, OrientationCombo, BoldCheck, ItalicCheck, LineNumberLabel, BackgroundColorPicker, LayoutLabel, TextColorPicker, LineNumberCheck, ResetButton, ScaleLabel)

        ' Print: how a print runs, its scope, its page numbering and the preview's zoom.
        ModeRadio1 = Make(New RadioButton(), "ModeRadio1")
        ModeRadio2 = Make(New RadioButton(), "ModeRadio2")
        ModeRadio3 = Make(New RadioButton(), "ModeRadio3")
        ModeRadio4 = Make(New RadioButton(), "ModeRadio4")
        DocumentRadio = Make(New RadioButton(), "DocumentRadio")
        ProjectRadio = Make(New RadioButton(), "ProjectRadio")
        SolutionRadio = Make(New RadioButton(), "SolutionRadio")
        OpenDocumentsRadio = Make(New RadioButton(), "OpenDocumentsRadio")
        SelectionRadio = Make(New RadioButton(), "SelectionRadio")
        LayoutRadio1 = Make(New RadioButton(), "LayoutRadio1")
        LayoutRadio2 = Make(New RadioButton(), "LayoutRadio2")
        LayoutRadio3 = Make(New RadioButton(), "LayoutRadio3")
        ZoomRadio1 = Make(New RadioButton(), "ZoomRadio1")
        ZoomRadio2 = Make(New RadioButton(), "ZoomRadio2")
        ZoomRadio3 = Make(New RadioButton(), "ZoomRadio3")
        ZoomRadio4 = Make(New RadioButton(), "ZoomRadio4")
        PrintTab = MakePage("PrintTab", MakeGroup("ModeGroup", ModeRadio1, ModeRadio2, ModeRadio3, ModeRadio4), MakeGroup("ScopeGroup", DocumentRadio, ProjectRadio, SolutionRadio, OpenDocumentsRadio, SelectionRadio), MakeGroup("LayoutGroup", LayoutRadio1, LayoutRadio2, LayoutRadio3), MakeGroup("ZoomGroup", ZoomRadio1, ZoomRadio2, ZoomRadio3, ZoomRadio4))

        ' Outline: its list or tree view.
        ViewRadio1 = Make(New RadioButton(), "ViewRadio1")
        ViewRadio2 = Make(New RadioButton(), "ViewRadio2")
        ListPanel = Make(New Panel(), "ListPanel")
        TreePanel = Make(New Panel(), "TreePanel")
        OutlineTab = MakePage("OutlineTab", MakeGroup("ViewGroup", ViewRadio1, ViewRadio2), ListPanel, TreePanel)

        ' Margins and their unit.
        DocumentTitleCombo = MakeCombo("DocumentTitleCombo", ComboBoxStyle.DropDownList)
        TopMarginUpDown = MakeUpDown("TopMarginUpDown", 2)
        BottomMarginUpDown = MakeUpDown("BottomMarginUpDown", 2)
        LeftMarginUpDown = MakeUpDown("LeftMarginUpDown", 2)
        RightMarginUpDown = MakeUpDown("RightMarginUpDown", 2)
        MarginsTab = MakePage("MarginsTab", DocumentTitleCombo, TopMarginUpDown, BottomMarginUpDown, LeftMarginUpDown, RightMarginUpDown)

        ' Line numbers.
        CopiesCheck = Make(New CheckBox(), "CopiesCheck")
        copiesLabel = Make(New Label(), "CopiesLabel")
        CountUpDown = MakeUpDown("CountUpDown", 0)
        BorderCheck = Make(New CheckBox(), "BorderCheck")
        NumberingTab = MakePage("NumberingTab", CopiesCheck, copiesLabel, CountUpDown, BorderCheck)

        ' Filter: the patterns and what is printed.
        InputTextBox = Make(New TextBox(), "InputTextBox")
        IncludeOutlineCheck = Make(New CheckBox(), "IncludeOutlineCheck")
        IncludeCommentsCheck = Make(New CheckBox(), "IncludeCommentsCheck")
        IncludeRegionsCheck = Make(New CheckBox(), "IncludeRegionsCheck")
        FilterTab = MakePage("FilterTab", InputTextBox, IncludeOutlineCheck, IncludeCommentsCheck, IncludeRegionsCheck)

        ' Index: its line metrics.
        DecimalUpDown = MakeUpDown("DecimalUpDown", 2)
        ByteUpDown = MakeUpDown("ByteUpDown", 0)
        IndexUpDown = MakeUpDown("IndexUpDown", 0)
        LevelUpDown = MakeUpDown("LevelUpDown", 0)
        IndexTab = MakePage("IndexTab", DecimalUpDown, ByteUpDown, IndexUpDown, LevelUpDown)

        ' Advanced: highlighting, indent guides, alternate-line shading, images and output.
        HighlightCheck = Make(New CheckBox(), "HighlightCheck")
        PrintBackgroundCheck = Make(New CheckBox(), "PrintBackgroundCheck")
        ApplyCheck = Make(New CheckBox(), "ApplyCheck")
        IndentColorLabel = Make(New Label(), "IndentColorLabel")
        BackColorPicker = Make(New VSNETcodePrint2010.ColorPicker(), "BackColorPicker")
        IndentColorPreview = Make(New Panel(), "IndentColorPreview")
        IndentStyleCombo = MakeCombo("IndentStyleCombo", ComboBoxStyle.DropDownList)
        ShowHeaderCheck = Make(New CheckBox(), "ShadingCheck")
        LineColorLabel = Make(New Label(), "LineColorLabel")
        LineColorPicker = Make(New VSNETcodePrint2010.ColorPicker(), "LineColorPicker")
        LineWidthLabel = Make(New Label(), "LineWidthLabel")
        LineWidthInput = MakeUpDown("LineWidthInput", 0)
        ColorResetButton = Make(New Button(), "ColorResetButton")
        ImageTextBox = Make(New TextBox(), "ImageTextBox")
        BrowseFileButton = Make(New Button(), "BrowseFileButton")
        pathTextBox = Make(New TextBox(), "FolderTextBox")
        BrowseFolderButton = Make(New Button(), "BrowseFolderButton")
        OutputTextBox = Make(New TextBox(), "OutputTextBox")
        BrowseOutputButton = Make(New Button(), "BrowseOutputButton")
        advancedTab = MakePage("AdvancedTab", HighlightCheck, PrintBackgroundCheck, ApplyCheck, IndentColorLabel, BackColorPicker, IndentColorPreview, IndentStyleCombo, ShowHeaderCheck, LineColorLabel, LineColorPicker, LineWidthLabel, LineWidthInput, ColorResetButton, ImageTextBox, BrowseFileButton, pathTextBox, BrowseFolderButton, OutputTextBox, BrowseOutputButton)

        ' Bottom: the sample's language, the reset of chosen sections, and OK.
        ModeCombo = MakeCombo("ModeCombo", ComboBoxStyle.DropDownList)
        SettingsButton = Make(New Button(), "SettingsButton")
        PreviewButton = Make(New Button(), "PreviewButton")
        Dim buttons As New FlowLayoutPanel()
        buttons.Dock = DockStyle.Bottom
        buttons.AutoSize = True
        buttons.FlowDirection = FlowDirection.RightToLeft
        buttons.Controls.AddRange(New Control() {PreviewButton, SettingsButton, ModeCombo})

        Dim split As New SplitContainer()
        split.Dock = DockStyle.Fill
        split.Orientation = Orientation.Horizontal
        split.Panel1.Controls.Add(MainTabs)
        split.Panel2.Controls.Add(previewControl)

        Name = "PrintOptionsForm"
        ClientSize = New Size(900, 640)
        StartPosition = FormStartPosition.CenterScreen
        Controls.Add(split)
        Controls.Add(optionsTree)
        Controls.Add(buttons)
    End Sub

    Private Function Make(Of T As Control)(ByVal control As T, ByVal name As String) As T
        control.Name = name
        If TypeOf control Is ButtonBase OrElse TypeOf control Is Label OrElse TypeOf control Is TabPage Then
            control.Text = name
            control.AutoSize = TypeOf control IsNot TabPage
        End If
        Return control
    End Function

    Private Function MakeCombo(ByVal name As String, ByVal style As ComboBoxStyle) As ComboBox
        Dim combo As ComboBox = Make(New ComboBox(), name)
        combo.DropDownStyle = style
        combo.Width = 160
        Return combo
    End Function

    ''' <summary>
    ''' A combo of line widths that draws each width as a line.
    ''' </summary>
    Private Function MakeWidthCombo(ByVal name As String) As ComboBox
        Dim combo As ComboBox = MakeCombo(name, ComboBoxStyle.DropDownList)
        combo.DrawMode = DrawMode.OwnerDrawFixed
        For width As Integer = 1 To 10
            combo.Items.Add(CStr(width))
        Next
        Return combo
    End Function

    Private Function MakeUpDown(ByVal name As String, ByVal decimals As Integer) As NumericUpDown
        Dim upDown As NumericUpDown = Make(New NumericUpDown(), name)
        upDown.DecimalPlaces = decimals
        upDown.Maximum = 1000
        Return upDown
    End Function

    ''' <summary>
    ''' A bordered group of controls; the radio buttons of one group exclude each other.
    ''' </summary>
    Private Function MakeGroup(ByVal name As String, ByVal ParamArray controls() As Control) As FlowLayoutPanel
        Dim group As FlowLayoutPanel = Make(New FlowLayoutPanel(), name)
        group.AutoSize = True
        group.BorderStyle = BorderStyle.FixedSingle
        group.Controls.AddRange(controls)
        Return group
    End Function

    Private Function MakePage(ByVal name As String, ByVal ParamArray controls() As Control) As TabPage
        Dim page As TabPage = Make(New TabPage(), name)
        Dim flow As New FlowLayoutPanel()
        flow.Dock = DockStyle.Fill
        flow.AutoScroll = True
        flow.Controls.AddRange(controls)
        page.Controls.Add(flow)
        MainTabs.TabPages.Add(page)
        Return page
    End Function


#Region " Codice generato da Progettazione Windows Form "

    Public Sub New()
        MyBase.New()

        'Chiamata richiesta da Progettazione Windows Form.
        CreateControls()
        InitializeComponent()

    End Sub

#End Region

End Class
End Namespace

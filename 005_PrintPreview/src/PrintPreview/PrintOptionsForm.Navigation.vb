' Handlers and setup routines for the print options form. They turn radio-button, list and
' tree-node events into changes on the shared CodeExtractor.Provider.Options object and on which
' tab or panel is visible. Zoom and view-mode handlers write the new setting first and then call
' BuildPrintPreview(False, TokenParser.KeyBeta.Preview), so the preview is rebuilt after each
' accepted change. PopulateComboBox fills the theme and paper combo boxes. Tree navigation maps a
' node's tag to an OptionsPage value and brings the matching tab page to the front.
Option Strict Off
Option Explicit On

Namespace PrintPreview
Partial Friend NotInheritable Class PrintOptionsForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' One handler serves all four zoom radios. The sender is matched by reference identity against
    ''' each radio in turn, and only a sender that reports itself checked changes ZoomPercent and
    ''' rebuilds the preview. A radio being cleared when another is picked therefore does no work,
    ''' and a switch from 100 to 150 rebuilds once, not twice.
    ''' </summary>
    Private Sub ApplyZoomChange(ByVal c As System.Object, ByVal e As System.EventArgs)
        If c Is GetZoom100Radio() Then
            If OptionDictionary.GetChecked(GetZoom100Radio(), 74, 33) Then
                CodeExtractor.Provider.Options.ZoomPercent = 100
                BuildPrintPreview(False, TokenParser.KeyBeta.Preview)
            End If
            ' Leaving after the first identity match means each event touches at most one zoom
            ' value. A sender that matches none of the four radios falls through with no effect.
            Exit Sub
        End If
        If c Is GetZoom150Radio() Then
            If OptionDictionary.GetChecked(GetZoom150Radio(), 114, 25) Then
                CodeExtractor.Provider.Options.ZoomPercent = 150
                BuildPrintPreview(False, TokenParser.KeyBeta.Preview)
            End If
            Exit Sub
        End If
        If c Is GetZoom200Radio() Then
            If OptionDictionary.GetChecked(GetZoom200Radio(), 452, 431) Then
                CodeExtractor.Provider.Options.ZoomPercent = 200
                BuildPrintPreview(False, TokenParser.KeyBeta.Preview)
            End If
            Exit Sub
        End If
        If c Is GetZoom50Radio() Then
            If OptionDictionary.GetChecked(GetZoom50Radio(), 360, 259) Then
                CodeExtractor.Provider.Options.ZoomPercent = 50
                BuildPrintPreview(False, TokenParser.KeyBeta.Preview)
            End If
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Fills the theme combo and then the paper combo, five entries each, in a fixed order. That
    ''' order is the order the user sees. Each list is cleared before the adds, so calling this
    ''' again replaces the entries rather than appending duplicates.
    ''' </summary>
    Private Sub PopulateComboBox()
        Dim combo As Object
        Dim list As System.Windows.Forms.ListControl

        combo = GetThemeCombo()
        ConfigReader.RefreshComboBox(CType(combo, System.Windows.Forms.ComboBox), 542, 584)
        PageBuilder.SetItemHeight(CType(combo, System.Windows.Forms.ComboBox), 15, 217, 176)
        MainForm.GetItems(CType(combo, System.Windows.Forms.ComboBox), 783, 847).Clear()
        MainForm.GetItems(CType(combo, System.Windows.Forms.ComboBox), 51, 115).Add(CodeTreeForm.ReadCachedText(0, 1926743974, "."c))
        MainForm.GetItems(CType(combo, System.Windows.Forms.ComboBox), 433, 497).Add(Tokenizer.ReadTableString(14, 8848929, Nothing, 2))
        MainForm.GetItems(CType(combo, System.Windows.Forms.ComboBox), 417, 481).Add(TokenParser.DecodeCachedString(5, 667827209, Nothing))
        MainForm.GetItems(CType(combo, System.Windows.Forms.ComboBox), 154, 218).Add(Tokenizer.ReadTableString(29, 8848943, Nothing, 8))
        MainForm.GetItems(CType(combo, System.Windows.Forms.ComboBox), 37, 101).Add(TokenParser.DecodeCachedString(6, 667827214, Nothing))
        ConfigReader.RefreshComboBox(CType(combo, System.Windows.Forms.ComboBox), 521, 606)
        combo = Nothing

        ' The variable is typed as ListControl but is cast to ComboBox on every use. Under Option
        ' Strict Off the assignment compiles, and the cast is checked only at run time.
        list = GetPaperCombo()
        ConfigReader.RefreshComboBox(CType(list, System.Windows.Forms.ComboBox), 761, 687)
        PageBuilder.SetItemHeight(CType(list, System.Windows.Forms.ComboBox), 15, 488, 385)
        MainForm.GetItems(CType(list, System.Windows.Forms.ComboBox), 244, 180).Clear()
        MainForm.GetItems(CType(list, System.Windows.Forms.ComboBox), 406, 470).Add(CodeTreeForm.ReadCachedText(5, 1926743971, "å"c))
        MainForm.GetItems(CType(list, System.Windows.Forms.ComboBox), 954, 1018).Add(Tokenizer.ReadTableString(19, 8848932, Nothing, 7))
        CType(list, System.Windows.Forms.ComboBox).Items.Add(TokenParser.DecodeCachedString(4, 667827208, Nothing))
        CType(list, System.Windows.Forms.ComboBox).Items.Add(Tokenizer.ReadTableString(11, 8848929, Nothing, 6))
        CType(list, System.Windows.Forms.ComboBox).Items.Add(TokenParser.DecodeCachedString(2, 667827210, Nothing))
        ' EndUpdate closes the batch of item additions on the paper combo, so the control repaints
        ' once with all five entries.
        CType(list, System.Windows.Forms.ComboBox).EndUpdate()
        list = Nothing
    End Sub

    ''' <summary>
    ''' The selected entry's text is converted with CInt and cast to ColorItemKind. For example, an
    ''' entry whose text is "3" is passed on as the enum member with value 3. Text that is not
    ''' numeric makes CInt throw.
    ''' </summary>
    Private Sub SyncListSelection(ByVal c As System.Object, ByVal e As System.EventArgs)
        Dim item As Object
        item = CType(OutlineFormatter.GetSelectedItem(GetPageOptionList(), "ǆ"c, 471), PaperSizeItem)
        ApplyPageOption(CType(CInt(CType(item, PaperSizeItem).GetText()), CodeExtractor.ColorItemKind))
    End Sub

    ''' <summary>
    ''' Print state is applied only when exactly one style is selected; zero or several selections
    ''' leave it unchanged. The False argument here contrasts with the True passed from the Colors
    ''' branch of SelectTabForNode.
    ''' </summary>
    Private Sub UpdateListSelection(ByVal c As System.Object, ByVal e As System.EventArgs)
        Dim item As Object
        If ProjectItemPrinter.GetSelectedItems(GetStyleList(), "α"c, 941).Count = 1 Then
            item = CType(OutlineFormatter.GetSelectedItem(GetStyleList(), "ʡ"c, 688), PaperSizeItem)
            ApplyPrintState(CType(item, PaperSizeItem).GetText(), False)
        End If
    End Sub

    ''' <summary>
    ''' The node's tag is converted to an OptionsPage value. The matching tab is located by its
    ''' current position in the main tab collection, so reordering the tabs does not break the
    ''' mapping. A value not listed in any Case leaves the selected tab unchanged.
    ''' </summary>
    Private Sub SelectTabForNode(ByVal c As System.Windows.Forms.TreeNode)
        Dim kind As CodeExtractor.OptionsPage
        Dim item As Object
        kind = CType(SourceCodeRenderer.ToCount(TextHelpers.GetNodeTag(c, 7, 106), 327, 274), CodeExtractor.OptionsPage)
        Select Case kind
            Case CodeExtractor.OptionsPage.PageSetup
                OutlineBuilder.SetSelectedTab(GetMainTabs(), PreviewPresenter.GetTabPages(GetMainTabs(), 268, 293).IndexOf(GetPageSetupTab()), 917, 1010)
            Case CodeExtractor.OptionsPage.Header
                OutlineBuilder.SetSelectedTab(GetMainTabs(), PreviewPresenter.GetTabPages(GetMainTabs(), 604, 629).IndexOf(GetHeaderTab()), 536, 639)
            Case CodeExtractor.OptionsPage.Footer
                OutlineBuilder.SetSelectedTab(GetMainTabs(), PreviewPresenter.GetTabPages(GetMainTabs(), 265, 288).IndexOf(GetFooterTab()), 967, 928)
            ' Besides showing the colour tab, this case reapplies print state for a single
            ' selected style, passing True.
            Case CodeExtractor.OptionsPage.Colors
                OutlineBuilder.SetSelectedTab(GetMainTabs(), PreviewPresenter.GetTabPages(GetMainTabs(), 39, 14).IndexOf(GetColorTab()), 346, 317)
                If ProjectItemPrinter.GetSelectedItems(GetStyleList(), "ƃ"c, 415).Count = 1 Then
                    item = CType(OutlineFormatter.GetSelectedItem(GetStyleList(), "È"c, 217), PaperSizeItem)
                    ApplyPrintState(CType(item, PaperSizeItem).GetText(), True)
                End If
            Case CodeExtractor.OptionsPage.Fonts
                OutlineBuilder.SetSelectedTab(GetMainTabs(), PreviewPresenter.GetTabPages(GetMainTabs(), 824, 785).IndexOf(GetFontTab()), 253, 154)
            Case CodeExtractor.OptionsPage.Print
                OutlineBuilder.SetSelectedTab(GetMainTabs(), PreviewPresenter.GetTabPages(GetMainTabs(), 19, 58).IndexOf(GetPrintTab()), 756, 659)
            Case CodeExtractor.OptionsPage.Outline
                ' From here on the tab is chosen by writing SelectedIndex directly on the tab
                ' control, using the same IndexOf lookup as the cases above.
                GetMainTabs().SelectedIndex = PreviewPresenter.GetTabPages(GetMainTabs(), 881, 856).IndexOf(GetOutlineTab())
            Case CodeExtractor.OptionsPage.Margins
                GetMainTabs().SelectedIndex = GetMainTabs().TabPages.IndexOf(GetMarginsTab())
            Case CodeExtractor.OptionsPage.Numbering
                GetMainTabs().SelectedIndex = GetMainTabs().TabPages.IndexOf(GetNumberingTab())
            Case CodeExtractor.OptionsPage.Filter
                GetMainTabs().SelectedIndex = GetMainTabs().TabPages.IndexOf(GetFilterTab())
            Case CodeExtractor.OptionsPage.Index
                GetMainTabs().SelectedIndex = GetMainTabs().TabPages.IndexOf(GetIndexTab())
            Case CodeExtractor.OptionsPage.Advanced
                GetMainTabs().SelectedIndex = GetMainTabs().TabPages.IndexOf(GetAdvancedTab())
        End Select
    End Sub

    ''' <summary>
    ''' Walks recursively from the given node up through each parent, passing 0 to SetImageIndex for
    ''' every node. The walk stops when Parent is Nothing above the root. A node two levels deep
    ''' gives three calls: the node, its parent and the root.
    ''' </summary>
    Private Sub ExpandNodeChain(ByVal c As System.Windows.Forms.TreeNode)
        If c Is Nothing Then Exit Sub
        PreviewForm.SetImageIndex(c, 0, 267, "Ů"c)
        ExpandNodeChain(c.Parent)
    End Sub

    ''' <summary>
    ''' Works like ApplyZoomChange, but switches between list and tree display. Each branch records
    ''' ViewMode, shows one panel and hides the other so that only one is visible, then rebuilds the
    ''' preview. Only a checked sender takes effect.
    ''' </summary>
    Private Sub SwitchPanelView(ByVal c As System.Object, ByVal e As System.EventArgs)
        If c Is GetListViewRadio() Then
            If OptionDictionary.GetChecked(GetListViewRadio(), 670, 757) Then
                CodeExtractor.Provider.Options.ViewMode = CodeExtractor.ResourceMarker.List
                PrintPreviewRenderer.SetControlVisible(Of System.Windows.Forms.Control)(GetTreePanel(), False, 818, 880)
                PrintPreviewRenderer.SetControlVisible(Of System.Windows.Forms.Control)(GetListPanel(), True, 683, 745)
                BuildPrintPreview(False, TokenParser.KeyBeta.Preview)
            End If
            Exit Sub
        End If
        If c Is GetTreeViewRadio() Then
            If OptionDictionary.GetChecked(GetTreeViewRadio(), 557, 582) Then
                CodeExtractor.Provider.Options.ViewMode = CodeExtractor.ResourceMarker.Tree
                GetTreePanel().Visible = True
                GetListPanel().Visible = False
                BuildPrintPreview(False, TokenParser.KeyBeta.Preview)
            End If
            Exit Sub
        End If
    End Sub
End Class
End Namespace

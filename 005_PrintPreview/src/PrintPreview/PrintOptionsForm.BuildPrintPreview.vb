' Builds a sample print preview for the language picked in the form's combo box and shows it in
' the form's preview control. BuildPrintPreview fills completedJobs with a fixed list of looked-up
' lines for that language and sets the indent size. It then passes the lines to renderers taken
' from a ProjectItemPrinter: one line at a time for Visual Basic, C#, JScript and SQL, or as one
' joined character buffer for HTML, XML, XAML and ASPX. The result goes into a print document,
' which is added to a multi-document bound to the preview control and then generated. The
' isBuildingPreview flag makes a call that arrives during a build return at once, and
' CodeExtractor's shared page counters and ConnectContext settings are read and written along the
' way.
Imports EnvDTE

Namespace PrintPreview
Partial Friend NotInheritable Class PrintOptionsForm

    Inherits Form

    ''' <summary>
    ''' Returns nothing. Its effect is a regenerated document in the control from GetPreviewControl,
    ''' plus refilled completedJobs and recentFiles fields. Any exception raised inside the Try is
    ''' shown through CodeExtractor.ShowError and is not passed on to the caller.
    ''' </summary>
    Friend Sub BuildPrintPreview(Optional ByVal c As Boolean = False, Optional ByVal e As TokenParser.KeyBeta = TokenParser.KeyBeta.Xml)
        Dim pendingText As String
        Dim language As TokenParser.KeyBeta
        Dim document As S1PrintPreviewControl.S1PrintDocument
        Dim i As Long
        Dim inComment, isMarked As Boolean
        Dim multiDocument As C1.C1Preview.C1MultiDocument
        Dim selected As Object
        Dim printer As ProjectItemPrinter
        Dim codeRenderer As CodeRenderer
        Dim sourceRenderer As SourceCodeRenderer
        Dim presenter As PreviewPresenter
        Dim styles As StyleRegistry
        Dim previewRenderer As PrintPreviewRenderer
        Dim area As S1PrintPreviewControl.S1RenderArea
        Dim pendingKind As vsCMElement
        Dim sourceCode As S1PrintPreviewControl.S1RenderSourceCode
        Dim chars() As Char
        Dim line As String
        Dim errorTitle As String
        Dim kind As vsCMElement
        Dim page As Integer
        Dim colorKind As CodeExtractor.ColorItemKind
        Dim state As TokenParser.ParseState
        Dim position As Integer
        Dim tokens As List(Of Tokenizer.Token)
        Dim builder As System.Text.StringBuilder
        Dim offset As Integer
        Dim pairs As List(Of TokenParser.KeyPair)
        Dim buffer As System.Text.StringBuilder
        Dim previewControl As S1PrintPreviewControl.S1PrintPreviewControl
        Dim parser As TokenParser

        ' Both strings are looked up before the guard and the Try. That makes errorTitle available
        ' to the Catch block and pendingText available to ParseLines later on.
        pendingText = ResourceLookup.GetString(Nothing, Nothing, 1348464055, 3)
        errorTitle = ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4)

        ' recentFiles is replaced with a new list on every call, even one that then returns at the
        ' guard below. The renderers later receive this same instance.
        recentFiles = New SortedList
        ' Visual Basic is the fallback language when the combo has no PaperSizeItem selected.
        language = TokenParser.KeyBeta.VisualBasic
        Dim indexBuilder As New PrintIndexBuilder

        ' Re-entrancy guard: while a build is running the flag is True, and any further call
        ' returns at once without touching the preview.
        If isBuildingPreview Then Exit Sub

        ' The combo's selected item is cast to PaperSizeItem. A selection of Nothing passes
        ' through the cast unchanged and leaves language at its default.
        selected = CType(PageBuilder.GetSelectedItem(Of ComboBox)(GetLanguageCombo(), 839, ChrW(808)), PaperSizeItem)

        InitializeLabelStyles()

        ' Only a real PaperSizeItem changes the language. Its text is parsed as an integer, and
        ' that number is used as a TokenParser.KeyBeta value.
        If TypeOf selected Is PaperSizeItem Then
            language = CType(PreviewForm.ParseInteger(Of String)(CType(selected, PaperSizeItem).GetText(), ChrW(490), 423), TokenParser.KeyBeta)
        End If

        ' The flag is set just before the Try, and the Finally below clears it again whether the
        ' build succeeds or throws.
        isBuildingPreview = True
        Try
            ' A new multi-document, printer and print document are created on every build. The
            ' document takes its page settings from ConnectContext, and the printer then applies
            ' its own print settings to it.
            multiDocument = New S1PrintPreviewControl.S1MultiDocument
            printer = New ProjectItemPrinter
            document = New S1PrintPreviewControl.S1PrintDocument(CodeExtractor.ConnectContext.PageSettings)
            printer.ApplyPrintSettings(document)

            ' sourceCode writes into area, and both are tied to document. area is attached to the
            ' document body only at the end, after sourceCode has been flushed.
            area = New S1PrintPreviewControl.S1RenderArea(document)
            sourceCode = New S1PrintPreviewControl.S1RenderSourceCode(area, document)

            ' PageCount is shared state. The line loop below overwrites it with the current line
            ' index on each pass.
            CodeExtractor.PageCount = 1

            ' Binds the preview control to the new multi-document before anything is rendered,
            ' then sets the given action flags and turns off the navigation panel and the
            ' printable-area display.
            previewControl = GetPreviewControl()
            OutlineFormatter.SetDocument(Of S1PrintPreviewControl.S1MultiDocument, S1PrintPreviewControl.S1PrintPreviewControl)(previewControl, CType(multiDocument, S1PrintPreviewControl.S1MultiDocument), 296, 302)
            Bootstrapper.SetPreviewActions(Of S1PrintPreviewControl.S1PrintPreviewControl)(previewControl, CType(40894472, C1.Win.C1Preview.C1PreviewActionFlags), 337, 322)
            TraceLogger.SetNavigationPanel(Of S1PrintPreviewControl.S1PrintPreviewControl)(previewControl, False, 556, 547)
            OptionDictionary.SetShowPrintableArea(Of S1PrintPreviewControl.S1PrintPreviewControl)(previewControl, False, "Ø"c, "»"c)

            ' completedJobs is a one-based VB Collection. It is emptied here so that lines from an
            ' earlier build never mix with the new ones.
            ClearCollection(Of Collection)(completedJobs, ChrW(849), ChrW(860))

            ' Each branch appends one language's sample lines in a fixed order, one looked-up
            ' string per entry, and that order is the order they are rendered in. Some lookups
            ' repeat, so duplicate entries are expected. A KeyBeta value with no branch here
            ' leaves completedJobs empty, and nothing is rendered for it.
            If language = TokenParser.KeyBeta.VisualBasic Then
                With completedJobs
                    .Add(ResourceLookup.GetString(Nothing, Nothing, 1348460798, 6))
                    .Add(SourceCodeRenderer.LookupString(1345255459, 7L, 4))
                    .Add(PreviewPresenter.LookupString(1270816812, 3, "Ñ"c))
                    .Add(ResourceLookup.GetString(Nothing, Nothing, 1348464060, 8))
                    .Add(OutlinePrinter.DecodeString(3, Nothing, 2027931260))
                    .Add(OutlinePrinter.DecodeString(3, Nothing, 2027932109))
                    .Add(CodeTreeForm.ReadCachedText(7, 1926746293, "Ì"c))
                    .Add(Tokenizer.ReadTableString(2, 8848959, Nothing, 7))
                    .Add(ResourceLookup.GetString(Nothing, Nothing, 1348460780, 7))
                    .Add(SourceCodeRenderer.LookupString(1345255483, 1L, 6))
                    .Add(PreviewPresenter.LookupString(1270816845, 2, ChrW(4)))
                    .Add(TokenParser.DecodeCachedString(0, 667827204, Nothing))
                    .Add(ResourceLookup.GetString(Nothing, Nothing, 1348464049, 5))
                    .Add(StringDecryptor.LookupString(1, GetType(TraceLogger), 272573116))
                    .Add(CodeTreeForm.ReadCachedText(4, 1926746278, ChrW(30)))
                    .Add(Tokenizer.ReadTableString(23, 8848915, Nothing, 3))
                    .Add(ResourceLookup.GetString(Nothing, Nothing, 1348460594, 7))
                    .Add(SourceCodeRenderer.LookupString(1345255496, 10L, 2))
                    .Add(PreviewPresenter.LookupString(1270816848, 7, "¬"c))
                    .Add(TokenParser.DecodeCachedString(1, 667827705, Nothing))
                    .Add(ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2))
                    .Add(StringDecryptor.LookupString(3, GetType(ParseSession.Frame), 272572767))
                End With
            ElseIf language = TokenParser.KeyBeta.Sql Then
                ' SQL lines are rendered one at a time by sourceRenderer.RenderToken in the main
                ' loop. They are not scanned for element markers.
                With completedJobs
                    .Add(TokenParser.DecodeCachedString(1, 667827659, Nothing))
                    .Add(ResourceLookup.GetString(Nothing, Nothing, 1348464031, 2))
                    .Add(StringDecryptor.LookupString(1, GetType(CodeExtractor.ElementFlags), 272572781))
                    .Add(ResourceLookup.GetString(Nothing, Nothing, 1348463972, 5))
                    .Add(Tokenizer.ReadTableString(25, 8848924, Nothing, 2))
                    .Add(ResourceLookup.GetString(Nothing, Nothing, 1348460551, 2))
                    .Add(SourceCodeRenderer.LookupString(1345255549, 11L, 5))
                    .Add(PreviewPresenter.LookupString(1270816890, 2, ChrW(129)))
                    .Add(TokenParser.DecodeCachedString(4, 667827629, Nothing))
                    .Add(OutlinePrinter.DecodeString(8, Nothing, 2027931173))
                    .Add(ResourceLookup.GetString(Nothing, Nothing, 1348464052, 0))
                    .Add(CodeTreeForm.ReadCachedText(7, 1926746226, "ô"c))
                    .Add(Tokenizer.ReadTableString(8, 8848973, Nothing, 5))
                    .Add(ResourceLookup.GetString(Nothing, Nothing, 1348460662, 2))
                    .Add(SourceCodeRenderer.LookupString(1345256366, 2L, 7))
                    .Add(PreviewPresenter.LookupString(1270816906, 3, ChrW(3)))
                    .Add(TokenParser.DecodeCachedString(5, 667827595, Nothing))
                    .Add(CodeTreeForm.ReadCachedText(8, 1926742229, "£"c))
                End With
            ElseIf language = TokenParser.KeyBeta.CSharp Then
                ' C# lines go through previewRenderer.RenderItem and are scanned for the same
                ' namespace, class and procedure markers as Visual Basic.
                With completedJobs
                    .Add(PreviewPresenter.LookupString(1270816968, 7, ChrW(131)))
                    .Add(TokenParser.DecodeCachedString(1, 667827529, Nothing))
                    .Add(ResourceLookup.GetString(Nothing, Nothing, 1348464050, 6))
                    .Add(StringDecryptor.LookupString(4, GetType(VSNETcodePrint2010.ColorPicker.DropDownForm), 272572684))
                    .Add(CodeTreeForm.ReadCachedText(3, 1926746148, ChrW(157)))
                    .Add(Tokenizer.ReadTableString(2, 8848977, Nothing, 7))
                    .Add(ResourceLookup.GetString(Nothing, Nothing, 1348460655, 7))
                    .Add(SourceCodeRenderer.LookupString(1345256384, 5L, 4))
                    .Add(PreviewPresenter.LookupString(1270816988, 3, "R"c))
                    .Add(TokenParser.DecodeCachedString(7, 667827496, Nothing))
                    .Add(OutlinePrinter.DecodeString(3, Nothing, 2027931184))
                    .Add(StringDecryptor.LookupString(1, GetType(CodeExtractor.StateEntry), 272572698))
                    .Add(CodeTreeForm.ReadCachedText(2, 1926746117, "Y"c))
                    .Add(SourceCodeRenderer.LookupString(1345256385, 1L, 5))
                    .Add(ResourceLookup.GetString(Nothing, Nothing, 1348460635, 6))
                    .Add(SourceCodeRenderer.LookupString(1345256400, 0L, 4))
                    .Add(StringDecryptor.LookupString(1, GetType(ConfigReader.Entry), 272572698))
                    .Add(TokenParser.DecodeCachedString(8, 667827479, Nothing))
                    .Add(CodeTreeForm.ReadCachedText(7, 1926742234, "$"c))
                End With
            ElseIf language = TokenParser.KeyBeta.JScript Then
                ' JScript follows exactly the same path as C#, including the marker scan and the
                ' RenderItem call.
                With completedJobs
                    .Add(PreviewPresenter.LookupString(1270816971, 4, "¥"c))
                    .Add(TokenParser.DecodeCachedString(5, 667827533, Nothing))
                    .Add(OutlinePrinter.DecodeString(0, Nothing, 2027931328))
                    .Add(StringDecryptor.LookupString(7, GetType(VSNETcodePrint2010.Connect), 272572692))
                    .Add(CodeTreeForm.ReadCachedText(0, 1926746151, "»"c))
                    .Add(Tokenizer.ReadTableString(4, 8848977, Nothing, 7))
                    .Add(ResourceLookup.GetString(Nothing, Nothing, 1348460651, 3))
                    .Add(SourceCodeRenderer.LookupString(1345256447, 11L, 2))
                    .Add(PreviewPresenter.LookupString(1270816990, 1, "0"c))
                    .Add(TokenParser.DecodeCachedString(8, 667827495, Nothing))
                    .Add(OutlinePrinter.DecodeString(8, Nothing, 2027931195))
                    .Add(StringDecryptor.LookupString(4, GetType(CodeExtractor.ConnectStatus), 272572703))
                    .Add(CodeTreeForm.ReadCachedText(0, 1926746119, "Ô"c))
                    .Add(SourceCodeRenderer.LookupString(1345256446, 11L, 3))
                    .Add(ResourceLookup.GetString(Nothing, Nothing, 1348460639, 2))
                    .Add(SourceCodeRenderer.LookupString(1345256405, 6L, 1))
                    .Add(StringDecryptor.LookupString(3, GetType(CodeExtractor.TitleBlock), 272572696))
                    .Add(TokenParser.DecodeCachedString(4, 667827483, Nothing))
                    .Add(CodeTreeForm.ReadCachedText(4, 1926742233, "Ó"c))
                End With
            ElseIf language = TokenParser.KeyBeta.Xml Then
                ' XML lines are not rendered inside the per-line loop. After that loop they are
                ' joined and parsed as a whole by styles.ParseLines.
                With completedJobs
                    .Add(PreviewPresenter.LookupString(1270817012, 5, "è"c))
                    .Add(TokenParser.DecodeCachedString(8, 667827473, Nothing))
                    .Add(OutlinePrinter.DecodeString(2, Nothing, 2027931363))
                    .Add(StringDecryptor.LookupString(7, GetType(Bootstrapper.ItemTypeNames), 272572712))
                    .Add(ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2))
                    .Add(Tokenizer.ReadTableString(12, 8849327, Nothing, 4))
                    .Add(ResourceLookup.GetString(Nothing, Nothing, 1348461474, 3))
                    .Add(SourceCodeRenderer.LookupString(1345256202, 6L, 4))
                    .Add(PreviewPresenter.LookupString(1270817108, 1, "ü"c))
                    .Add(TokenParser.DecodeCachedString(3, 667820781, Nothing))
                    .Add(OutlinePrinter.DecodeString(3, Nothing, 2027931294))
                    .Add(SourceCodeRenderer.LookupString(1345256203, 4L, 5))
                    .Add(CodeTreeForm.ReadCachedText(1, 1926746617, "6"c))
                    .Add(Tokenizer.ReadTableString(22, 8849303, Nothing, 0))
                    .Add(ResourceLookup.GetString(Nothing, Nothing, 1348461469, 7))
                    .Add(OutlinePrinter.DecodeString(2, Nothing, 2027931295))
                    .Add(PreviewPresenter.LookupString(1270817149, 0, "ó"c))
                    .Add(ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2))
                    .Add(OutlinePrinter.DecodeString(7, Nothing, 2027931304))
                    .Add(ResourceLookup.GetString(Nothing, Nothing, 1348461474, 3))
                    .Add(SourceCodeRenderer.LookupString(1345256206, 13L, 0))
                    .Add(Tokenizer.ReadTableString(11, 8849399, Nothing, 2))
                    .Add(CodeTreeForm.ReadCachedText(2, 1926746618, "½"c))
                    .Add(OutlinePrinter.DecodeString(2, Nothing, 2027931295))
                    .Add(SourceCodeRenderer.LookupString(1345256201, 12L, 7))
                    .Add(TokenParser.DecodeCachedString(3, 667820740, Nothing))
                    .Add(Tokenizer.ReadTableString(19, 8849302, Nothing, 1))
                    .Add(OutlinePrinter.DecodeString(0, Nothing, 2027931293))
                    .Add(SourceCodeRenderer.LookupString(1345256201, 10L, 7))
                    .Add(ResourceLookup.GetString(Nothing, Nothing, 1348461465, 3))
                    .Add(OutlinePrinter.DecodeString(0, Nothing, 2027931293))
                    .Add(PreviewPresenter.LookupString(1270817145, 4, "L"c))
                    .Add(ResourceLookup.GetString(Nothing, Nothing, 1348464050, 6))
                    .Add(TokenParser.DecodeCachedString(0, 667820733, Nothing))
                    .Add(OutlinePrinter.DecodeString(7, Nothing, 2027936065))
                    .Add(StringDecryptor.LookupString(8, GetType(CodeExtractor.HeaderKind), 272572716))
                    .Add(ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2))
                    .Add(Tokenizer.ReadTableString(28, 8849365, Nothing, 7))
                    .Add(ResourceLookup.GetString(Nothing, Nothing, 1348461560, 0))
                End With
            ElseIf language = TokenParser.KeyBeta.Html Then
                ' HTML lines are joined after the main loop and handed to
                ' presenter.ProcessRenderItems as one character array.
                With completedJobs
                    .Add(SourceCodeRenderer.LookupString(1345251934, 3L, 5))
                    .Add(Tokenizer.ReadTableString(14, 8849369, Nothing, 7))
                    .Add(ResourceLookup.GetString(Nothing, Nothing, 1348461542, 4))
                    .Add(SourceCodeRenderer.LookupString(1345256216, 5L, 1))
                    .Add(PreviewPresenter.LookupString(1270817166, 4, "+"c))
                    .Add(TokenParser.DecodeCachedString(0, 667820723, Nothing))
                    .Add(OutlinePrinter.DecodeString(7, Nothing, 2027936005))
                    .Add(CodeTreeForm.ReadCachedText(2, 1926742239, ChrW(20)))
                    .Add(OutlinePrinter.DecodeString(5, Nothing, 2027932061))
                    .Add(Tokenizer.ReadTableString(29, 8849212, Nothing, 7))
                    .Add(ResourceLookup.GetString(Nothing, Nothing, 1348461543, 8))
                    .Add(CodeTreeForm.ReadCachedText(5, 1926742232, ChrW(5)))
                    .Add(OutlinePrinter.DecodeString(7, Nothing, 2027932063))
                    .Add(TokenParser.DecodeCachedString(1, 667820697, Nothing))
                    .Add(OutlinePrinter.DecodeString(8, Nothing, 2027936034))
                    .Add(StringDecryptor.LookupString(0, GetType(CodeExtractor.CommandNames), 272572721))
                    .Add(CodeTreeForm.ReadCachedText(0, 1926746586, ChrW(26)))
                    .Add(Tokenizer.ReadTableString(8, 8849158, Nothing, 2))
                    .Add(ResourceLookup.GetString(Nothing, Nothing, 1348461517, 8))
                    .Add(CodeTreeForm.ReadCachedText(8, 1926742229, ChrW(15)))
                    .Add(OutlinePrinter.DecodeString(4, Nothing, 2027932060))
                    .Add(TokenParser.DecodeCachedString(7, 667820695, Nothing))
                    .Add(OutlinePrinter.DecodeString(2, Nothing, 2027936208))
                    .Add(CodeTreeForm.ReadCachedText(1, 1926742236, ChrW(141)))
                    .Add(ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4))
                    .Add(Tokenizer.ReadTableString(4, 8849176, Nothing, 6))
                    .Add(ResourceLookup.GetString(Nothing, Nothing, 1348461354, 7))
                    .Add(SourceCodeRenderer.LookupString(1345256240, 3L, 5))
                    .Add(PreviewPresenter.LookupString(1270817169, 1, ChrW(7)))
                    .Add(CodeTreeForm.ReadCachedText(6, 1926742235, ChrW(13)))
                    .Add(OutlinePrinter.DecodeString(6, Nothing, 2027932062))
                    .Add(StringDecryptor.LookupString(4, GetType(PrintHelper), 272572893))
                    .Add(CodeTreeForm.ReadCachedText(8, 1926746572, "^"c))
                    .Add(Tokenizer.ReadTableString(24, 8849256, Nothing, 6))
                    .Add(CodeTreeForm.ReadCachedText(0, 1926742237, "Ý"c))
                    .Add(OutlinePrinter.DecodeString(6, Nothing, 2027932062))
                    .Add(PreviewPresenter.LookupString(1270817189, 1, "t"c))
                    .Add(TokenParser.DecodeCachedString(3, 667820670, Nothing))
                    .Add(OutlinePrinter.DecodeString(3, Nothing, 2027936246))
                    .Add(CodeTreeForm.ReadCachedText(7, 1926742234, ChrW(17)))
                    .Add(OutlinePrinter.DecodeString(4, Nothing, 2027932060))
                    .Add(Tokenizer.ReadTableString(30, 8849222, Nothing, 1))
                    .Add(ResourceLookup.GetString(Nothing, Nothing, 1348461341, 2))
                    .Add(SourceCodeRenderer.LookupString(1345256277, 12L, 3))
                    .Add(PreviewPresenter.LookupString(1270817203, 3, "B"c))
                    .Add(CodeTreeForm.ReadCachedText(3, 1926742238, "4"c))
                End With
            ElseIf language = TokenParser.KeyBeta.Xaml Then
                ' XAML shares the XML path through styles.ParseLines.
                With completedJobs
                    .Add(SourceCodeRenderer.LookupString(1345256310, 2L, 4))
                    .Add(PreviewPresenter.LookupString(1270817234, 2, "û"c))
                    .Add(TokenParser.DecodeCachedString(6, 667820609, Nothing))
                    .Add(OutlinePrinter.DecodeString(0, Nothing, 2027936158))
                    .Add(StringDecryptor.LookupString(6, GetType(CheckableTreeView.HitTestInfo), 272572905))
                    .Add(CodeTreeForm.ReadCachedText(3, 1926746447, "Ï"c))
                    .Add(ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2))
                    .Add(ResourceLookup.GetString(Nothing, Nothing, 1348461409, 8))
                    .Add(ResourceLookup.GetString(Nothing, Nothing, 1348464049, 5))
                    .Add(PreviewPresenter.LookupString(1270817265, 3, "Á"c))
                    .Add(TokenParser.DecodeCachedString(6, 667820580, Nothing))
                    .Add(OutlinePrinter.DecodeString(3, Nothing, 2027936184))
                    .Add(StringDecryptor.LookupString(4, GetType(CodeExtractor.FooterKind), 272572800))
                    .Add(CodeTreeForm.ReadCachedText(0, 1926746412, "P"c))
                    .Add(Tokenizer.ReadTableString(31, 8849237, Nothing, 6))
                    .Add(ResourceLookup.GetString(Nothing, Nothing, 1348461290, 4))
                    .Add(SourceCodeRenderer.LookupString(1345256312, 15L, 6))
                    .Add(PreviewPresenter.LookupString(1270817315, 0, "c"c))
                    .Add(TokenParser.DecodeCachedString(5, 667820557, Nothing))
                    .Add(OutlinePrinter.DecodeString(7, Nothing, 2027935847))
                    .Add(StringDecryptor.LookupString(0, GetType(Bootstrapper), 272572816))
                    .Add(CodeTreeForm.ReadCachedText(5, 1926746404, ")"c))
                    .Add(Tokenizer.ReadTableString(19, 8853635, Nothing, 1))
                    .Add(PreviewPresenter.LookupString(1270817316, 7, "á"c))
                    .Add(SourceCodeRenderer.LookupString(1345256125, 3L, 8))
                    .Add(PreviewPresenter.LookupString(1270817334, 6, "y"c))
                    .Add(TokenParser.DecodeCachedString(8, 667820573, Nothing))
                    .Add(OutlinePrinter.DecodeString(0, Nothing, 2027935752))
                    .Add(Tokenizer.ReadTableString(17, 8853637, Nothing, 7))
                    .Add(CodeTreeForm.ReadCachedText(5, 1926746876, ChrW(149)))
                    .Add(Tokenizer.ReadTableString(20, 8853655, Nothing, 5))
                    .Add(ResourceLookup.GetString(Nothing, Nothing, 1348461279, 3))
                    .Add(SourceCodeRenderer.LookupString(1345256153, 14L, 8))
                    .Add(PreviewPresenter.LookupString(1270817370, 3, "ä"c))
                    .Add(TokenParser.DecodeCachedString(6, 667820993, Nothing))
                    .Add(OutlinePrinter.DecodeString(1, Nothing, 2027935776))
                    .Add(StringDecryptor.LookupString(7, GetType(CodeExtractor.ColorItemKind), 272572495))
                End With
            ElseIf language = TokenParser.KeyBeta.Aspx Then
                ' ASPX also shares the XML path through styles.ParseLines.
                With completedJobs
                    .Add(TokenParser.DecodeCachedString(6, 667821023, Nothing))
                    .Add(OutlinePrinter.DecodeString(8, Nothing, 2027935805))
                    .Add(StringDecryptor.LookupString(2, GetType(CodeExtractor.PrefixLocation), 272572484))
                    .Add(CodeTreeForm.ReadCachedText(5, 1926746852, "»"c))
                    .Add(Tokenizer.ReadTableString(12, 8853752, Nothing, 4))
                    .Add(ResourceLookup.GetString(Nothing, Nothing, 1348461115, 3))
                    .Add(SourceCodeRenderer.LookupString(1345255943, 2L, 1))
                    .Add(PreviewPresenter.LookupString(1270817374, 8, ChrW(134)))
                    .Add(TokenParser.DecodeCachedString(4, 667820968, Nothing))
                    .Add(OutlinePrinter.DecodeString(1, Nothing, 2027935961))
                    .Add(StringDecryptor.LookupString(2, GetType(TokenParser.KeyPair), 272572516))
                    .Add(CodeTreeForm.ReadCachedText(7, 1926746809, "í"c))
                    .Add(Tokenizer.ReadTableString(4, 8853716, Nothing, 6))
                    .Add(ResourceLookup.GetString(Nothing, Nothing, 1348461062, 3))
                    .Add(SourceCodeRenderer.LookupString(1345255970, 13L, 4))
                    .Add(PreviewPresenter.LookupString(1270817421, 0, "w"c))
                    .Add(TokenParser.DecodeCachedString(1, 667820979, Nothing))
                    .Add(OutlinePrinter.DecodeString(7, Nothing, 2027935885))
                    .Add(StringDecryptor.LookupString(2, GetType(CodeExtractor.PrintMode), 272572447))
                    .Add(CodeTreeForm.ReadCachedText(4, 1926746791, "h"c))
                    .Add(Tokenizer.ReadTableString(18, 8853539, Nothing, 0))
                    .Add(ResourceLookup.GetString(Nothing, Nothing, 1348461172, 2))
                    .Add(SourceCodeRenderer.LookupString(1345256840, 7L, 2))
                    .Add(PreviewPresenter.LookupString(1270817425, 1, "_"c))
                    .Add(TokenParser.DecodeCachedString(2, 667820909, Nothing))
                    .Add(OutlinePrinter.DecodeString(2, Nothing, 2027935913))
                    .Add(StringDecryptor.LookupString(1, GetType(CodeExtractor.ItemKind), 272572471))
                    .Add(CodeTreeForm.ReadCachedText(3, 1926746749, "g"c))
                    .Add(Tokenizer.ReadTableString(27, 8853519, Nothing, 5))
                    .Add(ResourceLookup.GetString(Nothing, Nothing, 1348461149, 3))
                    .Add(SourceCodeRenderer.LookupString(1345256887, 0L, 6))
                    .Add(PreviewPresenter.LookupString(1270817495, 0, "â"c))
                    .Add(OutlinePrinter.DecodeString(2, Nothing, 2027932058))
                End With
            End If

            ' Sets the starting indent for the chosen language. The three code languages also call
            ' PopulateSortedList with their own integer set, before recentFiles is handed to the
            ' renderers below. SQL and markup languages skip that call.
            If language = TokenParser.KeyBeta.VisualBasic Then
                sourceCode.IndentSize = CodeExtractor.ConnectContext.VisualBasicIndentSize()
                Me.PopulateSortedList(New Integer() {17})
            ElseIf language = TokenParser.KeyBeta.CSharp Then
                sourceCode.IndentSize = CodeExtractor.ConnectContext.CSharpIndentSize()
                Me.PopulateSortedList(New Integer() {9, 15})
            ElseIf language = TokenParser.KeyBeta.JScript Then
                sourceCode.IndentSize = CodeExtractor.ConnectContext.JScriptIndentSize()
                Me.PopulateSortedList(New Integer() {9, 15})
            ElseIf language = TokenParser.KeyBeta.Xml Then
                sourceCode.IndentSize = CodeExtractor.ConnectContext.XmlIndentSize()
            ElseIf language = TokenParser.KeyBeta.Html Then
                sourceCode.IndentSize = CodeExtractor.ConnectContext.HtmlIndentSize()
            ElseIf language = TokenParser.KeyBeta.Xaml Then
                sourceCode.IndentSize = CodeExtractor.ConnectContext.XamlIndentSize()
            ElseIf language = TokenParser.KeyBeta.Aspx Then
                sourceCode.IndentSize = CodeExtractor.ConnectContext.AspxIndentSize()
            ElseIf language = TokenParser.KeyBeta.Sql Then
                sourceCode.IndentSize = CodeExtractor.ConnectContext.SqlIndentSize()
            End If

            ' The page header and footer are set once for the whole area, using the document's
            ' p_Tagname style, before any line is rendered.
            area.SetPageHeaderFooter(ResourceLookup.GetString(Nothing, Nothing, 1348461130, 0), StringDecryptor.LookupString(1, GetType(CodeExtractor.ProjectKind), 272572579), _
               document.getStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.p_Tagname), _
               0, False, True)

            page = 1
            parser = New TokenParser

            ' PrepareRenderAreas must run first. The renderer objects read from printer on the
            ' next lines are fetched only after the printer has been given the document, preview
            ' control, area and sourceCode.
            printer.PrepareRenderAreas(document, GetPreviewControl(), area, sourceCode)

            codeRenderer = printer.SettingsSource()
            previewRenderer = printer.ConnectionSource()
            sourceRenderer = printer.TreeSettingsSource()
            styles = printer.DisplayStyle()
            presenter = printer.NodeSource()

            ' The Visual Basic renderer and the C#/JScript renderer both receive the same
            ' recentFiles instance created at the top of the method, so they see the same entries.
            codeRenderer.CopyEntries = recentFiles
            previewRenderer.CopyOutlineEntries(recentFiles)

            ' Because Class starts out pending, the first unmarked line of a code language is
            ' emitted with kind Class.
            pendingKind = vsCMElement.vsCMElementClass

            'hack to prevent styling from being messed
            sourceCode.ProcessingMarkupLanguage = False

            ' CurrentPage starts at 1. Inside the loop, only a procedure marker under per-element
            ' paging resets it again.
            CodeExtractor.CurrentPage = 1

            ' Walks the collection with one-based indexes, so i runs from 1 to Count. If the
            ' collection is empty, the body never runs and only the flush and generate steps
            ' follow.
            For i = 1 To completedJobs.Count

                CodeExtractor.PageCount = CInt(i)
                ' Every line gets a carriage return appended before rendering. The markup paths
                ' below join the lines with the same terminator.
                line = CStr(completedJobs(i) & ControlChars.Cr)

                ' Only the three code languages are scanned for markers. SQL and all markup
                ' languages fall to Case Else, which switches sourceCode into markup mode. SQL
                ' lines are still rendered below, but markup lines are not rendered inside this
                ' loop at all.
                Select Case language
                    Case TokenParser.KeyBeta.VisualBasic, TokenParser.KeyBeta.CSharp, TokenParser.KeyBeta.JScript
                        ' IndexOf > 0 counts a marker only when it appears after the first
                        ' character of the line; a match at index 0, or no match, falls through to
                        ' the next test. The tests run in the order namespace, class, procedure,
                        ' so a line with several markers takes the first one matched.
                        If line.IndexOf(Tokenizer.ReadTableString(15, 8853604, Nothing, 4)) > 0 Then
                            ' A marked line sets pendingKind but not kind. The marked line itself
                            ' is emitted with whatever kind was left from the previous line, and
                            ' the element kind is applied to the next unmarked line. colorKind
                            ' changes only when the matching ElementStyles entry is Colored;
                            ' otherwise it keeps its previous value.
                            isMarked = True
                            pendingKind = vsCMElement.vsCMElementNamespace
                            Select Case CodeExtractor.ConnectContext.ElementStyles(3).FontStyle
                                Case CodeExtractor.FontStyleFlag.Colored
                                    colorKind = CodeExtractor.ColorItemKind.NamespaceBlock
                            End Select
                        ElseIf line.IndexOf(PreviewPresenter.LookupString(1270817505, 2, ChrW(25))) > 0 Then
                            ' The class marker follows the same pattern, using style entry 2 and
                            ' ColorItemKind.ClassBlock.
                            isMarked = True
                            pendingKind = vsCMElement.vsCMElementClass
                            Select Case CodeExtractor.ConnectContext.ElementStyles(2).FontStyle
                                Case CodeExtractor.FontStyleFlag.Colored
                                    colorKind = CodeExtractor.ColorItemKind.ClassBlock
                            End Select
                        ElseIf line.IndexOf(StringDecryptor.LookupString(5, GetType(AboutDialog), 272574289)) > 0 Then
                            ' When paging is enabled in per-element mode, each procedure marker
                            ' restarts page numbering at 1. VB's And does not short-circuit, so
                            ' Mode is read even when paging is disabled.
                            If CodeExtractor.ConnectContext.Paging.Enabled And CodeExtractor.ConnectContext.Paging.Mode = CodeExtractor.PreviewMode.PerElement Then
                                CodeExtractor.CurrentPage = 1
                            End If
                            isMarked = True
                            pendingKind = vsCMElement.vsCMElementFunction
                            Select Case CodeExtractor.ConnectContext.ElementStyles(1).FontStyle
                                Case CodeExtractor.FontStyleFlag.Colored
                                    colorKind = CodeExtractor.ColorItemKind.Procedure
                            End Select
                        Else
                            ' Worked example: lines A (no marker), B (class marker), C (no
                            ' marker), D (no marker). A takes kind Class from the initial
                            ' pendingKind and resets pendingKind to Other. B keeps kind Class from
                            ' A and sets pendingKind to Class. C gets kind Class and resets
                            ' pendingKind again. D gets Other.
                            If pendingKind = vsCMElement.vsCMElementNamespace Or pendingKind = vsCMElement.vsCMElementClass Or pendingKind = vsCMElement.vsCMElementFunction Then
                                kind = pendingKind
                                pendingKind = vsCMElement.vsCMElementOther
                            Else
                                kind = vsCMElement.vsCMElementOther
                            End If
                        End If
                    Case Else
                        ' Once set, this stays True for the rest of the method, so sourceCode is
                        ' never switched back for later lines or for the flush.
                        sourceCode.ProcessingMarkupLanguage = True
                End Select

                ' Visual Basic uses codeRenderer.EmitRow. C# and JScript use
                ' previewRenderer.RenderItem, passing i as the line number and the line text
                ' twice. SQL uses sourceRenderer.RenderToken, and markup languages reach none of
                ' these branches. Each branch re-applies the language indent and clears isMarked,
                ' so a marker affects exactly one emitted row.
                If language = TokenParser.KeyBeta.VisualBasic Then
                    codeRenderer.EmitRow(line, kind, ResourceLookup.GetString(Nothing, Nothing, 1348464053, 1), isMarked, True, False, False, False, False, colorKind, CodeExtractor.ConnectContext.CommandRouter.WrapLines)
                    ' For Visual Basic the indent is restored after EmitRow; the other branches
                    ' set it before rendering.
                    sourceCode.IndentSize = CodeExtractor.ConnectContext.VisualBasicIndentSize()
                    isMarked = False
                ElseIf language = TokenParser.KeyBeta.CSharp Then
                    sourceCode.IndentSize = CodeExtractor.ConnectContext.CSharpIndentSize()
                    previewRenderer.RenderItem(TokenParser.KeyBeta.CSharp, CInt(i), line, kind, line, isMarked, inComment, False, False, True, colorKind, CodeExtractor.ConnectContext.CommandRouter.WrapLines)
                    isMarked = False
                ElseIf language = TokenParser.KeyBeta.JScript Then
                    sourceCode.IndentSize = CodeExtractor.ConnectContext.JScriptIndentSize()
                    previewRenderer.RenderItem(TokenParser.KeyBeta.JScript, CInt(i), line, kind, line, isMarked, inComment, False, False, True, colorKind, CodeExtractor.ConnectContext.CommandRouter.WrapLines)
                    isMarked = False
                ElseIf language = TokenParser.KeyBeta.Sql Then
                    sourceCode.IndentSize = CodeExtractor.ConnectContext.SqlIndentSize()
                    sourceRenderer.RenderToken(TokenParser.KeyBeta.Sql, CInt(i), line, kind, line, isMarked, inComment, False, False, True, colorKind, CodeExtractor.ConnectContext.CommandRouter.WrapLines)
                    isMarked = False
                End If

                page += 1
            Next

            ' Markup languages are rendered in a single pass over the whole sample. All lines are
            ' joined with carriage returns into one character array.
            If language = TokenParser.KeyBeta.Html Then
                position = 0
                tokens = Nothing
                builder = New System.Text.StringBuilder
                For i = 1 To completedJobs.Count
                    builder.Append(completedJobs(i) & ControlChars.Cr)
                Next

                chars = builder.ToString.ToCharArray
                sourceCode.ProcessingMarkupLanguage = True
                ' The loop ends only when position reaches chars.Length, so it depends on
                ' ProcessRenderItems moving position forward on every call. tokens starts as
                ' Nothing and is passed to each call.
                Do While position < chars.Length
                    presenter.ProcessRenderItems(chars, position, tokens, CodeExtractor.ConnectContext.CommandRouter.WrapLines)
                Loop
            ElseIf language = TokenParser.KeyBeta.Xml Or language = TokenParser.KeyBeta.Xaml Or language = TokenParser.KeyBeta.Aspx Then
                pairs = Nothing
                buffer = New System.Text.StringBuilder
                For i = 1 To completedJobs.Count
                    buffer.Append(completedJobs(i) & ControlChars.Cr)
                Next

                chars = buffer.ToString.ToCharArray
                sourceCode.ProcessingMarkupLanguage = True
                offset = 0
                ' The same exit rule as the HTML loop applies: ParseLines must advance offset.
                ' state starts at its default ParseState value, and pairs starts as Nothing.
                Do While offset < chars.Length
                    styles.ParseLines(chars, offset, pendingText, state, True, pairs, language, True)
                Loop
            End If

            ' Flush runs before the area is added to the body and before Generate, so any output
            ' still held by sourceCode reaches the area first.
            sourceCode.Flush()
            document.Body.Children.Add(area)

            ' Generate lays out the multi-document, which the preview control was bound to before
            ' rendering started.
            CType(multiDocument, S1PrintPreviewControl.S1MultiDocument).AddDocument(document)
            multiDocument.Generate()
            previewControl = Nothing

            ' The printer and the print document are disposed only after Generate has run.
            printer.Dispose()
            printer = Nothing
            document.Dispose()
            document = Nothing

            multiDocument = Nothing

        Catch ex As Exception
            ' A failure is shown to the user under the title looked up at the top, and the method
            ' then returns normally.
            CodeExtractor.ShowError(ex, errorTitle)
        Finally
            ' Clearing the flag in Finally lets the next call build again even after an exception;
            ' the assignment after End Try repeats it.
            isBuildingPreview = False
        End Try

        isBuildingPreview = False
    End Sub


End Class
End Namespace

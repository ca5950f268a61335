' Restores print preview settings from an isolated settings store into the shared
' CodeExtractor.Provider and into this object's layout fields. LoadSettings opens the store and
' takes version numbers from the plugin folder through TryLoad. It compares them with the numbers
' in two stored files, saving or rewriting documents when they differ or are missing, and can
' reload on request. It then reads one section after another through ParseValue and
' ReadIntProperty, converting each value and assigning it. Option Compare Text makes the string
' comparisons here case-insensitive, and Option Strict Off allows late-bound use of ParseValue's
' results, such as comparing one with 0.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Drawing
Imports System.Drawing.Printing

Namespace PrintPreview
Partial Friend NotInheritable Class FontColorImporter
#Region "Methoden"
    ''' <summary>
    ''' Returns True when loading runs to the end and also when it stops early because the store
    ''' cannot be opened or a stored file cannot be read. It returns False only when an exception is
    ''' caught. When bReset is True, the version document's time values are read again and the
    ''' document is written back from the plugin folder before the other sections are read.
    ''' </summary>
    Friend Function LoadSettings(ByVal bReset As Boolean) As Boolean
        ' sKey is resolved before the Try block so the Catch handler can pass it to ShowError.
        Dim sKey As String = ResourceLookup.GetString(Nothing, Nothing, 1348464052, 0)
        Dim bRet As Boolean = True

        Try
            Dim bAbort As Boolean
            Dim oStore As IsolatedSettingsStore
            Dim sFile As String
            Dim sSection As String
            Dim sTimeFormat As String
            Dim sTimeSeparator As String
            Dim sTimePattern As String
            Dim iMajor As Integer
            Dim iMinor As Integer
            Dim iBuild As Integer
            Dim iFileMajor As Integer
            Dim iFileMinor As Integer
            Dim iFileBuild As Integer
            Dim sLayoutColor As String
            Dim aLayoutColor As String()
            Dim sLineColor As String
            Dim aLineColor As String()
            Dim sPrinterText As String
            Dim iMarker As Integer
            Dim dDefault As Decimal
            Dim dMin As Decimal
            Dim sPrinterName As String
            Dim oPrintDoc As PrintDocument
            Dim sDefaultPrinter As String
            Dim bFound As Boolean

            CodeExtractor.Logger.Initialize(ResourceLookup.GetString(Nothing, Nothing, 1348463116, 7), ResourceLookup.GetString(Nothing, Nothing, 1348463209, 6), ResourceLookup.GetString(Nothing, Nothing, 1348464052, 0))

            ' sTimeFormat starts as Nothing and serves as the flag for the later apply step: the
            ' three Time values are copied back to Provider only if some branch below has given it
            ' a value.
            sTimeFormat = Nothing
            sTimeSeparator = ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4)
            sFile = ResourceLookup.GetString(Nothing, Nothing, 1348464055, 3)
            sTimePattern = ResourceLookup.GetString(Nothing, Nothing, 1348464051, 7)
            ' Each call replaces FontEntries with a new 16-slot array (indices 0 to 15), so
            ' entries from an earlier load are dropped.
            CodeExtractor.Provider.FontEntries = New CodeExtractor.FontEntry2(15) {}

            bAbort = False
            oStore = New IsolatedSettingsStore()
            ' If the store cannot be opened, every later step is skipped and the method returns
            ' True after only the Logger and FontEntries have been touched.
            If Not oStore.OpenStore(EventHub.GetPathPart(CodeExtractor.GetVersionText(), 555, 550)) Then
                bAbort = True
            End If

            If Not bAbort Then
                ' The Time values already held by Provider become the starting values, so they
                ' remain in force when no stored section overrides them.
                If CodeExtractor.Provider IsNot Nothing Then
                    sTimeFormat = CodeExtractor.Provider.Time.Format
                    sTimeSeparator = CodeExtractor.Provider.Time.Separator
                    sTimePattern = CodeExtractor.Provider.Time.Pattern
                End If
            End If

            If Not bAbort Then
                ' TryLoad with False reads the plugin folder's version into iMajor, iMinor and
                ' iBuild; these are the reference numbers the stored files are compared against.
                sFile = CodeExtractor.GetPluginFolder()
                If TryLoad(False, sFile, iMajor, iMinor, iBuild) Then
                    bAbort = False
                End If

                If Not bAbort Then
                    sFile = CodeExtractor.GetAboutText()
                    ' Handles the file named by GetAboutText in four ways. If it is present with
                    ' equal numbers, nothing happens. If it is present with different numbers, it
                    ' is saved from the plugin folder. If it is present but unreadable, loading
                    ' stops. If it is absent, it is saved from the plugin folder.
                    If oStore.ContainsFile(sFile) Then
                        If TryLoad(True, sFile, iFileMajor, iFileMinor, iFileBuild) Then
                            bAbort = False
                            ' Any one of the three parts differing counts as a change; for
                            ' example, 2.1.5 against a stored 2.1.4 triggers the save.
                            If iMajor <> iFileMajor OrElse iMinor <> iFileMinor OrElse iBuild <> iFileBuild Then
                                oStore.SaveDocument(CodeExtractor.GetPluginFolder())
                            End If
                        Else
                            bAbort = True
                        End If
                    Else
                        oStore.SaveDocument(CodeExtractor.GetPluginFolder())
                    End If
                End If
            End If

            If Not bAbort Then
                sFile = CodeExtractor.GetVersionText()
                ' The version-text file decides where the time values come from. If it is absent,
                ' it is written from the plugin folder and the values stay as they were.
                If oStore.ContainsFile(sFile) Then
                    If TryLoad(True, sFile, iFileMajor, iFileMinor, iFileBuild) Then
                        bAbort = False
                        If iMajor <> iFileMajor OrElse iMinor <> iFileMinor OrElse iBuild <> iFileBuild Then
                            ' On a version change the stored document is loaded, the three time
                            ' values are taken from one section, and then the file is rewritten
                            ' from the plugin folder. The rewrite happens even when loading
                            ' returned Nothing.
                            CodeExtractor.ConfigDocument = oStore.LoadDocument(sFile)
                            If CodeExtractor.ConfigDocument IsNot Nothing Then
                                sSection = OutlinePrinter.DecodeString(1, Nothing, 2027929647)
                                sTimeFormat = CStr(ParseValue(sSection, StringDecryptor.LookupString(5, GetType(TraceLogger2), 272578978), ResourceLookup.GetString(Nothing, Nothing, 1348464053, 1), -1, -1))
                                sTimeSeparator = CStr(ParseValue(sSection, SourceCodeRenderer.LookupString(1345250252, 3, 0), ResourceLookup.GetString(Nothing, Nothing, 1348464055, 3), -1, -1))
                                sTimePattern = CStr(ParseValue(sSection, StringDecryptor.LookupString(5, GetType(ParseOptions), 272578993), PreviewPresenter.LookupString(1270824480, 3, "$"c), -1, -1))
                            End If
                            oStore.WriteDocument(CodeExtractor.GetPluginFolder(), sFile)
                        Else
                            ' When the versions match, the time values are read from a different
                            ' section and ConfigDocument is not reloaded in this branch.
                            sSection = OutlinePrinter.DecodeString(3, Nothing, 2027929645)
                            sTimeFormat = CStr(ParseValue(sSection, StringDecryptor.LookupString(5, GetType(ReportPrinter), 272578978), ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4), -1, -1))
                            sTimeSeparator = CStr(ParseValue(sSection, SourceCodeRenderer.LookupString(1345250252, 1, 0), ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2), -1, -1))
                            sTimePattern = CStr(ParseValue(sSection, StringDecryptor.LookupString(0, GetType(TextScanner), 272578996), PreviewPresenter.LookupString(1270824487, 4, ChrW(&H87)), -1, -1))
                        End If
                    Else
                        ' A version-text file that exists but cannot be read by TryLoad stops
                        ' loading.
                        bAbort = True
                    End If
                Else
                    oStore.WriteDocument(CodeExtractor.GetPluginFolder(), sFile)
                End If
            End If

            ' The early return passes on bRet, which is still True here.
            If bAbort Then
                Return bRet
            End If

            ' Reset reloads the version-text document and reads the time values again from the
            ' same section used when the versions match, then writes the file back from the plugin
            ' folder.
            If bReset Then
                sFile = CodeExtractor.GetVersionText()
                CodeExtractor.ConfigDocument = oStore.LoadDocument(sFile)
                If CodeExtractor.ConfigDocument IsNot Nothing Then
                    sSection = OutlinePrinter.DecodeString(3, Nothing, 2027929645)
                    sTimeFormat = CStr(ParseValue(sSection, StringDecryptor.LookupString(5, GetType(CheckableTreeView), 272578978), ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4), -1, -1))
                    sTimeSeparator = CStr(ParseValue(sSection, SourceCodeRenderer.LookupString(1345250244, 14, 8), ResourceLookup.GetString(Nothing, Nothing, 1348464049, 5), -1, -1))
                    sTimePattern = CStr(ParseValue(sSection, StringDecryptor.LookupString(3, GetType(CodeExtractor.PrintEditorType), 272578999), PreviewPresenter.LookupString(1270824484, 7, ChrW(&H8C)), -1, -1))
                End If
                oStore.WriteDocument(CodeExtractor.GetPluginFolder(), sFile)
            End If

            ' When execution reaches this line, sFile always names the version-text file, because
            ' both the version check and the reset branch set it so. ConfigDocument therefore
            ' reflects that file after any write above.
            CodeExtractor.ConfigDocument = oStore.LoadDocument(sFile)
            If sTimeFormat IsNot Nothing Then
                With CodeExtractor.Provider
                    .Time.Format = sTimeFormat
                    .Time.Separator = sTimeSeparator
                    .Time.Pattern = sTimePattern
                End With
            End If

            With CodeExtractor.Provider
                sSection = Tokenizer.ReadTableString(4, 8847497, Nothing, 8)
                ' The default culture is built from the name of the current culture, so an empty
                ' section leaves printing in the user's culture.
                .Printer.Culture = CStr(ParseValue(sSection, TokenParser.DecodeCachedString(6, 667825411, Nothing), TextHelpers.GetCultureName(ProjectItemPrinter.GetCurrentCulture(944, ChrW(&H3AA)), ChrW(27), "e"c), -1, -1))
            End With

            sSection = StringDecryptor.LookupString(4, GetType(My.MyProject.MyWebServices), 272579328)
            ' The footer flag is True only when the stored number is above zero; the default 0
            ' turns it off.
            CodeExtractor.Provider._showFooter = ParseValue(sSection, SourceCodeRenderer.LookupString(1345250286, 14, 4), 0, -1, -1) > 0

            sSection = PreviewPresenter.LookupString(1270824509, 8, "&"c)
            With CodeExtractor.Provider
                ' A color is stored either as delimited numbers or as text that ParseColor
                ' understands; only the presence of the delimiter decides which.
                sLayoutColor = CStr(ParseValue(sSection, OutlinePrinter.DecodeString(8, Nothing, 2027929663), SourceCodeRenderer.LookupString(1345250295, 10, 0), -1, -1))
                If CodeExtractor.ContainsText(sLayoutColor, Tokenizer.ReadTableString(24, 8851121, Nothing, 2)) Then
                    aLayoutColor = Split(sLayoutColor, Tokenizer.ReadTableString(30, 8851122, Nothing, 1), -1, CompareMethod.Text)
                    ' Three pieces give red, green and blue directly: pieces 10, 20 and 30 make
                    ' FromArgb(10, 20, 30). With any other count, the first piece is skipped and
                    ' pieces 1 to 3 are used. Fewer than three pieces, or a piece above 255 or not
                    ' numeric, raises an exception that ends the load through the Catch block.
                    If UBound(aLayoutColor) = 2 Then
                        .Layout.AlternativeColor = Color.FromArgb(CByte(aLayoutColor(0)), CByte(aLayoutColor(1)), CByte(aLayoutColor(2)))
                    Else
                        .Layout.AlternativeColor = Color.FromArgb(CByte(aLayoutColor(1)), CByte(aLayoutColor(2)), CByte(aLayoutColor(3)))
                    End If
                Else
                    .Layout.AlternativeColor = ParseSession.ParseColor(sLayoutColor, ChrW(&H2A0), 747)
                End If
                ' AlphaBlend defaults to 30 when the section holds no value.
                .Layout.AlphaBlend = CDec(ParseValue(sSection, SourceCodeRenderer.LookupString(1345250048, 8, 6), 30D, -1, -1))
                .Layout.UseAlternativeColor = CBool(ParseValue(sSection, PreviewPresenter.LookupString(1270824532, 6, ChrW(&HFC)), True, -1, -1))
            End With

            With CodeExtractor.Provider
                sSection = StringDecryptor.LookupString(8, GetType(EventHub.StartHandler), 272578633)
                ' The header kind defaults to Center, with 0 and 4 as the last two arguments,
                ' where most calls here pass -1, -1.
                .Header.Kind = CType(ParseValue(sSection, Tokenizer.ReadTableString(3, 8847505, Nothing, 2), CodeExtractor.ValueKind.Center, 0, 4), CodeExtractor.ValueKind)
                .Header.Value = CStr(ParseValue(sSection, PreviewPresenter.LookupString(1270824568, 7, ChrW(&H88)), ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4), -1, -1))
            End With

            With CodeExtractor.Provider
                sSection = ResourceLookup.GetString(Nothing, Nothing, 1348463196, 1)
                .Footer.ShowConnectingLines = CBool(ParseValue(sSection, PreviewPresenter.LookupString(1270824585, 2, "e"c), True, -1, -1))
                sSection = OutlinePrinter.DecodeString(2, Nothing, 2027929805)
                Dim oThickness As Object = ParseValue(sSection, TokenParser.DecodeCachedString(3, 667826766, Nothing), Tokenizer.ReadTableString(19, 8851262, Nothing, 6), -1, -1)
                ' A hidden default that is no number leaves the thickness already held.
                If IsNumericValue(Of Object)(oThickness, 370, 363) Then .Footer.LineStyle.Thickness = ControlOps.ConvertValue(oThickness, 608, 548)
                sLineColor = CStr(ParseValue(sSection, OutlinePrinter.DecodeString(6, Nothing, 2027929649), StringDecryptor.LookupString(4, GetType(CodeExtractor.FooterSettings), 272578643), -1, -1))
                ' The footer line color uses the same scheme as the layout color: three pieces map
                ' straight to RGB, other counts skip the first piece, and text without the
                ' delimiter goes to ParseColor.
                If CodeExtractor.ContainsText(sLineColor, Tokenizer.ReadTableString(5, 8851126, Nothing, 5)) Then
                    aLineColor = Split(sLineColor, Tokenizer.ReadTableString(21, 8851124, Nothing, 7), -1, CompareMethod.Text)
                    If UBound(aLineColor) = 2 Then
                        .Footer.LineStyle.Color = Color.FromArgb(CByte(aLineColor(0)), CByte(aLineColor(1)), CByte(aLineColor(2)))
                    Else
                        .Footer.LineStyle.Color = Color.FromArgb(CByte(aLineColor(1)), CByte(aLineColor(2)), CByte(aLineColor(3)))
                    End If
                Else
                    .Footer.LineStyle.Color = ParseSession.ParseColor(sLineColor, ChrW(&HD5), 158)
                End If
            End With

            With CodeExtractor.Provider
                sSection = OutlinePrinter.DecodeString(4, Nothing, 2027929812)
                ' Margins default to disabled, with the text taken from a resource string when
                ' none is stored.
                .Margins.Enabled = CBool(ParseValue(sSection, PreviewPresenter.LookupString(1270824585, 2, ")"c), False, -1, -1))
                .Margins.Text = CStr(ParseValue(sSection, SourceCodeRenderer.LookupString(1345250066, 15, 3), ResourceLookup.GetString(Nothing, Nothing, 1348464049, 5), -1, -1))
            End With

            ' The three color kinds are applied in the order Type, Namespace, Member, after the
            ' section values above are set.
            ApplyColorSetting(CodeExtractor.ColorItemKind.Type)
            ApplyColorSetting(CodeExtractor.ColorItemKind.Namespace)
            ApplyColorSetting(CodeExtractor.ColorItemKind.Member)

            With CodeExtractor.Provider
                sSection = SourceCodeRenderer.LookupString(1345250072, 11, 6)
                sPrinterText = CStr(ParseValue(sSection, PreviewPresenter.LookupString(1270824586, 8, ChrW(&HFA)), ResourceLookup.GetString(Nothing, Nothing, 1348464051, 7), -1, -1))
                ' The stored printer text is passed through ReplaceText before it becomes the
                ' provider's printer name.
                ._printerName = TextHelpers.ReplaceText(sPrinterText, StringDecryptor.LookupString(3, GetType(Tokenizer.Token), 272579084), Tokenizer.ReadTableString(14, 8849777, Nothing, 5), ChrW(&H190), ChrW(&H1EC))
            End With

            ' LoadFonts runs between the color settings and the orientation section; the fields
            ' read after it are not needed for that call.
            Me.LoadFonts()

            With CodeExtractor.Provider
                sSection = SourceCodeRenderer.LookupString(1345250096, 9, 7)
                ' Orientation kind defaults to 2. It is enabled and visible by default, and
                ' neither reversed nor mirrored.
                .Orientation.Kind = CType(ParseValue(sSection, TokenParser.DecodeCachedString(5, 667826756, Nothing), 2, -1, -1), CodeExtractor.ProjectKind)
                .Orientation.Enabled = CBool(ParseValue(sSection, CodeTreeForm.ReadCachedText(4, 1926744512, ChrW(&HFB)), True, -1, -1))
                .Orientation.Reversed = CBool(ParseValue(sSection, SourceCodeRenderer.LookupString(1345250115, 10, 6), False, -1, -1))
                .Orientation.Mirrored = CBool(ParseValue(sSection, OutlinePrinter.DecodeString(6, Nothing, 2027929853), False, -1, -1))
                .Orientation.Visible = CBool(ParseValue(sSection, Tokenizer.ReadTableString(21, 8847513, Nothing, 6), True, -1, -1))
            End With

            With CodeExtractor.Provider
                sSection = PreviewPresenter.LookupString(1270824594, 8, ChrW(&HB0))
                .Colors.Header.LeftText = CStr(ParseValue(sSection, SourceCodeRenderer.LookupString(1345250144, 11, 0), PreviewPresenter.LookupString(1270822119, 5, ChrW(&H1F)), -1, -1))
                .Colors.Header.CenterText = CStr(ParseValue(sSection, OutlinePrinter.DecodeString(3, Nothing, 2027929734), SourceCodeRenderer.LookupString(1345252295, 4, 8), -1, -1))
                .Colors.Header.RightText = CStr(ParseValue(sSection, Tokenizer.ReadTableString(7, 8847597, Nothing, 3), SourceCodeRenderer.LookupString(1345252318, 11, 0), -1, -1))
            End With

            With CodeExtractor.Provider
                sSection = StringDecryptor.LookupString(8, GetType(PreviewPresenter), 272578671)
                .Colors.Footer.LeftText = CStr(ParseValue(sSection, SourceCodeRenderer.LookupString(1345250150, 6, 6), PreviewPresenter.LookupString(1270822112, 2, "k"c), -1, -1))
                .Colors.Footer.CenterText = CStr(ParseValue(sSection, OutlinePrinter.DecodeString(3, Nothing, 2027929734), SourceCodeRenderer.LookupString(1345252295, 15, 8), -1, -1))
                .Colors.Footer.RightText = CStr(ParseValue(sSection, Tokenizer.ReadTableString(8, 8847590, Nothing, 8), SourceCodeRenderer.LookupString(1345252315, 12, 5), -1, -1))
            End With

            With CodeExtractor.Provider
                sSection = ResourceLookup.GetString(Nothing, Nothing, 1348462015, 8)
                ' The line-number increment defaults to 1, with 1 and 100 as the last two
                ' arguments.
                .Borders.LineNumberIncrement = CDec(ParseValue(sSection, PreviewPresenter.LookupString(1270824638, 6, ChrW(&HDB)), 1, 1, 100))
                .Borders.Enabled = CBool(ParseValue(sSection, PreviewPresenter.LookupString(1270824579, 8, ChrW(&HC9)), True, -1, -1))
                .Borders.Rounded = CBool(ParseValue(sSection, ResourceLookup.GetString(Nothing, Nothing, 1348461993, 4), False, -1, -1))
                .Borders.Mode = CType(ParseValue(sSection, TokenParser.DecodeCachedString(3, 667826771, Nothing), CodeExtractor.PreviewMode.Print, 0, 5), CodeExtractor.PreviewMode)
            End With

            With CodeExtractor.Provider
                sSection = CodeTreeForm.ReadCachedText(6, 1926744497, ChrW(7))
                ' Paper defaults to A3 and opacity defaults to 0, with the arguments 0, 255 and 0,
                ' 100 after the defaults.
                .Watermark.Paper = CType(ParseValue(sSection, ResourceLookup.GetString(Nothing, Nothing, 1348461981, 8), PaperKind.A3, 0, 255), PaperKind)
                .Watermark.Opacity = CInt(ParseValue(sSection, TokenParser.DecodeCachedString(6, 667826720, Nothing), 0, 0, 100))
                iMarker = CInt(ParseValue(sSection, StringDecryptor.LookupString(0, GetType(ParseSession), 272578561), CType(0, CodeExtractor.ResourceMarker), 0, 1))
                ' The stored marker is reduced to two states: 0 stays 0, and any other value
                ' becomes marker 1.
                If iMarker = 0 Then
                    .Watermark.Marker = CType(0, CodeExtractor.ResourceMarker)
                Else
                    .Watermark.Marker = CType(1, CodeExtractor.ResourceMarker)
                End If
            End With

            With CodeExtractor.Provider
                sSection = ResourceLookup.GetString(Nothing, Nothing, 1348461982, 7)
                ' The default and the value passed as dMin depend on the unit name held before
                ' this section is read. For example, when it matches the compared name the margins
                ' default to 1 with dMin 5; otherwise they default to 0.5 with dMin 3.
                If .Watermark.Margins.UnitName = OutlinePrinter.DecodeString(4, Nothing, 2027929754) Then
                    dDefault = 1D
                    dMin = 5D
                Else
                    dDefault = 0.5D
                    dMin = 3D
                End If
                ' The unit name is read only after the defaults are chosen, so a changed unit
                ' affects the margin defaults only on a later call.
                .Watermark.Margins.UnitName = CStr(ParseValue(sSection, SourceCodeRenderer.LookupString(1345250156, 7, 3), TokenParser.DecodeCachedString(1, 667824338, Nothing), -1, -1))
                .Watermark.Margins.TopMargin = CDec(ParseValue(sSection, OutlinePrinter.DecodeString(1, Nothing, 2027929752), dDefault, CLng(dMin), -1))
                .Watermark.Margins.BottomMargin = CDec(ParseValue(sSection, OutlinePrinter.DecodeString(7, Nothing, 2027929730), dDefault, CLng(dMin), -1))
                .Watermark.Margins.LeftMargin = CDec(ParseValue(sSection, PreviewPresenter.LookupString(1270824637, 8, ChrW(&HBF)), dDefault, CLng(dMin), -1))
                .Watermark.Margins.RightMargin = CDec(ParseValue(sSection, Tokenizer.ReadTableString(7, 8847595, Nothing, 5), dDefault, CLng(dMin), -1))
            End With

            With CodeExtractor.Provider
                sSection = TokenParser.DecodeCachedString(2, 667826746, Nothing)
                .PreviewSettings.WindowBounds = CStr(ParseValue(sSection, StringDecryptor.LookupString(3, GetType(CodeExtractor.PageLayout2), 272578576), PreviewPresenter.LookupString(1270824648, 3, ChrW(&HAD)), -1, -1))
                ' Zoom mode defaults to value 3 with 0 and 4 after it, and zoom factor defaults to
                ' 1 with 0 and 1 after it.
                .PreviewSettings.ZoomMode = CType(ParseValue(sSection, TokenParser.DecodeCachedString(8, 667826702, Nothing), CType(3, C1.Win.C1Preview.ZoomModeEnum), 0, 4), C1.Win.C1Preview.ZoomModeEnum)
                .PreviewSettings.ZoomFactor = CDbl(ParseValue(sSection, CodeTreeForm.ReadCachedText(6, 1926744484, ChrW(&HCC)), 1D, 0, 1))
                .Logo.Language = CType(ParseValue(sSection, SourceCodeRenderer.LookupString(1345250172, 12, 1), CType(0, TokenParser.KeyBeta), -1, -1), TokenParser.KeyBeta)
            End With

            With CodeExtractor.Provider
                sSection = OutlinePrinter.DecodeString(1, Nothing, 2027929745)
                sPrinterName = PageBuilder.NormalizeText(CStr(ParseValue(sSection, StringDecryptor.LookupString(6, GetType(CodeExtractor.PrintOptions), 272578593), OutlinePrinter.DecodeString(2, Nothing, 2027932058), -1, -1)), 93, 89)
                ' A new PrintDocument supplies the system's default printer name and is disposed
                ' at once, since only that name is needed.
                oPrintDoc = New PrintDocument()
                sDefaultPrinter = oPrintDoc.PrinterSettings.PrinterName
                oPrintDoc.Dispose()

                bFound = False
                ' The stored name is compared with each installed printer without regard to case,
                ' and the first match is kept. A name that is no longer installed falls back to
                ' the default printer.
                For Each sPrinter As String In PrinterSettings.InstalledPrinters
                    If sPrinter = sPrinterName Then
                        .Date.Name = sPrinterName
                        bFound = True
                        Exit For
                    End If
                Next

                If Not bFound Then
                    .Date.Name = sDefaultPrinter
                End If
            End With

            With CodeExtractor.Provider
                sSection = Tokenizer.ReadTableString(24, 8847603, Nothing, 5)
                .Paper.Enabled = CBool(ParseValue(sSection, PreviewPresenter.LookupString(1270824589, 6, ChrW(&HF3)), False, -1, -1))
                .Paper.Text = CStr(ParseValue(sSection, SourceCodeRenderer.LookupString(1345250070, 14, 7), ResourceLookup.GetString(Nothing, Nothing, 1348464052, 0), -1, -1))
            End With

            ' When TryReset succeeds, Spacing, _lineCount and Style get fixed values and the other
            ' fields in this group keep what they held. Otherwise, all of them are read from
            ' stored properties.
            If CodeExtractor.TryReset() Then
                Me._defaultSettings.Spacing = 2
                _lineCount = 2
                Me._defaultSettings.Style = 1
            Else
                ' Each ReadIntProperty call takes two lookup strings and a default text; the
                ' defaults here come from PadText, while the later calls use "2".
                Me._caretColumn = ReadIntProperty(TokenParser.DecodeCachedString(3, 667825213, Nothing), StringDecryptor.LookupString(7, GetType(CodeRegionPrinting.RegionData.Entry), 272579362), ProjectItemPrinter.PadText(2, ControlChars.Tab, 13))
                Me._defaultSettings.Width = ReadIntProperty(TokenParser.DecodeCachedString(7, 667825209, Nothing), CodeTreeForm.ReadCachedText(4, 1926743974, "r"c), ProjectItemPrinter.PadText(2, ChrW(&H321), 805))
                Me.fontIndex = ReadIntProperty(TokenParser.DecodeCachedString(6, 667825208, Nothing), StringDecryptor.LookupString(0, GetType(Tokenizer), 272578622), ProjectItemPrinter.PadText(2, ChrW(&H3D2), 982))
                Me._defaultSettings.Height = ReadIntProperty(TokenParser.DecodeCachedString(8, 667825206, Nothing), StringDecryptor.LookupString(1, GetType(TextUtilities.Segment), 272579364), ProjectItemPrinter.PadText(2, ChrW(&H2A4), 672))
                Me._defaultSettings.Left = ReadIntProperty(TokenParser.DecodeCachedString(5, 667825211, Nothing), CodeTreeForm.ReadCachedText(6, 1926743972, "l"c), ProjectItemPrinter.PadText(2, ChrW(&H383), 903))
                Me._defaultSettings.Top = ReadIntProperty(TokenParser.DecodeCachedString(1, 667825215, Nothing), StringDecryptor.LookupString(0, GetType(CodeExtractor.PrintOptions), 272578622), ProjectItemPrinter.PadText(2, ChrW(&H1E6), 482))
                _colorIndex = ReadIntProperty(PreviewPresenter.LookupString(1270824665, 0, "7"c), StringDecryptor.LookupString(8, GetType(PreviewPresenter), 272579373), ProjectItemPrinter.PadText(2, ChrW(&H3EB), 1007))
                Me._defaultSettings.Right = ReadIntProperty(PreviewPresenter.LookupString(1270824671, 6, ChrW(&HA3)), CodeTreeForm.ReadCachedText(7, 1926743973, "]"c), ProjectItemPrinter.PadText(2, ChrW(&H160), 356))
                Me._defaultSettings.Bottom = ReadIntProperty(PreviewPresenter.LookupString(1270824664, 1, ChrW(&H8B)), StringDecryptor.LookupString(4, GetType(CodeExtractor.NodeTag), 272578618), ProjectItemPrinter.PadText(2, ChrW(&H138), 316))
                Me._defaultSettings.Spacing = ReadIntProperty(OutlinePrinter.DecodeString(8, Nothing, 2027933606), StringDecryptor.LookupString(7, GetType(ControlOps), 272579362), ProjectItemPrinter.PadText(2, ChrW(&H376), 882))
                _lineCount = ReadIntProperty(OutlinePrinter.DecodeString(1, Nothing, 2027933615), CodeTreeForm.ReadCachedText(7, 1926743973, "z"c), CStr(2))
                Me._defaultSettings.Style = ReadIntProperty(OutlinePrinter.DecodeString(6, Nothing, 2027933608), StringDecryptor.LookupString(5, GetType(CodeExtractor.LayoutSettings), 272578619), CStr(2))
            End If

            ' The fields from here on are read whether or not TryReset succeeded.
            _headerHeight = ReadIntProperty(CodeTreeForm.ReadCachedText(4, 1926744465, ChrW(&HFC)), StringDecryptor.LookupString(6, GetType(CodeExtractor.PageLayout2), 272579363), CStr(2))
            _indentWidth = ReadIntProperty(CodeTreeForm.ReadCachedText(7, 1926744466, ChrW(&HF)), CodeTreeForm.ReadCachedText(5, 1926743975, "q"c), CStr(2))
            Me._defaultSettings.Rows = ReadIntProperty(CodeTreeForm.ReadCachedText(5, 1926744464, ";"c), StringDecryptor.LookupString(5, GetType(ControlOps), 272578619), CStr(2))
            _footerHeight = ReadIntProperty(TokenParser.DecodeCachedString(7, 667825195, Nothing), StringDecryptor.LookupString(7, GetType(PreviewForm), 272579362), CStr(2))
            Me._defaultSettings.Indent = ReadIntProperty(TokenParser.DecodeCachedString(1, 667825197, Nothing), CodeTreeForm.ReadCachedText(4, 1926743974, "5"c), CStr(2))
            Me.blankLineStyle = ReadIntProperty(TokenParser.DecodeCachedString(8, 667825188, Nothing), StringDecryptor.LookupString(8, GetType(CodeExtractor.ColumnSettings), 272578614), CStr(2))
            _columnCount2 = ReadIntProperty(Tokenizer.ReadTableString(6, 8851001, Nothing, 2), StringDecryptor.LookupString(5, GetType(ControlOps), 272579360), CStr(2))
            _columnCount = ReadIntProperty(Tokenizer.ReadTableString(9, 8850995, Nothing, 8), CodeTreeForm.ReadCachedText(3, 1926743969, "u"c), CStr(2))
            Me._defaultSettings.Columns = ReadIntProperty(Tokenizer.ReadTableString(30, 8851004, Nothing, 7), StringDecryptor.LookupString(3, GetType(CodeExtractor.CodeItemKind), 272578621), CStr(2))
            Me._defaultSettings.Extent = ReadIntProperty(TokenParser.DecodeCachedString(8, 667825199, Nothing), StringDecryptor.LookupString(4, GetType(CodeExtractor.StateEntry), 272579361), CStr(2))
            Me._defaultSettings.Gap = ReadIntProperty(TokenParser.DecodeCachedString(1, 667825190, Nothing), CodeTreeForm.ReadCachedText(4, 1926743974, ChrW(&HCD)), CStr(2))
            Me._defaultSettings.Offset = ReadIntProperty(TokenParser.DecodeCachedString(5, 667825186, Nothing), StringDecryptor.LookupString(2, GetType(PrintPreviewRenderer), 272578620), CStr(2))
            _columnGap = ReadIntProperty(TokenParser.DecodeCachedString(4, 667825203, Nothing), StringDecryptor.LookupString(2, GetType(TokenParser.KeyBeta), 272579367), CStr(2))
            _startLine = ReadIntProperty(TokenParser.DecodeCachedString(3, 667825204, Nothing), CodeTreeForm.ReadCachedText(0, 1926743970, ControlChars.Tab), CStr(2))
            lineOffset = ReadIntProperty(TokenParser.DecodeCachedString(8, 667825215, Nothing), StringDecryptor.LookupString(0, GetType(CodeExtractor.IndentSettings), 272578622), CStr(2))

            ' Reaching this line means every section was read and applied without an exception.
            Return bRet

        Catch ex As System.Exception

            ' An exception can come from a failed conversion, such as CByte on a color piece, or
            ' from the store. The values assigned before it stay in place; the error is shown with
            ' sKey and the caller gets False.
            CodeExtractor.ShowError(ex, sKey)
            Return False
        End Try

    End Function
#End Region
End Class
End Namespace

' Reads font settings from the configuration XML into the shared provider's font collection, and
' writes one color item's font settings back out. LoadFonts first sets two switches on the
' collection, then empties it and rebuilds one entry per matching XML node. It calls the
' provider's font-and-color import only when the editor-font switch ends up true. StoreFontValue
' goes the other way: it takes one FontEntries item, derives a node name from its kind, and passes
' its style, foreground color and flags to WriteFontNode. Both methods log on entry and report any
' exception through CodeExtractor.ShowError, tagged with a per-method source string, instead of
' rethrowing.
Option Compare Text

Imports System.Xml

Namespace PrintPreview

    Partial Friend NotInheritable Class FontColorImporter

        Friend Sub LoadFonts()
            Dim errorSource As String = ResourceLookup.GetString(Nothing, Nothing, 1348464052, 0)
            Try
                ' The logger entry is written before any settings are read, so it appears even
                ' when a later step throws into the Catch block.
                CodeExtractor.Logger.WriteEntry(ResourceLookup.GetString(Nothing, Nothing, 1348463116, 7), PreviewPresenter.LookupString(1270824834, 1, ChrW(10)), ResourceLookup.GetString(Nothing, Nothing, 1348464050, 6))

                Dim sectionName As String = SourceCodeRenderer.LookupString(1345249998, 15L, 4)
                Dim fonts As S1PrintPreviewControl.clsFonts = CodeExtractor.Provider._fonts

                ' ParseValue is given True as its default here and False for the editor-font
                ' switch below. Its result goes through ConvertToBool before being applied, so the
                ' two switches can start from different values when the setting is absent.
                PageBuilder.SetColorMode(Of S1PrintPreviewControl.clsFonts)(fonts, PageBuilder.ConvertToBool(Of Object)(Me.ParseValue(sectionName, OutlinePrinter.DecodeString(3, Nothing, 2027930381), True, -1L, -1L), 154, 232), ChrW(564), 595)
                TokenParser.SetUseEditorFonts(Of S1PrintPreviewControl.clsFonts)(fonts, PageBuilder.ConvertToBool(Of Object)(Me.ParseValue(sectionName, PreviewPresenter.LookupString(1270824861, 1, ChrW(209)), False, -1L, -1L), 42, 88), 667, 748)

                ' The query result is typed as Object and cast to XmlNodeList in the loop header;
                ' a result of any other type raises InvalidCastException, which the Catch below
                ' reports.
                Dim fontNodes As Object = PreviewForm.QueryNodes(Of String, XmlNode)(CodeExtractor.ConfigDocument, CodeTreeForm.ReadCachedText(0, 1926744366, ChrW(232)), ChrW(416), ChrW(470))
                ' The collection is emptied before the loop so that calling LoadFonts again
                ' rebuilds the list instead of appending duplicates. The two switches set above
                ' are applied through separate calls, not Add, so this step leaves them in place
                ' unless ClearFonts itself resets them.
                VSNETcodePrint2010.ColorPicker.ClearFonts(Of S1PrintPreviewControl.clsFonts)(CodeExtractor.Provider._fonts, 407, 486)

                For Each node As XmlNode In DirectCast(fontNodes, XmlNodeList)
                    ' Every attribute is read with its own fallback string, so a node missing any
                    ' of these eleven attributes still yields a full set of values for Add.
                    Dim fontName As String = ReadAttribute(node, TokenParser.DecodeCachedString(2, 667825415, Nothing), ResourceLookup.GetString(Nothing, Nothing, 1348464050, 6))
                    Dim textValue1 As String = ReadAttribute(node, PreviewPresenter.LookupString(1270824874, 5, "q"c), Tokenizer.ReadTableString(27, 8851260, Nothing, 4))
                    Dim textValue2 As String = ReadAttribute(node, StringDecryptor.LookupString(2, GetType(CodeExtractor.ConnectStatus), 272578691), ResourceLookup.GetString(Nothing, Nothing, 1348464055, 3))
                    Dim textValue3 As String = ReadAttribute(node, ResourceLookup.GetString(Nothing, Nothing, 1348461887, 3), StringDecryptor.LookupString(3, GetType(OutlineRenderer), 272578704))
                    Dim textValue4 As String = ReadAttribute(node, Tokenizer.ReadTableString(6, 8847577, Nothing, 6), ProjectItemPrinter.PadText(9, ChrW(453), 449))
                    Dim textValue5 As String = ReadAttribute(node, TokenParser.DecodeCachedString(5, 667827171, Nothing), ResourceLookup.GetString(Nothing, Nothing, 1348461860, 3))
                    Dim textValue6 As String = ReadAttribute(node, CodeTreeForm.ReadCachedText(8, 1926744337, "9"c), TokenParser.DecodeCachedString(3, 667827192, Nothing))
                    Dim flagValue1 As String = ReadAttribute(node, SourceCodeRenderer.LookupString(1345250002, 4L, 8), Tokenizer.ReadTableString(14, 8851259, Nothing, 3))
                    Dim flagValue2 As String = ReadAttribute(node, OutlinePrinter.DecodeString(0, Nothing, 2027930370), Tokenizer.ReadTableString(12, 8851259, Nothing, 3))
                    Dim flagValue3 As String = ReadAttribute(node, Tokenizer.ReadTableString(31, 8847451, Nothing, 2), Tokenizer.ReadTableString(4, 8851263, Nothing, 7))
                    Dim flagValue4 As String = ReadAttribute(node, PreviewPresenter.LookupString(1270824867, 1, ChrW(202)), Tokenizer.ReadTableString(16, 8851262, Nothing, 6))

                    ' Eight ReplaceText calls are nested, so the innermost replacement is applied
                    ' to the raw attribute first and the outermost last; each later pattern sees
                    ' the output of the earlier ones. JoinStrings then puts a fixed prefix before
                    ' the cleaned name.
                    fontName = PrintOptionsForm.JoinStrings(Of String, String)(ResourceLookup.GetString(Nothing, Nothing, 1348462030, 5),
                        TextHelpers.ReplaceText(Of String, String, String)(
                            TextHelpers.ReplaceText(Of String, String, String)(
                                TextHelpers.ReplaceText(Of String, String, String)(
                                    TextHelpers.ReplaceText(Of String, String, String)(
                                        TextHelpers.ReplaceText(Of String, String, String)(
                                            TextHelpers.ReplaceText(Of String, String, String)(
                                                TextHelpers.ReplaceText(Of String, String, String)(
                                                    TextHelpers.ReplaceText(Of String, String, String)(fontName, StringDecryptor.LookupString(2, GetType(EventHub.ChangeHandler), 272578944), ResourceLookup.GetString(Nothing, Nothing, 1348462691, 5), ChrW(699), ChrW(711)),
                                                    SourceCodeRenderer.LookupString(1345252004, 10L, 5), ResourceLookup.GetString(Nothing, Nothing, 1348462692, 2), ChrW(246), ChrW(138)),
                                                OutlinePrinter.DecodeString(3, Nothing, 2027932059), ResourceLookup.GetString(Nothing, Nothing, 1348462702, 8), ChrW(185), ChrW(197)),
                                            TokenParser.DecodeCachedString(5, 667825106, Nothing), ResourceLookup.GetString(Nothing, Nothing, 1348462693, 3), ChrW(705), ChrW(701)),
                                        PreviewPresenter.LookupString(1270822050, 2, "G"c), ResourceLookup.GetString(Nothing, Nothing, 1348462690, 4), ChrW(797), ChrW(865)),
                                    TokenParser.DecodeCachedString(7, 667825427, Nothing), ResourceLookup.GetString(Nothing, Nothing, 1348462690, 4), ChrW(189), ChrW(193)),
                                SourceCodeRenderer.LookupString(1345249507, 15L, 4), ResourceLookup.GetString(Nothing, Nothing, 1348462690, 4), ChrW(858), ChrW(806)),
                            PreviewPresenter.LookupString(1270824847, 0, ChrW(166)), ResourceLookup.GetString(Nothing, Nothing, 1348462702, 8), "l"c, ChrW(16)),
                        ChrW(371), 259)

                    ' The two numeric attributes pass through ParseInt and the other four text
                    ' attributes are stored as read. Each of the last four arguments is true when
                    ' the flag attribute matches either of two accepted strings. Or evaluates both
                    ' comparisons, which is harmless here because neither has side effects.
                    CodeExtractor.Provider._fonts.Add(fontName,
                        MainForm2.ParseInt(Of String)(textValue1, ChrW(440), 426),
                        textValue2,
                        textValue3,
                        MainForm2.ParseInt(Of String)(textValue4, ChrW(860), 846),
                        textValue5,
                        textValue6,
                        PreviewPresenter.CompareStrings(Of String, String)(flagValue1, TokenParser.DecodeCachedString(2, 667827150, Nothing), True, 382, 317) = 0 Or PreviewPresenter.CompareStrings(Of String, String)(flagValue1, CodeTreeForm.ReadCachedText(4, 1926743970, ChrW(18)), True, 582, 517) = 0,
                        PreviewPresenter.CompareStrings(Of String, String)(flagValue2, TokenParser.DecodeCachedString(0, 667827148, Nothing), True, 162, 225) = 0 Or PreviewPresenter.CompareStrings(Of String, String)(flagValue2, CodeTreeForm.ReadCachedText(5, 1926743971, "M"c), True, 846, 781) = 0,
                        flagValue3 = TokenParser.DecodeCachedString(4, 667827144, Nothing) Or flagValue3 = CodeTreeForm.ReadCachedText(2, 1926743972, "E"c),
                        flagValue4 = TokenParser.DecodeCachedString(5, 667827145, Nothing) Or flagValue4 = CodeTreeForm.ReadCachedText(1, 1926743975, "<"c))
                Next

                ' The switch is read back from the rebuilt collection, so the import runs only
                ' after every XML entry has been added.
                If CodeExtractor.Provider._fonts.UseEditorFonts Then
                    CodeExtractor.Provider.ImportFontsAndColors()
                End If

            Catch ex As Exception
                ' Any failure, including a bad cast or an unparsable number, stops the load at
                ' that point. Entries added before the failure stay in the collection.
                CodeExtractor.ShowError(ex, errorSource)
            End Try
        End Sub

        ''' <summary>
        ''' Only the Code, Outline and Header kinds receive a suffix on the base name. Any other
        ''' kind writes its nodes under the unsuffixed base name.
        ''' </summary>
        Private Sub StoreFontValue(c As CodeExtractor.ColorItemKind)
            Dim errorSource As String = ResourceLookup.GetString(Nothing, Nothing, 1348464049, 5)

            Try
                CodeExtractor.Logger.WriteEntry(ResourceLookup.GetString(Nothing, Nothing, 1348463112, 3), TokenParser.DecodeCachedString(8, 667827151, Nothing), ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2))

                Dim name As String = Tokenizer.ReadTableString(21, 8847567, Nothing, 5)
                Select Case c
                    Case CodeExtractor.ColorItemKind.Code
                        name = PrintOptionsForm.JoinStrings(Of String, String)(name, PreviewPresenter.LookupString(1270824714, 4, ChrW(205)), ChrW(877), 797)
                    Case CodeExtractor.ColorItemKind.Outline
                        name = PrintOptionsForm.JoinStrings(Of String, String)(name, OutlinePrinter.DecodeString(6, Nothing, 2027929784), ChrW(948), 964)
                    Case CodeExtractor.ColorItemKind.Header
                        name = PrintOptionsForm.JoinStrings(Of String, String)(name, TokenParser.DecodeCachedString(7, 667826714, Nothing), ChrW(831), 847)
                End Select

                ' The style node is written under the kind-specific name before the second suffix
                ' is appended at the next step.
                With CodeExtractor.Provider.FontEntries(c)
                    Me.WriteFontNode(name, TokenParser.DecodeCachedString(5, 667827178, Nothing), .Style)
                End With

                ' The suffix is appended to the already extended name, so the color and flags
                ' nodes share the kind's prefix plus this extra part.
                name = PrintOptionsForm.JoinStrings(Of String, String)(name, SourceCodeRenderer.LookupString(1345249949, 1L, 1), ChrW(288), 336)

                With CodeExtractor.Provider.FontEntries(c)
                    ' Color.ToString yields text of the form "Color [...]"; ExtractBetween and
                    ' ExtractBefore cut this down to the inner part, which is a plain name for
                    ' named colors.
                    Dim colorName As String = CodeExtractor.ExtractBefore(CodeExtractor.ExtractBetween(.Format.ForeColor.ToString(), TokenParser.DecodeCachedString(6, 667827167, Nothing)), TokenParser.DecodeCachedString(0, 667825681, Nothing))

                    ' When MatchText succeeds, the color is written as four component values, not
                    ' by name. The values come from GetColorAlpha, GetRedComponent, ColorHelper
                    ' and GetBlueComponent, joined by JoinLines with separator strings between
                    ' them.
                    If TraceLogger2.MatchText(Of String, String)(colorName, Tokenizer.ReadTableString(22, 8847783, Nothing, 2), 41, 69) Then
                        Me.WriteFontNode(name, OutlinePrinter.DecodeString(1, Nothing, 2027929654), TraceLogger2.JoinLines(New String() {
                            My.MyComputer.GetColorAlpha(.Format.ForeColor, 673, ChrW(669)).ToString(),
                            Tokenizer.ReadTableString(20, 8851121, Nothing, 2),
                            OptionDictionary.GetRedComponent(.Format.ForeColor, 376, 298).ToString(),
                            Tokenizer.ReadTableString(22, 8851124, Nothing, 7),
                            PreviewPresenter.ColorHelper(.Format.ForeColor, 175, 247).ToString(),
                            Tokenizer.ReadTableString(29, 8851131, Nothing, 8),
                            TraceLogger2.GetBlueComponent(.Format.ForeColor, 561, 600).ToString()}, 762, ChrW(690)))
                    Else
                        ' Otherwise the extracted name is written under a different attribute key
                        ' from the one used in the component branch.
                        Me.WriteFontNode(name, OutlinePrinter.DecodeString(5, Nothing, 2027929650), colorName)
                    End If

                    Me.WriteFontNode(name, TokenParser.DecodeCachedString(5, 667826760, Nothing), .Format.Flags)
                End With

            Catch ex As Exception
                ' Errors go to ShowError, as in LoadFonts. Nodes already written for this item
                ' before the failure are not rolled back.
                CodeExtractor.ShowError(ex, errorSource)
            End Try
        End Sub

    End Class

End Namespace

Option Compare Text

Imports System.IO

Namespace PrintPreview
    Partial Friend NotInheritable Class FontColorImporter

        Friend Sub WriteSettings()
            Dim section As String
            Dim colorName As String
            Dim fontColorName As String
            Dim procName As String = ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2)
            Try
                CodeExtractor.Logger.Write(ResourceLookup.GetString(Nothing, Nothing, 1348463112, 3), SourceCodeRenderer.LookupString(1345249577, 9L, 8), ResourceLookup.GetString(Nothing, Nothing, 1348464049, 5))

                section = PreviewPresenter.LookupString(1270824503, 2, "Á"c)
                With CodeExtractor.Provider
                    colorName = CodeExtractor.ExtractBefore(CodeExtractor.ExtractBetween(.Layout.AlternativeColor.ToString(), TokenParser.DecodeCachedString(6, 667827167, Nothing)), TokenParser.DecodeCachedString(1, 667825680, Nothing))
                    If colorName = Tokenizer.ReadTableString(15, 8847783, Nothing, 2) Then
                        WriteFontNode(section, OutlinePrinter.DecodeString(5, Nothing, 2027929650), .Layout.AlternativeColor.A.ToString() & Tokenizer.ReadTableString(4, 8851125, Nothing, 6) & .Layout.AlternativeColor.R.ToString() & Tokenizer.ReadTableString(16, 8851123, Nothing, 0) & .Layout.AlternativeColor.G.ToString() & Tokenizer.ReadTableString(12, 8851120, Nothing, 3) & .Layout.AlternativeColor.B.ToString())
                    Else
                        WriteFontNode(section, OutlinePrinter.DecodeString(2, Nothing, 2027929653), colorName)
                    End If
                    WriteFontNode(section, SourceCodeRenderer.LookupString(1345250051, 13L, 5), .Layout.AlphaBlend)
                    WriteFontNode(section, PreviewPresenter.LookupString(1270824532, 6, ChrW(&H16)), .Layout.UseAlternativeColor)
                End With

                section = StringDecryptor.LookupString(1, GetType(PageBuilder), 272578624)
                With CodeExtractor.Provider
                    WriteFontNode(section, Tokenizer.ReadTableString(1, 8847515, Nothing, 8), .Header.Kind)
                    WriteFontNode(section, PreviewPresenter.LookupString(1270824570, 5, "s"c), .Header.Value)
                End With

                With CodeExtractor.Provider
                    section = ResourceLookup.GetString(Nothing, Nothing, 1348463189, 8)
                    WriteFontNode(section, PreviewPresenter.LookupString(1270824585, 2, "e"c), .Footer.ShowConnectingLines)

                    section = OutlinePrinter.DecodeString(7, Nothing, 2027929800)
                    WriteFontNode(section, TokenParser.DecodeCachedString(2, 667826767, Nothing), .Footer.LineStyle.Thickness)
                    Dim fontColor As Color = .Footer.LineStyle.Color
                    fontColorName = CodeExtractor.ExtractBefore(CodeExtractor.ExtractBetween(fontColor.ToString(), TokenParser.DecodeCachedString(2, 667827163, Nothing)), TokenParser.DecodeCachedString(5, 667825684, Nothing))
                    If fontColorName = Tokenizer.ReadTableString(2, 8847789, Nothing, 8) Then
                        WriteFontNode(section, OutlinePrinter.DecodeString(1, Nothing, 2027929654), fontColor.A.ToString() & Tokenizer.ReadTableString(7, 8851120, Nothing, 3) & fontColor.R.ToString() & Tokenizer.ReadTableString(7, 8851123, Nothing, 0) & fontColor.G.ToString() & Tokenizer.ReadTableString(4, 8851126, Nothing, 5) & fontColor.B.ToString())
                    Else
                        WriteFontNode(section, OutlinePrinter.DecodeString(2, Nothing, 2027929653), fontColorName)
                    End If
                End With

                With CodeExtractor.Provider
                    section = OutlinePrinter.DecodeString(4, Nothing, 2027929812)
                    WriteFontNode(section, PreviewPresenter.LookupString(1270824584, 3, "¤"c), .Margins.Enabled)
                    WriteFontNode(section, SourceCodeRenderer.LookupString(1345250069, 3L, 4), .Margins.Text)
                End With

                section = Tokenizer.ReadTableString(13, 8847805, Nothing, 2)
                WriteFontNode(section, TokenParser.DecodeCachedString(1, 667825412, Nothing), Globalization.CultureInfo.CurrentCulture.Name)

                StoreFontValue(CodeExtractor.ColorItemKind.Keyword)
                StoreFontValue(CodeExtractor.ColorItemKind.Comment)
                StoreFontValue(CodeExtractor.ColorItemKind.Text)

                With CodeExtractor.Provider
                    section = SourceCodeRenderer.LookupString(1345250072, 4L, 6)
                    WriteFontNode(section, PreviewPresenter.LookupString(1270824576, 2, ","c), ._printerName)
                End With

                ApplyFontStates()

                With CodeExtractor.Provider
                    section = SourceCodeRenderer.LookupString(1345250101, 3L, 2)
                    WriteFontNode(section, SourceCodeRenderer.LookupString(1345250117, 10L, 0), .Orientation.Reversed)
                    WriteFontNode(section, Tokenizer.ReadTableString(13, 8847516, Nothing, 3), .Orientation.Visible)
                    WriteFontNode(section, OutlinePrinter.DecodeString(4, Nothing, 2027929855), .Orientation.Mirrored)
                    WriteFontNode(section, OutlinePrinter.DecodeString(0, Nothing, 2027930425), .Orientation.Command)
                    WriteFontNode(section, TokenParser.DecodeCachedString(3, 667826754, Nothing), .Orientation.Kind)
                    WriteFontNode(section, CodeTreeForm.ReadCachedText(1, 1926744517, ChrW(10)), .Orientation.Enabled)
                End With

                section = PreviewPresenter.LookupString(1270824602, 0, ChrW(&H97))
                With CodeExtractor.Provider
                    WriteFontNode(section, SourceCodeRenderer.LookupString(1345250149, 1L, 5), .Colors.Header.LeftText)
                    WriteFontNode(section, OutlinePrinter.DecodeString(8, Nothing, 2027929741), .Colors.Header.CenterText)
                    WriteFontNode(section, Tokenizer.ReadTableString(14, 8847593, Nothing, 7), .Colors.Header.RightText)
                End With

                section = StringDecryptor.LookupString(4, GetType(CodeExtractor.SettingsKey), 272578659)
                With CodeExtractor.Provider
                    WriteFontNode(section, SourceCodeRenderer.LookupString(1345250144, 3L, 0), .Colors.Footer.LeftText)
                    WriteFontNode(section, OutlinePrinter.DecodeString(6, Nothing, 2027929731), .Colors.Footer.CenterText)
                    WriteFontNode(section, Tokenizer.ReadTableString(20, 8847593, Nothing, 7), .Colors.Footer.RightText)
                End With

                With CodeExtractor.Provider
                    section = ResourceLookup.GetString(Nothing, Nothing, 1348462003, 4)
                    WriteFontNode(section, PreviewPresenter.LookupString(1270824624, 8, ChrW(8)), .Borders.LineNumberIncrement)
                    WriteFontNode(section, PreviewPresenter.LookupString(1270824590, 5, "H"c), .Borders.Enabled)
                    WriteFontNode(section, ResourceLookup.GetString(Nothing, Nothing, 1348461993, 4), .Borders.Rounded)
                    WriteFontNode(section, TokenParser.DecodeCachedString(5, 667826773, Nothing), .Borders.Mode)
                End With

                With CodeExtractor.Provider
                    section = CodeTreeForm.ReadCachedText(8, 1926744511, "Ô"c)
                    WriteFontNode(section, TokenParser.DecodeCachedString(8, 667826734, Nothing), .Watermark.Opacity)
                    WriteFontNode(section, StringDecryptor.LookupString(3, GetType(CodeExtractor.OutlineKind), 272578562), .Watermark.Marker)
                    WriteFontNode(section, ResourceLookup.GetString(Nothing, Nothing, 1348461968, 5), .Watermark.Paper)
                End With

                With CodeExtractor.Provider
                    section = ResourceLookup.GetString(Nothing, Nothing, 1348461977, 0)
                    WriteFontNode(section, SourceCodeRenderer.LookupString(1345250151, 1L, 8), .Watermark.Margins.UnitName)
                    WriteFontNode(section, OutlinePrinter.DecodeString(3, Nothing, 2027929754), .Watermark.Margins.TopMargin)
                    WriteFontNode(section, OutlinePrinter.DecodeString(7, Nothing, 2027929730), .Watermark.Margins.BottomMargin)
                    WriteFontNode(section, Tokenizer.ReadTableString(11, 8847598, Nothing, 0), .Watermark.Margins.RightMargin)
                    WriteFontNode(section, PreviewPresenter.LookupString(1270824628, 1, ChrW(&H1A)), .Watermark.Margins.LeftMargin)
                End With

                With CodeExtractor.Provider
                    section = TokenParser.DecodeCachedString(6, 667826750, Nothing)
                    WriteFontNode(section, StringDecryptor.LookupString(4, GetType(CodeExtractor.ResourceMarker), 272578583), .PreviewSettings.WindowBounds)
                    WriteFontNode(section, TokenParser.DecodeCachedString(8, 667826702, Nothing), .PreviewSettings.ZoomMode)
                    WriteFontNode(section, CodeTreeForm.ReadCachedText(2, 1926744480, ";"c), .PreviewSettings.ZoomFactor)
                End With

                With CodeExtractor.Provider
                    section = OutlinePrinter.DecodeString(7, Nothing, 2027929751)
                    WriteFontNode(section, StringDecryptor.LookupString(1, GetType(SettingsAccess), 272578598), .Date.Name)
                End With

                With CodeExtractor.Provider
                    section = OutlinePrinter.DecodeString(4, Nothing, 2027929642)
                    WriteFontNode(section, StringDecryptor.LookupString(1, GetType(ReportSection), 272578982), .Time.Format)
                    WriteFontNode(section, SourceCodeRenderer.LookupString(1345250251, 7L, 7), .Time.Separator)
                    WriteFontNode(section, StringDecryptor.LookupString(4, GetType(EventHub.FinishHandler), 272578992), .Time.Pattern)
                End With

                With CodeExtractor.Provider
                    section = Tokenizer.ReadTableString(23, 8847607, Nothing, 1)
                    WriteFontNode(section, PreviewPresenter.LookupString(1270824584, 3, ChrW(&H15)), .Paper.Enabled)
                    WriteFontNode(section, SourceCodeRenderer.LookupString(1345250071, 10L, 6), .Paper.Text)
                End With

                If CodeExtractor.ConfigDocument Is Nothing Then
                    MsgBox(String.Format(OutlinePrinter.DecodeString(2, Nothing, 2027930575), SourceCodeRenderer.LookupString(1345249856, 7L, 5)), MsgBoxStyle.Exclamation)
                ElseIf CodeExtractor.ConfigDocument.HasChildNodes Then
                    Dim store As New IsolatedSettingsStore()
                    Dim settingsPath As String = CodeExtractor.GetVersionText()
                    If store.OpenStore(Path.GetDirectoryName(settingsPath)) Then
                        store.WriteXmlFile(CodeExtractor.ConfigDocument, Path.GetFileName(settingsPath))
                    Else
                        CodeExtractor.Logger.Write(StringDecryptor.LookupString(7, GetType(CodeExtractor.PrintJobError), 272580443))
                        MsgBox(String.Format(Tokenizer.ReadTableString(16, 8847763, Nothing, 3)), MsgBoxStyle.Critical)
                    End If
                End If
            Catch ex As Exception
                CodeExtractor.ShowError(ex, procName)
            End Try
        End Sub

    End Class
End Namespace

' Builds a print preview of one project item's text, with two entry points that share one
' pipeline. PrintFormItem reads the file from disk, while PrintProjectItemContents prefers the
' text of the item's open editor document, falls back to disk, and picks a syntax kind from the
' item's kind and name. Both update the shared CodeExtractor state (active item, project,
' solution, error flags, line counter), read and normalize the text, and set up indent size,
' header, footer, style and an anchor. They then pass a character array to a parser in a loop that
' reports progress and checks for cancellation. Option Compare Text makes plain string comparisons
' in this file case-insensitive.
Option Compare Text

Imports System.IO

Namespace PrintPreview
    Partial Friend NotInheritable Class ProjectItemPrinter

        ''' <summary>
        ''' Print preview of a project item's file, read from disk
        ''' </summary>
        Friend Sub PrintFormItem(ByVal c As EnvDTE.ProjectItem)
            ' Reads the item's first file from disk, normalizes the text and renders it chunk by
            ' chunk with ProcessRenderItems; it never consults the open editor buffer and makes no
            ' syntax kind choice.
            Dim text As String
            Dim fileName As String
            Dim reader As StreamReader
            Dim chars As Char()
            Dim position As Integer
            Dim tokens As List(Of Tokenizer.Token)
            Dim length As Integer
            ' Resolved before the Try so the Catch block can pass it to ShowError even when the
            ' very first statement inside fails.
            Dim errorTitle As String = ResourceLookup.GetString(Nothing, Nothing, 1348464049, 5)

            Try
                CodeExtractor.Logger.Write(TokenParser.DecodeCachedString(7, 667825042, Nothing), Tokenizer.ReadTableString(31, 8850485, Nothing, 3), ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2))
                CodeExtractor.Logger.Write(TokenParser.DecodeCachedString(0, 667825045, Nothing), Tokenizer.ReadTableString(11, 8850484, Nothing, 2), ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2))

                ' The overall progress is reported at the current LineNumber and the counter is
                ' then advanced, both before the null check, so a null item still uses up one step
                ' of the overall counter.
                CodeExtractor.State = CodeExtractor.ItemState.Printing
                CodeExtractor.ColumnNumber = 1
                GetSessionState().SetProgress(CodeExtractor.LogLevel.Overall, CodeExtractor.LineNumber, ResourceLookup.GetString(Nothing, Nothing, 1348464049, 5))

                CodeExtractor.LineNumber += 1
                PreviewPresenter.SetMarkupProcessing(Of S1PrintPreviewControl.S1RenderSourceCode)(_renderSource, True, ChrW(540), 527)

                ' A null item is logged and skipped without raising, and no render output is
                ' produced for it.
                If c Is Nothing Then
                    CodeExtractor.Logger.Write(TokenParser.DecodeCachedString(5, 667825780, Nothing))
                    Exit Sub
                End If

                ' Records the item, its project and its solution in the shared CodeExtractor state
                ' and resets the error flag and count, so no errors carry over from the previous
                ' item.
                CodeExtractor.ActiveItem = c
                CodeExtractor.ActiveProject = CodeExtractor.ActiveItem.ContainingProject
                CodeExtractor.ActiveSolution = CodeExtractor.ActiveProject.DTE.Solution
                CodeExtractor.State = CodeExtractor.ItemState.Printing
                CodeExtractor.HasErrors = False

                CodeExtractor.ErrorCount = 0
                CodeExtractor.ConfigLoaded = True
                CodeExtractor.CurrentKind = TokenParser.KeyBeta.PlainText
                CodeExtractor.CurrentState = CodeExtractor.ExtractorState.Running

                'read the whole file from disk
                fileName = c.FileNames(0)
                ' The full path of the first file is stored as ExtensionName; an item with several
                ' files is printed from that first file only.
                CodeExtractor.ExtensionName = fileName
                reader = TextHelpers.OpenTextFile(Of String)(fileName, 151, 228)

                text = MainForm2.ReadAllText(Of StreamReader)(reader, ChrW(629), 584)
                CloseReader(Of StreamReader)(reader, 623, 537)

                ' The text goes through a replacement pass and then WrapText with the Source kind,
                ' so the loop below only sees the normalized form.
                text = CodeExtractor.WrapText(TextHelpers.ReplaceText(text, Tokenizer.ReadTableString(22, 8849777, Nothing, 5), OutlinePrinter.DecodeString(2, Nothing, 2027932066), ChrW(14), "r"c), 0, TokenParser.KeyBeta.Source)

                ControlHelpers.ShowControl(Of System.Windows.Forms.Control)(GetSessionState(), 9, 94)

                My.MyApplication.SetIndentSize(Of S1PrintPreviewControl.S1RenderSourceCode)(_renderSource, CodeExtractor.Provider.GetTextTabSize(), 353, ChrW(344))

                ' Header and footer are attached to the render area before any content, followed
                ' by the keyword style and an anchor labelled with the item's display name.
                ApplyHeaderFooter(_renderArea, CodeExtractor.BuildReportFooter(), CodeExtractor.BuildReportHeader(), 0, False, True)
                Me.ApplyStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.TOKEN_KEYWORD)

                AddAnchor(CodeExtractor.GetItemDisplayName(c), CreateRenderObject(ResourceLookup.GetString(Nothing, Nothing, 1348464055, 3)))

                ' The same tokens variable is passed to every ProcessRenderItems call in the loop,
                ' so whatever a call leaves in it is seen by the next chunk.
                tokens = Nothing
                position = 0
                chars = CharBuffer.GetChars(Of String)(text, 530, 575)

                ' Both progress maxima are the character count; for a 1,200-character file each
                ' bar runs from 0 to 1200, and the File bar is moved to the current position after
                ' every chunk.
                length = chars.Length
                GetSessionState().SetCaption(c.Name)
                GetSessionState().SetStatus(ResourceLookup.GetString(Nothing, Nothing, 1348464060, 8))

                GetSessionState().SetMaximum(CodeExtractor.LogLevel.File, length, c.Name)
                GetSessionState().SetMaximum(CodeExtractor.LogLevel.Detail, length, c.Name)

                GetSessionState().ShowLevel(CodeExtractor.LogLevel.Secondary)

                ' The loop ends only when position reaches chars.Length, so each
                ' ProcessRenderItems call must move position forward; an empty file gives a
                ' zero-length array, skips the loop and goes straight to hiding the File level.
                Do While position < chars.Length
                    _state.Lines.ProcessRenderItems(chars, position, tokens, CodeExtractor.ConnectContext.CommandRouter.UseColor)

                    ' The detail text shows position against length, for example 300 and 1200
                    ' after a chunk that stopped at character 300, while the bar value at this
                    ' level stays 0.
                    GetSessionState().SetProgress(CodeExtractor.LogLevel.Detail, 0, OutlineWriter.FormatText(StringDecryptor.LookupString(4, GetType(PrintOptionsForm.PaperSizeItem), 272578361), CObj(position), CObj(length), ChrW(460), 425))

                    GetSessionState().SetProgress(CodeExtractor.LogLevel.File, position, ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4))

                    'stop when the user cancels
                    If CodeExtractor.IsCancelled Then
                        ' Cancellation is checked once per chunk, so a chunk already begun
                        ' finishes before the method returns; returning here also skips HideLevel.
                        Exit Sub
                    End If
                Loop

                GetSessionState().HideLevel(CodeExtractor.LogLevel.File)

            Catch ex As Exception

                ' Exceptions from reading, normalizing or rendering are reported through ShowError
                ' under the title resolved at the top, not passed to the caller.
                CodeExtractor.ShowError(ex, errorTitle)

            End Try

        End Sub

        ''' <summary>
        ''' Print preview of a project item, read from its open document or from disk
        ''' </summary>
        Private Sub PrintProjectItemContents(ByVal c As EnvDTE.ProjectItem)
            ' Prints an item the way PrintFormItem does, but takes the text from its open
            ' TextDocument when possible, which includes edits not yet saved, and chooses a syntax
            ' kind to pass to ParseLines.
            Dim fileName As String
            Dim text As String
            Dim pendingText As String
            Dim readFromFile As Boolean
            Dim position As Integer
            Dim keyPairs As List(Of TokenParser.KeyPair)
            Dim reader As StreamReader
            Dim kind As TokenParser.KeyBeta
            Dim parseState As TokenParser.ParseState
            Dim chars As Char()
            Dim textDocument As Object
            Dim length As Integer
            Dim errorTitle As String = ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4)

            Try
                CodeExtractor.Logger.Write(TokenParser.DecodeCachedString(7, 667825042, Nothing), ResourceLookup.GetString(Nothing, Nothing, 1348464159, 8), ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4))
                CodeExtractor.Logger.Write(TokenParser.DecodeCachedString(0, 667825045, Nothing), ResourceLookup.GetString(Nothing, Nothing, 1348464150, 1), ResourceLookup.GetString(Nothing, Nothing, 1348464060, 8))

                CodeExtractor.State = CodeExtractor.ItemState.Printing
                CodeExtractor.ColumnNumber = 1
                GetSessionState().SetProgress(CodeExtractor.LogLevel.Overall, CodeExtractor.LineNumber, ResourceLookup.GetString(Nothing, Nothing, 1348464052, 0))

                CodeExtractor.LineNumber += 1
                If c Is Nothing Then
                    CodeExtractor.Logger.Write(TokenParser.DecodeCachedString(0, 667825777, Nothing))
                    Exit Sub
                End If

                ' readFromFile stays True unless the editor text is read successfully, so any
                ' failure in the block below falls back to the disk read.
                readFromFile = True
                ' The active item, project, solution and ExtensionName are updated only when the
                ' item has an open document; on the disk-only path these shared fields keep their
                ' earlier values.
                If c.Document IsNot Nothing Then
                    ' The document path is lowercased before it is stored as ExtensionName, while
                    ' PrintFormItem stores the FileNames path unchanged.
                    fileName = OptionHelpers.ToLowerText(Of String)(c.Document.FullName, 389, ChrW(432))
                    CodeExtractor.ActiveItem = c

                    CodeExtractor.ActiveProject = CodeExtractor.ActiveItem.ContainingProject
                    CodeExtractor.ActiveSolution = CodeExtractor.ActiveProject.DTE.Solution
                    CodeExtractor.State = CodeExtractor.ItemState.Printing
                    CodeExtractor.HasErrors = False

                    CodeExtractor.ConfigLoaded = True
                    CodeExtractor.ExtensionName = fileName
                    PreviewPresenter.SetMarkupProcessing(Of S1PrintPreviewControl.S1RenderSourceCode)(_renderSource, True, ChrW(147), 128)

                    'read the text from the open document
                    textDocument = TryCast(c.Document.Object(SourceCodeRenderer.LookupString(1345251985, 7L, 1)), EnvDTE.TextDocument)

                    If TypeOf textDocument Is EnvDTE.TextDocument Then
                        Try
                            ' endEdit is created at the end point and then moved to the start of
                            ' the document, so GetText up to EndPoint returns the whole buffer
                            ' from first to last character.
                            Dim endEdit As EnvDTE.EditPoint = CType(textDocument, EnvDTE.TextDocument).EndPoint.CreateEditPoint()
                            Dim startEdit As EnvDTE.EditPoint = CType(textDocument, EnvDTE.TextDocument).StartPoint.CreateEditPoint()

                            endEdit.StartOfDocument()
                            startEdit.EndOfDocument()
                            text = endEdit.GetText(CType(textDocument, EnvDTE.TextDocument).EndPoint)

                            ' Reached only after GetText succeeds; an exception in this block is
                            ' caught and ignored, which leaves readFromFile True so the disk read
                            ' takes over.
                            readFromFile = False
                        Catch ex As Exception
                        End Try
                    End If
                End If

                'otherwise read the whole file from disk
                If readFromFile Then
                    fileName = c.FileNames(0)
                    reader = TextHelpers.OpenTextFile(Of String)(fileName, 957, 974)

                    text = MainForm2.ReadAllText(Of StreamReader)(reader, ChrW(524), 561)
                    CloseReader(Of StreamReader)(reader, 953, 975)
                End If

                ' Uses the same normalization as PrintFormItem, ending in WrapText with the Source
                ' kind.
                text = CodeExtractor.WrapText(TextHelpers.ReplaceText(text, Tokenizer.ReadTableString(25, 8849776, Nothing, 4), OutlinePrinter.DecodeString(0, Nothing, 2027932064), ChrW(963), ChrW(959)), 0, TokenParser.KeyBeta.Source)

                ' pendingText, parseState and keyPairs are the same variables on every ParseLines
                ' call in the loop, so they carry over from one chunk to the next.
                pendingText = ResourceLookup.GetString(Nothing, Nothing, 1348464053, 1)
                ' Tab size comes from the code setting here, while PrintFormItem uses the text
                ' setting.
                My.MyApplication.SetIndentSize(Of S1PrintPreviewControl.S1RenderSourceCode)(_renderSource, CodeExtractor.Provider.GetCodeTabSize(), 432, ChrW(393))

                PreviewPresenter.SetMarkupProcessing(Of S1PrintPreviewControl.S1RenderSourceCode)(_renderSource, True, ChrW(144), 131)
                PrepareRenderAreas(_state.PreviewDocument, _previewControl, _renderArea, _renderSource)

                ApplyHeaderFooter(_renderArea, CodeExtractor.BuildReportFooter(), CodeExtractor.BuildReportHeader(), 0, False, True)
                Me.ApplyStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.TOKEN_KEYWORD)

                AddAnchor(CodeExtractor.GetItemDisplayName(c), CreateRenderObject(ResourceLookup.GetString(Nothing, Nothing, 1348464052, 0)))

                keyPairs = Nothing
                position = 0
                chars = CharBuffer.GetChars(Of String)(text, 783, 802)

                length = chars.Length
                GetSessionState().SetCaption(c.Name)
                GetSessionState().SetStatus(ResourceLookup.GetString(Nothing, Nothing, 1348464055, 3))

                GetSessionState().SetMaximum(CodeExtractor.LogLevel.File, length, c.Name)
                GetSessionState().SetMaximum(CodeExtractor.LogLevel.Detail, length, c.Name)

                GetSessionState().ShowLevel(CodeExtractor.LogLevel.Secondary)

                'choose the syntax from the file name
                kind = TokenParser.KeyBeta.PlainText
                If c IsNot Nothing Then
                    ' Name-based detection applies only when the item's Kind compares equal to one
                    ' looked-up value; any other kind keeps PlainText.
                    If PreviewPresenter.CompareStrings(Of String, String)(c.Kind, StringDecryptor.LookupString(7, GetType(CodeExtractor.NodeTag), 272577522), True, 625, 562) = 0 Then
                        ' The tests run in order and the first match wins, so a name matching this
                        ' first test stays PlainText even if it would also match a later one;
                        ' three later tests give Script and one gives Markup.
                        If OutlineRenderer.MatchesText(PageBuilder.NormalizeText(Of String)(c.Name, 933, 934), Tokenizer.ReadTableString(3, 8849473, Nothing, 1), StringComparison.CurrentCultureIgnoreCase, 739, ChrW(707)) Then
                            kind = TokenParser.KeyBeta.PlainText
                        ElseIf OutlineRenderer.MatchesText(PageBuilder.NormalizeText(Of String)(c.Name, 536, 539), SourceCodeRenderer.LookupString(1345252786, 13L, 8), StringComparison.CurrentCultureIgnoreCase, 30, ">"c) Then
                            kind = TokenParser.KeyBeta.Markup
                        ElseIf OutlineRenderer.MatchesText(PageBuilder.NormalizeText(Of String)(c.Name, 509, 510), Tokenizer.ReadTableString(2, 8849576, Nothing, 0), StringComparison.CurrentCultureIgnoreCase, 899, ChrW(931)) Then
                            kind = TokenParser.KeyBeta.Script
                        ElseIf OutlineRenderer.MatchesText(PageBuilder.NormalizeText(Of String)(c.Name, 1009, 1010), PreviewPresenter.LookupString(1270821913, 0, ChrW(219)), StringComparison.CurrentCultureIgnoreCase, 154, ChrW(186)) Then
                            kind = TokenParser.KeyBeta.Script
                        ElseIf OutlineRenderer.MatchesText(PageBuilder.NormalizeText(Of String)(c.Name, 1004, 1007), SourceCodeRenderer.LookupString(1345251743, 11L, 2), StringComparison.CurrentCultureIgnoreCase, 25, "9"c) Then
                            kind = TokenParser.KeyBeta.Script
                        End If
                    End If
                End If

                ' As in PrintFormItem, the loop relies on ParseLines moving position forward; an
                ' empty text skips straight to PrintOutlineLine.
                Do While position < chars.Length
                    _displayStyle.ParseLines(chars, position, pendingText, parseState, True, keyPairs, kind, CodeExtractor.ConnectContext.CommandRouter.UseColor)

                    GetSessionState().SetProgress(CodeExtractor.LogLevel.Detail, 0, String.Format(StringDecryptor.LookupString(7, GetType(CodeExtractor.ItemKind), 272578362), CObj(position), CObj(length)))

                    GetSessionState().SetProgress(CodeExtractor.LogLevel.File, position, ResourceLookup.GetString(Nothing, Nothing, 1348464049, 5))

                    'stop when the user cancels
                    If CodeExtractor.IsCancelled Then
                        Exit Sub
                    End If
                Loop

                ' After the last chunk PrintOutlineLine runs once and the File bar is set to
                ' length, so it reads full at the end whatever position was last reported.
                PrintOutlineLine()
                GetSessionState().SetProgress(CodeExtractor.LogLevel.File, length, ResourceLookup.GetString(Nothing, Nothing, 1348464055, 3))

                GetSessionState().HideLevel(CodeExtractor.LogLevel.File)

            Catch ex As Exception

                ' Exceptions outside the inner editor-read block are reported here under
                ' errorTitle; failures inside that block are caught and ignored there and never
                ' reach this handler.
                CodeExtractor.ShowError(ex, errorTitle)

            End Try

        End Sub
    End Class
End Namespace

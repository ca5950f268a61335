' Option Compare Text makes = and Like string comparisons in this file case-insensitive. Both
' methods print one project item's file into the preview, following the same sequence. They log,
' reset CodeExtractor's shared fields for the item, and read the whole file and close it. They
' then transform and split the text, set up the render source, header, footer and anchor, and
' render each line while driving the file and line progress levels. Both depend on state shared
' through CodeExtractor, GetSessionState(), _renderSource, _renderArea and _printCursor. Any
' exception is passed with the routine's name to CodeExtractor.ShowError.
Option Compare Text

Imports EnvDTE
Imports System.Windows.Forms
Imports System.IO
Imports S1PrintPreviewControl

Namespace PrintPreview
Partial Friend NotInheritable Class ProjectItemPrinter
    Implements IDisposable

    ''' <summary>
    ''' Renders each line of c's file through _codeWriter with the Source kind, after the text has
    ''' been processed with the Script kind.
    ''' </summary>
    Friend Sub PrintResourceItem(ByVal c As EnvDTE.ProjectItem)
        ' sProcName is read only by the Catch block, which passes it with the exception to
        ' ShowError.
        Dim sProcName As String = ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4)
        Dim sFile_Data As TextReader
        Dim FileContents As String
        Dim cFileContents() As String
        Dim bUsingS1 As Boolean, bUsingEnumFunction As Boolean, bPrintInColor As Boolean
        Dim iLineCount As Integer
        Try

Start_RPT:
            CodeExtractor.Logger.Trace(TokenParser.DecodeCachedString(8, 667825053, Nothing), StringDecryptor.LookupString(7, GetType(CodeExtractor.PrintViewType), 272578327), ResourceLookup.GetString(Nothing, Nothing, 1348464052, 0))
            CodeExtractor.Logger.Trace(TokenParser.DecodeCachedString(1, 667825044, Nothing), StringDecryptor.LookupString(4, GetType(ParseSession), 272578324), ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4))

            ' State and ColumnNumber are set before the null check, so they change even when no
            ' item is given.
            CodeExtractor.State = CodeExtractor.ItemState.Active
            CodeExtractor.ColumnNumber = 1
            ' Solution-level progress gets LineNumber before the increment below, so LineNumber
            ' counts the items started across calls: the first call reports 0 and the second
            ' reports 1.
            GetSessionState().UpdateProgress(CodeExtractor.LogLevel.Solution, CodeExtractor.LineNumber, ResourceLookup.GetString(Nothing, Nothing, 1348464060, 8))

            CodeExtractor.LineNumber += 1
            PreviewPresenter.SetMarkupProcessing(Of S1RenderSourceCode)(_renderSource, False, ChrW(538), 521)

            ' With no item, the method logs and leaves through Exit Try. No file progress is
            ' started or completed, and no error is shown.
            If c Is Nothing Then
                CodeExtractor.Logger.Trace(TokenParser.DecodeCachedString(5, 667825780, Nothing))
                Exit Try
            End If

            ' These fields record the item, its project and its solution, and clear the error
            ' tally. Each item therefore starts with HasErrors False and ErrorCount 0.
            CodeExtractor.ActiveItem = c
            CodeExtractor.ActiveProject = CodeExtractor.ActiveItem.ContainingProject
            CodeExtractor.ActiveSolution = CodeExtractor.ActiveProject.DTE.Solution
            CodeExtractor.State = CodeExtractor.ItemState.Active
            CodeExtractor.HasErrors = False
            CodeExtractor.ErrorCount = 0
            CodeExtractor.ConfigLoaded = True
            CodeExtractor.CurrentKind = TokenParser.KeyBeta.Source
            CodeExtractor.CurrentState = CodeExtractor.ExtractorState.Running

Write_All_Lines:
            Dim sFileName As String = c.FileNames(0)
            CodeExtractor.ExtensionName = sFileName
            ' The file is opened by its first name in c.FileNames, which is also stored in
            ' ExtensionName.
            sFile_Data = TextHelpers.OpenTextFile(Of String)(sFileName, 204, 191)

            ' The whole file is read into one string, and the reader is closed before rendering.
            ' The file stays open only while it is being read, not during the per-line loop.
            FileContents = MainForm2.ReadAllText(Of StreamReader)(sFile_Data, ChrW(448), 509)

            CloseReader(Of StreamReader)(sFile_Data, 377, 271)

            ' Replacement and wrapping run on the whole text before it is split, so any line
            ' breaks they add become separate lines in the loop below.
            FileContents = CodeExtractor.WrapText(TextHelpers.ReplaceText(Of String, String, String)(FileContents, Tokenizer.ReadTableString(31, 8849780, Nothing, 0), OutlinePrinter.DecodeString(6, Nothing, 2027932070), ChrW(837), ChrW(825)), 4, TokenParser.KeyBeta.Script)

            ControlHelpers.ShowControl(Of Control)(GetSessionState(), 109, 58)
            My.MyApplication.SetIndentSize(Of S1RenderSourceCode)(_renderSource, CodeExtractor.Provider.GetIndentSize(), 750, ChrW(727))

            ' The header, footer and keyword style are set before the first line is rendered, so
            ' they apply to every line of this item.
            ApplyHeaderFooter(_renderArea, CodeExtractor.BuildReportFooter(), CodeExtractor.BuildReportHeader(), 0, False, True)
            ApplyStyle(S1PrintDocument.enSTYLES.TOKEN_KEYWORD)

            ' The anchor is named by the item's display name and marks where this item's output
            ' begins.
            AddAnchor(CodeExtractor.GetItemDisplayName(c), CreateRenderObject(ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4)))

            ' The number of pieces from the split sets the maximum of both the file and line
            ' progress levels.
            cFileContents = TraceLogger2.SplitText(Of String)(FileContents, New Char() {ControlChars.Cr}, 108, 96)

            ' Both flags start False for every item and are handed to the writer with each line.
            bUsingS1 = False : bUsingEnumFunction = False
            ' The color setting is read once per item, so a change during printing does not affect
            ' this file.
            bPrintInColor = CodeExtractor.ConnectContext.CommandRouter.PrintInColor
            GetSessionState().SetCaption(c.Name)

            GetSessionState().SetStatusText(ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4))
            GetSessionState().StartProgress(CodeExtractor.LogLevel.File, cFileContents.Length, c.Name)
            GetSessionState().StartProgress(CodeExtractor.LogLevel.Line, cFileContents.Length, c.Name)
            GetSessionState().ResetProgress(CodeExtractor.LogLevel.Element)

            ' PageCount holds the 1-based number of the current line. For example, the third line
            ' has iLineCount 2 and is rendered with PageCount 3.
            For iLineCount = 0 To cFileContents.Length - 1

                CodeExtractor.PageCount = iLineCount + 1
                _codeWriter.RenderElement(TokenParser.KeyBeta.Source, CodeExtractor.PageCount, PrintOptionsForm.JoinStrings(Of String, String)(cFileContents(iLineCount), OutlinePrinter.DecodeString(3, Nothing, 2027932067), ChrW(559), 607), vsCMElement.vsCMElementOther, ResourceLookup.GetString(Nothing, Nothing, 1348464052, 0), bUsingS1, bUsingEnumFunction, False, False, True, _printCursor, bPrintInColor)

                GetSessionState().UpdateProgress(CodeExtractor.LogLevel.Line, 0, OutlineWriter.FormatText(Of String, Object, Object)(Tokenizer.ReadTableString(2, 8850596, Nothing, 6), iLineCount, cFileContents.Length, ChrW(362), 271))
                ' File progress gets the 0-based index. On the last of 10 lines it reports 9, and
                ' CompleteProgress after the loop closes the level.
                GetSessionState().UpdateProgress(CodeExtractor.LogLevel.File, iLineCount, ResourceLookup.GetString(Nothing, Nothing, 1348464053, 1))

                ' Cancellation is checked after the current line has been rendered and reported,
                ' so that line is always in the output.
                If CodeExtractor.IsCancelled Then Exit Try
            Next iLineCount

            ' This is reached only when every line has been rendered without cancellation.
            GetSessionState().CompleteProgress(CodeExtractor.LogLevel.File)
        Catch ex As System.Exception
            ' Any failure from opening the file through the loop ends here. The error is reported
            ' with this routine's name instead of being rethrown.
            CodeExtractor.ShowError(ex, sProcName)
        End Try
    End Sub

    ''' <summary>
    ''' This follows the same steps as PrintResourceItem, but renders with _fallbackWriter and the
    ''' Markup kind, and sets indentation from the tab size.
    ''' </summary>
    Friend Sub PrintCppItem(ByVal c As EnvDTE.ProjectItem)
        ' The name passed to ShowError differs from the one in PrintResourceItem.
        Dim sProcName As String = ResourceLookup.GetString(Nothing, Nothing, 1348464052, 0)
        Dim sFile_Data As TextReader
        Dim FileContents As String
        Dim cFileContents() As String
        Dim bUsingS1 As Boolean, bUsingEnumFunction As Boolean, bPrintInColor As Boolean
        Dim iLineCount As Integer
        Try

Start_RPT:
            CodeExtractor.Logger.Trace(TokenParser.DecodeCachedString(1, 667825044, Nothing), StringDecryptor.LookupString(3, GetType(CodeExtractor.PrintEditorType), 272578323), ResourceLookup.GetString(Nothing, Nothing, 1348464053, 1))
            CodeExtractor.Logger.Trace(TokenParser.DecodeCachedString(6, 667825043, Nothing), StringDecryptor.LookupString(3, GetType(My.MyComputer), 272578323), ResourceLookup.GetString(Nothing, Nothing, 1348464049, 5))

            CodeExtractor.State = CodeExtractor.ItemState.Active
            CodeExtractor.ColumnNumber = 1
            GetSessionState().UpdateProgress(CodeExtractor.LogLevel.Solution, CodeExtractor.LineNumber, ResourceLookup.GetString(Nothing, Nothing, 1348464051, 7))

            CodeExtractor.LineNumber += 1
            PreviewPresenter.SetMarkupProcessing(Of S1RenderSourceCode)(_renderSource, False, ChrW(861), 846)

            ' As in PrintResourceItem, a missing item leaves the shared state set above unchanged
            ' and produces no error report.
            If c Is Nothing Then
                CodeExtractor.Logger.Trace(TokenParser.DecodeCachedString(5, 667825780, Nothing))
                Exit Try
            End If

            CodeExtractor.ActiveItem = c
            CodeExtractor.ActiveProject = CodeExtractor.ActiveItem.ContainingProject
            CodeExtractor.ActiveSolution = CodeExtractor.ActiveProject.DTE.Solution
            CodeExtractor.State = CodeExtractor.ItemState.Active
            CodeExtractor.HasErrors = False
            CodeExtractor.ErrorCount = 0
            CodeExtractor.ConfigLoaded = True
            CodeExtractor.CurrentKind = TokenParser.KeyBeta.Source
            CodeExtractor.CurrentState = CodeExtractor.ExtractorState.Running

Write_All_Lines:
            Dim sFileName As String = c.FileNames(0)
            CodeExtractor.ExtensionName = sFileName
            sFile_Data = TextHelpers.OpenTextFile(Of String)(sFileName, 400, 483)

            FileContents = MainForm2.ReadAllText(Of StreamReader)(sFile_Data, ChrW(581), 632)

            CloseReader(Of StreamReader)(sFile_Data, 507, 397)

            ' The text is processed with the Markup kind and 0 here, where PrintResourceItem uses
            ' Script and 4.
            FileContents = CodeExtractor.WrapText(TextHelpers.ReplaceText(Of String, String, String)(FileContents, Tokenizer.ReadTableString(10, 8849779, Nothing, 7), OutlinePrinter.DecodeString(1, Nothing, 2027932065), ChrW(412), ChrW(480)), 0, TokenParser.KeyBeta.Markup)

            ControlHelpers.ShowControl(Of Control)(GetSessionState(), 74, 29)
            ' This uses the provider's tab size where PrintResourceItem uses its indent size.
            My.MyApplication.SetIndentSize(Of S1RenderSourceCode)(_renderSource, CodeExtractor.Provider.GetTabSize(), 196, ChrW(253))

            ApplyHeaderFooter(_renderArea, CodeExtractor.BuildReportFooter(), CodeExtractor.BuildReportHeader(), 0, False, True)
            ApplyStyle(S1PrintDocument.enSTYLES.TOKEN_KEYWORD)

            AddAnchor(CodeExtractor.GetItemDisplayName(c), CreateRenderObject(ResourceLookup.GetString(Nothing, Nothing, 1348464049, 5)))

            ' As above, each piece becomes one rendered line and one step of both progress levels.
            cFileContents = TraceLogger2.SplitText(Of String)(FileContents, New Char() {ControlChars.Cr}, 61, 49)

            bUsingS1 = False : bUsingEnumFunction = False
            bPrintInColor = CodeExtractor.ConnectContext.CommandRouter.PrintInColor
            GetSessionState().SetCaption(c.Name)

            GetSessionState().SetStatusText(ResourceLookup.GetString(Nothing, Nothing, 1348464052, 0))
            GetSessionState().StartProgress(CodeExtractor.LogLevel.File, cFileContents.Length, c.Name)
            GetSessionState().StartProgress(CodeExtractor.LogLevel.Line, cFileContents.Length, c.Name)
            GetSessionState().ResetProgress(CodeExtractor.LogLevel.Element)

            For iLineCount = 0 To cFileContents.Length - 1

                CodeExtractor.PageCount = iLineCount + 1
                ' Lines go to _fallbackWriter.RenderToken, with PageCount as the 1-based line
                ' number.
                _fallbackWriter.RenderToken(TokenParser.KeyBeta.Markup, CodeExtractor.PageCount, PrintOptionsForm.JoinStrings(Of String, String)(cFileContents(iLineCount), OutlinePrinter.DecodeString(6, Nothing, 2027932070), ChrW(627), 515), vsCMElement.vsCMElementOther, ResourceLookup.GetString(Nothing, Nothing, 1348464051, 7), bUsingS1, bUsingEnumFunction, False, False, True, _printCursor, bPrintInColor)

                GetSessionState().UpdateProgress(CodeExtractor.LogLevel.Line, 0, OutlineWriter.FormatText(Of String, Object, Object)(Tokenizer.ReadTableString(19, 8850593, Nothing, 3), iLineCount, cFileContents.Length, ChrW(512), 613))
                GetSessionState().UpdateProgress(CodeExtractor.LogLevel.File, iLineCount, ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2))

                ' This is the same stop check as in PrintResourceItem. A stopped job skips
                ' CompleteProgress.
                If CodeExtractor.IsCancelled Then Exit Try
            Next iLineCount

            ' File progress is closed here only after the last line has been rendered.
            GetSessionState().CompleteProgress(CodeExtractor.LogLevel.File)
        Catch ex As System.Exception
            CodeExtractor.ShowError(ex, sProcName)
        End Try
    End Sub

End Class
End Namespace

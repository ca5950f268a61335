' Builds print-preview documents for Visual Studio source, either from the function or property
' found in the current selection or from the raw selected text. Both paths run the same sequence:
' check the item, create a new preview document with its render area and source renderer in the
' shared _state, _renderArea and _renderSource fields, apply settings, header and footer, emit the
' content, then attach the area and hand the document to the multi-document collection. Each call
' overwrites those fields, so every helper called in between works on the objects the current call
' has just created. Option Compare Text makes the string comparisons here, including the Kind
' checks, case-insensitive.
Option Compare Text

Imports EnvDTE

Namespace PrintPreview
    Partial Friend NotInheritable Class ProjectItemPrinter
        Implements IDisposable

#Region " Class Members "

#End Region

        ''' <summary>
        ''' Prints one code element of VBPItem. Most message-box exits return True, but a Nothing
        ''' selection returns False, and so do a completed print and an error caught by the outer
        ''' handler, since blnResult is never set to True.
        ''' </summary>
        Private Function PrintProjectItem(
        ByVal VBPItem As ProjectItem,
        ByVal selFirstLast As EnvDTE.TextSelection) As Boolean

            Dim blnResult As Boolean
            Dim strProcName As String
            Dim strElementName As String
            Dim oVBComp As Object
            Dim colElements As Collection

            ' strProcName is only passed to ShowError if an exception reaches the outer handler.
            strProcName = ResourceLookup.GetString(Nothing, Nothing, 1348464052, 0)
            Try
                CodeExtractor.DiagnosticLog.Write(TokenParser.DecodeCachedString(6, 667825043, Nothing), ResourceLookup.GetString(Nothing, Nothing, 1348464498, 7), ResourceLookup.GetString(Nothing, Nothing, 1348464060, 8))
                strElementName = ResourceLookup.GetString(Nothing, Nothing, 1348464055, 3)
                oVBComp = Nothing
                blnResult = False

                ' The selection is checked here, but the element itself comes from
                ' GetSelectedCodeElements and not from selFirstLast.
                If selFirstLast Is Nothing Then
                    MsgBox("No text block selected : no code to print.", MsgBoxStyle.Exclamation)
                    Return False
                End If

                ' ProjectItem.Kind is a GUID string. Under Option Compare Text, a difference in
                ' letter case alone does not fail this test.
                If VBPItem.Kind <> EnvDTE.Constants.vsProjectItemKindPhysicalFile Then
                    MsgBox("selection is not a Visual Basic File", MsgBoxStyle.Information)
                    Return True
                End If

                ' An item without a FileCodeModel skips all printing and falls through to return
                ' blnResult, which is False.
                If Not VBPItem.FileCodeModel Is Nothing Then
                    Try
                        colElements = GetSelectedCodeElements()
                        If colElements.Count = 0 Then
                            MsgBox("No .NET source code in current document.", MsgBoxStyle.Exclamation)
                            Return True
                        End If

                        ' Collection.Item throws when the key is absent. The empty Catch lets the
                        ' lookup fall through to the second key below.
                        ' The elements are keyed by their kind's name (GetSelectedCodeElements), not by the hidden keys.
                        Try
                            oVBComp = CType(colElements.Item(vsCMElement.vsCMElementFunction.ToString()), CodeElement)
                        Catch ex As Exception
                        End Try

                        ' A function is preferred. The property key is tried only when the
                        ' function lookup left oVBComp unset, or set to something other than a
                        ' CodeElement.
                        If Not (TypeOf oVBComp Is CodeElement) Then
                            Try
                                oVBComp = CType(colElements.Item(vsCMElement.vsCMElementProperty.ToString()), CodeElement)
                            Catch ex As Exception
                            End Try
                        End If

                        If Not (TypeOf oVBComp Is CodeElement) Then
                            MsgBox("No Code module in current selection.", MsgBoxStyle.Exclamation)
                            Return True
                        End If

                        ' Guards the kind of whatever was found. TryCast cannot yield Nothing here
                        ' because the TypeOf test above has already passed.
                        If Not (TryCast(oVBComp, CodeElement).Kind = vsCMElement.vsCMElementFunction) And Not (CType(oVBComp, CodeElement).Kind = vsCMElement.vsCMElementProperty) Then
                            MsgBox("Select one of the following (Function/Sub,Module,Class)", MsgBoxStyle.Exclamation)
                            Return True
                        End If

                        Dim currentLine As Integer = -1
                        Dim currentOffset As Integer = 0
                        Dim selectionLine As Integer = -1
                        ' ScanProjectItem runs before the new preview document exists, so anything
                        ' it records cannot depend on this call's render objects.
                        ScanProjectItem(VBPItem)

                        ' Order matters: the render area needs the document, the source renderer
                        ' needs both, and PrepareRenderAreas links them to _previewControl.
                        ' Building them in another order would pass objects that are still
                        ' Nothing.
                        _state.PreviewDocument = New S1PrintPreviewControl.S1PrintDocument(CodeExtractor.ConnectContext.DocumentOwner)
                        ApplyPrintSettings(_state.PreviewDocument)
                        _renderArea = New S1PrintPreviewControl.S1RenderArea(_state.PreviewDocument)
                        _renderSource = New S1PrintPreviewControl.S1RenderSourceCode(_renderArea, _state.PreviewDocument)
                        _renderSource.UseDropCaps = False
                        OutlineRenderer.SetTrace(_renderSource, CodeExtractor.ConnectContext.TraceEnabled, ChrW(159), 230)
                        PrepareRenderAreas(_state.PreviewDocument, _previewControl, _renderArea, _renderSource)

                        ApplyHeaderFooter(_renderArea, CodeExtractor.BuildReportFooter(), CodeExtractor.BuildReportHeader(), 0, False, True)
                        ' Fills _renderCache from the item's open Document before styling and tree
                        ' building.
                        PopulateDocumentInfo(VBPItem.Document, _renderCache)

                        ApplyStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.TOKEN_KEYWORD)
                        BuildTreeNodes()
                        CodeExtractor.ProjectKindName = CodeExtractor.GetItemLanguage(VBPItem)
                        ' The first matching language sets the indent. C# is tested before VB. An
                        ' item that matches none of these keeps whatever indent the new
                        ' _renderSource starts with. Or does not short-circuit, so both the web
                        ' and resource tests are evaluated.
                        If CodeExtractor.IsCsharpItem(VBPItem) Then
                            My.MyApplication.SetIndentSize(_renderSource, CodeExtractor.ConnectContext.GetCsharpIndent(), 540, ChrW(549))
                        ElseIf CodeExtractor.IsVbItem(VBPItem) Then
                            My.MyApplication.SetIndentSize(_renderSource, CodeExtractor.ConnectContext.GetVbIndent(), 398, ChrW(439))
                        ElseIf CodeExtractor.IsWebItem(VBPItem) Or CodeExtractor.IsResourceItem(VBPItem) Then
                            My.MyApplication.SetIndentSize(_renderSource, CodeExtractor.ConnectContext.GetWebIndent(), 815, ChrW(790))
                        ElseIf CodeExtractor.IsCppItem(VBPItem) Then
                            My.MyApplication.SetIndentSize(_renderSource, CodeExtractor.ConnectContext.GetCppIndent(), 557, ChrW(532))
                        End If

                        AddAnchor(CodeExtractor.GetItemDisplayName(VBPItem), CreateRenderObject(ResourceLookup.GetString(Nothing, Nothing, 1348464053, 1)))
                        ' currentLine starts at -1 and is handed to PrintElement as its starting
                        ' line.
                        PrintElement(TryCast(oVBComp, CodeElement), currentLine, False)
                        EventHub.FlushRender(_renderSource, 165, ChrW(242))

                        ' The watermark and styled table are added before _renderArea joins the
                        ' body, and the document is registered only once it is complete.
                        AddWatermark(_state.PreviewDocument)
                        BuildStyledTable(_state.PreviewDocument)
                        _state.PreviewDocument.Body.Children.Add(_renderArea)
                        GetMultiDocument().AddDocument(_state.PreviewDocument)
                        GetSessionState().SetLogLevel(CodeExtractor.LogLevel.Info)
                    Catch ex As Exception
                        ' Any failure from the element lookup onward is reported here and returns
                        ' True, so it never reaches ShowError.
                        MsgBox(StringDecryptor.LookupString(0, GetType(CheckableTreeView.HitTestInfo), 272576557), MsgBoxStyle.Exclamation, Nothing)
                        Return True
                    End Try
                End If
            Catch ex As Exception
                CodeExtractor.ShowError(ex, strProcName)
            End Try
            Return blnResult
        End Function

        ''' <summary>
        ''' Prints the raw text of selFirstLast for CodeExtractor.ActiveItem, without using the code
        ''' model. It returns False when there is no active item or when the outer handler catches
        ''' an error, and True for a non-file item.
        ''' </summary>
        Friend Function PrintSelection(ByVal selFirstLast As EnvDTE.TextSelection) As Boolean

            Dim blnResult As Boolean
            Dim intOverride As Integer
            Dim blnFirst As Boolean
            Dim blnLast As Boolean
            Dim strLine As String
            Dim arrLines() As String
            Dim strName As String
            Dim intPos As Integer
            Dim colKeys As List(Of TokenParser.KeyPair)
            Dim udtState As TokenParser.ParseState
            Dim strText As String
            Dim arrChars() As Char
            Dim intLine As Integer
            Dim strProcName As String

            strProcName = ResourceLookup.GetString(Nothing, Nothing, 1348464051, 7)
            Try
                CodeExtractor.DiagnosticLog.Write(TokenParser.DecodeCachedString(6, 667825043, Nothing), SourceCodeRenderer.LookupString(1345251929, 12L, 7), ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2))
                strLine = ResourceLookup.GetString(Nothing, Nothing, 1348464049, 5)
                blnResult = False
                intOverride = 0

                ' Only the active item is validated. A Nothing selFirstLast would fail at the Text
                ' access below and go to ShowError.
                If CodeExtractor.ActiveItem Is Nothing Then
                    Return False
                End If

                If CodeExtractor.ActiveItem.Kind <> EnvDTE.Constants.vsProjectItemKindPhysicalFile Then
                    MsgBox(OutlinePrinter.DecodeString(0, Nothing, 2027932444), MsgBoxStyle.Information)
                    Return True
                End If

                ' Rewrites one character sequence in the selected text before any parsing. Both
                ' the folder path and the line path below see only this result.
                strText = selFirstLast.Text.Replace(Tokenizer.ReadTableString(31, 8849776, Nothing, 4), OutlinePrinter.DecodeString(7, Nothing, 2027932071))
                strName = ResourceLookup.GetString(Nothing, Nothing, 1348464049, 5)

                _state.PreviewDocument = New S1PrintPreviewControl.S1PrintDocument(CodeExtractor.ConnectContext.DocumentOwner)
                ApplyPrintSettings(_state.PreviewDocument)
                _renderArea = New S1PrintPreviewControl.S1RenderArea(_state.PreviewDocument)
                _renderSource = New S1PrintPreviewControl.S1RenderSourceCode(_renderArea, _state.PreviewDocument)
                _renderSource.UseDropCaps = False
                OutlineRenderer.SetTrace(_renderSource, CodeExtractor.ConnectContext.TraceEnabled, ChrW(899), 1018)
                PrepareRenderAreas(_state.PreviewDocument, _previewControl, _renderArea, _renderSource)

                ApplyHeaderFooter(_renderArea, CodeExtractor.BuildReportFooter(), CodeExtractor.BuildReportHeader(), 0, False, True)
                ' Unlike PrintProjectItem, this scan runs after the render objects and header and
                ' footer are in place.
                ScanProjectItem(CodeExtractor.ActiveItem)

                ApplyStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.TOKEN_KEYWORD)
                AddAnchor(CodeExtractor.GetItemDisplayName(CodeExtractor.ActiveItem), CreateRenderObject(ResourceLookup.GetString(Nothing, Nothing, 1348464060, 8)))

                colKeys = Nothing
                intPos = 0
                ' PageCount stays 1 on the folder path. The line path resets it and counts one per
                ' line.
                CodeExtractor.PageCount = 1
                arrChars = strText.ToCharArray()

                CodeExtractor.ProjectKindName = CodeExtractor.GetItemLanguage(CodeExtractor.ActiveItem)
                ' intOverride is 0 throughout, so each Or intOverride clause here and below is
                ' false, and the branch depends only on the project test.
                If CodeExtractor.IsFolderProject(CodeExtractor.ActiveProject) Or intOverride = 11 Then
                    ' ParseLines is the only call in this loop that can change intPos, so the loop
                    ' ends only if ParseLines moves it past the characters it consumes.
                    Do While intPos < arrChars.Length
                        _displayStyle.ParseLines(arrChars, intPos, strName, udtState, True, colKeys, CType(3, TokenParser.KeyBeta), CodeExtractor.ConnectContext.CommandRouter.IsEnabled)
                    Loop
                Else
                    CodeExtractor.PageCount = 0
                    CodeExtractor.CurrentPage = 0
                    ' Splits on carriage return only. For "a" CR LF "b" this gives two pieces, "a"
                    ' and LF "b", so PageCount ends at 2 unless the Replace above removed the line
                    ' feed.
                    arrLines = strText.Split(New Char() {ControlChars.Cr})
                    For intLine = 0 To arrLines.Length - 1
                        CodeExtractor.PageCount += 1
                        CodeExtractor.CurrentPage = CodeExtractor.PageCount
                        ' Each piece is wrapped, given a fixed suffix and normalized before it is
                        ' emitted. CurrentPage tracks PageCount, so it is the 1-based index of the
                        ' line being emitted.
                        strLine = CodeExtractor.WrapText(arrLines(intLine), 0, TokenParser.KeyBeta.PlainText) & OutlinePrinter.DecodeString(5, Nothing, 2027932069)
                        strLine = NormalizeText(strLine)
                        ' Only the first matching project type emits the line. A test project uses
                        ' EmitRow, web, model and setup projects use RenderItem with different
                        ' TokenParser.KeyBeta values, and any other project type emits nothing.
                        If CodeExtractor.IsTestProject(CodeExtractor.ActiveProject) Or intOverride = 8 Then
                            _state.Owner.EmitRow(strLine, vsCMElement.vsCMElementOther, ResourceLookup.GetString(Nothing, Nothing, 1348464055, 3), False, True, False, False, False, False, _printCursor, CodeExtractor.ConnectContext.CommandRouter.IsEnabled)
                        ElseIf CodeExtractor.IsWebProject(CodeExtractor.ActiveProject) Or intOverride = 9 Then
                            _state.Cache.RenderItem(CType(1, TokenParser.KeyBeta), CodeExtractor.PageCount, strLine, vsCMElement.vsCMElementOther, ResourceLookup.GetString(Nothing, Nothing, 1348464055, 3), blnFirst, blnLast, False, False, True, _printCursor, CodeExtractor.ConnectContext.CommandRouter.IsEnabled)
                        ElseIf CodeExtractor.IsModelProject(CodeExtractor.ActiveProject) Or intOverride = 11 Then
                            _state.Cache.RenderItem(CType(5, TokenParser.KeyBeta), CodeExtractor.PageCount, strLine, vsCMElement.vsCMElementOther, ResourceLookup.GetString(Nothing, Nothing, 1348464053, 1), blnFirst, blnLast, False, False, True, _printCursor, CodeExtractor.ConnectContext.CommandRouter.IsEnabled)
                        ElseIf CodeExtractor.IsSetupProject(CodeExtractor.ActiveProject) Or intOverride = 11 Then
                            _state.Cache.RenderItem(CType(8, TokenParser.KeyBeta), CodeExtractor.PageCount, strLine, vsCMElement.vsCMElementOther, ResourceLookup.GetString(Nothing, Nothing, 1348464055, 3), blnFirst, blnLast, False, False, True, _printCursor, CodeExtractor.ConnectContext.CommandRouter.IsEnabled)
                        End If
                    Next
                End If

                ' The closing steps match PrintProjectItem: flush the renderer, add the watermark
                ' and styled table, attach the area, then register the document.
                EventHub.FlushRender(_renderSource, 58, "m"c)
                AddWatermark(_state.PreviewDocument)
                BuildStyledTable(_state.PreviewDocument)
                _state.PreviewDocument.Body.Children.Add(_renderArea)
                GetMultiDocument().AddDocument(_state.PreviewDocument)
                GetSessionState().SetLogLevel(CodeExtractor.LogLevel.Info)
            Catch ex As Exception
                CodeExtractor.ShowError(ex, strProcName)
            End Try
            ' blnResult is never set after its initial False, so a completed print returns False.
            Return blnResult

        End Function
    End Class
End Namespace

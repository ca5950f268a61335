Option Compare Text
Option Explicit On

Imports EnvDTE

Namespace PrintPreview
Partial Friend NotInheritable Class ProjectItemPrinter
    Implements IDisposable

#Region " Imprimir clase o estructura completa "

    ''' <summary>
    ''' Imprime una clase seleccionada
    ''' </summary>
    ''' <param name="c">Elemento elegido en el explorador de proyectos</param>
    ''' <param name="e">Selección realizada en el documento abierto</param>
    ''' <returns>Booleano</returns>
    Private Function PrintCodeElement(ByVal c As ProjectItem, _
                           ByVal e As TextSelection) As Boolean
        Dim title As String = ResourceLookup.GetString(Nothing, Nothing, 1348464051, 7)

        Try
            CodeExtractor.Logger.Write(TokenParser.DecodeCachedString(6, 667825043, Nothing), StringDecryptor.LookupString(1, GetType(VSNETcodePrint2010.ColorEventArgs), 272576614), ResourceLookup.GetString(Nothing, Nothing, 1348464055, 3))

            Dim oClass As Object = Nothing

            If e Is Nothing Then
                MsgBox(TokenParser.DecodeCachedString(5, 667824146, Nothing), MsgBoxStyle.Exclamation)
                ' Early exits for invalid input return True. A finished print, or an error caught
                ' below, falls through and returns False.
                Return True
            End If

            ' Items of this kind are turned away with an information message, not a warning.
            If c.Kind = OutlinePrinter.DecodeString(8, Nothing, 2027931919) Then
                MsgBox(OutlinePrinter.DecodeString(0, Nothing, 2027932444), MsgBoxStyle.Information)
                Return True
            End If

            ' Without a file code model nothing is printed, and the method returns False without
            ' any message.
            If c.FileCodeModel IsNot Nothing Then
                Dim colCode As Collection = GetSelectedCodeElements()

                Try
                    ' A failed lookup or cast is swallowed on purpose. oClass then stays Nothing,
                    ' and the check below turns that into a message instead of an error.
                    ' The elements are keyed by their kind's name (GetSelectedCodeElements), not by the hidden key.
                    oClass = CType(colCode(vsCMElement.vsCMElementClass.ToString()), CodeElement)
                Catch ex As Exception
                End Try

                ' Only a class or module found at the cursor can be printed. When nothing is found
                ' the user is told, and the method stops before any document is built.
                If CType(oClass, CodeElement) Is Nothing Then
                    MsgBox(PreviewPresenter.LookupString(1270822460, 0, "»"c), MsgBoxStyle.Exclamation)
                    Return True
                End If

                ' Both Kind tests always run because And does not short-circuit. That is harmless
                ' here, since oClass is already known to be non-null.
                If CType(oClass, CodeElement).Kind <> vsCMElement.vsCMElementClass And _
                      CType(oClass, CodeElement).Kind <> vsCMElement.vsCMElementModule Then
                    MsgBox(PreviewPresenter.LookupString(1270822461, 1, ChrW(23)), MsgBoxStyle.Exclamation)
                    Return True
                End If

                '(1) Inicializamos variables de control de las clases
                Dim numberPieces As Integer = -1
                Dim countLines As Integer = 0

                ' The language is stored before the related project items and the element are
                ' printed.
                CodeExtractor.ProjectKindName = CodeExtractor.GetItemLanguage(c)

                'Obtenemos las clases anexas del proyecto
                Call ScanProjectItem(c)

                ' ColumnNumber is shared state, so it is reset to 1 for every print.
                CodeExtractor.ColumnNumber = 1
                CodeExtractor.Logger.Write(ResourceLookup.GetString(Nothing, Nothing, 1348464423, 5))

                ' From here on, any error is reported under this caption instead of the first one.
                title = PreviewPresenter.LookupString(1270822575, 0, "¯"c)

                '(3) Creamos todos los objetos necesarios para la impresión del documento
                _state.PreviewDocument = New S1PrintPreviewControl.S1PrintDocument(CodeExtractor.Provider.ApplicationObject)

                'Definimos el área de impresión
                Call ApplyPrintSettings(_state.PreviewDocument)
                _renderArea = New S1PrintPreviewControl.S1RenderArea(_state.PreviewDocument)

                _renderSource = New S1PrintPreviewControl.S1RenderSourceCode(_renderArea, _state.PreviewDocument)
                ' Markup processing is off so that the source text is rendered as it stands.
                _renderSource.MarkupProcessing = False

                _renderSource.Trace = CodeExtractor.Provider.TraceEnabled
                Call PrepareRenderAreas(_state.PreviewDocument, _previewControl, _renderArea, _renderSource)

                ' Of the three print paths, only this one fills the document information from the
                ' item's document.
                Call PopulateDocumentInfo(c.Document, _renderCache)

                Call ApplyHeaderFooter(_renderArea, CodeExtractor.BuildReportFooter(), CodeExtractor.BuildReportHeader(), 0, False, True)

                countLines = CType(oClass, CodeElement).EndPoint.Line - CType(oClass, CodeElement).StartPoint.Line

                'Iniciamos el render
                GetSessionState().BeginProgress(CodeExtractor.LogLevel.Info, countLines, c.Name)

                Call PrintElement(CType(oClass, CodeElement), numberPieces, False)

                ' Flush comes before the watermark, the table and the body insertion, so the
                ' render area holds all the code when it joins the document.
                _renderSource.Flush()

                Call AddWatermark(_state.PreviewDocument)
                Call BuildStyledTable(_state.PreviewDocument)

                ' The render area is added to the body only after all content is written into it.
                ' The document is handed to the preview only after that.
                _state.PreviewDocument.Body.Children.Add(_renderArea)

                ' The status is set once before the document joins the preview set and once after.
                GetSessionState().SetStatus(CodeTreeForm.ReadCachedText(6, 1926742475, "W"c))

                Call GetMultiDocument().AddDocument(_state.PreviewDocument)

                GetSessionState().SetStatus(ResourceLookup.GetString(Nothing, Nothing, 1348464053, 1))
                GetSessionState().EndProgress(CodeExtractor.LogLevel.Info)
            End If
        Catch ex As Exception
            ' Any failure while building the document ends up here and is shown with the current
            ' title. The method then returns False.
            CodeExtractor.ShowError(ex, title)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Imprime una clase o módulo seleccionado
    ''' </summary>
    ''' <param name="c">Elemento elegido en el explorador de proyectos</param>
    ''' <param name="e">Selección realizada en el documento abierto</param>
    ''' <returns>Booleano</returns>
    Private Function PrintFileCodeModel(ByVal c As ProjectItem, _
                           ByVal e As TextSelection) As Boolean
        Dim title As String = ResourceLookup.GetString(Nothing, Nothing, 1348464060, 8)

        Try
            CodeExtractor.Logger.Write(TokenParser.DecodeCachedString(4, 667825041, Nothing), CodeTreeForm.ReadCachedText(7, 1926742600, "'"c), ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2))

            Dim oClass As Object = Nothing

            If e Is Nothing Then
                MsgBox(StringDecryptor.LookupString(6, GetType(CodeExtractor.PrintOptions), 272576524), MsgBoxStyle.Exclamation)
                Return True
            End If

            If c.Kind = OutlinePrinter.DecodeString(8, Nothing, 2027931919) Then
                MsgBox(OutlinePrinter.DecodeString(0, Nothing, 2027932444), MsgBoxStyle.Information)
                Return True
            End If

            ' Here an item without a code model gets a message and returns True, unlike the other
            ' two print paths.
            If c.FileCodeModel Is Nothing Then
                MsgBox(TokenParser.DecodeCachedString(4, 667824631, Nothing), MsgBoxStyle.OkOnly)
                Return True
            Else
                Dim colCode As Collection = GetSelectedCodeElements()

                Try
                    ' As in the class print, a failed lookup leaves oClass as Nothing for the
                    ' check that follows; the key is the kind's name, as in the class print.
                    oClass = CType(colCode(vsCMElement.vsCMElementClass.ToString()), CodeElement)
                Catch ex As Exception
                End Try

                If CType(oClass, CodeElement) Is Nothing Then
                    MsgBox(TokenParser.DecodeCachedString(8, 667824546, Nothing), MsgBoxStyle.Exclamation)
                    Return True
                End If

                If CType(oClass, CodeElement).Kind <> vsCMElement.vsCMElementClass And _
                        CType(oClass, CodeElement).Kind <> vsCMElement.vsCMElementModule Then
                    MsgBox(CodeTreeForm.ReadCachedText(2, 1926742587, "ø"c), MsgBoxStyle.Exclamation)
                    Return True
                End If

                '(1) Inicializamos variables de control de las clases
                Dim numberPieces As Integer = -1
                Dim countLines As Integer = 0

                CodeExtractor.ProjectKindName = CodeExtractor.GetItemLanguage(c)

                'Obtenemos las clases anexas del proyecto
                Call ScanProjectItem(c)

                CodeExtractor.ColumnNumber = 1

                '(3) Creamos todos los objetos necesarios para la impresión del documento
                _state.PreviewDocument = New S1PrintPreviewControl.S1PrintDocument(CodeExtractor.Provider.ApplicationObject)

                'Definimos el área de impresión
                Call ApplyPrintSettings(_state.PreviewDocument)
                _renderArea = New S1PrintPreviewControl.S1RenderArea(_state.PreviewDocument)

                _renderSource = New S1PrintPreviewControl.S1RenderSourceCode(_renderArea, _state.PreviewDocument)
                _renderSource.MarkupProcessing = False

                _renderSource.Trace = CodeExtractor.Provider.TraceEnabled
                Call PrepareRenderAreas(_state.PreviewDocument, _previewControl, _renderArea, _renderSource)

                Call ApplyHeaderFooter(_renderArea, CodeExtractor.BuildReportFooter(), CodeExtractor.BuildReportHeader(), 0, False, True)

                countLines = CType(oClass, CodeElement).EndPoint.Line - CType(oClass, CodeElement).StartPoint.Line

                'Iniciamos el render
                GetSessionState().BeginProgress(CodeExtractor.LogLevel.Info, countLines, c.Name)

                Call PrintElement(CType(oClass, CodeElement), numberPieces, False)

                _renderSource.Flush()

                Call AddWatermark(_state.PreviewDocument)
                Call BuildStyledTable(_state.PreviewDocument)

                _state.PreviewDocument.Body.Children.Add(_renderArea)

                Call GetMultiDocument().AddDocument(_state.PreviewDocument)

                GetSessionState().EndProgress(CodeExtractor.LogLevel.Info)
            End If
        Catch ex As Exception
            ' Errors are shown with the caption set at the start, since this path never changes
            ' it.
            CodeExtractor.ShowError(ex, title)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Imprime las líneas seleccionadas
    ''' </summary>
    ''' <param name="c">Elemento elegido en el explorador de proyectos</param>
    ''' <param name="e">Selección realizada en el documento abierto</param>
    ''' <returns>Booleano</returns>
    Private Function PrintSelectedLines(ByVal c As ProjectItem, _
                           ByVal e As TextSelection) As Boolean
        Dim title As String = ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4)

        Try
            CodeExtractor.Logger.Write(TokenParser.DecodeCachedString(7, 667825042, Nothing), ResourceLookup.GetString(Nothing, Nothing, 1348464412, 0), ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4))

            If e Is Nothing Then
                MsgBox(SourceCodeRenderer.LookupString(1345251868, 10L, 3), MsgBoxStyle.Exclamation)
                Return True
            End If

            Dim oClass As Object = Nothing

            If c.Kind = OutlinePrinter.DecodeString(7, Nothing, 2027931904) Then
                MsgBox(OutlinePrinter.DecodeString(3, Nothing, 2027932447), MsgBoxStyle.Information)
                Return True
            End If

            If c.FileCodeModel IsNot Nothing Then
                '(1) Inicializamos variables de control de las clases
                Dim numberPieces As Integer = -1
                Dim countLines As Integer = 0

                CodeExtractor.ColumnNumber = 1

                Dim colCode As Collection = GetSelectedCodeElements()

                Try
                    ' A failed lookup or cast leaves oClass as Nothing, which the next check
                    ' reports; the key is the kind's name, as in the class print.
                    oClass = CType(colCode(vsCMElement.vsCMElementClass.ToString()), CodeElement)
                Catch ex As Exception
                End Try

                If CType(oClass, CodeElement) Is Nothing Then
                    MsgBox(PreviewPresenter.LookupString(1270822595, 0, "é"c), MsgBoxStyle.Exclamation)
                    Return False
                End If

                'Agregamos las clases Importadas
                ScanProjectItem(c)

                '(3) Creamos todos los objetos necesarios para la impresión del documento
                _state.PreviewDocument = New S1PrintPreviewControl.S1PrintDocument(CodeExtractor.Provider.ApplicationObject)

                'Definimos el área de impresión
                Call ApplyPrintSettings(_state.PreviewDocument)
                _renderArea = New S1PrintPreviewControl.S1RenderArea(_state.PreviewDocument)

                _renderSource = New S1PrintPreviewControl.S1RenderSourceCode(_renderArea, _state.PreviewDocument)
                _renderSource.MarkupProcessing = False

                _renderSource.Trace = CodeExtractor.Provider.TraceEnabled
                Call PrepareRenderAreas(_state.PreviewDocument, _previewControl, _renderArea, _renderSource)

                Call ApplyHeaderFooter(_renderArea, CodeExtractor.BuildReportFooter(), CodeExtractor.BuildReportHeader(), 0, False, True)

                'Get the number of pieces of the current class
                countLines = CType(oClass, CodeElement).EndPoint.Line - CType(oClass, CodeElement).StartPoint.Line

                GetSessionState().BeginProgress(CodeExtractor.LogLevel.Info, countLines, c.Name)
                ' The language only needs to be set before PrintElement runs. Here it is set after
                ' progress has started.
                CodeExtractor.ProjectKindName = CodeExtractor.GetItemLanguage(c)

                Call PrintElement(CType(oClass, CodeElement), numberPieces, False)

                _renderSource.Flush()

                Call AddWatermark(_state.PreviewDocument)
                Call BuildStyledTable(_state.PreviewDocument)

                _state.PreviewDocument.Body.Children.Add(_renderArea)

                GetSessionState().SetStatus(CodeTreeForm.ReadCachedText(4, 1926742473, "ÿ"c))

                ' The document is added only once its body is complete, with a status message on
                ' each side of the call.
                Call GetMultiDocument().AddDocument(_state.PreviewDocument)

                GetSessionState().SetStatus(ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4))
                GetSessionState().EndProgress(CodeExtractor.LogLevel.Info)
            End If
        Catch ex As Exception
            CodeExtractor.ShowError(ex, title)
        End Try
        Return False
    End Function

#End Region

End Class
End Namespace

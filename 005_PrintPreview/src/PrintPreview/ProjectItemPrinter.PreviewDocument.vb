' Builds the print preview output for the host IDE's solution as one part of the
' ProjectItemPrinter class. BuildPreviewDocument walks the solution's projects and does four
' things for each one: it points the shared CodeExtractor state at that project, creates a fresh
' S1PrintDocument, has a PageBuilder fill it, and appends it to the multi-document.
' ProcessProjects and ProcessProjectItems first gather projects or items into name-keyed
' SortedLists, then print them in name order. The shared CodeExtractor.IsCancelled flag is polled
' after each step so a cancellation can end a pass early. BuildStyledTable and AddWatermark
' decorate a given document with a page overlay table and a watermark image.
Option Compare Text
Imports EnvDTE
Imports C1.C1Preview
Imports VSNETcodePrint2010

Namespace PrintPreview
    Partial Friend NotInheritable Class ProjectItemPrinter
        Implements IDisposable

#Region " private methods "

        ''' <summary>
        ''' Prints one ProjectItems collection in name order, for example items "b.vb" and "a.vb"
        ''' print as a.vb then b.vb. A Nothing collection returns at once. If oPrj is Nothing, no
        ''' items are collected and nothing is printed. Two items with the same name make
        ''' SortedList.Add throw an ArgumentException, which this method does not catch.
        ''' </summary>
        Private Sub ProcessProjectItems(ByVal oPrj As Project, ByVal oProjItms As ProjectItems)
            Dim oPrjItm As Object, I As Integer
            Dim oProjItmsSrtd As SortedList

            If oProjItms Is Nothing Then Exit Sub

            oProjItmsSrtd = New SortedList

            ' The EnvDTE collection is indexed from 1, so the loop runs 1 to Count.
            For I = 1 To oProjItms.Count
                oPrjItm = oProjItms.Item(I)

                If Not oPrj Is Nothing Then
                    oProjItmsSrtd.Add(CType(oPrjItm, _
                    EnvDTE.ProjectItem).Name, CType(oPrjItm, EnvDTE.ProjectItem))
                End If

                ' Stops the whole pass as soon as IsCancelled is set, even partway through
                ' collecting.
                If CodeExtractor.IsCancelled Then Exit Sub
            Next

            ' SortedList.GetByIndex is zero-based and returns values in ascending key order.
            For I = 0 To oProjItmsSrtd.Count - 1
                oPrjItm = CType(oProjItmsSrtd.GetByIndex(I), EnvDTE.ProjectItem)

                ' Only items whose own Collection is this same oProjItms are printed. ActiveItem
                ' is set first so the shared state names the item while PrintProjectItem runs.
                If CType(oPrjItm, EnvDTE.ProjectItem).Collection Is oProjItms Then
                    CodeExtractor.ActiveItem = CType(oPrjItm, EnvDTE.ProjectItem)
                    PrintProjectItem(CType(oPrjItm, EnvDTE.ProjectItem))
                End If

                If CodeExtractor.IsCancelled Then Exit Sub
            Next
        End Sub

        ''' <summary>
        ''' Prints every Project in the collection sorted by name. Entries that are not Project
        ''' objects are skipped. Any exception ends the whole pass and is reported through ShowError
        ''' with sProc.
        ''' </summary>
        Private Sub ProcessProjects(ByVal oPrjs As Projects)
            Dim sProc As String = ResourceLookup.GetString(Nothing, Nothing, 1348464051, 7)
            Try
                Dim oProjsSortedByMembername As SortedList
                Dim oPrj As Object, I As Integer

                CodeExtractor.Logger.Trace(TokenParser.DecodeCachedString(7, 667825042, Nothing), _
                    PreviewPresenter.LookupString(1270820866, 5, ChrW(&H82)), _
                    ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2))

                oProjsSortedByMembername = New SortedList

                ' Cancelling during this collecting loop exits the Try before anything is printed.
                For I = 1 To oPrjs.Count
                    oPrj = oPrjs.Item(I)

                    If TypeOf oPrj Is Project Then
                        oProjsSortedByMembername.Add(CType(oPrj, _
                        EnvDTE.Project).Name, CType(oPrj, EnvDTE.Project))
                    End If

                    If CodeExtractor.IsCancelled Then Exit Try
                Next

                For I = 0 To oProjsSortedByMembername.Count - 1
                    oPrj = CType(oProjsSortedByMembername.GetByIndex(I), EnvDTE.Project)

                    Me.PrintProject(CType(oPrj, EnvDTE.Project))

                    ' With IsCancelled set, stop unless IsRunning; if running, clear the flag and go
                    ' on with the next project.
                    If CodeExtractor.IsCancelled Then
                        If Not CodeExtractor.IsRunning Then Exit Try
                        CodeExtractor.IsCancelled = False
                    End If
                Next

            Catch ex As System.Exception
                ' Projects after the failing one are not printed.
                CodeExtractor.ShowError(ex, sProc)
            End Try
        End Sub

        ''' <summary>
        ''' Produces one preview document per solution project and appends each to the
        ''' multi-document. Exceptions stop the loop and are reported through ShowError, and
        ''' documents added before the failure stay in the multi-document.
        ''' </summary>
        Private Sub BuildPreviewDocument()
            Dim sProc As String = ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4)
            Dim oPrj As Project
            Dim oPageBuilder As PageBuilder

            Try
                CodeExtractor.Logger.Trace(TokenParser.DecodeCachedString(5, 667825040, Nothing), _
                    TokenParser.DecodeCachedString(8, 667825758, Nothing), _
                    ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4))

                oPageBuilder = New PageBuilder
                ' Runs once, before any project page is built.
                BuildTreeNodes()

                For Each oPrj In CodeExtractor.HostInstance.Solution.Projects
                    ' ActiveProject and ActiveSolution are set before BuildPage so that shared
                    ' state describes the project being built.
                    CodeExtractor.ActiveProject = oPrj
                    CodeExtractor.ActiveSolution = oPrj.DTE.Solution

                    oPageBuilder = New PageBuilder
                    ' A new document is made for each project and stored in
                    ' _state.PreviewDocument, so ApplyPrintSettings and BuildPage both work on it.
                    _state.PreviewDocument = New S1PrintPreviewControl.S1PrintDocument(CodeExtractor.Provider.DocumentOwner)

                    Me.ApplyPrintSettings(_state.PreviewDocument)
                    oPageBuilder.BuildPage(oPrj, _state.PreviewDocument)

                    ' Adding it to the multi-document keeps each project's document after the
                    ' field is replaced on the next pass.
                    GetMultiDocument().Items.Add(_state.PreviewDocument)

                    oPageBuilder = Nothing
                    ' Cancellation is checked only after the add, so the project just built is
                    ' kept.
                    If CodeExtractor.IsCancelled Then Exit For
                Next

            Catch ex As System.Exception
                CodeExtractor.ShowError(ex, sProc)
            End Try
        End Sub

#End Region

        ''' <summary>
        ''' Builds a styled one-column table (a title row, a text row and a heading row) and sets it
        ''' as the document's page overlay, but only when GetReserved returns True. Exceptions are
        ''' swallowed, so a failure leaves the overlay unchanged.
        ''' </summary>
        Private Sub BuildStyledTable(ByVal c As S1PrintPreviewControl.S1PrintDocument)
            Dim t As RenderTable
            Dim stlHead1 As Style
            Dim stlHead2 As Style
            Dim stl As Style
            Dim ra As New RenderArea

            CodeExtractor.Logger.Trace(TokenParser.DecodeCachedString(3, 667825046, Nothing), _
                StringDecryptor.LookupString(6, GetType(AboutDialog), 272578501), _
                ResourceLookup.GetString(Nothing, Nothing, 1348464050, 6))

            Try
                If PreviewPresenter.GetReserved(c, "Ľ"c, "ć"c) Then
                    t = New RenderTable

                    ' Three new styles are created in the document's style collection: one for the
                    ' title row, one for the heading row and one for body text.
                    stlHead1 = c.Style.Children.Add()
                    stlHead2 = c.Style.Children.Add()
                    stl = c.Style.Children.Add()

                    stlHead1.BackColor = TraceLogger2.GetNamedColor(742, 707)
                    stlHead1.Font = New System.Drawing.Font(PreviewPresenter.LookupString(1270820882, 4, "x"c), 28)
                    stlHead1.ForeColor = Color.Blue

                    stlHead2.BackColor = TraceLogger2.GetNamedColor(392, 429)
                    stlHead2.Font = New System.Drawing.Font("tr", 10)
                    stlHead2.ForeColor = Color.Blue

                    stl.BackColor = TraceLogger2.GetNamedColor(293, 256)
                    stl.Font = New System.Drawing.Font("tr", 9)
                    stl.ForeColor = TraceLogger2.GetNamedColor(663, 689)

                    ColorEventArgs.SetRenderPosition(t, New Unit(ResourceLookup.GetString(Nothing, Nothing, 1348464244, 5)), 447, "ƌ"c)
                    t.Width = New Unit(TokenParser.DecodeCachedString(5, 667825723, Nothing))

                    ' Rows 0, 2 and 3 receive text, and row 1 gets no render object.
                    t.Cells(0, 0).RenderObject = New RenderText("Print Preview Document (Draft)", stlHead1)
                    t.Cells(2, 0).RenderObject = New RenderText(CodeExtractor.RebuildText(StringDecryptor.LookupString(0, GetType(PagePreviewRenderer), 272578543)), stl)
                    t.Cells(3, 0).RenderObject = New RenderText(OutlinePrinter.DecodeString(1, Nothing, 2027932057), stlHead2)

                    ' The single column is fixed at 16cm.
                    t.Cols(0).Width = "16cm"

                    t.Style.FlowAlign = CType(2, FlowAlignEnum)
                    t.Style.Padding.All = 0
                    t.Style.Spacing.All = 0
                    t.Style.TextAlignHorz = CType(1, AlignHorzEnum)
                    ' All table borders are drawn as dark gray lines.
                    t.Style.Borders.All = New LineDef(New Unit(1, CType(5, UnitTypeEnum)), Color.DarkGray)

                    ' The table is wrapped in a RenderArea because that area is what gets assigned
                    ' to PageLayout.Overlay.
                    ra.Children.Add(t)

                    c.PageLayout.Overlay = ra
                End If

            Catch ex As System.Exception
            End Try
        End Sub

        ''' <summary>
        ''' Adds the configured watermark image as the document's page watermark. It does this only
        ''' when the watermark is enabled, the trimmed ImageFile differs from the looked-up string,
        ''' and the extractor is not in Export state. Option Compare Text makes that string test
        ''' case-insensitive. Errors are reported through ShowError.
        ''' </summary>
        Private Sub AddWatermark(ByVal c As S1PrintPreviewControl.S1PrintDocument)
            Dim ri As RenderImage
            Dim ra As RenderArea
            Dim sProc As String = ResourceLookup.GetString(Nothing, Nothing, 1348464049, 5)

            Try
                CodeExtractor.Logger.Trace(TokenParser.DecodeCachedString(3, 667825046, Nothing), _
                    StringDecryptor.LookupString(2, GetType(TokenParser.ParseState), 272578548), _
                    ResourceLookup.GetString(Nothing, Nothing, 1348464055, 3))

                If CodeExtractor.Provider.Watermark.Enabled And Not Trim(CodeExtractor.Provider.Watermark.ImageFile) = ResourceLookup.GetString(Nothing, Nothing, 1348464055, 3) Then

                    If Not CodeExtractor.State = CodeExtractor.ItemState.Export Then

                        With c
                            ra = New RenderArea
                            ri = New RenderImage

                            ra.Width = New Unit(Tokenizer.ReadTableString(11, 8850447, Nothing, 0))
                            ra.Height = New Unit(Tokenizer.ReadTableString(27, 8850443, Nothing, 4))

                            ' The image is loaded into the document dictionary only if no entry
                            ' with that name exists yet, so repeated calls on one document do not
                            ' add it twice.
                            If .Dictionary.IndexOfName(PreviewPresenter.LookupString(1270820913, 4, ChrW(&H96))) < 0 Then
                                SettingsAccess.AddImageToDocument(c, PreviewPresenter.LookupString(1270820913, 4, "*"c), CodeExtractor.Provider.Watermark.ImageFile, "©"c, 175)
                            End If

                            ' The RenderImage points at the dictionary image by name rather than
                            ' holding the image itself.
                            ri.ImageName = Tokenizer.ReadTableString(27, 8850455, Nothing, 3)

                            ri.Style.FlowAlign = CType(2, FlowAlignEnum)
                            ri.Y = ResourceLookup.GetString(Nothing, Nothing, 1348464234, 5)

                            ra.Children.Add(ri)

                            ' Assigning the area as PageLayout.Watermark replaces any watermark
                            ' area set earlier on this document.
                            .PageLayout.Watermark = ra
                        End With

                    End If
                End If

            Catch ex As System.Exception
                CodeExtractor.ShowError(ex, sProc)
            End Try
        End Sub

    End Class
End Namespace

' Wraps the PrintPreviewTool2 preview control as a reusable preview component that shows a
' document, prints it, exports it to PDF, RTF or HTML, and draws a green marker beside the item
' picked in the outline view. The constructor runs InitializeComponent, then Initialise, which
' sets up the pane, hooks its Paint event and finds the outline view to hook its AfterSelect.
' ShowDocument loads a document and points the toolbar Print and Save buttons at Print_Clicked and
' Save_Clicked. Busy and long-operation events from the document and the PDF and RTF exporters are
' raised again from this control. A selection in the outline stores tree1selected and repaints the
' pane, and PreviewPane_Paint draws the marker from that field.
Imports System.ComponentModel
Imports App.Rendering

Namespace S1PrintPreviewControl
    Partial Public Class S1PrintPreviewControl
        Private WithEvents _dxExporter As C1.C1Preview.Export.C1dxExporter
        ''' <summary>
        ''' Declared WithEvents so that Exporter_LongOperation follows whatever exporter is assigned
        ''' here; Save replaces it with a new PDF exporter on each PDF export.
        ''' </summary>
        Private WithEvents _exporter As C1.C1Preview.Export.PdfExporter
        ''' <summary>
        ''' Like _exporter, reassigned on each RTF export so RtfExporter_LongOperation handles the
        ''' current exporter's events.
        ''' </summary>
        Private WithEvents _rtfExporter As C1.C1Preview.Export.RtfExporter
        ''' <summary>
        ''' Set by ShowDocument through TryCast, so it is Nothing when the shown document is not an
        ''' S1MultiDocument, and no busy or long-operation events are then forwarded.
        ''' </summary>
        Private WithEvents _document As S1MultiDocument
        ''' <summary>
        ''' Used as the initial file name in Save's dialog; it stays Nothing until the
        ''' ExportFileName property is set.
        ''' </summary>
        Private _ExportFileName As String
        ''' <summary>
        ''' Render object chosen in the outline view; while it is Nothing, PreviewPane_Paint draws
        ''' no marker.
        ''' </summary>
        Private tree1selected As C1.C1Preview.RenderObject = Nothing
        Private _borderPen As Pen = Nothing

        Public Event BusyStateChanged(ByVal sender As Object, ByVal e As EventArgs)
        ''' <summary>
        ''' Raised with the original sender by the document, PDF and RTF long-operation handlers, so
        ''' listeners see which object is busy.
        ''' </summary>
        Public Event LongOperation(ByVal sender As Object, ByVal e As C1.C1Preview.LongOperationEventArgs)

        ''' <summary>
        ''' A shared constructor runs once, before the first instance is created, so the resolver is
        ''' registered before any preview is built.
        ''' </summary>
        Shared Sub New()
            S1RenderGrid.RegisterResourceResolver()
        End Sub

        ''' <summary>
        ''' Initialise uses PrintPreviewTool2, so it has to run after InitializeComponent has
        ''' created the child controls.
        ''' </summary>
        Public Sub New()
            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call.
            Call Initialise()
        End Sub

        Private Sub Document_BusyStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _document.BusyStateChanged
            RaiseEvent BusyStateChanged(sender, e)
        End Sub

        <Description("An event raised to indicate long PDF exporting operation.")> _
        Private Sub Exporter_LongOperation(ByVal sender As Object, ByVal e As C1.C1Preview.LongOperationEventArgs) Handles _exporter.LongOperation
            ' The wait cursor set here is put back to Default by Save, after DoExport returns or
            ' when an exception is caught; Application.DoEvents lets pending window messages such
            ' as repaints run during the export.
            Me.PrintPreviewTool2.PreviewPane.Cursor = Cursors.WaitCursor
            RaiseEvent LongOperation(sender, e)
            Application.DoEvents()
        End Sub

        <Description("An event raised to indicate long RTF exporting operation.")> _
        Private Sub RtfExporter_LongOperation(ByVal sender As Object, ByVal e As C1.C1Preview.LongOperationEventArgs) Handles _rtfExporter.LongOperation
            ' Same steps as the PDF handler, for RTF exports.
            Me.PrintPreviewTool2.PreviewPane.Cursor = Cursors.WaitCursor
            RaiseEvent LongOperation(sender, e)
            Application.DoEvents()
        End Sub

        <Description("Toolbar Print button click handler.")> _
        Public Sub Print_Clicked(ByVal sender As Object, ByVal e As EventArgs)
            ' Opens the print dialog, with the printer name obtained from DecodeString as the
            ' preset.
            Call Print(True, S1RenderArea.DecodeString(1481736269, 7L, 0))
        End Sub

        <Description("Toolbar Save button click handler.")> _
        Public Sub Save_Clicked(ByVal sender As Object, ByVal e As EventArgs)
            Call Save(S1RenderArea.DecodeString(1481736269, 14L, 0))
        End Sub

        <Description("Prints the dpocument in the preview.")> _
        Public Sub Print(ByVal ShowPrintSetupDialog As Boolean, ByVal PrinterName As String)
            ' Any exception while printing is caught and dropped, so callers get no error and
            ' nothing is printed.
            Try
                ' CType raises InvalidCastException when the shown document is not an
                ' S1MultiDocument; the outer Catch absorbs it.
                Dim PrintDocument As S1MultiDocument = CType(PrintPreviewTool2.Document, S1MultiDocument)
                Dim printerSettings As New System.Drawing.Printing.PrinterSettings()
                ' Mono throws here for a printer that is not installed, where .NET leaves IsValid False.
                Try
                    printerSettings.PrinterName = PrinterName
                Catch ex As NullReferenceException
                End Try
                ' IsValid is False when PrinterName does not match an installed printer; the user
                ' is then asked whether to print anyway.
                If printerSettings.IsValid Then
                    If ShowPrintSetupDialog Then
                        PrintDocument.PrintDialog(printerSettings, Nothing, True)
                    Else
                        PrintDocument.Print(printerSettings, True)
                    End If
                Else
                    ' On No the method returns without printing; on Yes printing goes on without
                    ' the named printer's settings.
                    If MsgBox(S1RenderArea.DecodeString(1481738450, 11L, 5) & PrinterName, MsgBoxStyle.YesNo + MsgBoxStyle.MsgBoxSetForeground) = MsgBoxResult.Yes Then
                        ' With the flag forced to True, this path always opens the print dialog,
                        ' passing Nothing instead of preset settings.
                        ShowPrintSetupDialog = True
                        If ShowPrintSetupDialog Then
                            PrintDocument.PrintDialog(Nothing, Nothing, True)
                        Else
                            PrintDocument.Print(Nothing, True)
                        End If
                    End If
                End If
            Catch ex As Exception
            Finally
            End Try
        End Sub

        <Description("Save the document in the preview to a foprmat selected by the user.")> _
        Public Sub Save(ByVal Name As String)
            ' Becomes True only for a PDF export of a document whose Reserved flag is set; the PDF
            ' is then restricted.
            Dim Err As Boolean = False
            Try
                BasPrintPreviewMain.stateHelper.Configure(S1RenderArea.DecodeString(1481738440, 4L, 7), S1RenderArea.DecodeString(1481738413, 14L, 5), S1RenderArea.DecodeString(1481736265, 0L, 4))

                Dim saveFile As New SaveFileDialog()
                ' The second variable is cleared after setup; saveFile still refers to the same
                ' dialog and is used for ShowDialog, FileName and FilterIndex.
                Dim saveFileDialog As SaveFileDialog = saveFile

                ' The dialog starts in the user's Personal folder, with a decoded suffix appended.
                saveFileDialog.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal) & S1RenderArea.DecodeString(1481736267, 10L, 6)
                saveFileDialog.FileName = _ExportFileName
                saveFileDialog.Filter = "PDF|*.pdf|RTF File|*.rtf|HTML|*.htm"
                saveFileDialog.Title = S1RenderArea.DecodeString(1481738592, 12L, 2)
                saveFileDialog = Nothing

                Dim pagesExporter As C1.C1Preview.Export.PagesExporter
                Dim rtfExporter As C1.C1Preview.Export.RtfExporter

                ' If the user clicks the OK button then set up the export options
                If saveFile.ShowDialog() = DialogResult.OK Then
                    ' If the dialog is cancelled, this block is skipped and the cursor never
                    ' changes.
                    Me.PrintPreviewTool2.PreviewPane.Cursor = Cursors.WaitCursor

                    ' FilterIndex is 1-based and follows the order of the entries in Filter: 1 is
                    ' PDF, 2 is RTF, 3 is HTML.
                    Select Case saveFile.FilterIndex
                        Case 1
                            ' Creating PDF Exporter
                            _exporter = CType(C1.C1Preview.Export.ExportProviders.PdfExportProvider.NewExporter(), C1.C1Preview.Export.PdfExporter)
                            pagesExporter = _exporter
                            pagesExporter.Document = PrintPreviewTool2.Document
                            ' These helper calls apply exporter options in this order, before the
                            ' page range and security settings below are set.
                            AppHelpers.SetExporterOptions(Of C1.C1Preview.Export.Exporter)(pagesExporter, True, 394, 469)
                            My.MyApplication.ApplyPdfExportOptions(Of C1.C1Preview.Export.PdfExporter)(CType(pagesExporter, C1.C1Preview.Export.PdfExporter), True, ChrW(783), 867)
                            AppHelpers.SetExporterOptions(Of C1.C1Preview.Export.Exporter)(pagesExporter, False, 766, 670)
                            My.MyApplication.ApplyPdfExportOptions(Of C1.C1Preview.Export.PdfExporter)(CType(pagesExporter, C1.C1Preview.Export.PdfExporter), True, ChrW(734), 691)
                            ' The range starts at page 1 and ends at the preview's page count, so
                            ' the whole document is exported; with 12 pages it is 1 to 12.
                            pagesExporter.Range = New C1.C1Preview.OutputRange(1, S1RenderSourceCode.GetPages(PrintPreviewTool2.PreviewPane, 364, 370).Count)

                            ' Reserved is checked for both document types; a document of any other
                            ' type leaves Err False and gets the unrestricted settings.
                            If TypeOf PrintPreviewTool2.Document Is S1MultiDocument Then
                                If CType(PrintPreviewTool2.Document, S1MultiDocument).Reserved Then
                                    Err = True
                                End If
                            ElseIf TypeOf PrintPreviewTool2.Document Is S1PrintDocument Then
                                If CType(PrintPreviewTool2.Document, S1PrintDocument).Reserved Then
                                    Err = True
                                End If
                            End If

                            ' A restricted PDF blocks copying, editing and printing and gets an
                            ' owner password, which is produced by DecodeText from a decoded
                            ' string.
                            If Err Then
                                CType(pagesExporter, C1.C1Preview.Export.PdfExporter).Security.AllowCopyContent = False
                                CType(pagesExporter, C1.C1Preview.Export.PdfExporter).Security.AllowEditContent = False
                                CType(pagesExporter, C1.C1Preview.Export.PdfExporter).Security.AllowPrint = False
                                CType(pagesExporter, C1.C1Preview.Export.PdfExporter).Security.OwnerPassword = BasPrintPreviewMain.DecodeText(S1RenderArea.DecodeString(1481738540, 7L, 0))
                            Else
                                CType(pagesExporter, C1.C1Preview.Export.PdfExporter).Security.AllowCopyContent = True
                                CType(pagesExporter, C1.C1Preview.Export.PdfExporter).Security.AllowEditContent = True
                                CType(pagesExporter, C1.C1Preview.Export.PdfExporter).Security.AllowPrint = True
                            End If

                            ' Only the local reference is cleared; _exporter still holds the
                            ' exporter passed to DoExport.
                            pagesExporter = Nothing
                            'Process the Document
                            C1.C1Preview.Forms.ProgressForm.DoExport(_exporter, saveFile.FileName)
                        Case 2
                            ' Creating RTF Exporter
                            _rtfExporter = CType(C1.C1Preview.Export.ExportProviders.RtfExportProvider.NewExporter(), C1.C1Preview.Export.RtfExporter)
                            rtfExporter = _rtfExporter
                            rtfExporter.Document = PrintPreviewTool2.Document
                            ' The exporter's options dialog is shown, and the output is a
                            ' paginated, fixed-position RTF file rather than an Open XML document.
                            rtfExporter.ShowOptions = True
                            rtfExporter.Paginated = True
                            rtfExporter.UseDrawingCanvas = True
                            rtfExporter.Preview = False
                            rtfExporter.FixedPositioning = True
                            rtfExporter.OpenXmlDocument = False

                            rtfExporter = Nothing
                            'Process the Document
                            C1.C1Preview.Forms.ProgressForm.DoExport(_rtfExporter, saveFile.FileName)
                        Case 3
                            ' Creating HTML Exporter
                            pagesExporter = CType(C1.C1Preview.Export.ExportProviders.HtmlExportProvider.NewExporter(), C1.C1Preview.Export.HtmlExporter)
                            pagesExporter.Document = PrintPreviewTool2.Document
                            C1.C1Preview.Forms.ProgressForm.DoExport(pagesExporter, saveFile.FileName)
                    End Select

                    Me.PrintPreviewTool2.PreviewPane.Cursor = Cursors.Default
                End If
            Catch ex As Exception
                Me.PrintPreviewTool2.PreviewPane.Cursor = Cursors.Default
                MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            End Try
        End Sub

        ''' <summary>
        ''' The controls are removed by index, so order matters: after this call the former index 1
        ''' moves to 0, and HideOutlineTab would then remove the control that was at index 2, or
        ''' throw ArgumentOutOfRangeException if only two were left.
        ''' </summary>
        Public Sub HideOPagesTab()
            PrintPreviewTool2.PreviewNavigationPanel.Controls.RemoveAt(0)
        End Sub

        Public Sub HideOutlineTab()
            PrintPreviewTool2.PreviewNavigationPanel.Controls.RemoveAt(1)
        End Sub

        <Description("Initialise the printer.")> _
        Public Sub Initialise()
            ' ProcName is passed to ShowError as context if setup fails.
            Dim ProcName As String = S1RenderArea.DecodeString(1481736267, 12L, 6)
            Try
                BasPrintPreviewMain.stateHelper.Configure(S1RenderArea.DecodeString(1481738446, 4L, 1), S1RenderArea.DecodeString(1481738558, 12L, 2), S1RenderArea.DecodeString(1481736270, 11L, 3))
                ' The graphics object is kept in a shared field for use elsewhere;
                ' GraphicsUnit.Document measures in 1/300 inch.
                BasPrintPreviewMain.PreviewGraphics = PrintPreviewTool2.CreateGraphics()
                BasPrintPreviewMain.PreviewGraphics.PageUnit = GraphicsUnit.Document

                With PrintPreviewTool2
                    .NavigationPanelVisible = True
                    .PreviewPane.ZoomMode = CType(3, C1.Win.C1Preview.ZoomModeEnum)
                    .PreviewPane.MouseMode = CType(1, C1.Win.C1Preview.MouseModeEnum)
                    S1MultiDocument.SetCompatibilityOption(My.MyApplication.GetCompatibilityOptions(.PreviewPane, 243, 232), True, 851, 890)
                    ' Initialise is called once from the constructor; calling it again would add a
                    ' second Paint handler and draw the marker twice.
                    AddHandler .PreviewPane.Paint, AddressOf PreviewPane_Paint
                End With

                ' FindControl searches the preview's nested controls, because the outline view is
                ' not a direct child.
                Dim outlineView As C1.Win.C1Preview.C1PreviewOutlineView = CType(FindControl(PrintPreviewTool2, GetType(C1.Win.C1Preview.C1PreviewOutlineView)), C1.Win.C1Preview.C1PreviewOutlineView)
                ' TypeOf returns False for Nothing, so this check also covers a preview without an
                ' outline view.
                If TypeOf outlineView Is C1.Win.C1Preview.C1PreviewOutlineView Then
                    AddHandler outlineView.AfterSelect, AddressOf OutlineView_AfterSelect
                End If
            Catch ex As Exception
                ' After an error the control stays partly set up, for example with Paint hooked
                ' but no outline handler.
                BasPrintPreviewMain.ShowError(ex, ProcName)
            End Try
        End Sub

        Private Sub OutlineView_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs)
            ' CType raises InvalidCastException when the node's Tag holds any other type; a Tag of
            ' Nothing gives Nothing and is skipped.
            Dim node As C1.C1Preview.OutlineNode = CType(e.Node.Tag, C1.C1Preview.OutlineNode)
            If node IsNot Nothing Then
                Dim renderObj As C1.C1Preview.RenderObject = CType(node.Location, C1.C1Preview.RenderObject)
                If TypeOf renderObj Is C1.C1Preview.RenderObject Then
                    ' Only nodes whose location is a render object move the marker; other
                    ' selections leave the previous marker in place.
                    SelectRenderObject(renderObj)
                End If
            End If
        End Sub

        Private Sub SelectRenderObject(ByVal renderObj As C1.C1Preview.RenderObject)
            tree1selected = renderObj
            ' Invalidate queues a repaint, so PreviewPane_Paint draws the marker at the new
            ' position.
            PrintPreviewTool2.PreviewPane.Invalidate()
        End Sub

        ''' <summary>
        ''' Depth-first, pre-order search that returns the first control whose type is controlType
        ''' or derives from it, or Nothing if none is found.
        ''' </summary>
        Private Function FindControl(ByVal parent As Control, ByVal controlType As Type) As Control
            For Each child As Control In parent.Controls
                If controlType.IsAssignableFrom(child.GetType()) Then
                    Return child
                End If
                Dim found As Control = FindControl(child, controlType)
                If found IsNot Nothing Then
                    Return found
                End If
            Next
            Return Nothing
        End Function

        <Description("An event raised to indicate long printing operation.")> _
        Private Sub Document_LongOperation(ByVal sender As Object, ByVal e As C1.C1Preview.LongOperationEventArgs) Handles _document.LongOperation
            ' Long printing operations are forwarded with the original sender and let the UI
            ' process pending messages.
            RaiseEvent LongOperation(sender, e)
            Application.DoEvents()
        End Sub

        <Description("Flushes the contents of the current line and generates the document.")> _
        Public Sub ShowDocument(ByVal doc As Object)
            ' The handlers are removed before they are added, so however many calls one click runs
            ' Print or Save once.
            PrintPreviewTool2.Document = doc
            ' Reassigning the WithEvents field detaches the previous document's handlers; a
            ' document that is not an S1MultiDocument leaves nothing attached.
            _document = TryCast(doc, S1MultiDocument)
            ' The handlers are added only after removal, so that repeated calls never leave them
            ' attached twice.
            RemoveHandler PrintPreviewTool2.ToolBars.File.Print.Click, AddressOf Print_Clicked
            RemoveHandler PrintPreviewTool2.ToolBars.File.Save.Click, AddressOf Save_Clicked
            AddHandler PrintPreviewTool2.ToolBars.File.Print.Click, AddressOf Print_Clicked
            AddHandler PrintPreviewTool2.ToolBars.File.Save.Click, AddressOf Save_Clicked
            PrintPreviewTool2.ToolBars.File.Print.Tag = Nothing
            PrintPreviewTool2.ToolBars.File.Save.Tag = Nothing
        End Sub

        Public Property ZoomFactor() As Double
            Get
                Return PrintPreviewTool2.PreviewPane.ZoomFactor
            End Get
            Set(ByVal value As Double)
                PrintPreviewTool2.PreviewPane.ZoomFactor = value
            End Set
        End Property

        Public WriteOnly Property ShowPrintableArea() As Boolean
            Set(ByVal value As Boolean)
                PrintPreviewTool2.PreviewPane.ShowPrintableArea = value
            End Set
        End Property

        Public Property ZoomMode() As C1.Win.C1Preview.ZoomModeEnum
            Get
                Return PrintPreviewTool2.PreviewPane.ZoomMode
            End Get
            Set(ByVal value As C1.Win.C1Preview.ZoomModeEnum)
                PrintPreviewTool2.PreviewPane.ZoomMode = value
            End Set
        End Property

        Public Property AvailablePreviewActions() As C1.Win.C1Preview.C1PreviewActionFlags
            Get
                Return PrintPreviewTool2.AvailablePreviewActions
            End Get
            Set(ByVal value As C1.Win.C1Preview.C1PreviewActionFlags)
                PrintPreviewTool2.AvailablePreviewActions = value
            End Set
        End Property

        Public Property PrintDocument() As S1MultiDocument
            Get
                ' CType throws when the shown document is not an S1MultiDocument.
                Return CType(PrintPreviewTool2.Document, S1MultiDocument)
            End Get
            Set(ByVal value As S1MultiDocument)
                PrintPreviewTool2.Document = value
            End Set
        End Property

        Public ReadOnly Property Images() As System.Windows.Forms.ImageList.ImageCollection
            Get
                Return ImageList1.Images
            End Get
        End Property

        Public Property NavigationPanelVisible() As Boolean
            Get
                Return PrintPreviewTool2.NavigationPanelVisible
            End Get
            Set(ByVal Value As Boolean)
                PrintPreviewTool2.NavigationPanelVisible = Value
            End Set
        End Property

        Public Property ExportFileName() As String
            Get
                Return _ExportFileName
            End Get
            Set(ByVal value As String)
                _ExportFileName = value
            End Set
        End Property

        <Description("Returns PrintDocument object.")> _
        Public Property Document() As S1MultiDocument
            Get
                ' Same getter and setter as PrintDocument; both names read and write the preview's
                ' document.
                Return CType(PrintPreviewTool2.Document, S1MultiDocument)
            End Get
            Set(ByVal value As S1MultiDocument)
                PrintPreviewTool2.Document = value
            End Set
        End Property

        <DefaultValue(True), _
         Description("Show or hide the navigation panel "), _
         Browsable(False)> _
        Public Property ShowNavigationPanel() As Boolean
            Get
                Return Me.PrintPreviewTool2.NavigationPanelVisible
            End Get
            Set(ByVal value As Boolean)
                PrintPreviewTool2.NavigationPanelVisible = value
            End Set
        End Property

        Public WriteOnly Property ShowSave() As Boolean
            Set(ByVal value As Boolean)
                ' Only hides the button; Save can still be called from code.
                PrintPreviewTool2.ToolBars.File.Save.Visible = value
            End Set
        End Property

        <Description("Returns or set if Top ToolStrip Panel is visble.")> _
        Public Property ShowToolBars() As Boolean
            Get
                Return PrintPreviewTool2.TopToolStripPanelVisible
            End Get
            Set(ByVal value As Boolean)
                PrintPreviewTool2.TopToolStripPanelVisible = value
            End Set
        End Property

        <Description("Returns true if Top ToolStrip Panel is visble.")> _
        Public ReadOnly Property ToolBars() As C1.Win.C1Preview.C1PrintPreviewControl.PreviewToolBars
            Get
                Return PrintPreviewTool2.ToolBars
            End Get
        End Property

        ''' <summary>
        ''' Draws a green right-pointing triangle beside the selected render object, using its first
        ''' fragment for position and page.
        ''' </summary>
        Private Sub PreviewPane_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
            If tree1selected IsNot Nothing Then
                ' An object that spans several pages is marked only on the page of its first
                ' fragment.
                Dim rf As C1.C1Preview.RenderFragment = tree1selected.Fragments(0)
                ' A second fragment is fetched through late-bound member calls on the document;
                ' its bounds give the marker's left edge and its size.
                Dim ZoomedOutRenderFragment As C1.C1Preview.RenderFragment = CType(CallByName(CallByName(PrintPreviewTool2.Document, S1RenderArea.DecodeString(1481738546, 13L, 1), CallType.Get), S1RenderArea.DecodeString(1481738696, 1L, 8), CallType.Get, 0), C1.C1Preview.RenderFragment)
                Dim pane As C1.Win.C1Preview.C1PreviewPane = PrintPreviewTool2.PreviewPane
                Dim rfBounds As C1.C1Preview.RectangleD = ErrorReporter.GetFragmentBounds(rf, ChrW(736), 755)
                Dim zoomedOutBounds As C1.C1Preview.RectangleD = ErrorReporter.GetFragmentBounds(ZoomedOutRenderFragment, ChrW(305), 290)
                ' Both fragment bounds are converted with the pane's DPI and then mapped to client
                ' coordinates on the page of the selected fragment.
                Dim RealTotalRect As C1.C1Preview.RectangleD = S1RenderSourceCode.ConvertRect(tree1selected.Document, rfBounds, CType(5, C1.C1Preview.UnitTypeEnum), TraceLogger.GetDpi(pane, 237, 223), TraceLogger.GetDpi(pane, 950, 901), 944, 985)
                Dim ZoomedOutRect As C1.C1Preview.RectangleD = S1RenderSourceCode.ConvertRect(ResourceAccess.GetFragmentDocument(ZoomedOutRenderFragment, 779, 787), zoomedOutBounds, CType(5, C1.C1Preview.UnitTypeEnum), TraceLogger.GetDpi(pane, 159, 173), TraceLogger.GetDpi(pane, 169, 154), 140, 229)
                Dim ActualCurrentRect As RectangleF = pane.DocumentToClient(S1RenderSourceCode.GetPageIndex(rf, 105, 101), TraceLogger.ToRectangleF(RealTotalRect, 373, 332))
                Dim ZoomedOutCurrentRect As RectangleF = pane.DocumentToClient(S1RenderSourceCode.GetPageIndex(rf, 520, 516), TraceLogger.ToRectangleF(ZoomedOutRect, 1004, 981))
                ' The triangle starts 10 pixels left of the second fragment's left edge; Y is the
                ' top of the selected fragment.
                Dim x As Double = clsFonts.GetRectangleX(ZoomedOutCurrentRect, 121, 117) - 10.0F
                Dim Y As Double = ActualCurrentRect.Y

                ' The triangle is as tall as the second fragment's client rectangle.
                Dim s As Double = ZoomedOutCurrentRect.Height

                ' The points are (x, Y), (x + s/2, Y + s/2) and (x, Y + s); with x = 90, Y = 200
                ' and s = 20 they are (90, 200), (100, 210) and (90, 220), a triangle pointing
                ' right.
                Dim MyPoints(2) As System.Drawing.Point
                MyPoints(0) = New Point(CInt(x), CInt(Y))
                MyPoints(1) = New Point(CInt(x + s / 2), CInt(Y + s / 2))
                MyPoints(2) = New Point(CInt(x), CInt(Y + s))
                Dim brSolidShape As SolidBrush = New SolidBrush(Color.Green)
                e.Graphics.FillPolygon(brSolidShape, MyPoints, System.Drawing.Drawing2D.FillMode.Winding)
                ' The brush is created on every repaint, so it is disposed as soon as the fill is
                ' done.
                brSolidShape.Dispose()
            End If
        End Sub

    End Class
End Namespace

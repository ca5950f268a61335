Imports System.Drawing
Imports C1.C1Preview
Imports S1PrintPreviewControl

''' <summary>
''' The print-preview library's job: source code in the styles of a font set, laid out into pages.
''' </summary>
Public Class PrintPreviewControlTests
    Private Shared Function Fonts(ByVal colorMode As Boolean) As clsFonts
        Dim f As New clsFonts() With {.ColorMode = colorMode}
        f.Add("TOKEN_KEYWORD", 67, "Keyword", "DejaVu Sans Mono", 10, "Blue", "White", True, False, False, False)
        f.Add("TOKEN_TEXT", 114, "Text", "DejaVu Sans Mono", 10, "Black", "Yellow", False, False, False, False)
        Return f
    End Function

    <Fact>
    Public Sub SourceLinesInTwoStylesLandOnPagesInOrder()
        Dim doc As New S1PrintDocument(Fonts(True))
        Dim area As New S1RenderArea(doc)
        Dim code As New S1RenderSourceCode(area, doc)
        For i As Integer = 1 To 80
            code.AppendText("Dim", doc.getStyle(S1PrintDocument.enSTYLES.TOKEN_KEYWORD))
            code.AppendText(" x" & i & " = " & i, doc.getStyle(S1PrintDocument.enSTYLES.TOKEN_TEXT))
            code.NewLine()
        Next
        code.Flush()
        doc.Body.Children.Add(area)
        Dim multi As New S1MultiDocument()
        multi.AddDocument(doc)

        multi.Generate()

        Assert.Equal(2, multi.Pages.Count)
        Dim texts = multi.Pages.SelectMany(Function(p) p.Texts().Select(Function(b) Tuple.Create(p.Index, b))).ToList()
        Dim values = texts.Where(Function(t) t.Item2.Text.StartsWith(" x")).ToList()
        Assert.Equal(Enumerable.Range(1, 80).Select(Function(i) " x" & i & " = " & i), values.Select(Function(t) t.Item2.Text))
        For Each v In values
            Dim keyword = texts.Single(Function(t) t.Item1 = v.Item1 AndAlso t.Item2.Y = v.Item2.Y AndAlso t.Item2.Text = "Dim").Item2
            Assert.True(keyword.X < v.Item2.X)
            Assert.Equal(Color.Blue.ToArgb(), keyword.Color.ToArgb())
            Assert.True(keyword.Font.Bold)
            Assert.Equal(Color.Black.ToArgb(), v.Item2.Color.ToArgb())
        Next
    End Sub

    <Fact>
    Public Sub StylesAreFoundByTheirMemberNameAndFollowTheColorMode()
        Dim doc As New S1PrintDocument(Fonts(True))
        Dim keyword As Style = doc.getStyle(S1PrintDocument.enSTYLES.TOKEN_KEYWORD)
        Assert.Equal("DejaVu Sans Mono", keyword.FontName)
        Assert.True(keyword.FontBold)
        Assert.Equal(Color.Blue.ToArgb(), keyword.TextColor.ToArgb())
        Assert.Equal(Color.Transparent, keyword.BackColor)
        Assert.Equal(Color.Yellow.ToArgb(), doc.getStyle(S1PrintDocument.enSTYLES.TOKEN_TEXT).BackColor.ToArgb())
        Assert.Null(doc.getStyle(S1PrintDocument.enSTYLES.TOKEN_COMMENT))

        Dim mono As Style = New S1PrintDocument(Fonts(False)).getStyle(S1PrintDocument.enSTYLES.TOKEN_TEXT)
        Assert.Equal(Color.Black, mono.TextColor)
        Assert.Equal(Color.Transparent, mono.BackColor)
    End Sub

    <Fact>
    Public Sub GridTakesColumnFormatsAndFillsARowPerCall()
        Dim doc As New S1PrintDocument(Fonts(True))
        Dim grid As New S1RenderGrid(New S1RenderArea(doc))
        grid.ColumnFormats("<+|^_~|>:")
        Assert.Equal(AlignHorzEnum.Center, grid.Cols(1).Style.TextAlignHorz)
        Assert.False(grid.Cols(1).Style.WordWrap)
        Assert.Equal(AlignHorzEnum.Center, grid.Cols(2).Style.TextAlignHorz)
        Assert.Equal(90.0, grid.Cols(2).Style.TextAngle)

        grid.FillCells("a", "b", "c")
        grid.CurrentColumnIndex = 0
        grid.FillCells("d", "e", "f")

        Assert.Equal(3, grid.Rows.Count)
        Assert.Equal({"a", "b", "c"}, {0, 1, 2}.Select(Function(c) grid.Cells(1, c).Text))
        Assert.Equal({"d", "e", "f"}, {0, 1, 2}.Select(Function(c) grid.Cells(2, c).Text))
    End Sub

    <Fact>
    Public Sub PaperMarginsAndOrientationSizeThePages()
        Dim doc As New S1PrintDocument(Fonts(True))
        Assert.Equal(Drawing.Printing.PaperKind.Letter, doc.PaperKind)
        Assert.Equal(2.0, doc.MarginLeft.ConvertUnit(UnitTypeEnum.Cm), 6)
        doc.PaperKind = Drawing.Printing.PaperKind.A4
        doc.Landscape = True
        doc.MarginLeft = New Unit(1, UnitTypeEnum.Inch)
        Dim area As New S1RenderArea(doc)
        area.Children.Add(New RenderText("text", doc.getStyle(S1PrintDocument.enSTYLES.TOKEN_TEXT)))
        doc.Body.Children.Add(area)

        doc.Generate()

        Dim page = doc.Pages.Single()
        Assert.Equal(842.0, page.Width, 0)
        Assert.Equal(595.0, page.Height, 0)
        Assert.Equal(72.0, page.Texts().Single().X, 3)
    End Sub

    <Fact>
    Public Sub PrintButtonAsksAboutAPrinterThatIsNotInstalledThenOpensThePrintDialog()
        Dim doc As New S1PrintDocument(Fonts(True))
        doc.Body.Children.Add(New RenderText("text"))
        Dim multi As New S1MultiDocument()
        multi.AddDocument(doc)
        Dim control As New S1PrintPreviewControl.S1PrintPreviewControl() With {.Document = multi}
        ' The user answers Yes to the question, then cancels the print dialog.
        Dim shown As New List(Of Windows.Forms.Form)
        Using answer As New Windows.Forms.Timer() With {.Interval = 100, .Enabled = True}
            AddHandler answer.Tick, Sub()
                                        For Each dialog In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form)().Where(Function(f) f.Modal AndAlso Not shown.Contains(f)).ToList()
                                            shown.Add(dialog)
                                            dialog.DialogResult = If(shown.Count = 1, Windows.Forms.DialogResult.Yes, Windows.Forms.DialogResult.Cancel)
                                        Next
                                    End Sub
            control.Print(True, "NoSuchPrinter")
        End Using
        Assert.Equal({"MessageBoxForm", "DialogForm"}, shown.Select(Function(f) f.GetType().Name))
    End Sub

    ''' <summary>A control whose document was shown the given times, as a preview that is built again shows it.</summary>
    Private Shared Function PreviewShown(ByVal times As Integer) As S1PrintPreviewControl.S1PrintPreviewControl
        Dim doc As New S1PrintDocument(Fonts(True))
        doc.Body.Children.Add(New RenderText("text"))
        Dim multi As New S1MultiDocument()
        multi.AddDocument(doc)
        Dim control As New S1PrintPreviewControl.S1PrintPreviewControl()
        For i = 1 To times
            control.ShowDocument(multi)
        Next
        Return control
    End Function

    <Fact>
    Public Sub PrintButtonOfADocumentShownTwiceAsksOnce()
        Dim control = PreviewShown(2)
        Dim shown As New List(Of Windows.Forms.Form)
        Using answer As New Windows.Forms.Timer() With {.Interval = 100, .Enabled = True}
            AddHandler answer.Tick, Sub()
                                        For Each dialog In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form)().Where(Function(f) f.Modal AndAlso Not shown.Contains(f)).ToList()
                                            shown.Add(dialog)
                                            dialog.DialogResult = Windows.Forms.DialogResult.No
                                        Next
                                    End Sub
            control.Controls.OfType(Of C1.Win.C1Preview.C1PrintPreviewControl)().Single().ToolBars.File.Print.PerformClick()
        End Using
        Assert.Single(shown)
    End Sub

    ''' <summary>
    ''' Saves as the user does: picks the third type, HTML, types the file's name and clicks Save;
    ''' returns the dialogs that showed after the save dialog (a message box answered OK).
    ''' </summary>
    Private Shared Function SaveAsHtml(ByVal target As String) As List(Of Windows.Forms.Form)
        Dim control = PreviewShown(1)
        Dim shown As New List(Of Windows.Forms.Form)
        Using answer As New Windows.Forms.Timer() With {.Interval = 100, .Enabled = True}
            AddHandler answer.Tick, Sub()
                                        For Each dialog In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form)().Where(Function(f) f.Modal).ToList()
                                            Dim boxes = dialog.Controls.OfType(Of Windows.Forms.ComboBox)().ToList()
                                            If boxes.Count = 0 Then
                                                shown.Add(dialog)
                                                dialog.DialogResult = Windows.Forms.DialogResult.OK
                                                Continue For
                                            End If
                                            boxes.Single(Function(b) b.Text = "PDF").SelectedIndex = 2
                                            boxes.Single(Function(b) b.Text = "").Text = target
                                            dialog.Controls.OfType(Of Windows.Forms.Button)().Single(Function(b) b.Text = "Save").PerformClick()
                                        Next
                                    End Sub
            control.Controls.OfType(Of C1.Win.C1Preview.C1PrintPreviewControl)().Single().ToolBars.File.Save.PerformClick()
        End Using
        Return shown
    End Function

    <Fact>
    Public Sub SaveButtonWritesTheHtmlChosenInTheSaveDialog()
        Dim target = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() & ".htm")
        Try
            Assert.Empty(SaveAsHtml(target))
            Assert.Contains(">text</span>", File.ReadAllText(target))
        Finally
            File.Delete(target)
        End Try
    End Sub

    <Fact>
    Public Sub SaveButtonTellsOfAFileThatCannotBeWritten()
        ' /proc takes no new files, whoever writes.
        Assert.Equal("MessageBoxForm", SaveAsHtml("/proc/preview.htm").Single().GetType().Name)
    End Sub
End Class

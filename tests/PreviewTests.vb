''' <summary>
''' The document preview, as the host runs it: with the active document and caret set, the
''' preview scope's command for the active document's item opens the preview window on its pages,
''' then the unlicensed notice.
''' </summary>
Public Class PreviewTests
    <Fact>
    Public Sub DocumentPreviewShowsTheFileLinesUnderTheDraftOverlay()
        Dim lines = {"' Counts.", "Public Class Sample", "    Public Sub Run()", "        Dim n As Integer = 1", "    End Sub", "End Class"}
        Using session As New AddInSession(("Sample.vb", lines))
            session.Open("Sample.vb", 4)
            ' Preview scope, separator, then the ProjectItem command's element name (Structures):
            ' the branch that prints the active document's item.
            Assert.True(session.Run("s1926743221s1348462694s1345252642"))

            Dim preview = AddInSession.Preview()
            Assert.True(preview.Visible)
            Dim document = AddInSession.Documents()(0)
            ' Each printed line is an area of text runs, laid out on the generated pages.
            Dim printed = document.Body.Children.OfType(Of S1PrintPreviewControl.S1RenderArea)().Single().Children.OfType(Of C1.C1Preview.RenderArea)().ToList()
            For i = 0 To lines.Length - 1
                Dim runs = printed(i).Children.OfType(Of C1.C1Preview.RenderText)().ToList()
                Assert.Contains(lines(i), String.Concat(runs.Select(Function(t) t.Text)))
                ' Line numbers are on by default, in their own run.
                Assert.Equal(CStr(i + 1), runs(0).Text)
                Assert.NotEmpty(printed(i).Fragments)
            Next
            Assert.NotEmpty(preview.PreviewControl.Document.Pages)

            ' No licence: the document is reserved and every page carries the draft overlay.
            Assert.True(document.Reserved)
            Dim overlay = CType(CType(document.PageLayout.Overlay, C1.C1Preview.RenderArea).Children(0), C1.C1Preview.RenderTable)
            Assert.Equal("Print Preview Document (Draft)", CType(overlay.Cells(0, 0).RenderObject, C1.C1Preview.RenderText).Text)
            ' After a VB project's print, the unlicensed notice.
            Assert.IsType(Of PrintPreview.AboutDialog)(session.Dialogs.Single())
        End Using
    End Sub
End Class

' Shows a text file in S1PrintPreviewControl, numbered, with comment lines (starting with ' or //)
' in their own style; the control's Print and Save buttons print it or save it as PDF or RTF.
'
'     mono PreviewFile.exe FILE
Imports S1PrintPreviewControl

Module Program
    Sub Main(args As String())
        Dim fonts As New clsFonts()
        fonts.Add("TOKEN_TEXT", 114, "Text", "DejaVu Sans Mono", 9, "Black", "Transparent", False, False, False, False)
        fonts.Add("TOKEN_COMMENT", 31, "Comment", "DejaVu Sans Mono", 9, "Green", "Transparent", False, True, False, False)
        fonts.Add("TOKEN_LINE_NUMBER", 5, "Line number", "DejaVu Sans Mono", 7, "Gray", "Transparent", False, False, False, False)

        Dim doc As New S1PrintDocument(fonts)
        Dim area As New S1RenderArea(doc)
        area.SetPageHeaderFooter(IO.Path.GetFileName(args(0)), Date.Today.ToShortDateString(), doc.getStyle(S1PrintDocument.enSTYLES.TOKEN_LINE_NUMBER), 0, True, True)
        Dim code As New S1RenderSourceCode(area, doc) With {.OutputLineNumbers = True, .LineNumberStyle = doc.getStyle(S1PrintDocument.enSTYLES.TOKEN_LINE_NUMBER)}
        For Each line As String In IO.File.ReadAllLines(args(0))
            Dim comment As Boolean = line.TrimStart().StartsWith("'") OrElse line.TrimStart().StartsWith("//")
            code.AppendText(line.Replace(vbTab, "    "), doc.getStyle(If(comment, S1PrintDocument.enSTYLES.TOKEN_COMMENT, S1PrintDocument.enSTYLES.TOKEN_TEXT)))
            code.NewLine()
        Next
        code.Flush()
        doc.Body.Children.Add(area)
        Dim pages As New S1MultiDocument()
        pages.AddDocument(doc)
        pages.Generate()

        Dim form As New Form() With {.Text = args(0), .Width = 900, .Height = 700}
        Dim preview As New S1PrintPreviewControl.S1PrintPreviewControl() With {.Dock = DockStyle.Fill, .ExportFileName = IO.Path.GetFileNameWithoutExtension(args(0))}
        form.Controls.Add(preview)
        preview.ShowDocument(pages)
        Application.Run(form)
    End Sub
End Module

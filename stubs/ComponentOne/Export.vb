' Stand-in for ComponentOne's C1.C1Preview.Export and C1.C1Preview.Forms (see README): the
' exporters write the laid-out pages of their document, PDF through PDFsharp, RTF and HTML as plain text.
Imports System.IO
Imports System.Text
Imports PdfSharp.Drawing
Imports PdfSharp.Fonts
Imports PdfSharp.Pdf

Namespace C1.C1Preview.Export

    Public MustInherit Class Exporter
        ''' <summary>The C1PrintDocument or C1MultiDocument to export.</summary>
        Public Property Document As Object
        Public Property ShowOptions As Boolean
        ''' <summary>Open the file once it is written.</summary>
        Public Property Preview As Boolean

        Friend MustOverride Sub Export(ByVal fileName As String)

        Friend Sub Finish(ByVal fileName As String)
            If Preview Then Process.Start(fileName)
        End Sub
    End Class

    Public MustInherit Class PagesExporter
        Inherits Exporter
        ''' <summary>The pages to export; all when not set.</summary>
        Public Property Range As OutputRange

        ''' <summary>The pages of the document within Range.</summary>
        Protected Function SelectedPages() As List(Of Page)
            Dim pages As List(Of Page) = Page.PagesOf(Document)
            If Range Is Nothing Then Return pages
            Return pages.Skip(Range.FromPage - 1).Take(Range.ToPage - Range.FromPage + 1).ToList()
        End Function
    End Class

    Public Class PdfSecurity
        Public Property AllowCopyContent As Boolean = True
        Public Property AllowEditContent As Boolean = True
        Public Property AllowPrint As Boolean = True
        Public Property OwnerPassword As String
    End Class

    Public Class PdfExporter
        Inherits PagesExporter
        Public ReadOnly Property Security As New PdfSecurity()
        Public Property Compress As Boolean
        ''' <summary>Fonts are embedded (the characters used) whether set or not.</summary>
        Public Property EmbedFonts As Boolean
        Public Event LongOperation(ByVal sender As Object, ByVal e As LongOperationEventArgs)

        Friend Overrides Sub Export(ByVal fileName As String)
            If GlobalFontSettings.FontResolver Is Nothing Then GlobalFontSettings.FontResolver = New SystemFonts()
            Dim pages As List(Of Page) = SelectedPages()
            Using pdf As New PdfDocument()
                pdf.Options.CompressContentStreams = Compress
                pdf.Options.NoCompression = Not Compress
                For i As Integer = 0 To pages.Count - 1
                    Dim pg As PdfPage = pdf.AddPage()
                    pg.Width = XUnit.FromPoint(pages(i).Width)
                    pg.Height = XUnit.FromPoint(pages(i).Height)
                    Using g As XGraphics = XGraphics.FromPdfPage(pg)
                        DrawPage(g, pages(i))
                    End Using
                    Dim e As New LongOperationEventArgs((i + 1) / pages.Count)
                    RaiseEvent LongOperation(Me, e)
                    If e.Cancel Then Return
                Next
                If Not String.IsNullOrEmpty(Security.OwnerPassword) Then
                    pdf.SecuritySettings.OwnerPassword = Security.OwnerPassword
                    pdf.SecuritySettings.PermitExtractContent = Security.AllowCopyContent
                    pdf.SecuritySettings.PermitModifyDocument = Security.AllowEditContent
                    pdf.SecuritySettings.PermitPrint = Security.AllowPrint
                End If
                pdf.Save(fileName)
            End Using
            Finish(fileName)
        End Sub

        Private Sub DrawPage(ByVal g As XGraphics, ByVal p As Page)
            For Each b As Box In p.Boxes.Concat(p.Over)
                Dim r As New XRect(b.X, b.Y, b.W, b.H)
                If b.Fill Then
                    g.DrawRectangle(New XSolidBrush(XColor.FromArgb(b.Color.ToArgb())), r)
                ElseIf b.Frame IsNot Nothing Then
                    g.DrawRectangle(New XPen(XColor.FromArgb(b.Frame.Color.ToArgb()), Math.Max(b.Frame.Width.Points, 0.1)), r)
                ElseIf b.Image IsNot Nothing Then
                    Using ms As New MemoryStream()
                        b.Image.Save(ms, Imaging.ImageFormat.Png)
                        ms.Position = 0
                        g.DrawImage(XImage.FromStream(ms), r)
                    End Using
                ElseIf b.Text IsNot Nothing Then
                    Dim style As XFontStyleEx = If(b.Font.Bold, XFontStyleEx.Bold, 0) Or If(b.Font.Italic, XFontStyleEx.Italic, 0) Or If(b.Font.Underline, XFontStyleEx.Underline, 0)
                    Dim font As New XFont(b.Font.Name, b.Font.SizeInPoints, style)
                    g.DrawString(p.TextOf(b), font, New XSolidBrush(XColor.FromArgb(b.Color.ToArgb())), r, XStringFormats.TopLeft)
                End If
            Next
        End Sub
    End Class

    ''' <summary>Finds a font file on this machine for a family: mono-spaced, serif or sans.</summary>
    Friend Class SystemFonts
        Implements IFontResolver

        Public Function ResolveTypeface(ByVal familyName As String, ByVal bold As Boolean, ByVal italic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
            Dim family As String = If(System.Text.RegularExpressions.Regex.IsMatch(familyName, "Mono|Courier|Consol|Console", System.Text.RegularExpressions.RegexOptions.IgnoreCase), "DejaVuSansMono", If(familyName.Contains("Serif") OrElse familyName.StartsWith("Times"), "DejaVuSerif", "DejaVuSans"))
            Dim suffix As String = If(bold, "Bold", "") & If(italic, If(family = "DejaVuSerif", "Italic", "Oblique"), "")
            Dim file As String = "/usr/share/fonts/truetype/dejavu/" & family & If(suffix = "", "", "-" & suffix) & ".ttf"
            Return New FontResolverInfo(If(System.IO.File.Exists(file), file, "/usr/share/fonts/truetype/dejavu/" & family & ".ttf"))
        End Function

        Public Function GetFont(ByVal faceName As String) As Byte() Implements IFontResolver.GetFont
            Return System.IO.File.ReadAllBytes(faceName)
        End Function
    End Class

    Public Class RtfExporter
        Inherits PagesExporter
        Public Property Paginated As Boolean
        Public Property UseDrawingCanvas As Boolean
        Public Property FixedPositioning As Boolean
        Public Property OpenXmlDocument As Boolean
        Public Event LongOperation(ByVal sender As Object, ByVal e As LongOperationEventArgs)

        ''' <summary>Writes the pages' texts line by line in their fonts and colours; a page break between pages when Paginated.</summary>
        Friend Overrides Sub Export(ByVal fileName As String)
            Dim pages As List(Of Page) = SelectedPages()
            Dim fonts As New List(Of String)
            Dim colors As New List(Of Color) From {Color.Black}
            Dim body As New StringBuilder()
            For i As Integer = 0 To pages.Count - 1
                Dim lastY As Double = Double.NaN
                For Each b As Box In pages(i).Texts()
                    If Not Double.IsNaN(lastY) AndAlso Math.Round(b.Y, 1) <> lastY Then body.Append("\par" & vbCrLf)
                    lastY = Math.Round(b.Y, 1)
                    If Not fonts.Contains(b.Font.Name) Then fonts.Add(b.Font.Name)
                    If Not colors.Contains(b.Color) Then colors.Add(b.Color)
                    body.AppendFormat("{{\f{0}\fs{1}\cf{2}{3}{4} {5}}}", fonts.IndexOf(b.Font.Name), CInt(b.Font.SizeInPoints * 2), colors.IndexOf(b.Color) + 1, If(b.Font.Bold, "\b", ""), If(b.Font.Italic, "\i", ""), Escape(pages(i).TextOf(b)))
                Next
                body.Append(If(Paginated AndAlso i < pages.Count - 1, "\page" & vbCrLf, "\par" & vbCrLf))
                Dim e As New LongOperationEventArgs((i + 1) / pages.Count)
                RaiseEvent LongOperation(Me, e)
                If e.Cancel Then Return
            Next
            Dim rtf As New StringBuilder("{\rtf1\ansi\deff0{\fonttbl")
            For i As Integer = 0 To fonts.Count - 1
                rtf.AppendFormat("{{\f{0} {1};}}", i, fonts(i))
            Next
            rtf.Append("}{\colortbl;")
            For Each c As Color In colors
                rtf.AppendFormat("\red{0}\green{1}\blue{2};", c.R, c.G, c.B)
            Next
            rtf.Append("}" & vbCrLf).Append(body).Append("}")
            System.IO.File.WriteAllText(fileName, rtf.ToString(), Encoding.ASCII)
            Finish(fileName)
        End Sub

        Private Shared Function Escape(ByVal text As String) As String
            Dim sb As New StringBuilder()
            For Each ch As Char In text
                Select Case ch
                    Case "\"c, "{"c, "}"c : sb.Append("\"c).Append(ch)
                    Case ChrW(9) : sb.Append("\tab ")
                    Case Else : sb.Append(If(AscW(ch) < 128, CStr(ch), "\u" & CShort(AscW(ch) - If(AscW(ch) > 32767, 65536, 0)).ToString() & "?"))
                End Select
            Next
            Return sb.ToString()
        End Function
    End Class

    ''' <summary>Writes the pages' texts line by line as HTML, each run in its font and colour; a rule after each page.</summary>
    Public Class HtmlExporter
        Inherits PagesExporter

        Friend Overrides Sub Export(ByVal fileName As String)
            Dim html As New StringBuilder("<html><body>" & vbCrLf)
            For Each p As Page In SelectedPages()
                Dim lastY As Double = Double.NaN
                html.Append("<p>")
                For Each b As Box In p.Texts()
                    If Not Double.IsNaN(lastY) AndAlso Math.Round(b.Y, 1) <> lastY Then html.Append("</p>" & vbCrLf & "<p>")
                    lastY = Math.Round(b.Y, 1)
                    html.AppendFormat("<span style=""font-family:'{0}';font-size:{1}pt;color:#{2:X6}{3}{4}"">{5}</span>", b.Font.Name, b.Font.SizeInPoints, b.Color.ToArgb() And &HFFFFFF, If(b.Font.Bold, ";font-weight:bold", ""), If(b.Font.Italic, ";font-style:italic", ""), Net.WebUtility.HtmlEncode(p.TextOf(b)))
                Next
                html.Append("</p><hr>" & vbCrLf)
            Next
            System.IO.File.WriteAllText(fileName, html.Append("</body></html>").ToString(), Encoding.UTF8)
            Finish(fileName)
        End Sub
    End Class

    ''' <summary>Another exporter kind; only its type is used.</summary>
    Public Class C1dxExporter
    End Class

    Public Class ExportProvider
        Private ReadOnly _make As Func(Of Exporter)

        Friend Sub New(ByVal make As Func(Of Exporter))
            _make = make
        End Sub

        Public Function NewExporter() As Exporter
            Return _make()
        End Function
    End Class

    Public NotInheritable Class ExportProviders
        Public Shared ReadOnly PdfExportProvider As New ExportProvider(Function() New PdfExporter())
        Public Shared ReadOnly RtfExportProvider As New ExportProvider(Function() New RtfExporter())
        Public Shared ReadOnly HtmlExportProvider As New ExportProvider(Function() New HtmlExporter())
    End Class

End Namespace

Namespace C1.C1Preview.Forms

    Public NotInheritable Class ProgressForm
        ''' <summary>Writes the exporter's document to the file, with a wait cursor meanwhile.</summary>
        Public Shared Sub DoExport(ByVal exporter As Export.Exporter, ByVal fileName As String)
            Dim cursor As Cursor = Cursor.Current
            Cursor.Current = Cursors.WaitCursor
            Try
                exporter.Export(fileName)
            Finally
                Cursor.Current = cursor
            End Try
        End Sub
    End Class

End Namespace

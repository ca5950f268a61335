Imports OutlinesSupport

''' <summary>
''' OutlinesSupport's job: the outlined regions of a file, asked of the host's DTE.
''' </summary>
Public Class OutlinedRegionsTests
    <Fact>
    Public Sub TwoRegionBlocksGiveTwoOutlines()
        Dim folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        Try
            Dim file = Path.Combine(folder, "Sample.vb")
            IO.File.WriteAllLines(file, {
                "Public Class Sample",
                "    #Region ""Fields""",
                "    Private count As Integer",
                "    #End Region",
                "",
                "    #Region ""Methods""",
                "    Public Sub Run()",
                "    End Sub",
                "    #End Region",
                "End Class"})
            Dim dte As New VisualStudio.Dte(folder)
            dte.FindItem(file).Open(EnvDTE.Constants.vsViewKindTextView)

            Dim outlines = New Outlines().GetOutlinedRegions(file, DirectCast(dte.Proxy(), EnvDTE80.DTE2))

            Assert.Equal(2, outlines.Count)
            Dim fields = DirectCast(outlines(2), Outline)
            Assert.Equal({2, 4, 4}, {fields.StartLine, fields.EndLine, fields.StartLineOffset})
            Assert.Equal("Fields", fields.BannerText)
            Dim methods = DirectCast(outlines(6), Outline)
            Assert.Equal({6, 9}, {methods.StartLine, methods.EndLine})
            Assert.Equal("Methods", methods.BannerText)
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub
End Class

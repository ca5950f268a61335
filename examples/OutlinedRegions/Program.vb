' Prints the outlined regions of a file, as the add-in asks OutlinesSupport for them: the file is
' opened in the Visual Studio stand-in, whose DTE the helper is given.
'
'     mono OutlinedRegions.exe FILE [SOLUTION-FOLDER]
Imports OutlinesSupport

Module Program
    Function Main(args As String()) As Integer
        If args.Length = 0 Then
            Console.Error.WriteLine("OutlinedRegions FILE [SOLUTION-FOLDER]")
            Return 2
        End If
        Dim file = Path.GetFullPath(args(0))
        Dim dte As New VisualStudio.Dte(If(args.Length > 1, args(1), Path.GetDirectoryName(file)))
        Dim item = dte.FindItem(file)
        If item Is Nothing Then
            Console.Error.WriteLine(file & " is not an item of " & dte.Solution.Name & ".")
            Return 1
        End If
        item.Open(EnvDTE.Constants.vsViewKindTextView)

        Dim outlines = New Outlines().GetOutlinedRegions(file, DirectCast(dte.Proxy(), EnvDTE80.DTE2))
        For Each outline As Outline In outlines.Values
            Console.WriteLine("{0,5}-{1,-5} {2,-8} {3}", outline.StartLine, outline.EndLine, If(outline.IsExpanded, "expanded", "hidden"), outline.BannerText)
        Next
        Return 0
    End Function
End Module

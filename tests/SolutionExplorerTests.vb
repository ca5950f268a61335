''' <summary>
''' Commands on what is selected in Solution Explorer, as the host runs them: several projects or
''' items of different projects selected, the preview holds each of them and nothing else.
''' </summary>
Public Class SolutionExplorerTests
    ''' <summary>
    ''' Opens a solution of two projects, selects projects (by name) or items (by path) in Solution
    ''' Explorer and gives it the focus, as the host does for --item, then runs the preview scope's
    ''' command with that element part and returns the preview's lines.
    ''' </summary>
    Private Shared Function PreviewLines(command As String, ParamArray selected As String()) As List(Of String)
        Dim project = {"<Project Sdk=""Microsoft.NET.Sdk""></Project>"}
        Using session As New AddInSession(("Billing/Billing.vbproj", project), ("Billing/Invoice.vb", {"Public Class Invoice", "End Class"}),
                                          ("Billing/Tax.vb", {"Public Module Tax", "End Module"}), ("Stock/Stock.csproj", project),
                                          ("Stock/Shelf.cs", {"public class Shelf", "{", "}"}), ("Stock/Crate.cs", {"public class Crate", "{", "}"}))
            For Each name In selected
                session.Dte.ExplorerSelection.Add(If(session.Dte.FindItem(Path.Combine(session.Folder, name)),
                                                     DirectCast(session.Dte.Solution.Projects.List.First(Function(p) DirectCast(p, VisualStudio.ProjectModel).Name = name), VisualStudio.Played)))
            Next
            session.Dte.ExplorerActive = True
            Assert.True(session.Run("s1926743221s1348462694" & command))
            Return AddInSession.Lines()
        End Using
    End Function

    <Fact>
    Public Sub SelectedProjectsPreviewHoldsTheFilesOfEach()
        ' The selected projects' command.
        Dim lines = PreviewLines("s2027933074", "Billing", "Stock")
        For Each expected In {"Public Class Invoice", "Public Module Tax", "public class Shelf", "public class Crate"}
            Assert.Contains(lines, Function(l) l.Contains(expected))
        Next
    End Sub

    <Fact>
    Public Sub SelectedItemsPreviewHoldsThoseFilesOnly()
        ' The selected items' command.
        Dim lines = PreviewLines("s1348463033", "Billing/Invoice.vb", "Stock/Shelf.cs")
        Assert.Contains(lines, Function(l) l.Contains("Public Class Invoice"))
        Assert.Contains(lines, Function(l) l.Contains("public class Shelf"))
        Assert.DoesNotContain(lines, Function(l) l.Contains("Tax") OrElse l.Contains("Crate"))
    End Sub
End Class

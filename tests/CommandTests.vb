Imports System.Windows.Forms

''' <summary>
''' The preview scope's jobs on one solution of a VB project, Billing, and a C# project, Stock, as
''' the host runs them, with Billing's Invoice.vb open and the caret in its first class.
''' </summary>
Public Class CommandTests
    ''' <summary>The preview scope: alone, the toolbar's command; with the separator, before an element kind.</summary>
    Private Const Preview As String = "s1926743221"
    Private Const Kind As String = Preview & "s1348462694"
    Private Shared ReadOnly Customer As String() = {"Public Class Customer", "End Class"}
    Private Shared ReadOnly Invoice As String() = {"Public Class Invoice", "    Public Sub Run()", "        Dim n As Integer = 1", "    End Sub", "End Class", "", "Public Class Receipt", "End Class"}
    Private Shared ReadOnly Item As String() = {"public class Item", "{", "    public void Run() { }", "}"}

    Private Shared Function Opened(Optional ByVal line As Integer = 3) As AddInSession
        Dim session As New AddInSession(("Billing/Billing.vbproj", {"<Project Sdk=""Microsoft.NET.Sdk""><ItemGroup><Reference Include=""System.Xml"" /></ItemGroup></Project>"}),
                                        ("Billing/Invoice.vb", Invoice), ("Billing/Customer.vb", Customer),
                                        ("Stock/Stock.csproj", {"<Project Sdk=""Microsoft.NET.Sdk""><ItemGroup><Reference Include=""System.Data"" /></ItemGroup></Project>"}),
                                        ("Stock/Item.cs", Item))
        session.Open("Billing/Invoice.vb", line)
        Return session
    End Function

    ''' <summary>Each non-blank line of the files is printed, in the files' order.</summary>
    Private Shared Sub AssertPrinted(ByVal printed As List(Of String), ParamArray files As String()())
        Dim at = -1
        For Each line In files.SelectMany(Function(f) f).Where(Function(l) l <> "")
            at = printed.FindIndex(at + 1, Function(p) p.Contains(line))
            Assert.True(at >= 0, line)
        Next
    End Sub

    Private Shared Sub AssertNotPrinted(ByVal printed As List(Of String), ParamArray firstLines As String())
        Assert.DoesNotContain(printed, Function(p) firstLines.Any(Function(l) p.Contains(l)))
    End Sub

    <Fact>
    Public Sub SolutionPreviewHoldsEveryFileOfEveryProjectInProjectOrder()
        Using session = Opened()
            Assert.True(session.Run(Kind & "s272578455"))
            ' Projects in name order, whatever order the host lists them in.
            AssertPrinted(AddInSession.Lines(), Customer, Invoice, Item)
            Assert.Empty(session.Dialogs)
        End Using
    End Sub

    <Fact>
    Public Sub SolutionPreviewPrintsAFileThatDependsOnAnotherOnceAfterIt()
        Dim designer = {"Partial Public Class Invoice", "    Private Total As Integer", "End Class"}
        Using session As New AddInSession(("Billing/Billing.vbproj", {"<Project><ItemGroup><Compile Include=""Invoice.vb"" />",
                                                                    "<Compile Include=""Invoice.Designer.vb""><DependentUpon>Invoice.vb</DependentUpon></Compile></ItemGroup></Project>"}),
                                          ("Billing/Invoice.vb", Invoice), ("Billing/Invoice.Designer.vb", designer))
            session.Open("Billing/Invoice.vb", 3)
            Assert.True(session.Run(Kind & "s272578455"))
            Dim lines = AddInSession.Lines()
            AssertPrinted(lines, Invoice, designer)
            Assert.Single(lines, Function(l) l.Contains(designer(1)))
        End Using
    End Sub

    <Fact>
    Public Sub ActiveProjectPreviewHoldsItsFilesOnly()
        Using session = Opened()
            Assert.True(session.Run(Kind & "s2027932791"))
            Dim lines = AddInSession.Lines()
            AssertPrinted(lines, Customer, Invoice)
            AssertNotPrinted(lines, Item(0))
        End Using
    End Sub

    ''' <summary>The element at the caret and the file's code model: each its own print path.</summary>
    <Theory>
    <InlineData("s1270821145")>
    <InlineData("s667826056")>
    Public Sub ClassCommandsPreviewTheClassAroundTheCaret(ByVal command As String)
        Using session = Opened()
            Assert.True(session.Run(Kind & command))
            Dim lines = AddInSession.Lines()
            AssertPrinted(lines, Invoice.Take(5).ToArray())
            AssertNotPrinted(lines, Invoice(6), Customer(0))
        End Using
    End Sub

    <Fact>
    Public Sub ElementCommandOutsideAnyClassStopsWithItsMessage()
        Using session = Opened(6)
            Assert.True(session.Run(Kind & "s1270821145"))
            Assert.Null(AddInSession.Preview())
            ' Mono's message box keeps its text in a field of its own.
            Dim box = session.Dialogs.Single()
            Assert.Equal(PrintPreview.PreviewPresenter.LookupString(1270822460, 0, "»"c), box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box))
        End Using
    End Sub

    ''' <summary>The project page is the active document's project's; the projects' pages are every project's.</summary>
    <Theory>
    <InlineData("s667826111", "Billing")>
    <InlineData("s1926743137", "Billing", "Stock")>
    Public Sub ProjectPagesHoldTheProjectNameAndReferences(ByVal command As String, ParamArray projects As String())
        Using session = Opened()
            Assert.True(session.Run(Kind & command))
            Dim lines = AddInSession.Lines()
            Dim cells = AddInSession.Documents().SelectMany(Function(d) CellTexts(d.Body.Children)).ToList()
            For Each project In {("Billing", "System.Xml"), ("Stock", "System.Data")}
                Assert.Equal(projects.Contains(project.Item1), lines.Any(Function(l) l.Contains(project.Item1)))
                Assert.Equal(projects.Contains(project.Item1), cells.Contains(project.Item2))
            Next
            ' Each page's contents: the solution in the first column, its project (shown by the start
            ' of its name) in the next, whether or not the other project, left out, comes before it.
            Dim contents = AddInSession.Documents().SelectMany(Function(d) Tables(d.Body.Children)).Where(Function(t) t.Rows.Count > 1 AndAlso t.Cells(1, 0).Text.EndsWith(".sln")).ToList()
            Assert.Equal(projects.Length, contents.Count)
            For Each t In contents
                Assert.Contains(Enumerable.Range(0, t.Rows.Count), Function(r) t.Cells(r, 1).Text.Length > 1 AndAlso projects.Any(Function(p) p.StartsWith(t.Cells(r, 1).Text)))
            Next
        End Using
    End Sub

    ''' <summary>The text of each table cell (a project's properties, its references), in document order.</summary>
    Private Shared Function CellTexts(ByVal children As IEnumerable(Of C1.C1Preview.RenderObject)) As IEnumerable(Of String)
        Dim tables = children.OfType(Of C1.C1Preview.RenderTable)()
        Return tables.SelectMany(Function(t) From r In Enumerable.Range(0, t.Rows.Count) From c In Enumerable.Range(0, t.Cols.Count) Select t.Cells(r, c).RenderObject).
            OfType(Of C1.C1Preview.RenderTextBase)().Select(Function(t) t.Text).
            Concat(children.OfType(Of C1.C1Preview.RenderArea)().SelectMany(Function(a) CellTexts(a.Children)))
    End Function

    Private Shared Function Tables(ByVal children As IEnumerable(Of C1.C1Preview.RenderObject)) As IEnumerable(Of C1.C1Preview.RenderTable)
        Return children.OfType(Of C1.C1Preview.RenderTable)().Concat(children.OfType(Of C1.C1Preview.RenderArea)().SelectMany(Function(a) Tables(a.Children)))
    End Function

    ''' <summary>Opens the tree window, toggles nodes with the space bar as the user does, then clicks preview.</summary>
    Private Shared Function TreePreview(ByVal ParamArray toggled As Func(Of TreeNode, Boolean)()) As List(Of String)
        Using session = Opened()
            Assert.True(session.Run("s272578005"))
            Dim window = Application.OpenForms.OfType(Of PrintPreview.ExportForm)().Last()
            Try
                Dim tree = window.ContentPanel.Controls.OfType(Of PrintPreview.CheckableTreeView)().Single()
                For Each match In toggled
                    tree.SelectedNode = Flat(tree.Nodes).First(match)
                    Raise(tree, GetType(Control), "OnKeyUp", New KeyEventArgs(Keys.Space))
                Next
                Raise(window.CommandToolBar, GetType(ToolBar), "OnButtonClick", New ToolBarButtonClickEventArgs(window.CloseButton))
                Return AddInSession.Lines()
            Finally
                window.Dispose()
            End Try
        End Using
    End Function

    <Fact>
    Public Sub TreeWindowPreviewLeavesOutAnUncheckedFile()
        Dim lines = TreePreview(Function(n) n.Text = "Customer.vb")
        AssertPrinted(lines, Invoice, Item)
        AssertNotPrinted(lines, Customer(0))
    End Sub

    <Fact>
    Public Sub TreeWindowPreviewOfACheckedMethodHoldsItsLines()
        ' The solution's node toggles every node off, then the VB method's node on.
        Dim lines = TreePreview(Function(n) n.Level = 0, Function(n) n.Text.StartsWith("Run") AndAlso n.Parent.Text = "Invoice")
        AssertPrinted(lines, Invoice.Skip(1).Take(3).ToArray())
        AssertNotPrinted(lines, Invoice(0), Item(2), Customer(0))
    End Sub

    Private Shared Function Flat(ByVal nodes As TreeNodeCollection) As IEnumerable(Of TreeNode)
        Return nodes.Cast(Of TreeNode)().SelectMany(Function(n) {n}.Concat(Flat(n.Nodes)))
    End Function

    ''' <summary>Raises a control's event as its own input handling does.</summary>
    Private Shared Sub Raise(ByVal control As Control, ByVal type As Type, ByVal handler As String, ByVal e As EventArgs)
        type.GetMethod(handler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(control, {e})
    End Sub

    <Fact>
    Public Sub ToolbarPreviewHoldsTheKindChosenInTheComboBox()
        Using session = Opened()
            Dim combo = session.Dte.CommandBars.List.Cast(Of VisualStudio.CommandBarModel)().
                SelectMany(Function(bar) bar.Controls.List.Cast(Of VisualStudio.CommandBarControlModel)()).
                Single(Function(c) c.Type = Microsoft.VisualStudio.CommandBars.MsoControlType.msoControlComboBox)
            ' The fifth kind is the project item's, in place of the solution, which the combo starts on.
            combo.Choose(combo.Entries(4))
            Assert.True(session.Run(Preview))
            Dim lines = AddInSession.Lines()
            AssertPrinted(lines, Invoice)
            AssertNotPrinted(lines, Customer(0), Item(0))
        End Using
    End Sub
End Class

' Stands in for Visual Studio's main window: the menus and toolbars of the command bars, Solution
' Explorer with its context menus, and a read-only editor that shows the open documents with their
' caret and selection.
Imports Microsoft.VisualStudio.CommandBars

Public Class MainForm
    Inherits Form

    Private ReadOnly _dte As Dte
    Private ReadOnly _menu As New MenuStrip()
    Private ReadOnly _toolbars As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
    Private ReadOnly _explorer As New TreeView With {.Dock = DockStyle.Fill, .HideSelection = False}
    Private ReadOnly _documents As New TabControl With {.Dock = DockStyle.Fill}
    Private ReadOnly _status As New StatusStrip()
    Private ReadOnly _statusText As New ToolStripStatusLabel()
    Private _showing As Boolean

    ''' <summary>A command to run once the window shows.</summary>
    Public Property CommandAtStart As String

    Public Sub New(dte As Dte)
        _dte = dte
        Text = _dte.Solution.Name & " - " & _dte.Name & " (stand-in)"
        Size = New Size(1000, 700)
        Dim split As New SplitContainer With {.Dock = DockStyle.Fill}
        AddHandler Load, Sub() split.SplitterDistance = 260
        split.Panel1.Controls.Add(_explorer)
        split.Panel2.Controls.Add(_documents)
        _status.Items.Add(_statusText)
        Controls.AddRange({split, _toolbars, _menu, _status})
        MainMenuStrip = _menu
        _explorer.Nodes.Add(ExplorerNode(_dte.Solution, "Solution '" & _dte.Solution.Name & "'", _dte.Solution.Projects.List))
        _explorer.ExpandAll()
        _explorer.SelectedNode = AllNodes(_explorer.Nodes).FirstOrDefault(Function(n) _dte.ExplorerSelection.Contains(DirectCast(n.Tag, Played)))
        ShowExplorerSelection()
        _explorer.ContextMenuStrip = New ContextMenuStrip()
        AddHandler _explorer.ContextMenuStrip.Opening, AddressOf ExplorerMenuOpening
        ' A right-click on a node outside the selection selects that node; on a selected node it keeps the selection.
        AddHandler _explorer.NodeMouseClick, Sub(sender, e) If Not _dte.ExplorerSelection.Contains(DirectCast(e.Node.Tag, Played)) Then _explorer.SelectedNode = e.Node
        AddHandler _explorer.AfterSelect, AddressOf ExplorerSelected
        AddHandler _explorer.NodeMouseDoubleClick, AddressOf ExplorerOpened
        AddHandler _documents.SelectedIndexChanged, AddressOf DocumentTabChosen
        AddHandler _dte.DocumentsChanged, AddressOf ShowDocuments
        Dim fileMenu = DirectCast(_dte.CommandBars.ActiveMenuBar.Controls.Item("File"), CommandBarControlModel)
        Dim exitButton = fileMenu.Controls.Add(MsoControlType.msoControlButton, Nothing, Nothing, Nothing, Nothing)
        exitButton.Caption = "Exit"
        AddHandler exitButton.Click, Sub() Close()
        AddHandler _dte.CommandBars.Changed, AddressOf ShowBars
        ShowBars()
        ShowDocuments()
    End Sub

    Private Function ExplorerNode(value As Played, caption As String, children As IEnumerable(Of Played)) As TreeNode
        Dim node As New TreeNode(caption) With {.Tag = value}
        For Each child In children
            Dim item = TryCast(child, ItemModel)
            Dim project = TryCast(child, ProjectModel)
            node.Nodes.Add(ExplorerNode(child, If(item?.Name, project?.Name), If(item?.ProjectItems, project.ProjectItems).List))
        Next
        Return node
    End Function

    Private Shared Function AllNodes(nodes As TreeNodeCollection) As IEnumerable(Of TreeNode)
        Return nodes.Cast(Of TreeNode).SelectMany(Function(n) {n}.Concat(AllNodes(n.Nodes)))
    End Function

    ''' <summary>
    ''' A click or key selects just its node, a Ctrl+click adds the node to the selection. The node
    ''' the window selects before it has the focus (the first of those given at start) keeps the selection.
    ''' </summary>
    Private Sub ExplorerSelected(sender As Object, e As TreeViewEventArgs)
        If Not _explorer.Focused Then Return
        If (ModifierKeys And Keys.Control) = 0 Then _dte.ExplorerSelection.Clear()
        If Not _dte.ExplorerSelection.Contains(DirectCast(e.Node.Tag, Played)) Then _dte.ExplorerSelection.Add(DirectCast(e.Node.Tag, Played))
        _dte.ExplorerActive = True
        ShowExplorerSelection()
    End Sub

    ''' <summary>The selected nodes stand out by their back colour.</summary>
    Private Sub ShowExplorerSelection()
        For Each node In AllNodes(_explorer.Nodes)
            node.BackColor = If(_dte.ExplorerSelection.Contains(DirectCast(node.Tag, Played)), Color.LightSkyBlue, Color.Empty)
        Next
    End Sub

    Private Sub ExplorerOpened(sender As Object, e As TreeNodeMouseClickEventArgs)
        Dim item = TryCast(e.Node.Tag, ItemModel)
        If item IsNot Nothing AndAlso Not item.IsFolder Then item.Open(EnvDTE.Constants.vsViewKindTextView)
    End Sub

    Private Sub ExplorerMenuOpening(sender As Object, e As ComponentModel.CancelEventArgs)
        Dim selected = _explorer.SelectedNode?.Tag
        Dim barName = If(TypeOf selected Is SolutionModel, "Solution", If(TypeOf selected Is ProjectModel, "Project",
                      If(TypeOf selected Is ItemModel AndAlso DirectCast(selected, ItemModel).IsFolder, "Folder", "Item")))
        ShowControls(_explorer.ContextMenuStrip.Items, DirectCast(_dte.CommandBars.Item(barName), CommandBarModel))
        e.Cancel = _explorer.ContextMenuStrip.Items.Count = 0
    End Sub

    ''' <summary>
    ''' One tab for each open document; the active document's tab is in front, with its selection.
    ''' </summary>
    Private Sub ShowDocuments()
        _showing = True
        For Each page In _documents.TabPages.Cast(Of TabPage).Where(Function(p) Not _dte.OpenDocuments.Contains(DirectCast(p.Tag, DocumentModel))).ToList()
            _documents.TabPages.Remove(page)
        Next
        For Each document In _dte.OpenDocuments.Where(Function(d) Not _documents.TabPages.Cast(Of TabPage).Any(Function(p) p.Tag Is d))
            Dim editor As New TextBox With {.Multiline = True, .ReadOnly = True, .WordWrap = False, .ScrollBars = ScrollBars.Both, .Dock = DockStyle.Fill,
                                            .Font = _dte.EditorFont, .Text = String.Join(vbCrLf, document.Lines), .HideSelection = False}
            editor.ContextMenuStrip = New ContextMenuStrip()
            AddHandler editor.ContextMenuStrip.Opening, Sub(s, e)
                                                            ShowControls(editor.ContextMenuStrip.Items, DirectCast(_dte.CommandBars.Item("Code Window"), CommandBarModel))
                                                            e.Cancel = editor.ContextMenuStrip.Items.Count = 0
                                                        End Sub
            AddHandler editor.KeyUp, Sub() TakeSelection(editor, document)
            AddHandler editor.MouseUp, Sub() TakeSelection(editor, document)
            Dim page As New TabPage(document.Name) With {.Tag = document}
            page.Controls.Add(editor)
            _documents.TabPages.Add(page)
        Next
        Dim active = _documents.TabPages.Cast(Of TabPage).FirstOrDefault(Function(p) p.Tag Is _dte.ActiveDocument)
        If active IsNot Nothing Then
            _documents.SelectedTab = active
            ShowSelection(DirectCast(active.Controls(0), TextBox), _dte.ActiveDocument.Selection)
        End If
        _showing = False
    End Sub

    Private Sub DocumentTabChosen(sender As Object, e As EventArgs)
        If Not _showing AndAlso _documents.SelectedTab IsNot Nothing Then _dte.OpenDocument(DirectCast(_documents.SelectedTab.Tag, DocumentModel))
    End Sub

    Private Sub ShowSelection(editor As TextBox, selection As SelectionModel)
        Dim index = Function(point As PointModel) editor.GetFirstCharIndexFromLine(point.Line - 1) + point.LineCharOffset - 1
        editor.Select(index(selection.TopPoint), index(selection.BottomPoint) - index(selection.TopPoint))
        editor.ScrollToCaret()
        ShowCaret(selection)
    End Sub

    Private Sub TakeSelection(editor As TextBox, document As DocumentModel)
        Dim point = Sub(target As PointModel, index As Integer)
                        Dim line = editor.GetLineFromCharIndex(index)
                        target.MoveToLineAndOffset(line + 1, index - editor.GetFirstCharIndexFromLine(line) + 1)
                    End Sub
        point(document.Selection.AnchorPoint, editor.SelectionStart)
        point(document.Selection.ActivePoint, editor.SelectionStart + editor.SelectionLength)
        _dte.ExplorerActive = False
        ShowCaret(document.Selection)
    End Sub

    Private Sub ShowCaret(selection As SelectionModel)
        _statusText.Text = selection.Document.Name & "  Ln " & selection.ActivePoint.Line & "  Col " & selection.ActivePoint.LineCharOffset
    End Sub

    ''' <summary>
    ''' The menu bar and the visible toolbars, from their command bars.
    ''' </summary>
    Private Sub ShowBars()
        ShowControls(_menu.Items, _dte.CommandBars.ActiveMenuBar)
        _toolbars.Controls.Clear()
        For Each bar In _dte.CommandBars.List.Cast(Of CommandBarModel).Where(Function(b) b.Type = MsoBarType.msoBarTypeNormal AndAlso b.Visible AndAlso b.Controls.Count > 0)
            Dim strip As New ToolStrip With {.Dock = DockStyle.None, .GripStyle = ToolStripGripStyle.Hidden}
            ShowControls(strip.Items, bar, False)
            _toolbars.Controls.Add(strip)
        Next
    End Sub

    ''' <summary>
    ''' The items of a menu or toolbar for a bar's controls; a command's item is shown and
    ''' enabled as QueryStatus says.
    ''' </summary>
    Private Sub ShowControls(items As ToolStripItemCollection, bar As CommandBarModel, Optional inMenu As Boolean = True)
        items.Clear()
        For Each control In bar.Controls.List.Cast(Of CommandBarControlModel).Where(Function(c) c.Visible)
            If control.BeginGroup AndAlso items.Count > 0 Then items.Add(New ToolStripSeparator())
            Dim item As ToolStripItem
            Select Case control.Type
                Case MsoControlType.msoControlPopup
                    Dim menu As New ToolStripMenuItem(control.Caption)
                    ShowControls(menu.DropDownItems, control.CommandBar)
                    AddHandler menu.DropDownOpening, Sub() ShowControls(menu.DropDownItems, control.CommandBar)
                    item = menu
                Case MsoControlType.msoControlComboBox, MsoControlType.msoControlDropdown, MsoControlType.msoControlEdit
                    Dim combo As New ToolStripComboBox()
                    combo.Items.AddRange(control.Entries.ToArray())
                    combo.Text = control.Text
                    AddHandler combo.SelectedIndexChanged, Sub() control.Choose(combo.Text)
                    item = combo
                Case Else
                    item = If(inMenu, New ToolStripMenuItem(control.Caption), DirectCast(New ToolStripButton(control.Caption), ToolStripItem))
                    AddHandler item.Click, Sub() Run(control)
                    If control.Command IsNot Nothing Then
                        Dim status = _dte.Commands.Status(control.Command)
                        item.Visible = (status And vsCommandStatus.vsCommandStatusInvisible) = 0
                        item.Enabled = (status And vsCommandStatus.vsCommandStatusEnabled) <> 0
                    End If
            End Select
            item.ToolTipText = control.TooltipText
            If Not control.Enabled Then item.Enabled = False
            items.Add(item)
        Next
    End Sub

    Private Sub Run(control As CommandBarControlModel)
        Try
            control.Execute()
        Catch ex As Exception
            Report(ex.ToString())
        End Try
    End Sub

    Public Sub Report(message As String)
        Console.Error.WriteLine(message)
        _statusText.Text = message.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries).FirstOrDefault()
    End Sub

    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        If _dte.ExplorerActive Then _explorer.Focus() Else _documents.SelectedTab?.Controls(0).Focus()
        If CommandAtStart Is Nothing Then Return
        BeginInvoke(Sub()
                        Dim command = _dte.Commands.Find(CommandAtStart)
                        If command Is Nothing Then
                            Report("No command " & CommandAtStart & ".")
                            Return
                        End If
                        Try
                            If Not _dte.Commands.Run(command) Then Report(command.Name & " is not enabled or was not handled.")
                        Catch ex As Exception
                            Report(ex.ToString())
                        End Try
                    End Sub)
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        _dte.Events.SolutionEvents.RaiseClosing()
        AddInModel.ShutDownAll(_dte)
        MyBase.OnFormClosed(e)
    End Sub
End Class

' Extends the WinForms tree view with three-state check boxes drawn from the state image list,
' where each node's state image index is its check state. A click on a state icon, or Space on the
' selected node, goes through ToggleNode: the node and every descendant take the new state, then
' UpdateParentState walks up the ancestors, making each one checked, unchecked or partly checked
' from its children. GetCheckState and SetCheckState are the only translation between indices and
' TreeLoadMode values. The expand and collapse overrides stop a click on a box from also opening
' or closing the node.
Option Strict Off
Option Explicit On 
Namespace PrintPreview
Friend NotInheritable Class CheckableTreeView
	Inherits System.Windows.Forms.TreeView
	
	Friend Structure TvItem
		Friend Mask As Integer
		Friend HItem As IntPtr
		Friend State As Integer
		Friend StateMask As Integer
		Friend PszText As Integer
		Friend CchTextMax As Integer
		Friend IImage As Integer
		Friend ISelectedImage As Integer
		Friend IChildren As Integer
		Friend LParam As Integer
	End Structure
	
	Friend Structure NativePoint
		Friend X As Integer
		Friend Y As Integer
	End Structure
	
	Friend Structure HitTestInfo
		Friend Location As NativePoint
		Friend Flags As Integer
		Friend ItemHandle As IntPtr
	End Structure
	
	Friend Sub New()
		MyBase.New()
	End Sub
	
	Friend Sub New(ByVal imageList As System.Windows.Forms.ImageList)
		MyBase.New()
		
		' The state image list: index 1 is shown as unchecked, 2 as checked and 3 as partly
		' checked, and a node without a state image shows no box.
		MyBase.StateImageList = imageList
	End Sub
	
	''' <summary>
	''' Gives the node and all its descendants the same state, depth first; a descendant that had no
	''' box gets one, since the index is written whatever it held before.
	''' </summary>
	Private Sub SetStateRecursive(ByVal node As System.Windows.Forms.TreeNode, ByVal state As TreeLoadMode)
		If node Is Nothing Then
			Exit Sub
		End If
		
		SetCheckState(node, state)
		Dim child As System.Windows.Forms.TreeNode
		For Each child In node.Nodes
			SetStateRecursive(child, state)
		Next 
	End Sub
	
	''' <summary>
	''' Recomputes a node's state from its direct children, then repeats for each ancestor up to the
	''' root. A node with no box stops the walk there, so ancestors above it keep their state.
	''' </summary>
	Private Sub UpdateParentState(ByVal node As System.Windows.Forms.TreeNode)
		Dim allUnselected As Boolean = True
		Dim allSelected As Boolean = True
		
		If node Is Nothing Then
			Exit Sub
        End If

        If GetCheckState(node) = TreeLoadMode.[Error] Then
            Exit Sub
        End If

        Dim child As System.Windows.Forms.TreeNode
        For Each child In node.Nodes
            ' Children with no box fall to Case Else and change neither flag.
            Select Case GetCheckState(child)
                Case TreeLoadMode.Unselected
                    allSelected = False
                Case TreeLoadMode.Selected
                    allUnselected = False
                Case TreeLoadMode.PartiallySelected
                    allSelected = False
                    allUnselected = False
                Case Else
            End Select

            ' Once both flags are false the answer is partly checked, so the remaining children
            ' are skipped; children Selected then Unselected clear allUnselected and then
            ' allSelected, leaving the loop after the second child.
            If Not allUnselected And Not allSelected Then
                Exit For
            End If
        Next

        ' If no child was counted, both flags stay true and unchecked wins because it is tested
        ' first.
        If allUnselected Then
            SetCheckState(node, TreeLoadMode.Unselected)
        ElseIf allSelected Then
            SetCheckState(node, TreeLoadMode.Selected)
        Else
            SetCheckState(node, TreeLoadMode.PartiallySelected)
        End If

        If node.Parent Is Nothing Then
            Exit Sub
        Else
            UpdateParentState(node.Parent)
        End If

    End Sub

    Friend Function GetCheckState(ByVal node As System.Windows.Forms.TreeNode) As TreeLoadMode
        Dim state As TreeLoadMode

        ' The state image index is the check state; a node without one (-1) has no box.
        Select Case node.StateImageIndex
            Case -1, 0
                state = TreeLoadMode.[Error]
            Case 1
                state = TreeLoadMode.Unselected
            Case 2
                state = TreeLoadMode.Selected
            Case 3
                state = TreeLoadMode.PartiallySelected
            ' Any index above 3 leaves state at its default of 0, read as Error like a node
            ' without a box.
            Case Else
        End Select

        Return state
    End Function

    ''' <summary>
    ''' Error and any value outside the four cases leave lParam at 0, which becomes index -1 and
    ''' removes the box.
    ''' </summary>
    Friend Sub SetCheckState(ByVal node As System.Windows.Forms.TreeNode, ByVal state As TreeLoadMode)
        Dim lParam As Integer

        If node Is Nothing Then
            Exit Sub
        End If

        Select Case state
            Case TreeLoadMode.[Error]
                lParam = 0
            Case TreeLoadMode.Unselected
                lParam = 1
            Case TreeLoadMode.Selected
                lParam = 2
            Case TreeLoadMode.PartiallySelected
                lParam = 3
            Case Else
        End Select

        node.StateImageIndex = If(lParam = 0, -1, lParam)
    End Sub

    Private Sub ToggleNode(ByVal node As System.Windows.Forms.TreeNode)
        Dim state As TreeLoadMode

        state = GetCheckState(node)
        ' BeginUpdate holds redrawing while many indices change, until EndUpdate below.
        BeginUpdate()

        Select Case state
            Case TreeLoadMode.Unselected
                SetStateRecursive(node, TreeLoadMode.Selected)
            ' Partly checked goes to unchecked, not checked, so a second toggle then checks the
            ' whole subtree.
            Case TreeLoadMode.Selected, TreeLoadMode.PartiallySelected
                SetStateRecursive(node, TreeLoadMode.Unselected)
            Case Else
        End Select

        ' Runs even for a node without a box, whose own state is unchanged; a root node passes
        ' Nothing and nothing happens.
        UpdateParentState(node.Parent)
        EndUpdate()
    End Sub

    ''' <summary>
    ''' The position is in screen coordinates, so it is mapped to client coordinates before the hit
    ''' test.
    ''' </summary>
    Private Function GetStateIconNodeAtScreen(ByVal screenX As Integer, ByVal screenY As Integer) As System.Windows.Forms.TreeNode
        Dim clientPoint As System.Drawing.Point
        clientPoint = MyBase.PointToClient(New System.Drawing.Point(screenX, screenY))
        Return GetStateIconNodeAt(clientPoint.X, clientPoint.Y)
    End Function

    Private Function GetStateIconNodeAt(ByVal x As Integer, ByVal y As Integer) As System.Windows.Forms.TreeNode
        Dim info As System.Windows.Forms.TreeViewHitTestInfo = MyBase.HitTest(x, y)
        Dim result As System.Windows.Forms.TreeNode = Nothing

        If info.Node IsNot Nothing Then
            ' Only a point on the state icon counts, so clicks on the label or the expand button
            ' do not toggle.
            If info.Location = System.Windows.Forms.TreeViewHitTestLocations.StateImage Then
                result = info.Node
            End If
        End If

        Return result
    End Function


#Region "Keydown, MouseUp Event Handlers"
    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim node As System.Windows.Forms.TreeNode
        Dim hit As Object

        MyBase.OnMouseUp(e)

        ' The hit test uses the release point, so a press on one box and a release on another
        ' toggles the second.
        hit = GetStateIconNodeAt(e.X, e.Y)
        node = CType(hit, System.Windows.Forms.TreeNode)
        If Not (node Is Nothing) Then
            ToggleNode(node)
        End If
    End Sub

    Protected Overrides Sub OnKeyUp(ByVal e As System.Windows.Forms.KeyEventArgs)
        MyBase.OnKeyUp(e)
        ' Space acts on the selected node wherever the mouse is.
        If e.KeyCode = System.Windows.Forms.Keys.Space Then
            If Not MyBase.SelectedNode Is Nothing Then
                ToggleNode(MyBase.SelectedNode)
            End If
        End If
    End Sub
#End Region

#Region "Expand, Collapse Event Handlers"
    ''' <summary>
    ''' The event carries no point, so the current cursor is tested; over a state icon the expand is
    ''' cancelled, so a double-click on a box does not open the node, and a keyboard expand is
    ''' cancelled too while the cursor rests on a box.
    ''' </summary>
    Protected Overrides Sub OnBeforeExpand(ByVal e As System.Windows.Forms.TreeViewCancelEventArgs)
        Dim node As System.Windows.Forms.TreeNode

        node = GetStateIconNodeAtScreen(MousePosition.X, MousePosition.Y)
        If Not node Is Nothing Then
            e.Cancel = True
        End If
        ' Cancel is set before the base call, so handlers of the event already see it.
        MyBase.OnBeforeExpand(e)
    End Sub

    ''' <summary>
    ''' Same test as before expanding, so a click on a box does not collapse its node.
    ''' </summary>
    Protected Overrides Sub OnBeforeCollapse(ByVal e As System.Windows.Forms.TreeViewCancelEventArgs)
        Dim node As System.Windows.Forms.TreeNode

        node = GetStateIconNodeAtScreen(MousePosition.X, MousePosition.Y)
        If Not node Is Nothing Then
            e.Cancel = True
        End If
        MyBase.OnBeforeCollapse(e)
    End Sub
#End Region

    ''' <summary>
    ''' Adds a node showing the same image whether selected or not, then sets its box; the states of
    ''' its ancestors are not recomputed here.
    ''' </summary>
    Friend Function AddNode(ByVal nodes As System.Windows.Forms.TreeNodeCollection, ByVal text As String, ByVal imageIndex As Integer, ByVal state As TreeLoadMode) As System.Windows.Forms.TreeNode
        Dim node As New System.Windows.Forms.TreeNode(text)

        node.ImageIndex = imageIndex
        node.SelectedImageIndex = imageIndex
        nodes.Add(node)
        SetCheckState(node, state)
        Return node
    End Function
End Class

''' <summary>
''' The check state of a tree node: the index of its state image, saved as that number.
''' Checked is the name the tree builders and ExportForm give the selected state.
''' </summary>
Friend Enum TreeLoadMode
    [Error] = 0
    Unselected = 1
    Selected = 2
    PartiallySelected = 3
    Checked = Selected
    ''' <summary>
    ''' Checked and Standard share the value 2 with Selected, so a Select Case on Selected also
    ''' matches them.
    ''' </summary>
    Standard = Checked
End Enum

Friend Enum TreeNodeKind
    ''' <summary>
    ''' Project has the value 2, the same number as the checked state.
    ''' </summary>
    Project = TreeLoadMode.Checked
End Enum
End Namespace

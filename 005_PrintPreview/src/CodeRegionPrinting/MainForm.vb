' Shows a copy of an outlining tree with check boxes and keeps the check states consistent as the
' user edits them. BuildTree must run before LoadButton is used, because it creates the settings
' store and keeps the options form that LoadButton_Click relies on. On load, a document is read
' from the store, each checked node is walked against it, and the result is written back before
' the options form prints. ResetButton drops the store and closes the form.
Option Compare Text
Option Strict Off
Option Explicit On

Namespace CodeRegionPrinting
Friend NotInheritable Class MainForm
    ''' <summary>
    ''' Created and opened in BuildTree; LoadButton_Click and WriteTreeNodeXML call it.
    ''' </summary>
    Private options As IsolatedSettingsStore
    ''' <summary>
    ''' Options form passed to BuildTree; LoadButton_Click calls PrintDocument on it after the file
    ''' is written.
    ''' </summary>
    Private details As PrintOptionsForm

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub Form1_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Me.Text = CodeExtractor.TemplateName

    End Sub

    ''' <summary>
    ''' The order is load, walk the tree, write, then print, so printing sees the written file. The
    ''' button is disabled and a wait cursor shown until the Finally block restores both, even when
    ''' a step fails and the error is shown in a message box.
    ''' </summary>
    Private Sub LoadButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles LoadButton.Click
        Dim doc As System.Xml.XmlDocument

        Me.Cursor = Cursors.WaitCursor
        Try
            Me.LoadButton.Enabled = False
            doc = options.LoadDocument(CodeExtractor.GetVersionText())
            WriteTreeViewXML(NodeTree, doc)
            options.WriteXmlFile(doc, "")

            details.PrintDocument()

        Catch ex As Exception
            MsgBox(ex.Message)

        Finally
            Me.Cursor = Cursors.Default
            Me.LoadButton.Enabled = True
        End Try
    End Sub

    Private Sub ResetButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ResetButton.Click
        options = Nothing
        Me.Close()
    End Sub

#Region "Outlining"
    ''' <summary>
    ''' Opens the store at a path derived from the about text, then rebuilds the tree under a fixed
    ''' root and expands it so every node is visible.
    ''' </summary>
    Friend Sub BuildTree(ByVal optionsForm As PrintOptionsForm, ByVal sourceTree As System.Windows.Forms.TreeView)
        Dim settingsFile As String

        options = New IsolatedSettingsStore
        settingsFile = CodeExtractor.GetAboutText()
        options.OpenStore(EventHub.GetPathPart(settingsFile, 285, 272))

        details = optionsForm

        CopyTreeView(sourceTree)
        Me.NodeTree.ExpandAll()

    End Sub


#Region "Outlining"
    ''' <summary>
    ''' Copies a node depth-first, keeping Text and Tag. A Nothing destination makes the copy a root
    ''' of NodeTree. Otherwise it becomes a child of the destination, so the source hierarchy is
    ''' reproduced.
    ''' </summary>
    Private Sub AddTreeNodeXML(ByVal destTree As System.Windows.Forms.TreeNode, ByVal newTree As System.Windows.Forms.TreeNode)
        If destTree Is Nothing Then
            destTree = Me.NodeTree.Nodes.Add(newTree.Text)
        Else
            destTree = destTree.Nodes.Add(newTree.Text)
        End If
        destTree.Tag = newTree.Tag

        For Each myTreeNode As TreeNode In newTree.Nodes
            ' Save the child nodes.
            AddTreeNodeXML(destTree, myTreeNode)
        Next myTreeNode

    End Sub

    ''' <summary>
    ''' Every root of the source tree becomes a child of a new "Outlining" root, so the copy has one
    ''' extra level at the top.
    ''' </summary>
    Private Sub CopyTreeView(ByVal sourceTree As System.Windows.Forms.TreeView)
        Dim myTreeNode As TreeNode

        ' Add a root TreeNode.
        myTreeNode = Me.NodeTree.Nodes.Add("Outlining")
        myTreeNode.Tag = CodeExtractor.OutlineKind.Outlining

        For Each myTreeNode2 As TreeNode In sourceTree.Nodes
            ' Save the child nodes.
            AddTreeNodeXML(myTreeNode, myTreeNode2)
        Next myTreeNode2

    End Sub

    ''' <summary>
    ''' Walks only the roots; WriteTreeNodeXML recurses into each subtree.
    ''' </summary>
    Private Sub WriteTreeViewXML(ByVal myTree As System.Windows.Forms.TreeView, ByRef xmlnode As System.Xml.XmlDocument)
        ' Save the information for each child node.
        For Each selectedNode As System.Windows.Forms.TreeNode In myTree.Nodes
            WriteTreeNodeXML(selectedNode, xmlnode)
        Next selectedNode

    End Sub
    Private Sub WriteTreeNodeXML(ByVal myTreeNode As System.Windows.Forms.TreeNode, ByRef xmlnode As System.Xml.XmlDocument)
        Dim enumOutlining As Integer
        Dim myText As String

        ' Tag holds either the OutlineKind set in CopyTreeView or the value copied from the source
        ' node; CInt fails on a tag that is not numeric.
        enumOutlining = CInt(myTreeNode.Tag)
        If myTreeNode.Checked Then
            myText = ""
            Select Case enumOutlining
                Case 1
                    myText = ""
                Case 2, 7, 8, 14, 15
                    myText = ""
                Case 3
                    myText = ""
                Case 4
                    myText = ""
                Case 5
                    myText = ""
                Case 6
                    myText = ""
                Case 9
                    myText = ""
                Case 10
                    myText = ""
                Case 11
                    myText = ""
                Case 12
                    myText = ""
                Case 13
                    myText = ""
                Case 16
                    myText = ""
                Case 17
                    myText = ""
                Case 18
                    myText = ""
            End Select

            If myText <> "" Then
                options.ReplaceNode(myText, xmlnode)
            End If
        End If

        ' Children are visited whether or not this node is checked.
        For Each myTreeNode2 As TreeNode In myTreeNode.Nodes
            ' Save the child nodes.
            WriteTreeNodeXML(myTreeNode2, xmlnode)
        Next myTreeNode2
    End Sub

    ''' <summary>
    ''' Sets the node and all its descendants to the same state. Each assignment raises AfterCheck
    ''' again, which the handlers below must absorb.
    ''' </summary>
    Private Sub CheckChildNodes(ByVal parentNode As System.Windows.Forms.TreeNode, ByVal isChecked As Boolean)
        Try
            If Not parentNode Is Nothing Then
                parentNode.Checked = isChecked
                For Each childNode As TreeNode In parentNode.Nodes
                    CheckChildNodes(childNode, isChecked)
                Next childNode
            End If
        Catch ex As Exception
            CodeExtractor.ShowError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Clears Checked on this node and on every ancestor up to the root. For example, checking a
    ''' leaf clears its parent and grandparent.
    ''' </summary>
    Private Sub UncheckParentNodes(ByVal parentNode As System.Windows.Forms.TreeNode, ByVal value As Boolean)
        Dim errorText As String = ""

        Try
            If Not parentNode Is Nothing Then
                parentNode.Checked = False
                If Not IsNothing(parentNode.Parent) Then
                    UncheckParentNodes(parentNode.Parent, value)
                End If
            End If
        Catch ex As Exception
            CodeExtractor.ShowError(ex, errorText)
        End Try
    End Sub
#End Region
#End Region

    Private Sub NodeTree_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles NodeTree.AfterCheck
        ' Static, so it persists between calls. The assignments made inside re-enter this handler,
        ' and the flag makes those nested calls do nothing.
        Static busy As Boolean
        Dim errorText As String = ""
        Dim checkedNode As TreeNode

        Try
            If Not busy Then
                busy = True
                checkedNode = e.Node
                ' Children follow the node's new state. Parents are then cleared, so a parent
                ' stays checked only when it was checked itself.
                CheckChildNodes(checkedNode, checkedNode.Checked)
                UncheckParentNodes(checkedNode.Parent, False)
                busy = False
            End If
        Catch ex As Exception
            CodeExtractor.ShowError(ex, errorText)
        End Try
    End Sub

    ''' <summary>
    ''' This also handles AfterCheck, so it runs alongside NodeTree_AfterCheck for every check
    ''' change. For a change made by the user, it pushes the node's state to its children and then
    ''' puts the node's own state back.
    ''' </summary>
    Public Sub ApplyCheckToChildNodes(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles NodeTree.AfterCheck
        Dim errorText As String = ""
        Dim wasChecked As Boolean

        Try
            ' Changes made in code report Action Unknown. Returning for those keeps the handler
            ' from reacting to its own assignments.
            If e.Action = System.Windows.Forms.TreeViewAction.Unknown Then
                Exit Sub
            End If
            wasChecked = e.Node.Checked
            CheckChildNodes(e.Node, e.Node.Checked)
            e.Node.Checked = wasChecked
        Catch ex As Exception
            CodeExtractor.ShowError(ex, errorText)
        End Try
    End Sub

    Friend Structure StopwatchHolder
        Friend Watch As Stopwatch
    End Structure
    ''' <summary>
    ''' Joins the string forms of both values, e.g. 1 and "a" give "1a". key and check do not affect
    ''' the result.
    ''' </summary>
    Friend Shared Function ConcatObjects(Of T0, T1)(ByVal first As T0, ByVal second As T1, ByVal key As Integer, ByVal check As Integer) As Object
        Return CStr(CObj(first)) & CStr(CObj(second))
    End Function

    ''' <summary>
    ''' Returns System.IO.Directory.Exists for path; the other arguments do not change the answer.
    ''' </summary>
    Friend Shared Function DirectoryExists(ByVal path As String, ByVal key As Integer, ByVal check As Char) As Boolean
        Return System.IO.Directory.Exists(path)
    End Function

    ''' <summary>
    ''' Returns the combo box's own item collection, so adding to it changes the list shown.
    ''' </summary>
    Friend Shared Function GetItems(ByVal combo As ComboBox, ByVal key As Integer, ByVal check As Integer) As ComboBox.ObjectCollection
        Return combo.Items
    End Function

End Class
End Namespace

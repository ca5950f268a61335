' Shows the solution's code as a tree of check boxes and lets the user save and reload which nodes
' are checked as a text file. The checked nodes are then passed to a print, preview or export run.
' RebuildTree creates the tree and puts it in the content panel; the save and load routines walk
' it recursively from its first root node. PreviousTree turns the check marks into the collection
' the print helper receives. Closing the form only hides it, so one instance and its tree live on
' between uses, and Option Compare Text makes string comparisons here, such as the tool bar tag
' matching, ignore case.
Option Compare Text

Imports EnvDTE
Imports System.IO

Namespace PrintPreview

    Friend NotInheritable Class ExportForm

        Private WithEvents mDisableSol As SolutionEvents
        Private WithEvents mDisableItem As ProjectItemsEvents
        ''' <summary>
        ''' The tree currently shown in ContentPanel; RebuildTree replaces it, and the other
        ''' routines read it starting from Nodes(0).
        ''' </summary>
        Private myTV As CheckableTreeView
        Private Table As Hashtable = New Hashtable

        Friend Sub New()
            MyBase.New()
            Me.InitializeComponent()
        End Sub

        ''' <summary>
        ''' Asks for a target file and writes the check state of every node under the first root;
        ''' cancelling the dialog leaves the name empty and nothing is written.
        ''' </summary>
        Private Sub savefile()
            Dim mywriter As System.IO.StreamWriter
            Dim fn As String = ""

            Try
                CodeExtractor.Logger.Initialize("", "", "")
                With Me.SaveDialog
                    .Filter = "Text Files (*.txt)|*.txt"
                    .FilterIndex = 2
                    .DefaultExt = "txt"
                    .CheckPathExists = True
                    .FileName = ""
                    If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                        fn = .FileName
                    End If
                End With

                If fn = "" Then
                    Exit Sub
                End If
                ' CreateText overwrites an existing file of that name.
                mywriter = System.IO.File.CreateText(fn)
                Me.SaveTree(Me.myTV.Nodes(0), mywriter)
                mywriter.Close()
            Catch ex As Exception
                CodeExtractor.ShowError(ex, "Saving File in Connect")
            End Try
        End Sub

        ''' <summary>
        ''' Writes one line per node in depth-first order, parent before children: the node's
        ''' FullPath, a comma and its check state as an integer, so a node whose state converts to 1
        ''' gives a line such as "Sol\Proj,1". An exception is caught inside the call for that node,
        ''' so it ends only that node's subtree while the caller's loop goes on with the siblings.
        ''' </summary>
        Private Sub SaveTree(ByVal TN As System.Windows.Forms.TreeNode, ByVal fw As System.IO.StreamWriter)
            Dim TNC As System.Windows.Forms.TreeNodeCollection, TMPTN As System.Windows.Forms.TreeNode
            Dim TNT As TreeLoadMode
            Try
                CodeExtractor.Logger.Initialize("", "", "")
                TNT = myTV.GetCheckState(TN)
                fw.WriteLine(String.Format("{0}{1}{2}", TN.FullPath, ",", CInt(TNT)))
                TNC = TN.Nodes
                For Each TMPTN In TNC
                    SaveTree(TMPTN, fw)
                Next
            Catch ex As Exception
                CodeExtractor.ShowError(ex, "Save Tree")
            End Try

        End Sub

        ''' <summary>
        ''' Reads a file written by savefile into a path-to-state table, then applies that table to
        ''' the whole current tree.
        ''' </summary>
        Private Sub loadfile()

            Dim fn As String = ""
            Dim BTNS As Hashtable
            Dim fileNum As Integer
            Dim I As Integer
            Dim strTmp As String
            Dim s() As String
            BTNS = New Hashtable
            Try
                CodeExtractor.Logger.Initialize("", "", "")
                With Me.OpenDialog
                    .Filter = "Text Files (*.txt)|*.txt"
                    .FilterIndex = 2
                    .DefaultExt = "txt"
                    .CheckFileExists = True
                    .FileName = ""
                    If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                        fn = .FileName
                    End If
                End With

                If fn = "" Then
                    Exit Sub
                End If
                fileNum = FreeFile()
                FileOpen(fileNum, fn, OpenMode.Input)
                I = 1
                Do While Not EOF(fileNum)

                    strTmp = LineInput(fileNum)

                    s = strTmp.Split(","c)
                    ' A line without a comma has no s(1), and a path seen twice makes Add throw;
                    ' both errors are swallowed, so such lines are skipped and the first entry for
                    ' a path wins.
                    Try
                        BTNS.Add(s(0), s(1))
                    Catch ex As Exception
                    End Try
                    I += 1
                Loop

                ' The table is filled completely before any node is touched, so the tree is
                ' updated in a single pass.
                LoadTree(Me.myTV.Nodes(0), BTNS)
                FileClose(fileNum)

            Catch ex As Exception
                CodeExtractor.ShowError(ex, "Opening File in Connect")
            End Try

        End Sub

        ''' <summary>
        ''' Sets each node's state from the table by exact FullPath, converting the stored text such
        ''' as "1" to TreeLoadMode. A node the file does not mention becomes Unselected, so loading
        ''' replaces the current check marks rather than merging with them. The lookup uses the
        ''' Hashtable's default comparer, so Option Compare Text does not make it ignore case.
        ''' </summary>
        Private Sub LoadTree(ByVal treeN As System.Windows.Forms.TreeNode, ByVal bt As Hashtable)
            Dim tmpTn As System.Windows.Forms.TreeNode
            Dim treeNC As System.Windows.Forms.TreeNodeCollection
            Dim nodeState As TreeLoadMode

            Try
                CodeExtractor.Logger.Initialize("", "", "")
                If bt.Contains(treeN.FullPath) Then

                    nodeState = CType(bt(treeN.FullPath), TreeLoadMode)

                    myTV.SetCheckState(treeN, nodeState)
                Else
                    myTV.SetCheckState(treeN, TreeLoadMode.Unselected)
                End If

                treeNC = treeN.Nodes
                For Each tmpTn In treeNC
                    LoadTree(tmpTn, bt)
                Next

            Catch ex As Exception
                CodeExtractor.ShowError(ex, "Opening File in LoadTree")
            End Try
        End Sub


        ''' <summary>
        ''' Gathers the nodes a print run should handle. A checked node is added without visiting
        ''' its children when it has image index 9, or when it is tagged with a solution, project,
        ''' project item, namespace, module or class, so it stands for its whole subtree. Any other
        ''' checked code element is added and its children are searched too, and an unchecked node
        ''' is skipped while its children are still searched. For example, an unchecked project
        ''' holding a checked class yields just the class node.
        ''' </summary>
        Private Sub PreviousTree(ByVal TN As System.Windows.Forms.TreeNode, ByVal colTmp As Microsoft.VisualBasic.Collection)
            Dim nodeTag As CodeExtractor.NodeTag = CType(TN.Tag, CodeExtractor.NodeTag)
            Dim element As CodeElement
            Dim treeNC As System.Windows.Forms.TreeNodeCollection
            Dim tmpTn As System.Windows.Forms.TreeNode

            Try
                CodeExtractor.Logger.Initialize("", "", "")
                If Me.myTV.GetCheckState(TN) = TreeLoadMode.Checked Then
                    If TN.ImageIndex = 9 Then
                        colTmp.Add(TN)
                    ElseIf TypeOf nodeTag.Value Is Solution Or TypeOf nodeTag.Value Is Project Or TypeOf nodeTag.Value Is ProjectItem Then
                        colTmp.Add(TN)
                    Else
                        element = CType(nodeTag.Value, CodeElement)
                        If element.Kind = vsCMElement.vsCMElementNamespace Or element.Kind = vsCMElement.vsCMElementModule Or element.Kind = vsCMElement.vsCMElementClass Then
                            colTmp.Add(TN)
                        Else
                            colTmp.Add(TN)
                            treeNC = TN.Nodes
                            For Each tmpTn In treeNC
                                PreviousTree(tmpTn, colTmp)
                            Next
                        End If
                    End If
                Else
                    treeNC = TN.Nodes
                    For Each tmpTn In treeNC
                        PreviousTree(tmpTn, colTmp)
                    Next
                End If

            Catch ex As Exception
                CodeExtractor.ShowError(ex, "Opening File in ")
            End Try
        End Sub

        ''' <summary>
        ''' Cancels every close request and hides the form instead, so the instance and its tree
        ''' survive and can be shown again.
        ''' </summary>
        Private Sub ListenToToolBarDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
            e.Cancel = True
            Me.Visible = False
        End Sub

        Private Sub ExportForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            CodeExtractor.Messages.DisplayMessage(CodeExtractor.ActionKind.Localize, Me, True)
            Me.Text = CodeExtractor.OutputFolder
        End Sub

        ''' <summary>
        ''' Builds the tree the first time the form's visibility changes with an empty tree; later
        ''' show and hide changes keep the existing tree and its check marks.
        ''' </summary>
        Private Sub ListenToToolBarClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
            If Me.myTV.Nodes.Count = 0 Then
                Me.RebuildTree()
            End If
        End Sub

        ''' <summary>
        ''' Each of the three known buttons picks the kind of run; any other button opens the
        ''' replace dialog and returns without collecting nodes.
        ''' </summary>
        Private Sub ToolBarOpenFile_Click(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles CommandToolBar.ButtonClick

            Dim previewhelper As ProjectItemPrinter
            Dim printKind As CodeExtractor.ContextKind
            Dim strg As String
            Dim colTmp As Microsoft.VisualBasic.Collection
            colTmp = New Microsoft.VisualBasic.Collection
            Try
                CodeExtractor.Logger.Initialize("", "", "")
                strg = CStr(e.Button.Tag)

                ' The buttons' tags are hidden strings, so each button is matched by itself.
                Select Case True
                    Case e.Button Is Me.RefreshButton
                        printKind = CodeExtractor.ContextKind.Export

                    Case e.Button Is Me.CloseButton
                        printKind = CodeExtractor.ContextKind.Preview

                    Case e.Button Is Me.PrintButton
                        printKind = CodeExtractor.ContextKind.Print

                    Case Else
                        CodeExtractor.Replacer.ShowDialog()
                        Exit Sub
                End Select

                CodeExtractor.ConnectContext.CommandRouter.Command = CodeExtractor.CommandKind.TreeElements
                ' With no root node there is nothing to collect, so no run starts.
                If Me.myTV.Nodes.Count >= 1 Then
                    previewhelper = New ProjectItemPrinter
                    PreviousTree(Me.myTV.Nodes(0), colTmp)
                    ' The helper receives both the collected nodes and the tree itself.
                    previewhelper.RunPrintCommand(printKind, colTmp, Me.myTV)
                    previewhelper.Dispose()
                    previewhelper = Nothing
                End If

            Catch ex As Exception
                CodeExtractor.ShowError(ex, "Open File")
            Finally
            End Try
        End Sub

        Private Sub ToolBarButton_Click(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles MainToolBar.ButtonClick
            Dim strBtnTag As String
            Try
                CodeExtractor.Logger.Initialize("", "", "")
                strBtnTag = CStr(e.Button.Tag)
                ' With Option Compare Text these tags match whatever their case; an unrecognised
                ' tag does nothing.
                Select Case strBtnTag
                    Case "Preview Config"
                        Me.RebuildTree()

                    Case "Save"
                        savefile()

                    Case "Open"
                        loadfile()
                End Select
            Catch ex As Exception
                CodeExtractor.ShowError(ex, "Open File")
            End Try
        End Sub


        ''' <summary>
        ''' Builds a fresh tree from the host's current solution and swaps it into the content
        ''' panel, which drops all check marks. The old tree is disposed only when BuildTree
        ''' returned a different instance, because disposing the returned one would destroy the tree
        ''' just installed.
        ''' </summary>
        Friend Sub RebuildTree()
            Dim myFrm As CodeTreeForm
            myFrm = New CodeTreeForm
            Me.Tips.AutoPopDelay = 5000
            Me.Tips.InitialDelay = 1000
            Me.Tips.ReshowDelay = 500
            Me.Tips.ShowAlways = True
            Dim oldTV As CheckableTreeView = Me.myTV
            Me.myTV = myFrm.BuildTree(CodeExtractor.HostInstance.Solution, True)
            ' Clearing the panel first detaches the old tree before it is disposed.
            Me.ContentPanel.Controls.Clear()
            If oldTV IsNot Nothing AndAlso oldTV IsNot Me.myTV Then
                oldTV.Dispose()
            End If
            Me.ContentPanel.Controls.Add(Me.myTV)

            Me.myTV.Dock = System.Windows.Forms.DockStyle.Fill
            Me.myTV.Location = New System.Drawing.Point(0, 0)
            Me.myTV.Name = "myTV"
            ' With Dock set to Fill, the panel's layout decides the final size.
            Me.myTV.Size = New System.Drawing.Size(472, 334)

            Me.Tips.SetToolTip(Me.myTV, "Click here for 1, Select All")
            Me.myTV.Visible = True
        End Sub

        ''' <summary>
        ''' Each of these project and solution change handlers rebuilds the whole tree, dropping the
        ''' current check marks; none carries a Handles clause, so each runs only when attached with
        ''' AddHandler.
        ''' </summary>
        Private Sub RefreshProject_ItemAdded(ByVal ProjectItem As ProjectItem)
            Me.RebuildTree()
        End Sub

        Private Sub RefreshProject_itemremoved(ByVal ProjectItem As ProjectItem)
            Me.RebuildTree()
        End Sub


        Private Sub RefreshProject_ItemrenamedEventArgs(ByVal ProjectItem As ProjectItem, ByVal OldName As String)
            Me.RebuildTree()
        End Sub
        Private Sub RefreshProject_ProjectAdded(ByVal Project As Project)
            Me.RebuildTree()
        End Sub

        Private Sub RefreshProject_ProjectRemoved(ByVal Project As Project)
            Me.RebuildTree()
        End Sub
        Private Sub RefreshProject_ProjectRenamed(ByVal Project As Project, ByVal OldName As String)
            Me.RebuildTree()
        End Sub

        Private Sub RefreshTree_Opened()
            Me.RebuildTree()
        End Sub

        Private Sub ExportForm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        End Sub

        ''' <summary>
        ''' T1 must be String at run time, because DirectCast through Object throws
        ''' InvalidCastException for any other class.
        ''' </summary>
        Friend Shared Function FindText(Of T0 As System.Windows.Forms.RichTextBox, T1 As Class)(ByVal box As T0, ByVal text As T1, ByVal start As Integer, ByVal options As System.Windows.Forms.RichTextBoxFinds, ByVal key1 As Integer, ByVal key2 As Char) As Integer
            ' The 0-based position of the text from start on, or -1 when it is not found.
            Return box.Find(DirectCast(CObj(text), String), start, options)
        End Function

        ''' <summary>
        ''' A key stored with a Nothing value also returns Nothing, so that case looks the same as a
        ''' missing key, and a Nothing key makes the Hashtable throw ArgumentNullException.
        ''' </summary>
        Friend Shared Function GetHashValue(ByVal table As Hashtable, ByVal key As Object, ByVal key1 As Integer, ByVal key2 As Char) As Object
            ' Nothing when the key is missing.
            Return table(key)
        End Function

        ''' <summary>
        ''' Sets header as the page header of layout, replacing any header set before.
        ''' </summary>
        Friend Shared Sub SetPageHeader(Of T0 As C1.C1Preview.RenderObject, T1 As C1.C1Preview.PageLayout)(ByVal layout As T1, ByVal header As T0, ByVal key1 As Integer, ByVal key2 As Integer)
            layout.PageHeader = header
        End Sub

    End Class
End Namespace

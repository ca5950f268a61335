' Builds a tree of code-model nodes beneath a given TreeNode by walking an EnvDTE code element and
' recursing into its members. Each call handles one element. It checks that the element belongs to
' the requested project item, adds one node whose text and icon depend on the element kind,
' attaches a CodeExtractor.NodeTag describing it, and shows the element in InputBox. Classes,
' modules, structures, namespaces and interfaces collect their members into a SortedList keyed by
' full name and start line, then call the same method for each entry in key order. Functions and
' properties are leaves. Errors are caught inside each call and passed to CodeExtractor.ShowError,
' so a failing element does not stop its siblings.
Option Compare Text
Option Strict Off
Option Explicit On

Imports EnvDTE

Namespace PrintPreview
    Partial Friend NotInheritable Class CodeTreeForm
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Adds the node for mySelectedCode under myNode and, for container kinds, recursively adds
        ''' that element's members under the new node. proj is used only to build each tag's Key and
        ''' is passed down unchanged. projItem is the file whose elements are wanted. A Nothing
        ''' element adds no node.
        ''' </summary>
        Private Sub PopulateElementNodes(ByVal myNode As TreeNode, ByVal proj As Project, ByVal projItem As ProjectItem, ByVal mySelectedCode As EnvDTE.CodeElement)
            Dim member As CodeElement
            Dim Ettester As CodeElements
            Dim CodeNames As System.Collections.SortedList
            Dim Counter As Integer
            Dim TotCounter As Integer
            Dim NewNode As TreeNode
            ' Set to a description of each member just before that member is added to the sorted
            ' list, so if that step throws, the Catch reports which member was being handled. It
            ' stays empty if the failure happens before any member loop.
            Dim ErrorMsg As String = ""
            ' Filled once per call by whichever branch runs, then assigned to the new node's Tag.
            Dim MyNewType As CodeExtractor.NodeTag

            ' Paired with ExitMethod after End Try. Both Exit Try and a caught exception land
            ' there, so the exit is logged after an early return and after an error as well.
            CodeExtractor.Logger.EnterMethod("PopulateElementNodes")
            Try
                CodeExtractor.Logger.Trace("CodeTreeForm", "PopulateElementNodes", "Start")
                CodeExtractor.ResetState()

                ' Leaves before the check below, which would otherwise dereference the missing
                ' element's ProjectItem.
                If mySelectedCode Is Nothing Then Exit Try
                ' Under Option Compare Text this name comparison ignores case. An element whose
                ' ProjectItem has a different name gets no node, and its members are not visited.
                If projItem.Name = mySelectedCode.ProjectItem.Name Then
                    ' Only the six kinds below produce a node. Any other kind that reaches this
                    ' Select through recursion adds nothing, for example a variable listed among a
                    ' structure's members.
                    Select Case mySelectedCode.Kind
                        Case vsCMElement.vsCMElementClass
                            Dim CurrentItem As EnvDTE.CodeClass
                            CurrentItem = CType(mySelectedCode, EnvDTE.CodeClass)
                            CodeExtractor.Logger.Trace(String.Format("Reading {0}", CurrentItem.Name))

                            ' The new node becomes the parent for everything this branch adds,
                            ' including the recursive member nodes.
                            NewNode = treeView.AddNode(myNode.Nodes, CurrentItem.Name, 0, TreeLoadMode.Standard)
                            NewNode.ForeColor = CharBuffer.GetNodeColor(501, "Ɣ"c)
                            ' InputBox shows the element currently being read. After a full
                            ' recursive pass, it holds whichever element was reached last.
                            InputBox.Text = "Class: " & CurrentItem.Name

                            CodeExtractor.ResetState()
                            MyNewType.Name = CurrentItem.Name
                            MyNewType.Kind = CurrentItem.Kind
                            MyNewType.KindName = CurrentItem.Kind.ToString
                            MyNewType.Value = CurrentItem
                            MyNewType.IsSelected = True
                            MyNewType.Key = CodeExtractor.BuildElementSignature(proj, mySelectedCode)
                            MyNewType.Tag = Nothing

                            NewNode.Tag = MyNewType
                            ' ImageIndex and SelectedImageIndex get the same value, so the icon
                            ' does not change when the node is selected.
                            NewNode.ImageIndex = 3
                            NewNode.SelectedImageIndex = 3

                            ' Runs before the member loop, so anything it adds under NewNode comes
                            ' ahead of the sorted member nodes.
                            AddCodeElementNodes(NewNode, proj, projItem, CType(CurrentItem, EnvDTE.CodeElement))
                            Ettester = CurrentItem.Members

                            ' A fresh list for each container. SortedList keeps its entries
                            ' ordered by key, so reading by index below yields members in key
                            ' order rather than declaration order.
                            CodeNames = New System.Collections.SortedList
                            For Each member In Ettester
                                ' Only nested classes, interfaces, structures, functions,
                                ' properties and property set statements are collected. Other
                                ' member kinds, such as variables, are left out of the tree.
                                Select Case member.Kind
                                    Case vsCMElement.vsCMElementClass, vsCMElement.vsCMElementFunction, vsCMElement.vsCMElementProperty, _
                                         vsCMElement.vsCMElementInterface, vsCMElement.vsCMElementStruct, vsCMElement.vsCMElementPropertySetStmt
                                        ErrorMsg = String.Format("Unknown member: {0} - {1} - {2}", member.Kind.ToString, member.FullName, member.StartPoint.Line)
                                        CodeNames.Add(String.Format("{0}" & vbCrLf & "{1}", member.FullName, member.StartPoint.Line.ToString("00000")), member)
                                End Select
                            Next

                            ' TotCounter is the last index. With no collected members it is -1,
                            ' and the loop body never runs.
                            TotCounter = CodeNames.Count - 1
                            Counter = 0
                            Do Until Counter > TotCounter
                                member = CType(CodeNames.GetByIndex(Counter), EnvDTE.CodeElement)
                                ' Recursing with NewNode as the parent nests each member under
                                ' this class. Each recursive call has its own Try, so a failure
                                ' inside one member is reported there and this loop continues with
                                ' the next member.
                                PopulateElementNodes(NewNode, proj, projItem, member)
                                Counter += 1
                            Loop

                        Case vsCMElement.vsCMElementModule
                            Dim CurrentItem As EnvDTE.CodeClass
                            CurrentItem = CType(mySelectedCode, EnvDTE.CodeClass)
                            CodeExtractor.Logger.Trace(String.Format("Reading {0}", CurrentItem.Name))

                            ' Mirrors the class branch step by step. It differs only in the "|s"
                            ' suffix on the node text, the colour arguments and the InputBox
                            ' label.
                            NewNode = treeView.AddNode(myNode.Nodes, CurrentItem.Name & "|s", 0, TreeLoadMode.Standard)
                            NewNode.ForeColor = CharBuffer.GetNodeColor(293, "ń"c)
                            InputBox.Text = "Module: " & CurrentItem.Name

                            CodeExtractor.ResetState()
                            MyNewType.Name = CurrentItem.Name
                            MyNewType.Kind = CurrentItem.Kind
                            MyNewType.KindName = CurrentItem.Kind.ToString
                            MyNewType.Value = CurrentItem
                            MyNewType.IsSelected = True
                            MyNewType.Key = CodeExtractor.BuildElementSignature(proj, mySelectedCode)
                            MyNewType.Tag = Nothing

                            NewNode.Tag = MyNewType
                            NewNode.ImageIndex = 3
                            NewNode.SelectedImageIndex = 3

                            AddCodeElementNodes(NewNode, proj, projItem, CType(CurrentItem, EnvDTE.CodeElement))
                            Ettester = CurrentItem.Members

                            CodeNames = New System.Collections.SortedList
                            For Each member In Ettester
                                Select Case member.Kind
                                    ' Same member filter as the class branch.
                                    Case vsCMElement.vsCMElementClass, vsCMElement.vsCMElementFunction, vsCMElement.vsCMElementProperty, _
                                         vsCMElement.vsCMElementInterface, vsCMElement.vsCMElementStruct, vsCMElement.vsCMElementPropertySetStmt
                                        ErrorMsg = String.Format("Unknown member: {0} - {1} - {2}", member.Kind.ToString, member.FullName, member.StartPoint.Line)
                                        CodeNames.Add(String.Format("{0}" & vbCrLf & "{1}", member.FullName, member.StartPoint.Line.ToString("00000")), member)
                                End Select
                            Next

                            TotCounter = CodeNames.Count - 1
                            Counter = 0
                            Do Until Counter > TotCounter
                                member = CType(CodeNames.GetByIndex(Counter), EnvDTE.CodeElement)
                                PopulateElementNodes(NewNode, proj, projItem, member)
                                Counter += 1
                            Loop

                        Case vsCMElement.vsCMElementStruct
                            Dim CurrentItem As EnvDTE.CodeStruct
                            CurrentItem = CType(mySelectedCode, EnvDTE.CodeStruct)
                            CodeExtractor.Logger.Trace(String.Format("Reading {0}", CurrentItem.Name))

                            NewNode = treeView.AddNode(myNode.Nodes, CurrentItem.Name & "|s", 0, TreeLoadMode.Standard)
                            InputBox.Text = "Structure: " & CurrentItem.Name

                            CodeExtractor.ResetState()
                            MyNewType.Name = CurrentItem.Name
                            MyNewType.Kind = CurrentItem.Kind
                            MyNewType.KindName = CurrentItem.Kind.ToString
                            MyNewType.Value = CurrentItem
                            MyNewType.IsSelected = True
                            MyNewType.Key = CodeExtractor.BuildElementSignature(proj, mySelectedCode)
                            MyNewType.Tag = Nothing

                            NewNode.Tag = MyNewType
                            NewNode.ImageIndex = 8
                            NewNode.SelectedImageIndex = 8

                            ' Unlike the class and module branches, a structure collects every
                            ' member without a kind filter and does not call AddCodeElementNodes.
                            ' Members whose kind has no branch above recurse but add no node.
                            Ettester = CurrentItem.Members
                            CodeNames = New System.Collections.SortedList
                            For Each member In Ettester
                                ErrorMsg = String.Format("Unknown member: {0} - {1} - {2}", member.Kind.ToString, member.FullName, member.StartPoint.Line)
                                CodeNames.Add(String.Format("{0}" & vbCrLf & "{1}", member.FullName, member.StartPoint.Line.ToString("00000")), member)
                            Next

                            TotCounter = CodeNames.Count - 1
                            Counter = 0
                            Do Until Counter > TotCounter
                                member = CType(CodeNames.GetByIndex(Counter), EnvDTE.CodeElement)
                                PopulateElementNodes(NewNode, proj, projItem, member)
                                Counter += 1
                            Loop

                            ' Expand runs after the children are added, so the structure node
                            ' opens showing its members. Other kinds leave their nodes as AddNode
                            ' created them.
                            NewNode.Expand()

                        Case vsCMElement.vsCMElementNamespace
                            Dim CurrentItem As EnvDTE.CodeNamespace
                            CurrentItem = CType(mySelectedCode, EnvDTE.CodeNamespace)
                            CodeExtractor.Logger.Trace(String.Format("Reading {0}", CurrentItem.Name))

                            NewNode = treeView.AddNode(myNode.Nodes, CurrentItem.Name, 0, TreeLoadMode.Standard)
                            NewNode.ForeColor = CharBuffer.GetNodeColor(466, "Ƴ"c)
                            InputBox.Text = "Namespace: " & CurrentItem.Name

                            MyNewType.Name = CurrentItem.Name
                            MyNewType.Kind = CurrentItem.Kind
                            MyNewType.KindName = CurrentItem.Kind.ToString
                            MyNewType.Value = CurrentItem
                            MyNewType.Key = CodeExtractor.BuildElementSignature(proj, mySelectedCode)
                            MyNewType.IsSelected = True
                            MyNewType.Tag = Nothing

                            NewNode.Tag = MyNewType
                            NewNode.ImageIndex = 4
                            NewNode.SelectedImageIndex = 4

                            Ettester = CurrentItem.Members
                            CodeNames = New System.Collections.SortedList
                            For Each member In Ettester
                                ' A namespace admits only type-level members and nested
                                ' namespaces. A nested namespace recurses into this same branch,
                                ' so the namespace hierarchy is built one level per call.
                                ' Delegates are collected here, but no branch above handles that
                                ' kind, so they add no node.
                                Select Case member.Kind
                                    Case vsCMElement.vsCMElementClass, vsCMElement.vsCMElementInterface, vsCMElement.vsCMElementDelegate, _
                                         vsCMElement.vsCMElementModule, vsCMElement.vsCMElementNamespace, vsCMElement.vsCMElementStruct
                                        ErrorMsg = String.Format("Unknown member: {0} - {1} - {2}", member.Kind.ToString, member.FullName, member.StartPoint.Line)
                                        CodeNames.Add(String.Format("{0}" & vbCrLf & "{1}", member.FullName, member.StartPoint.Line.ToString("00000")), member)
                                End Select
                            Next

                            TotCounter = CodeNames.Count - 1
                            Counter = 0
                            Do Until Counter > TotCounter
                                member = CType(CodeNames.GetByIndex(Counter), EnvDTE.CodeElement)
                                PopulateElementNodes(NewNode, proj, projItem, member)
                                Counter += 1
                            Loop

                        Case vsCMElement.vsCMElementInterface
                            Dim CurrentItem As EnvDTE.CodeInterface
                            CurrentItem = CType(mySelectedCode, EnvDTE.CodeInterface)
                            CodeExtractor.Logger.Trace(String.Format("Reading {0}", CurrentItem.Name))

                            NewNode = treeView.AddNode(myNode.Nodes, CurrentItem.Name, 0, TreeLoadMode.Standard)
                            InputBox.Text = "Interface: " & CurrentItem.Name

                            CodeExtractor.ResetState()
                            MyNewType.Name = CurrentItem.Name
                            MyNewType.Kind = CurrentItem.Kind
                            MyNewType.KindName = CurrentItem.Kind.ToString
                            MyNewType.Value = CurrentItem
                            MyNewType.IsSelected = True
                            MyNewType.Key = CodeExtractor.BuildElementSignature(proj, mySelectedCode)
                            MyNewType.Tag = Nothing

                            NewNode.Tag = MyNewType
                            NewNode.ImageIndex = 0
                            NewNode.SelectedImageIndex = 0

                            Ettester = CurrentItem.Members
                            CodeNames = New System.Collections.SortedList
                            ' Every interface member is collected, whatever its kind.
                            For Each member In Ettester
                                ErrorMsg = String.Format("Unknown member: {0} - {1} - {2}", member.Kind.ToString, member.FullName, member.StartPoint.Line)
                                CodeNames.Add(String.Format("{0}" & vbCrLf & "{1}", member.FullName, member.StartPoint.Line.ToString("00000")), member)
                            Next

                            TotCounter = CodeNames.Count - 1
                            Counter = 0
                            Do Until Counter > TotCounter
                                member = CType(CodeNames.GetByIndex(Counter), EnvDTE.CodeElement)
                                PopulateElementNodes(NewNode, proj, projItem, member)
                                Counter += 1
                            Loop

                        Case vsCMElement.vsCMElementFunction
                            Dim vbFunction As String = ""
                            Dim CurrentItem As EnvDTE.CodeFunction
                            CurrentItem = CType(mySelectedCode, EnvDTE.CodeFunction)
                            CodeExtractor.Logger.Trace(String.Format("Reading {0}", CurrentItem.Name))

                            Dim param As EnvDTE.CodeParameter
                            ' Builds the parameter text as "name as type" pairs joined by ", ",
                            ' where each type is its Type.AsString text. Parameters x and s give
                            ' "x as T1, s as T2". A parameterless function leaves the text empty.
                            For Each param In CurrentItem.Parameters
                                ' Tells the first parameter apart from the rest, so the text gets
                                ' no leading separator.
                                If vbFunction = "" Then
                                    vbFunction = param.Name & " as " & param.Type.AsString
                                Else
                                    vbFunction = vbFunction & ", " & param.Name & " as " & param.Type.AsString
                                End If
                            Next

                            ' The node text is the name, three spaces and "@ ", then the parameter
                            ' text and "|f". For example, Run with parameters x and s becomes "Run
                            ' @ x as T1, s as T2|f", and with no parameters "Run   @ |f".
                            NewNode = treeView.AddNode(myNode.Nodes, CurrentItem.Name & "   @ " & vbFunction & "|f", 0, TreeLoadMode.Standard)
                            InputBox.Text = "Function: " & CurrentItem.Name

                            CodeExtractor.ResetState()
                            MyNewType.Name = CurrentItem.Name
                            MyNewType.Kind = CurrentItem.Kind
                            MyNewType.KindName = CurrentItem.Kind.ToString
                            ' Only the function branch sets strParameters. The other branches
                            ' leave that field of their fresh tag unset.
                            MyNewType.strParameters = vbFunction
                            MyNewType.Value = CurrentItem
                            MyNewType.IsSelected = True
                            MyNewType.Key = CodeExtractor.BuildElementSignature(proj, mySelectedCode)
                            MyNewType.Tag = Nothing

                            NewNode.Tag = MyNewType
                            NewNode.ImageIndex = 2
                            NewNode.SelectedImageIndex = 2

                        ' Properties are leaves, with no member loop. The fixed label "Property"
                        ' takes the place of a parameter list, giving node text such as "Size   @
                        ' Property|p".
                        Case vsCMElement.vsCMElementProperty
                            Dim name As String
                            Dim CurrentItem As EnvDTE.CodeProperty
                            CurrentItem = CType(mySelectedCode, EnvDTE.CodeProperty)
                            CodeExtractor.Logger.Trace(String.Format("Reading {0}", CurrentItem.Name))

                            name = "Property"
                            NewNode = treeView.AddNode(myNode.Nodes, CurrentItem.Name & "   @ " & name & "|p", 0, TreeLoadMode.Standard)
                            InputBox.Text = "Property: " & CurrentItem.Name

                            CodeExtractor.ResetState()
                            MyNewType.Name = CurrentItem.Name
                            MyNewType.Kind = CurrentItem.Kind
                            MyNewType.KindName = CurrentItem.Kind.ToString
                            MyNewType.Value = CurrentItem
                            MyNewType.IsSelected = True
                            MyNewType.Key = CodeExtractor.BuildElementSignature(proj, mySelectedCode)
                            MyNewType.Tag = Nothing

                            NewNode.Tag = MyNewType
                            NewNode.ImageIndex = 6
                            NewNode.SelectedImageIndex = 6
                    End Select
                End If

            Catch ex As Exception
                ' Shows the exception together with ErrorMsg, the last member description set in
                ' this call. Execution then continues past End Try, so the method still logs its
                ' exit and returns normally to a recursive caller.
                CodeExtractor.ShowError(ex, ErrorMsg)
            End Try
            CodeExtractor.Logger.ExitMethod("PopulateElementNodes")

        End Sub

    End Class
End Namespace

' Builds one project's section of a print-preview document: a heading paragraph, a grid of the
' project's properties, a grid of its references, and a contents table that lists the solution
' tree with line counts. BuildPage is the entry point. It stores the document and gives the shared
' context a new render area, and each later step adds its output to that area. The finished area
' goes into the document body. The contents table comes from two passes of WriteNode over a
' freshly built tree: the first stores each code file's line count in its node tag, and the second
' writes indented rows whose right-hand cell shows those counts or subtree totals. Option Compare
' Text makes the Like tests and the binary string comparisons here case-insensitive.
Option Compare Text

Imports C1.C1Preview
Imports S1PrintPreviewControl
Imports System.Windows.Forms

Namespace PrintPreview

    ''' <summary>
    ''' Holds the state for building one page: the table being filled, its next row, the target
    ''' document, and a render context whose area collects the output.
    ''' </summary>
    Friend NotInheritable Class PageBuilder
        Implements IDisposable

        ''' <summary>
        ''' Next free row of m_Table; AddRow writes there and then moves it on, and SetupTable
        ''' resets it to 0.
        ''' </summary>
        Private m_RowIndex As Integer
        ''' <summary>
        ''' The contents table; each SetupTable call replaces it with a new one.
        ''' </summary>
        Private m_Table As C1.C1Preview.RenderTable
        ''' <summary>
        ''' Set by BuildPage; the styles and page layout read by the other members come from it, so
        ''' BuildPage must assign it before they run.
        ''' </summary>
        Private m_Document As S1PrintPreviewControl.S1PrintDocument
        ''' <summary>
        ''' Guards Dispose so that the release runs only once.
        ''' </summary>
        Private m_Disposed As Boolean
        ''' <summary>
        ''' Shared context: BuildPage gives it a fresh Area that every print step adds to, and its
        ''' Text goes to the logger at the start of each step.
        ''' </summary>
        Private m_Context As New OutlineWriter2.RenderContext

        ''' <summary>
        ''' Starts a new table at row 0 and lays out its columns: as many fixed indent columns of
        ''' the measured width as fit, then one column holding the leftover width, then a 720-twip
        ''' right-aligned column for counts. For example, with 8700 twips available and 360 per
        ''' column, colCount is 23, columns 0 to 23 take 8640, column 24 takes the 60 left over, and
        ''' column 25 holds the counts.
        ''' </summary>
        Private Sub SetupTable()
            Dim available As Long
            Dim colWidth As Long
            Dim colCount As Integer
            Dim rest As Integer
            Dim i As Integer
            m_RowIndex = 0
            m_Table = New C1.C1Preview.RenderTable
            ' Using the data style as both parent and ambient parent lets the table and its cells
            ' inherit its font and other settings.
            m_Table.Style.Parent = m_Document.Styles(S1PrintDocument.enSTYLES.enStyleData)
            m_Table.Style.AmbientParent = m_Document.Styles(S1PrintDocument.enSTYLES.enStyleData)
            m_Table.Style.Spacing.Top = 0
            m_Table.Style.Spacing.Bottom = 1
            m_Table.Style.Padding.Top = 0
            m_Table.Style.Padding.Bottom = ""
            'fill column sizes
            available = AvailableWidth - 720
            colWidth = CLng(m_Context.Area.MeasureText("", m_Table.Style))
            ' Integer division, so MeasureText must give a nonzero width. For example, 8640
            ' available and 360 per column gives colCount 23 (24 columns), with 0 left over.
            ' The measured text is blank here, so its width can be 0: then there are no indent columns.
            colCount = If(colWidth = 0, 0, CInt(available \ colWidth) - 1)
            ' When colWidth is 0, colCount is 0 as well, so rest is the whole available width.
            rest = CInt(available - colWidth * (colCount + 1))
            m_Table.ColumnSizingMode = TableSizingModeEnum.Auto
            For i = 0 To colCount
                m_Table.Cols(i).Width = New C1.C1Preview.Unit(colWidth, UnitTypeEnum.Twip)
                m_Table.Cols(i).SizingMode = TableSizingModeEnum.Fixed
            Next
            ' After the loop i equals colCount + 1, so this is the first column after the indent
            ' columns.
            m_Table.Cols(i).Width = New C1.C1Preview.Unit(rest, UnitTypeEnum.Twip)
            m_Table.Cols(i).SizingMode = TableSizingModeEnum.Fixed
            ' The count column is the last one, which AddRow reaches as Cols.Count - 1.
            m_Table.Cols(i + 1).Width = New C1.C1Preview.Unit(720, UnitTypeEnum.Twip)
            m_Table.Cols(i + 1).SizingMode = TableSizingModeEnum.Fixed
            m_Table.Cols(i + 1).Style.TextAlignHorz = AlignHorzEnum.Right
        End Sub

        ''' <summary>
        ''' Page width minus the left and right margins, each converted to twips and truncated to
        ''' Long. For example, an 8.5-inch page (12240 twips) with 1-inch margins (1440 each) gives
        ''' 9360.
        ''' </summary>
        Private ReadOnly Property AvailableWidth() As Long
            Get
                Dim u As C1.C1Preview.Unit
                u = m_Document.PageLayout.PageSettings.Width
                AvailableWidth = CLng(u.ConvertUnit(UnitTypeEnum.Twip))
                u = m_Document.PageLayout.PageSettings.LeftMargin
                AvailableWidth -= CLng(u.ConvertUnit(UnitTypeEnum.Twip))
                u = m_Document.PageLayout.PageSettings.RightMargin
                AvailableWidth -= CLng(u.ConvertUnit(UnitTypeEnum.Twip))
            End Get
        End Property

        ''' <summary>
        ''' Writes one row at m_RowIndex: txt in the given column and sPlus right-aligned in the
        ''' last column, both bold when isBold is set. The column is the indent level, so deeper
        ''' nodes start further right. Each call moves on to the next row.
        ''' </summary>
        Private Sub AddRow(ByVal column As Integer, ByVal txt As String, ByVal sPlus As String, Optional ByVal isBold As Boolean = False)
            m_Table.Cells(m_RowIndex, column).Text = txt
            If isBold Then
                m_Table.Cells(m_RowIndex, column).Style.FontBold = True
            End If
            m_Table.Cells(m_RowIndex, m_Table.Cols.Count - 1).Text = sPlus
            If isBold Then
                m_Table.Cells(m_RowIndex, m_Table.Cols.Count - 1).Style.FontBold = True
            End If
            m_Table.Cells(m_RowIndex, m_Table.Cols.Count - 1).Style.TextAlignHorz = AlignHorzEnum.Right

            ' The span stops just before the count column, so the count keeps its own cell. For
            ' example, with 27 columns and column 2, the text spans 24 columns and ends at column
            ' 25.
            m_Table.Cells(m_RowIndex, column).SpanCols = m_Table.Cols.Count - column - 1
            m_RowIndex += 1
        End Sub

        ''' <summary>
        ''' Turns off enableDetail on a node and, recursively, on every node below it, so that
        ''' WriteNode skips the whole subtree. An error is passed to ShowError and stops the descent
        ''' below that node.
        ''' </summary>
        Private Sub ClearDetail(ByVal n As TreeNode)
            Dim sProc As String = System.Reflection.MethodBase.GetCurrentMethod.ToString
            Dim obj As TreeNode
            Dim dItem As CodeExtractor.NodeTag
            Try
                CodeExtractor.Logger.Initialize(m_Context.Text, System.Reflection.MethodBase.GetCurrentMethod.ToString, "START FN")
                dItem = CType(n.Tag, CodeExtractor.NodeTag)
                dItem.enableDetail = False
                ' The changed tag is stored back on the node, which is where WriteNode reads it.
                n.Tag = dItem
                For Each obj In n.Nodes
                    ClearDetail(obj)
                Next
            Catch ex As Exception
                CodeExtractor.ShowError(ex, sProc)
            End Try
        End Sub

        Private Function CountLines(ByVal s As String) As Integer
            Dim file As System.IO.TextReader
            Dim x As Integer
            Dim sLine As Object
            If System.IO.File.Exists(s) Then
                file = System.IO.File.OpenText(s)
                sLine = ""
                sLine = CType(file, System.IO.StreamReader).ReadLine
                While Not sLine Is Nothing
                    sLine = CType(file, System.IO.StreamReader).ReadLine
                    x += 1
                End While
                CType(file, System.IO.StreamReader).Close()
            End If
            Return x
        End Function

        ''' <summary>
        ''' Adds to y, depth first, the addByProject of d and of every tag below n, skipping values
        ''' of -1. For example, a project tag of -1 with two file nodes of 120 and 30 lines adds 150
        ''' to y.
        ''' </summary>
        Friend Sub AccumulateNodeCounts(ByVal n As TreeNode, ByVal d As CodeExtractor.NodeTag, ByRef y As Integer)
            Dim obj As TreeNode
            If Not d.addByProject = -1 Then
                y += d.addByProject
            End If
            For Each obj In n.Nodes
                AccumulateNodeCounts(obj, CType(obj.Tag, CodeExtractor.NodeTag), y)
            Next
        End Sub

        ''' <summary>
        ''' Builds a fresh tree of the solution and keeps detail only for the project whose name
        ''' matches p. It then fills the contents table with a counting pass, one bold row at row 0,
        ''' and a writing pass, and adds the table to the area. Only the solution's direct children
        ''' are switched on here. Deeper nodes keep the enableDetail that BuildTree gave them unless
        ''' ClearDetail turns them off.
        ''' </summary>
        Private Sub BuildContents(ByVal p As EnvDTE.Project)
            Dim sProc As String = System.Reflection.MethodBase.GetCurrentMethod.ToString
            Dim tree As CheckableTreeView
            Dim sTreeSol As TreeNode
            Dim obj As TreeNode
            Dim d As CodeExtractor.NodeTag
            Dim proj As EnvDTE.Project
            Dim pStyle As C1.C1Preview.Style
            Dim sBody As C1.C1Preview.RenderParagraph
            Dim i As Integer

            Try
                CodeExtractor.Logger.Initialize(m_Context.Text, System.Reflection.MethodBase.GetCurrentMethod.ToString, "START FN")

                tree = CodeExtractor.Translator.BuildTree(CodeExtractor.HostInstance.Solution, False)
                sTreeSol = tree.Nodes(0)
                For Each obj In sTreeSol.Nodes
                    d = CType(obj.Tag, CodeExtractor.NodeTag)
                    d.enableDetail = True
                    obj.Tag = d
                    If TypeOf d.DTEObject Is EnvDTE.Project Then
                        proj = CType(d.DTEObject, EnvDTE.Project)
                        ' The comparison ignores case, so a project whose name differs from p's
                        ' only in case is kept.
                        If String.Compare(proj.Name, p.Name, True) <> 0 Then
                            d.enableDetail = False
                            obj.Tag = d
                            ClearDetail(obj)
                        End If
                    End If
                Next

                tree.Visible = True
                CodeExtractor.State = CodeExtractor.ItemState.Printing
                pStyle = m_Document.Styles(S1PrintDocument.enSTYLES.enStyleData)
                sBody = New C1.C1Preview.RenderParagraph
                With sBody
                    .Style.Parent = pStyle
                    .Style.AmbientParent = pStyle
                    .Style.FontBold = True
                    .Style.Spacing.Top = ""
                    .Style.Spacing.Bottom = ""
                    .Text = ""
                End With
                m_Context.Area.Children.Add(sBody)

                sTreeSol = tree.Nodes(0)
                ' SetupTable must run before any AddRow, because AddRow writes into m_Table at
                ' m_RowIndex.
                SetupTable()
                i = 0
                ' Counting pass: adds no rows and only stores each code file's line count in its
                ' node tag, which the writing pass and AccumulateNodeCounts read later.
                WriteNode(tree, sTreeSol, sTreeSol.Checked, i, True)
                ' WriteNode leaves i one below its starting value, so i is reset before the extra
                ' row and before the second pass.
                i = 0
                AddRow(i, "", "", True)
                i = 0
                WriteNode(tree, sTreeSol, sTreeSol.Checked, i, False)
                m_Context.Area.Children.Add(m_Table)
            Catch ex As Exception
                CodeExtractor.ShowError(ex, sProc)
            End Try
        End Sub

        ''' <summary>
        ''' In the counting pass it only stores counts. In the other pass it adds one row per
        ''' handled node, with folders, projects and the solution showing the total of the nodes
        ''' below them. Every call, a skipped or failed one too, leaves level one lower than it came in.
        ''' </summary>
        Private Sub WriteNode(ByRef tree As CheckableTreeView, ByVal n As TreeNode, ByVal isChecked As Boolean, _
            ByRef level As Integer, ByVal countPass As Boolean)
            Dim sProc As String = System.Reflection.MethodBase.GetCurrentMethod.ToString
            Dim obj As TreeNode
            Dim d As CodeExtractor.NodeTag
            Dim l As Integer
            Dim handled As Boolean
            Dim str As System.Text.StringBuilder
            Dim s As String
            Dim sProjectPath As String
            Dim sFile As String
            Dim idx As Short

            Try
                CodeExtractor.Logger.Initialize(m_Context.Text, System.Reflection.MethodBase.GetCurrentMethod.ToString, "START FN")
                str = New System.Text.StringBuilder
                s = ""
                handled = False
                CodeExtractor.ActiveItem = Nothing
                l = d.addByProject
                d = CType(n.Tag, CodeExtractor.NodeTag)

                ' A node with detail off returns here without visiting its children; the Finally
                ' still runs.
                If Not d.enableDetail Then
                    Exit Sub
                End If

                ' Solution and project nodes update the active solution or project. In the writing
                ' pass, their count is the total of their subtree. sProc is replaced by a label
                ' that error reports show.
                If TypeOf d.DTEObject Is EnvDTE.Solution Then
                    sProc = "Solution : "
                    CodeExtractor.ActiveSolution = CType(d.DTEObject, EnvDTE.Solution)
                    If Not countPass Then
                        l = 0
                        AccumulateNodeCounts(n, d, l)
                    End If
                    handled = True
                ElseIf TypeOf d.DTEObject Is EnvDTE.Project Then
                    sProc = "Project : "
                    CodeExtractor.ActiveProject = CType(d.DTEObject, EnvDTE.Project)
                    CodeExtractor.ActiveSolution = CType(CodeExtractor.ActiveProject.DTE, EnvDTE._DTE).Solution
                    If Not countPass Then
                        l = 0
                        AccumulateNodeCounts(n, d, l)
                    End If
                    handled = True
                ElseIf TypeOf d.DTEObject Is EnvDTE.ProjectItem And (Not n.ImageIndex = 9 And Not String.Compare(d.objName, "References", True) = 0) Then
                    sProc = ""
                    If countPass Then
                        Try
                            CodeExtractor.ActiveItem = CType(d.DTEObject, EnvDTE.ProjectItem)
                            CodeExtractor.ActiveProject = CodeExtractor.ActiveItem.ContainingProject
                            CodeExtractor.ActiveSolution = CType(CodeExtractor.ActiveProject.DTE, EnvDTE._DTE).Solution
                            sProjectPath = CodeExtractor.ExtractBefore(CodeExtractor.ActiveProject.FullName, CodeExtractor.ActiveProject.UniqueName)
                            For idx = 0 To CShort(CodeExtractor.ActiveItem.FileCount - 1)
                                sFile = CodeExtractor.ActiveItem.FileNames(idx)
                                If sFile Like "" Or sFile Like "" Or sFile Like "" Then
                                    l = 0
                                ElseIf CodeExtractor.IsCodeFile(CodeExtractor.ActiveItem) Then
                                    l = CountLines(CodeExtractor.ActiveItem.FileNames(idx))
                                Else
                                    l = 0
                                End If
                            Next
                            d.addByProject = l
                            n.Tag = d
                        Catch ex As Exception
                            MsgBox("", MsgBoxStyle.Exclamation, Nothing)
                        End Try
                    Else
                        ' The writing pass only reads back the count stored in the counting pass.
                        l = d.addByProject
                    End If
                    handled = True
                ElseIf String.Compare(d.objName, "", True) = 0 Or String.Compare(d.objName, "", True) = 0 Then
                    If Not countPass Then
                        l = 0
                        AccumulateNodeCounts(n, d, l)
                    End If
                    handled = True
                End If

                ' Rows are written only in the second pass and only for handled nodes. Unhandled
                ' nodes add no row, but their children are still visited.
                If Not countPass And handled Then
                    str.Append(d.displayPrefix)
                    If String.Compare(d.objName, "", True) = 0 Then
                        str.Append("")
                        str.Append(d.objName)
                        str.Append("")
                        AddRow(level, str.ToString, "", False)
                    ElseIf TryCast(d.DTEObject, EnvDTE.Solution) IsNot Nothing Then
                        str.Append("")
                        str.Append(d.objName)
                        str.Append("")
                        AddRow(level, str.ToString, "", False)
                    Else
                        str.Append("")
                        If d.objName.Contains("") Then
                            str.Append(CodeExtractor.ExtractBetween(d.objName, ""))
                        Else
                            str.Append(d.objName)
                        End If
                        str.Append("")
                        ' Only this branch passes l to the count column; the solution row and the
                        ' first name-matched row do not.
                        AddRow(level, str.ToString, l.ToString, False)
                    End If
                End If

                ' Level is raised before each child, and every call lowers it once on exit. For
                ' example, a parent at 1 calls a child at 2, and the level is back to 1 before the
                ' next child.
                For Each obj In n.Nodes
                    level += 1
                    WriteNode(tree, obj, isChecked, level, countPass)
                Next

            Catch ex As Exception
                CodeExtractor.ShowError(ex, sProc)
            Finally
                level -= 1
            End Try

        End Sub

        ''' <summary>
        ''' Adds a bold title and a grid with one row per project property: its name, its value as
        ''' text, and the value's runtime type name. After each property the row index moves down
        ''' and the column goes back to 0. The inner Try ends the loop at the first property whose
        ''' value cannot be read or turned into text. The properties already written stay, and the
        ''' grid is still added.
        ''' </summary>
        Private Sub PrintProperties(ByVal p As EnvDTE.Project)
            Dim sProc As String = System.Reflection.MethodBase.GetCurrentMethod.ToString
            Dim tv As S1PrintPreviewControl.S1RenderGrid
            Dim props As EnvDTE.Properties
            Dim prop As EnvDTE.Property
            Dim pStyle As C1.C1Preview.Style
            Dim title As S1PrintPreviewControl.S1RenderText
            Dim sName As String
            Try
                CodeExtractor.Logger.Initialize(m_Context.Text, System.Reflection.MethodBase.GetCurrentMethod.ToString, "START FN")
                sName = ""
                tv = New S1PrintPreviewControl.S1RenderGrid(m_Context.Area)
                pStyle = m_Document.Styles(S1PrintDocument.enSTYLES.enStyleData)
                title = New S1PrintPreviewControl.S1RenderText(m_Context.Area, "", pStyle, "", "")
                title.Style.FontBold = True
                With tv
                    .HeaderStyle.Parent = pStyle
                    .HeaderStyle.AmbientParent = pStyle
                    .HeaderStyle.BackColor = System.Drawing.Color.LightGray
                    .HeaderStyle.FontBold = True
                    .Style.Parent = pStyle
                    .Style.AmbientParent = pStyle
                    .RowSeparator = ControlChars.Cr
                    .ColumnSeparator = "|"c
                    .CurrentRowIndex = 0
                    .AddRows("")
                    .AddRows("")
                    props = p.Properties
                    sName = p.UniqueName & ""
                    Try
                        For Each prop In props
                            .FillCells(New String() {prop.Name, prop.Value.ToString, prop.Value.GetType.ToString})
                            .CurrentRowIndex += 1
                            .CurrentColumnIndex = 0
                        Next
                    Catch ex As Exception
                    End Try
                End With
                m_Context.Area.Children.Add(tv)
            Catch ex As Exception
                CodeExtractor.ShowError(ex, sProc)
            End Try
        End Sub

        ''' <summary>
        ''' Adds a bold title and, when p is given, a grid of p's references: name, four-part
        ''' version, path and a type word. If p.Object cannot be cast to VSProject, an error row is
        ''' written, that grid is added, and no references are listed. Only the assembly and ActiveX
        ''' types set the type word; for other types the previous word is kept.
        ''' </summary>
        Private Sub PrintReferences(ByVal p As EnvDTE.Project)
            Dim sProc As String = System.Reflection.MethodBase.GetCurrentMethod.ToString
            Dim tv As S1PrintPreviewControl.S1RenderGrid
            Dim vsprojects As VSLangProj.VSProject
            Dim vsrefs As VSLangProj.Reference
            Dim s As String
            Dim sName As String
            Dim areaStyle As C1.C1Preview.Style
            Dim pStyle As C1.C1Preview.Style
            Dim title As S1PrintPreviewControl.S1RenderText
            Try
                CodeExtractor.Logger.Initialize(m_Context.Text, System.Reflection.MethodBase.GetCurrentMethod.ToString, "START FN")
                sName = ""
                tv = New S1PrintPreviewControl.S1RenderGrid(m_Context.Area)
                areaStyle = m_Context.Area.Style
                pStyle = m_Document.Styles(S1PrintDocument.enSTYLES.enStyleData)
                'add references
                title = New S1PrintPreviewControl.S1RenderText(m_Context.Area, "Project References", pStyle, "", "")
                title.Style.FontBold = True
                If Not p Is Nothing Then
                    With tv
                        .HeaderStyle.Parent = pStyle
                        .HeaderStyle.AmbientParent = pStyle
                        .HeaderStyle.BackColor = System.Drawing.Color.LightGray
                        .Style.Parent = pStyle
                        .Style.AmbientParent = pStyle
                        .CurrentRowIndex = 0
                        .RowSeparator = ControlChars.Lf
                        .ColumnSeparator = "|"c
                        .AddRows("")
                        .AddRows("")
                        If String.Compare(p.Kind, "", True) <> 0 Then
                            Try
                                vsprojects = Nothing
                                s = ""
                                Try
                                    vsprojects = CType(p.Object, VSLangProj.VSProject)
                                Catch ex As Exception
                                    .FillCells(New String() {"Error:", "Could not retrieve references", "Please add them in manually", "The error was:"})
                                    'output an error
                                    'and continue
                                    m_Context.Area.Children.Add(tv)
                                End Try
                                If Not vsprojects Is Nothing Then
                                    For Each vsrefs In vsprojects.References
                                        Select Case vsrefs.Type
                                            Case VSLangProj.prjReferenceType.prjReferenceTypeAssembly
                                                s = "Assembly"
                                            Case VSLangProj.prjReferenceType.prjReferenceTypeActiveX
                                                s = "ActiveX"
                                        End Select
                                        .FillCells(New String() {vsrefs.Name, String.Format("{0}.{1}.{2}.{3}", vsrefs.MajorVersion, vsrefs.MinorVersion, vsrefs.BuildNumber, vsrefs.RevisionNumber), vsrefs.Path, s})
                                        .CurrentRowIndex = .CurrentRowIndex + 1
                                        .CurrentColumnIndex = 0
                                    Next
                                    m_Context.Area.Children.Add(tv)
                                End If
                            Catch ex As Exception
                                CodeExtractor.ShowError(ex, sProc)
                            End Try
                        End If
                    End With
                End If
            Catch ex As Exception
                CodeExtractor.ShowError(ex, sProc)
            End Try
        End Sub

        ''' <summary>
        ''' Entry point for one project's page. It binds the document, makes a new render area, and
        ''' adds in order the contents entry, the heading paragraph, properties, references and the
        ''' contents table. The area is then added to the document body. Any error goes to
        ''' ShowError, and the area is then not added.
        ''' </summary>
        Friend Sub BuildPage(ByVal proj As EnvDTE.Project, ByVal doc As S1PrintPreviewControl.S1PrintDocument)
            Dim sProc As String = System.Reflection.MethodBase.GetCurrentMethod.ToString
            Dim sTitle As String
            Dim sCaption As String
            Dim toc As S1PrintPreviewControl.S1RenderText
            Dim pStyle As C1.C1Preview.Style
            Dim spre As C1.C1Preview.RenderParagraph
            Try
                CodeExtractor.Logger.Initialize(m_Context.Text, System.Reflection.MethodBase.GetCurrentMethod.ToString, "START FN")
                m_Document = doc
                m_Context.Area = New S1PrintPreviewControl.S1RenderArea(m_Document)
                sTitle = String.Format("Table Of Contents", System.IO.Path.GetFileName(proj.Name))
                sCaption = String.Format("Contents", System.IO.Path.GetFileName(proj.Name))
                toc = New S1PrintPreviewControl.S1RenderText(m_Context.Area, sCaption, sTitle, _
                    m_Document.Styles(S1PrintDocument.enSTYLES.enStyleTOCLevel1), 1, True, True)
                pStyle = m_Document.Styles(S1PrintDocument.enSTYLES.enStyleData)
                spre = New C1.C1Preview.RenderParagraph
                With spre
                    .Style.Parent = pStyle
                    .Style.AmbientParent = pStyle
                    .Style.Spacing.Top = ""
                    .Style.Spacing.Bottom = ""
                    .Text = "" & proj.Name
                End With
                m_Context.Area.Children.Add(spre)
                PrintProperties(proj)
                PrintReferences(proj)
                BuildContents(proj)
                ' The area is added only after every section has been placed in it.
                m_Document.Body.Children.Add(m_Context.Area)
            Catch ex As Exception
                CodeExtractor.ShowError(ex, sProc)
            End Try
        End Sub

        Friend Sub New()
            m_Context.Text = ""
            m_RowIndex = 0
        End Sub

        ''' <summary>
        ''' CBool on the boxed value: a number gives True unless it is zero, and a string must read
        ''' as a Boolean or number, otherwise an InvalidCastException is thrown.
        ''' </summary>
        Friend Shared Function ConvertToBool(Of T0)(ByVal value As T0, ByVal key1 As Integer, ByVal key2 As Integer) As Boolean
            Return CBool(CObj(value))
        End Function

        ''' <summary>
        ''' Returns whether the directory existed when the DirectoryInfo was created or last
        ''' refreshed.
        ''' </summary>
        Friend Shared Function DirectoryInfoExists(ByVal info As System.IO.DirectoryInfo, ByVal key1 As Integer, ByVal key2 As Char) As Boolean
            Return info.Exists
        End Function

        ''' <summary>
        ''' Returns the text that the regular-expression capture matched.
        ''' </summary>
        Friend Shared Function GetCaptureValue(Of T0 As System.Text.RegularExpressions.Capture)(ByVal capture As T0, ByVal key1 As Integer, ByVal key2 As Integer) As String
            Return capture.Value
        End Function

        Friend Shared Function GetPrintDocument(Of T0 As S1RenderArea)(ByVal area As T0, ByVal key1 As Integer, ByVal key2 As Integer) As S1PrintDocument
            Return area.S1PrintDocument
        End Function

        ''' <summary>
        ''' Returns the selected item itself, or Nothing when no item is selected.
        ''' </summary>
        Friend Shared Function GetSelectedItem(Of T0 As ComboBox)(ByVal combo As T0, ByVal key1 As Integer, ByVal key2 As Char) As Object
            Return combo.SelectedItem
        End Function

        ''' <summary>
        ''' Drops the leading and trailing spaces; Nothing gives an empty text.
        ''' </summary>
        Friend Shared Function NormalizeText(Of T0 As Class)(ByVal text As T0, ByVal key1 As Integer, ByVal key2 As Integer) As String
            Return Trim(CStr(CObj(text)))
        End Function

        Friend Shared Sub SetColorMode(Of T0 As clsFonts)(ByVal fonts As T0, ByVal value As Boolean, ByVal key1 As Char, ByVal key2 As Integer)
            fonts.ColorMode = value
        End Sub

        Friend Shared Sub SetItemHeight(Of T0 As ComboBox)(ByVal combo As T0, ByVal value As Integer, ByVal key1 As Integer, ByVal key2 As Integer)
            combo.ItemHeight = value
        End Sub

        Friend Shared Sub SetSelectionStart(Of T0 As TextBoxBase)(ByVal box As T0, ByVal value As Integer, ByVal key1 As Char, ByVal key2 As Char)
            box.SelectionStart = value
        End Sub

        ''' <summary>
        ''' Drops the reference to the render area only when disposing. m_Disposed is set on every
        ''' call, so later calls do nothing.
        ''' </summary>
        Protected Sub Dispose(ByVal disposing As Boolean)
            If Not m_Disposed Then
                If disposing Then
                    If m_Context.Area IsNot Nothing Then
                        m_Context.Area = Nothing
                    End If
                End If
            End If
            m_Disposed = True
        End Sub

        Friend Sub Dispose() Implements IDisposable.Dispose
            Me.Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
    End Class
End Namespace

' Walks the Visual Studio code model tree for one source file recursively and records each
' namespace, class, module, structure, interface, delegate, function, property and event in
' _elementIndex as a CodeExtractor.CodeMember keyed by its start line. Each entry holds line
' bounds, kind, a signature from CodeExtractor.BuildElementSignature, the code element itself, and
' its project and file names. Namespaces, classes, modules and structures are entered through
' their Members collections, so a container's entry is added before its members' entries. When an
' Add to the index throws, FindMemberLines gets the entry before one retry. Errors go to
' CodeExtractor.ShowError, and because each recursive call has its own handlers, a failing member
' does not stop its siblings.
Option Compare Text
Option Strict Off
Option Explicit On

Imports EnvDTE
Imports VSLangProj
Imports System
Imports VB = Microsoft.VisualBasic

Namespace PrintPreview
Partial Friend NotInheritable Class ProjectItemPrinter
#Region "Private drag-relative functions"

    ''' <summary>
    ''' Records c and, for container kinds, its nested members; e stays the same through the
    ''' recursion, so every level is filtered against the same project item.
    ''' </summary>
    Private Sub CollectCodeElements(ByVal c As EnvDTE.CodeElement, ByVal e As EnvDTE.ProjectItem)
        ' Context text handed to CodeExtractor.ShowError by both handlers, so any failure in this
        ' method is reported with the same label.
        Dim s As String = "clsProgressBar: ErrorPrintCodeElements"

        Try
            CodeExtractor.Logger.Write("TRACE_SOURCE", "TRACE_CONTEXT", "TRACE_TEXT")

            ' Stops on a missing element before any member of it is read; this also ends the
            ' recursion for a Nothing entry in a Members collection.
            If c Is Nothing Then Exit Sub

            ' Holds the Members collection of whichever container kind is being visited; the leaf
            ' kinds never set it.
            Dim htNS As EnvDTE.CodeElements = Nothing

            ' Option Compare Text makes this name comparison case-insensitive, so elements whose
            ' project item name differs from e's only by letter case are still collected. Elements
            ' from any other item are skipped, and so are their members.
            If e.Name = c.ProjectItem.Name Then

                Try
                    Try
                        ' A failing status update is swallowed so that it cannot keep the element
                        ' from being indexed.
                        GetSessionState().SetStatus("STATUS_PREFIX" & c.Name)
                    Catch ex As Exception
                    End Try

                    ' Runs once for each matched element, before its kind is examined, and so also
                    ' runs for every nested member reached by recursion.
                    CodeExtractor.ResetState()

                    ' Only the kinds listed below produce an entry. Namespace, class, module and
                    ' structure also recurse into their members, while interface and delegate
                    ' entries are added without visiting their members.
                    Select Case c.Kind

                        Case vsCMElement.vsCMElementNamespace
                            Dim NSC As EnvDTE.CodeNamespace
                            ' Option Strict Off allows this implicit conversion from CodeElement.
                            ' It is checked only at run time, and a mismatch there lands in the
                            ' handler below.
                            NSC = c

                            Dim key As New CodeExtractor.CodeMember
                            Dim p As EnvDTE.Project

                            key.Name = NSC.Name
                            key.StartLine = NSC.StartPoint.Line
                            key.EndLine = NSC.EndPoint.Line
                            key.Kind = NSC.Kind
                            p = NSC.ProjectItem.ContainingProject

                            ' The signature is built from the containing project and the raw
                            ' element, the same pair used in every case.
                            key.Signature = CodeExtractor.BuildElementSignature(p, c)
                            key.Element = NSC

                            key.ProjectName = NSC.ProjectItem.ContainingProject.Name
                            key.FileName = NSC.ProjectItem.Name

                            ' The index is keyed by start line. If the first Add throws,
                            ' FindMemberLines is given the entry and the Add is tried once more. If
                            ' that retry also throws, the exception reaches the handler after the
                            ' Select, so the element is reported and its members are not visited.
                            Try
                                _elementIndex.Add(key.StartLine, key)
                            Catch ex As Exception
                                FindMemberLines(key)
                                _elementIndex.Add(key.StartLine, key)
                            End Try

                            ' Children are visited after the namespace's own Add, so the parent
                            ' always reaches the index before anything nested in it.
                            htNS = NSC.Members
                            For Each child As EnvDTE.CodeElement In htNS
                                CollectCodeElements(child, e)
                            Next

                        Case vsCMElement.vsCMElementClass
                            Dim CC As EnvDTE.CodeClass
                            CC = CType(c, CodeClass)

                            Dim key As New CodeExtractor.CodeMember
                            Dim ep As EditPoint
                            Dim startLine As Integer
                            Dim headerLine As Integer
                            Dim p As EnvDTE.Project

                            ' For a class, StartLine comes from StartPoint, and HeaderStartLine
                            ' starts as the same line and then moves to the header-with-attributes
                            ' start if that part can be resolved.
                            ep = c.StartPoint.CreateEditPoint
                            startLine = ep.Line
                            headerLine = ep.Line
                            Try
                                ep.MoveToPoint(CC.GetStartPoint(vsCMPart.vsCMPartHeaderWithAttributes))
                                headerLine = ep.Line
                            Catch ex As Exception
                            End Try

                            key.Name = CC.Name
                            key.StartLine = startLine
                            key.EndLine = CC.EndPoint.Line
                            key.HeaderStartLine = headerLine
                            key.Kind = CC.Kind
                            p = CC.ProjectItem.ContainingProject

                            key.Signature = CodeExtractor.BuildElementSignature(p, c)
                            key.Element = CC

                            key.ProjectName = CC.ProjectItem.ContainingProject.Name
                            key.FileName = CC.ProjectItem.Name

                            Try
                                ' Same one-retry scheme as the namespace case, so a second failure
                                ' leaves this class's members unvisited.
                                _elementIndex.Add(key.StartLine, key)
                            Catch ex As Exception
                                FindMemberLines(key)
                                _elementIndex.Add(key.StartLine, key)
                            End Try

                            htNS = CC.Members
                            For Each child As EnvDTE.CodeElement In htNS
                                CollectCodeElements(child, e)
                            Next

                        ' Modules come through the code model as CodeClass, but unlike classes no
                        ' header line is computed, so HeaderStartLine keeps the default of a new
                        ' CodeMember.
                        Case vsCMElement.vsCMElementModule
                            Dim MC As EnvDTE.CodeClass
                            MC = CType(c, CodeClass)

                            Dim key As New CodeExtractor.CodeMember
                            Dim p As EnvDTE.Project

                            key.Name = MC.Name
                            key.StartLine = MC.StartPoint.Line
                            key.EndLine = MC.EndPoint.Line
                            key.Kind = MC.Kind
                            p = MC.ProjectItem.ContainingProject

                            key.Signature = CodeExtractor.BuildElementSignature(p, c)
                            key.Element = MC

                            key.ProjectName = MC.ProjectItem.ContainingProject.Name
                            key.FileName = MC.ProjectItem.Name

                            Try
                                _elementIndex.Add(key.StartLine, key)
                            Catch ex As Exception
                                FindMemberLines(key)
                                _elementIndex.Add(key.StartLine, key)
                            End Try

                            ' Module members are collected just as class members are.
                            htNS = MC.Members
                            For Each child As EnvDTE.CodeElement In htNS
                                CollectCodeElements(child, e)
                            Next

                        Case vsCMElement.vsCMElementStruct
                            Dim SC As EnvDTE.CodeStruct
                            SC = c

                            Dim key As New CodeExtractor.CodeMember
                            Dim p As EnvDTE.Project
                            key.Name = SC.Name
                            key.StartLine = SC.StartPoint.Line
                            key.EndLine = SC.EndPoint.Line
                            key.Kind = SC.Kind
                            p = SC.ProjectItem.ContainingProject

                            key.Signature = CodeExtractor.BuildElementSignature(p, c)
                            key.Element = SC

                            key.ProjectName = SC.ProjectItem.ContainingProject.Name
                            key.FileName = SC.ProjectItem.Name

                            Try
                                _elementIndex.Add(key.StartLine, key)
                            Catch ex As Exception
                                FindMemberLines(key)
                                _elementIndex.Add(key.StartLine, key)
                            End Try

                            htNS = SC.Members
                            For Each child As EnvDTE.CodeElement In htNS
                                CollectCodeElements(child, e)
                            Next

                        ' Interfaces are indexed, but their Members collection is not walked, so
                        ' members declared inside an interface get no entries here.
                        Case vsCMElement.vsCMElementInterface
                            Dim IC As EnvDTE.CodeInterface
                            IC = c

                            Dim key As New CodeExtractor.CodeMember
                            Dim p As EnvDTE.Project
                            key.Name = IC.Name
                            key.StartLine = IC.StartPoint.Line
                            key.EndLine = IC.EndPoint.Line
                            key.Kind = IC.Kind
                            p = IC.ProjectItem.ContainingProject

                            key.Signature = CodeExtractor.BuildElementSignature(p, c)
                            key.Element = IC

                            key.ProjectName = IC.ProjectItem.ContainingProject.Name
                            key.FileName = IC.ProjectItem.Name

                            Try
                                _elementIndex.Add(key.StartLine, key)
                            Catch ex As Exception
                                FindMemberLines(key)
                                _elementIndex.Add(key.StartLine, key)
                            End Try

                        ' Delegates have no members to walk, so only the delegate itself is
                        ' indexed.
                        Case vsCMElement.vsCMElementDelegate
                            Dim DC As CodeDelegate
                            DC = c

                            Dim key As New CodeExtractor.CodeMember
                            Dim p As EnvDTE.Project
                            key.Name = DC.Name
                            key.StartLine = DC.StartPoint.Line
                            key.EndLine = DC.EndPoint.Line
                            key.Kind = DC.Kind
                            p = DC.ProjectItem.ContainingProject

                            key.Signature = CodeExtractor.BuildElementSignature(p, c)
                            key.Element = DC

                            key.ProjectName = DC.ProjectItem.ContainingProject.Name
                            key.FileName = DC.ProjectItem.Name

                            Try
                                _elementIndex.Add(key.StartLine, key)
                            Catch ex As Exception
                                FindMemberLines(key)
                                _elementIndex.Add(key.StartLine, key)
                            End Try

                        Case vsCMElement.vsCMElementFunction
                            ' The -1 is always replaced at the assignment after the header lookup,
                            ' which sets it to the edit point's current line.
                            Dim fDefEndLine As Integer = -1
                            Dim ep As EditPoint
                            Dim headerLine As Integer
                            Dim startLine As Integer

                            ' One edit point is reused: it starts at StartPoint, may move to the
                            ' header, then may move to the body. Each failed move leaves it where
                            ' it was, which fixes the fallback values.
                            ep = c.StartPoint.CreateEditPoint
                            headerLine = ep.Line
                            startLine = ep.Line

                            Dim CF As EnvDTE.CodeFunction
                            CF = CType(c, CodeFunction)

                            Try
                                Dim point As TextPoint
                                point = CF.GetStartPoint(vsCMPart.vsCMPartHeaderWithAttributes)
                                ep.MoveToPoint(point)
                                headerLine = ep.Line
                            Catch ex As Exception
                            End Try

                            ' At this point ep is on the header line if that lookup worked, or on
                            ' the start line if it did not, so that line becomes the fallback
                            ' DefinitionEndLine.
                            fDefEndLine = ep.Line
                            Try
                                ep.MoveToPoint(CF.GetStartPoint(vsCMPart.vsCMPartBody))
                                fDefEndLine = ep.Line
                            Catch ex As Exception
                            End Try

                            Dim key As New CodeExtractor.CodeMember
                            Dim p As EnvDTE.Project

                            key.Name = CF.Name
                            key.StartLine = startLine
                            key.HeaderStartLine = headerLine
                            key.EndLine = CF.EndPoint.Line
                            ' DefinitionEndLine is the line where the body part starts, not where
                            ' the declaration text ends; EndLine is the element's EndPoint line.
                            key.DefinitionEndLine = fDefEndLine

                            key.Kind = CF.Kind
                            p = CF.ProjectItem.ContainingProject

                            key.Signature = CodeExtractor.BuildElementSignature(p, c)
                            key.Element = CF

                            key.ProjectName = CF.ProjectItem.ContainingProject.Name
                            key.FileName = CF.ProjectItem.Name

                            ' Unlike the other kinds, a failing retry for a function is swallowed,
                            ' so the function is left out of the index with no error shown and
                            ' processing continues.
                            Try
                                _elementIndex.Add(key.StartLine, key)
                            Catch ex As Exception
                                FindMemberLines(key)
                                Try
                                    _elementIndex.Add(key.StartLine, key)
                                Catch ex2 As Exception
                                End Try
                            End Try

                        Case vsCMElement.vsCMElementProperty

                            Dim propDefEndLine As Integer = -1
                            Dim ep As EditPoint
                            Dim headerLine As Integer
                            Dim startLine As Integer

                            Dim CP As EnvDTE.CodeProperty
                            CP = CType(c, EnvDTE.CodeProperty)

                            ' Properties use the same edit-point walk as functions: StartPoint,
                            ' then header with attributes, then body start, each step keeping the
                            ' previous line if its lookup throws.
                            ep = c.StartPoint.CreateEditPoint
                            headerLine = ep.Line
                            startLine = ep.Line

                            Try
                                ep.MoveToPoint(CP.GetStartPoint(vsCMPart.vsCMPartHeaderWithAttributes))
                                headerLine = ep.Line
                            Catch ex As Exception
                            End Try

                            ' Falls back to the header line, or to the start line if the header
                            ' lookup failed, when the body part cannot be resolved.
                            propDefEndLine = ep.Line
                            Try
                                ep.MoveToPoint(CP.GetStartPoint(vsCMPart.vsCMPartBody))
                                propDefEndLine = ep.Line
                            Catch ex As Exception
                            End Try

                            Dim key As New CodeExtractor.CodeMember
                            Dim p As EnvDTE.Project

                            key.Name = CP.Name
                            key.HeaderStartLine = headerLine
                            key.StartLine = startLine
                            key.EndLine = CP.EndPoint.Line
                            key.DefinitionEndLine = propDefEndLine

                            key.Kind = CP.Kind
                            p = CP.ProjectItem.ContainingProject

                            key.Signature = CodeExtractor.BuildElementSignature(p, c)
                            key.Element = CP

                            key.ProjectName = CP.ProjectItem.ContainingProject.Name
                            key.FileName = CP.ProjectItem.Name

                            Try
                                _elementIndex.Add(key.StartLine, key)
                            Catch ex As Exception
                                FindMemberLines(key)
                                _elementIndex.Add(key.StartLine, key)
                            End Try

                        Case vsCMElement.vsCMElementEvent
                            Dim eDefEndLine As Integer = -1
                            Dim ep As EditPoint
                            Dim startLine As Integer

                            ' Events get no header line. Both startLine and eDefEndLine begin at
                            ' StartPoint and move together to the body start if it resolves.
                            ep = c.StartPoint.CreateEditPoint
                            startLine = ep.Line
                            eDefEndLine = ep.Line

                            Try
                                ep.MoveToPoint(c.GetStartPoint(vsCMPart.vsCMPartBody))
                                eDefEndLine = ep.Line
                                ' Because StartLine also moves to the body start, an event is
                                ' keyed in the index by its body line rather than by its
                                ' StartPoint line, unlike functions and properties.
                                startLine = ep.Line
                            Catch ex As Exception
                            End Try

                            Dim key As New CodeExtractor.CodeMember
                            Dim p As EnvDTE.Project

                            ' The event is read through the general CodeElement interface, with no
                            ' conversion to a specific code model type.
                            key.Name = c.Name
                            key.StartLine = startLine
                            key.EndLine = c.EndPoint.Line
                            key.DefinitionEndLine = eDefEndLine
                            key.Kind = c.Kind
                            p = c.ProjectItem.ContainingProject

                            key.Signature = CodeExtractor.BuildElementSignature(p, c)
                            key.Element = c
                            key.ProjectName = c.ProjectItem.ContainingProject.Name
                            key.FileName = c.ProjectItem.Name

                            Try
                                _elementIndex.Add(key.StartLine, key)
                            Catch ex As Exception
                                FindMemberLines(key)
                                _elementIndex.Add(key.StartLine, key)
                            End Try

                        ' Every other kind is skipped without an entry or recursion.
                        Case Else

                            ' we don't add things like variables

                    End Select

                Catch ex As Exception
                    ' Catches failures from this element's own indexing and from walking its
                    ' Members collection, including a second failed Add. Nested calls catch their
                    ' own errors first, so one failing child does not stop the loop over its
                    ' siblings.
                    CodeExtractor.ShowError(ex, s)
                End Try
            End If

        Catch ex As Exception
            ' Covers what runs before the inner handler, such as the trace write and reading the
            ' two project item names, so a failure there is reported with the same context text.
            CodeExtractor.ShowError(ex, s)
        End Try

    End Sub

#End Region

End Class
End Namespace

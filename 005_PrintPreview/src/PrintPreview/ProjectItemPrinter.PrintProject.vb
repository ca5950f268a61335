' Reads one project for printing. It first decides from the project's kind whether the project is
' supported. For a supported project that is not in reset mode, it reads the project file from
' disk, takes a file name from each line and sorts the full paths into _existingFiles and
' _missingFiles. It then counts the project items, updates the session status and processes each
' item. In preview mode it finally builds one print document and adds it to the shared
' multi-document. Errors are reported with the scope "GetFiles".
Option Compare Text

Imports EnvDTE
Imports System.IO

Namespace PrintPreview
Partial Friend NotInheritable Class ProjectItemPrinter

    Implements IDisposable
#Region "Project reader functions"
    ' reads project 
    Private Sub PrintProject(ByVal project As EnvDTE.Project)
        ' Acts as the "project is supported" flag, set by the Select Case below; nothing after it
        ' is done when it ends False.
        Dim FirstTime As Boolean
        ' Running item count that starts at 0 and is passed to CountProjectItems for it to add to.
        Dim filesize As Long
        Dim strProjType As String
        Dim scope As String = "GetFiles"
        Try
            CodeExtractor.Logger.Write("", "", "")
            filesize = 0
            FirstTime = True
            CodeExtractor.ActiveProject = project
            CodeExtractor.ActiveSolution = project.DTE.Solution
            ' Starts from the localized kind name. The VB and C# checks below then replace it, so
            ' those two kinds get fixed names.
            strProjType = CodeExtractor.ResolveLocalizedName(project.Kind)
            ' The kind names are hidden strings: the host's own VB and C# project kinds give the two names below.
            If project.Kind = VSLangProj.PrjKind.prjKindVBProject Then strProjType = "Visual Basic"
            If project.Kind = VSLangProj.PrjKind.prjKindCSharpProject Then strProjType = "Visual C#"

            ' Under Option Compare Text this match ignores case. VB runs only the first Case that
            ' matches, so a name listed in an earlier Case keeps that branch's value, and any name
            ' not listed is unsupported.
            Select Case strProjType
                Case "Visual Basic", "Visual C#", "", "", "", ""
                    FirstTime = True
                Case ""
                    FirstTime = False
                Case ""
                    FirstTime = False
                Case ""
                    FirstTime = False
                Case ""
                    FirstTime = True
                Case ""
                    FirstTime = False
                Case ""
                    FirstTime = False
                Case ""
                    FirstTime = False
                Case ""
                    FirstTime = True
                Case ""
                    FirstTime = False
                Case Else
                    FirstTime = False
            End Select

            ' checks if project is supported
            If FirstTime Then
                'Checks if the Project Items property is set to nothing
                If Not project.ProjectItems Is Nothing Then
                    Dim str1, proj_file_var, prj_name As String

                    Try
                        ' The project file is parsed only when TryReset returns False. Both
                        ' dictionaries are cleared first, so they hold results for this project
                        ' alone.
                        If Not CodeExtractor.TryReset() Then
                            str1 = ""
                            str1 = project.FullName & ""

                            _existingFiles.Clear()
                            _missingFiles.Clear()

                            ' If the project file is not on disk, both dictionaries stay empty and
                            ' the code goes straight to counting items.
                            If File.Exists(str1) Then
                                Dim testreader As New StreamReader(str1)

                                proj_file_var = CodeExtractor.GetProjectPath(project)
                                'Gets the name of the project
                                prj_name = project.Name

                                CodeExtractor.Logger.Write("" & str1 & "")
                                Dim contents As String = testreader.ReadToEnd()
                                testreader.Close()
                                ' The contents are split on each of these characters separately,
                                ' not on the string as a whole.
                                Dim lines As String() = contents.Split("".ToCharArray())

                                If lines.Length > 0 Then
                                    Dim cntr As Integer
                                    For cntr = 0 To lines.Length - 1
                                        Dim prefix As String = CodeExtractor.ExtractBefore(lines(cntr), "")
                                        Dim entry As String = CodeExtractor.ExtractBetween(lines(cntr), "")
                                        ' The file name is the text of the line's entry that lies
                                        ' around the project name, as ExtractBetween defines it.
                                        Dim fname As String = CodeExtractor.ExtractBetween(entry, prj_name)
                                        ' When the name still holds the marker, it is cut once
                                        ' more with the reassigned entry text.
                                        If fname.Contains("") Then
                                            entry = ""
                                            fname = CodeExtractor.ExtractBetween(fname, entry)
                                        End If
                                        ' Makes the name relative to the project path, for example
                                        ' "Proj" and "A.vb" give "Proj\A.vb". If the name is
                                        ' already rooted, Path.Combine returns it unchanged.
                                        fname = Path.Combine(proj_file_var, fname)
                                        ' Files that exist on disk go to _existingFiles and missing
                                        ' ones to _missingFiles, both keyed by full path. A file
                                        ' listed twice keeps a single entry and the remaining
                                        ' lines are still read.
                                        If File.Exists(fname) Then
                                            CodeExtractor.Logger.Write("" & fname & "")
                                            _existingFiles(fname) = fname
                                        Else
                                            CodeExtractor.Logger.Write("" & fname & "")
                                            _missingFiles(fname) = fname
                                        End If
                                    Next cntr
                                End If
                            End If
                        End If

                    Catch exc As System.IO.FileNotFoundException
                    Catch ex As Exception
                        ' Any failure other than a missing file shows a message box, and the
                        ' method then carries on to count and process items.
                        MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Msg_MessageBoxTitle")
                    End Try

                    ' Counting happens even if parsing failed or was skipped.
                    filesize = CountProjectItems(project.ProjectItems, filesize)

                    ' The status gets the total from CountProjectItems together with the project
                    ' name.
                    GetSessionState().Update_status(CodeExtractor.LogLevel.None, filesize, project.Name)

                    ' Line numbering restarts at 1 for each project.
                    CodeExtractor.LineNumber = 1
                    ' The log heading names the project in reset mode and its file path otherwise.
                    If CodeExtractor.TryReset() Then
                        CodeExtractor.Logger.Write("Msg_Project" & project.Name)
                    Else
                        CodeExtractor.Logger.Write("Msg_ProjectFileName" & project.FullName)
                    End If
                    Me.ProcessProjectItems(project, project.ProjectItems)
                    ' The late status update is made only after every item has been processed.
                    GetSessionState().Update_status_Late(CodeExtractor.LogLevel.None)


                    ' A print document is built only in Preview mode.
                    If CodeExtractor.ConnectContext.CommandRouter.Mode = CodeExtractor.ProjectKind.Preview Then
                        Dim doc As S1PrintPreviewControl.S1PrintDocument
                        doc = New S1PrintPreviewControl.S1PrintDocument(CodeExtractor.ConnectContext.PrintFont)
                        ' The footer area is created on the new document and stored in _state
                        ' before the print settings, watermark and table are applied.
                        Me._state.FooterArea = New S1PrintPreviewControl.S1RenderArea(doc)
                        Me.ApplyPrintSettings(doc)
                        AddWatermark(doc)
                        BuildStyledTable(doc)
                        ' The context's render area is added last, after the watermark and table.
                        doc.Body.Children.Add(_state.Context.BuildRenderArea(doc))
                        GetMultiDocument().AddDocument(doc)
                    End If
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            ' Errors from outside the inner Try, including failures while processing or building
            ' the preview, end up here.
            CodeExtractor.ShowError(ex, scope)
        End Try
    End Sub

#End Region
End Class
End Namespace

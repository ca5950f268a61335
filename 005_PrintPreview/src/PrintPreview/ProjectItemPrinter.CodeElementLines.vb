' Supplies helper steps for printing a project item: finding the project item selected in a host
' hierarchy window, reading single lines through an edit point, deciding whether a collapsed
' outline marker is printed, checking a serial string against known values, and computing the line
' span of a code type's header area. Most methods first initialize the logger with a method tag
' and pass any exception to CodeExtractor.ShowError, so a failure yields a default result instead
' of propagating. Option Compare Text makes every = and <> string comparison here
' case-insensitive, including the keyword and serial checks below.
Option Compare Text

Imports System.Text.RegularExpressions

Namespace PrintPreview
    Partial Friend NotInheritable Class ProjectItemPrinter

#Region " Private  Methods"

        ''' <summary>
        ''' Walks every selected entry of the hierarchy window and keeps the last one whose object
        ''' is a ProjectItem, so with several selected items the final one wins; returns Nothing
        ''' when none qualifies or when an exception was reported.
        ''' </summary>
        Private Function GetSelectedProjectItem() As EnvDTE.ProjectItem
            Dim methodName As String = ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4)
            Dim oSelectedItem As EnvDTE.ProjectItem = Nothing
            Try
                CodeExtractor.Logger.Initialize(TokenParser.DecodeCachedString(0, 667825045, Nothing), TokenParser.DecodeCachedString(6, 667824899, Nothing), ResourceLookup.GetString(Nothing, Nothing, 1348464053, 1))

                Dim oDTE As EnvDTE.UIHierarchy = CType(CodeExtractor.HostInstance.Windows.Item(PreviewPresenter.LookupString(1270822153, 7, ChrW(31))).Object, EnvDTE.UIHierarchy)
                For Each o As EnvDTE.UIHierarchyItem In CType(oDTE.SelectedItems, Array)
                    If TypeOf o.Object Is EnvDTE.ProjectItem Then
                        oSelectedItem = CType(o.Object, EnvDTE.ProjectItem)
                    End If
                Next
            Catch ex As Exception
                CodeExtractor.ShowError(ex, methodName)
            End Try
            Return oSelectedItem
        End Function

        ''' <summary>
        ''' Reads exactly one line, because the end line passed to GetLines is exclusive, so line to
        ''' line + 1 returns only the given line; the text is then passed through WrapText with the
        ''' trim-line-end option.
        ''' </summary>
        Private Function GetLineText(ByVal point As EnvDTE.EditPoint, _
                                     ByVal line As Integer) As String
            Dim lineText As String
            lineText = point.GetLines(line, line + 1)
            lineText = CodeExtractor.WrapText(lineText, 0, TokenParser.KeyBeta.TrimLineEnd)
            Return lineText
        End Function

        Private Function IsOutlineAvailable() As Boolean
            Dim result As Boolean
            result = False
            If _state.CurrentOutline IsNot Nothing Then
                ' True only when an outline exists, it is collapsed, and the command router does
                ' not suppress outlines; the outer Nothing check has to come first because And
                ' evaluates both sides.
                If _state.CurrentOutline.IsCollapsed And Not CodeExtractor.Provider.CommandRouter.SuppressOutlines Then
                    result = True
                End If
            End If
            Return result
        End Function

        ''' <summary>
        ''' Splits the serial at hyphens, prefixes a fixed text to the first part and converts it to
        ''' Long, then accepts the serial only if that number equals an entry of
        ''' CodeExtractor.ColorIndexes and parts 1 to 3 each differ from fixed strings; the outcome
        ''' is both returned and written to status.
        ''' </summary>
        Private Function TryParseArguments(ByVal userName As String, _
                                           ByVal serial As String, _
                                           ByRef status As CodeExtractor.ConnectStatus) As Boolean

            Dim reader As New ConfigReader()
            Dim parts() As String = Nothing
            Dim value As Long
            Dim i As Integer
            Dim found As Boolean = False

            Try
                parts = serial.Split("-"c)
                ' If the split or the conversion throws, the exception is ignored and value keeps
                ' its default of 0.
                value = CLng(CodeTreeForm.ReadCachedText(3, 1926742085, "Â"c) & parts(0))
            Catch ex As Exception
            End Try

            For i = 0 To CodeExtractor.ColorIndexes.Length - 1
                If (value = CodeExtractor.ColorIndexes(i)) And _
                        (parts(1) <> ResourceLookup.GetString(Nothing, Nothing, 1348464049, 5)) And _
                        (parts(2) <> ResourceLookup.GetString(Nothing, Nothing, 1348464049, 5)) And _
                        (parts(3) <> ResourceLookup.GetString(Nothing, Nothing, 1348464050, 6)) Then
                    found = True
                    Exit For
                End If
            Next i
            If found = True Then
                status = CodeExtractor.ConnectStatus.Registered
            Else
                status = CodeExtractor.ConnectStatus.Unregistered
            End If
            Return found
        End Function

        ''' <summary>
        ''' Returns the input with one fixed substring replaced by another; on an exception the
        ''' result is whatever was assigned last, either the initial fixed string or the unreplaced
        ''' input.
        ''' </summary>
        Private Function NormalizeText(ByVal text As String) As String
            Dim methodName As String = ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2)
            Dim result As String = ResourceLookup.GetString(Nothing, Nothing, 1348464050, 6)
            Try
                CodeExtractor.Logger.Initialize(TokenParser.DecodeCachedString(4, 667825041, Nothing), CodeTreeForm.ReadCachedText(3, 1926742082, ChrW(&H8B)), ResourceLookup.GetString(Nothing, Nothing, 1348464052, 0))
                result = text
                result = result.Replace(Tokenizer.ReadTableString(26, 8849781, Nothing, 1), OutlinePrinter.DecodeString(6, Nothing, 2027932070))
            Catch ex As Exception
                CodeExtractor.ShowError(ex, methodName)
            End Try
            Return result
        End Function

        Private Sub PrintOutlineLine()
            ' The marker is printed only while CodeExtractor.IsCancelled is False.
            If Not CodeExtractor.IsCancelled Then
                ' IsOutlineAvailable decides the flag handed to the renderer, and NewLine then
                ' closes the row so the next printed line starts on its own line.
                PagePreviewRenderer.ApplyOutlineFlags(_renderSource, Me.IsOutlineAvailable(), 65, 88)
                _renderSource.NewLine()
            End If
        End Sub

        ''' <summary>
        ''' For a code type, sets the ByRef startLine and endLine to the type's header area, running
        ''' from the type's first line to the earliest function or property member, after first
        ''' scanning forward to the first line whose last regex group normalizes to one of three
        ''' keywords; for other elements both values are left unchanged.
        ''' </summary>
        Private Sub PrintCodeElementLines(ByVal c As EnvDTE.CodeElement, _
                                          ByRef startLine As Integer, _
                                          ByRef endLine As Integer)

            Dim methodName As String = ResourceLookup.GetString(Nothing, Nothing, 1348464055, 3)
            Dim objectType As EnvDTE.CodeType
            Dim oCurrItem As EnvDTE.CodeElement
            Dim oFunction As EnvDTE.CodeFunction
            Dim oProperty As EnvDTE.CodeProperty
            Dim editPoint As EnvDTE.EditPoint
            Dim lineText As String
            Dim found As Boolean

            Try
                CodeExtractor.Logger.Initialize(TokenParser.DecodeCachedString(3, 667825046, Nothing), Tokenizer.ReadTableString(17, 8850119, Nothing, 7), ResourceLookup.GetString(Nothing, Nothing, 1348464055, 3))

                If c.IsCodeType = True Then
                    objectType = CType(c, EnvDTE.CodeType)
                    oFunction = Nothing
                    oProperty = Nothing
                    oCurrItem = Nothing
                    startLine = c.StartPoint.Line
                    endLine = 999999

                    For Each oCurrItem In objectType.Members
                        If oCurrItem.Kind = EnvDTE.vsCMElement.vsCMElementFunction Then
                            oFunction = CType(oCurrItem, EnvDTE.CodeFunction)
                            If endLine > oCurrItem.StartPoint.Line Then
                                endLine = oCurrItem.StartPoint.Line
                            End If
                        ElseIf oCurrItem.Kind = EnvDTE.vsCMElement.vsCMElementProperty Then
                            oProperty = CType(oCurrItem, EnvDTE.CodeProperty)
                            If oCurrItem.StartPoint.Line < endLine Then
                                endLine = oCurrItem.StartPoint.Line
                            End If
                        End If
                    Next

                    ' The edit point is taken from the type itself and is only used to read lines
                    ' from the same document.
                    editPoint = c.StartPoint.CreateEditPoint
                    lineText = ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4)

                    ' Uses startLine itself as the loop variable, so after Exit For it holds the
                    ' matching line; if no line matches, it ends at endLine + 1.
                    For startLine = startLine To endLine
                        lineText = editPoint.GetLines(startLine, startLine + 1)
                        Dim oMatches As MatchCollection = Regex.Matches(lineText, SourceCodeRenderer.LookupString(1345252183, 10L, 0), RegexOptions.IgnoreCase)

                        found = False

                        For Each oMatch As Match In oMatches
                            ' Only the last capture group is inspected, and matches without
                            ' capture groups are skipped.
                            If oMatch.Groups.Count > 1 Then
                                Dim groupText As String = ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4)
                                groupText = oMatch.Groups(oMatch.Groups.Count - 1).Value
                                Dim keyword As String = PageBuilder.NormalizeText(groupText, 683, 680)
                                If keyword = ResourceLookup.GetString(Nothing, Nothing, 1348464115, 8) OrElse _
                                        keyword = PreviewPresenter.LookupString(1270821992, 6, "W"c) OrElse _
                                        keyword = TokenParser.DecodeCachedString(1, 667824649, Nothing) Then
                                    found = True
                                    Exit For
                                End If
                            End If
                        Next

                        If found Then Exit For
                    Next

                    ' For elements in the VbKindId language, advances line by line until the text
                    ' contains a fixed marker or startLine passes endLine.
                    If c.Language = CodeExtractor.VbKindId Then
                        Do While lineText.IndexOf(ResourceLookup.GetString(Nothing, Nothing, 1348464025, 4)) < 0
                            startLine += 1
                            lineText = editPoint.GetLines(startLine, startLine + 1)
                            If startLine > endLine Then Exit Do
                        Loop
                    End If

                    startLine += 1
                    endLine -= 1
                End If
            Catch ex As Exception
                CodeExtractor.ShowError(ex, methodName)
            End Try
        End Sub

#End Region

    End Class

End Namespace

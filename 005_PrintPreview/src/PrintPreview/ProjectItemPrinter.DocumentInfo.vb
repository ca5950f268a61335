' Supports the print preview by pulling source text and metadata out of the Visual Studio
' automation model (EnvDTE). The functions here gather the comment block above a code element,
' fill a sorted list of document details through a builder type loaded by reflection, check a key
' and its encoded version against the running application, count nested project items, and find
' the project selected in a hierarchy window. Option Compare Text makes the Like test below, and
' other string comparisons in this file, ignore case.
Option Compare Text

#Region " Imports "

Imports EnvDTE
Imports System.Reflection
Imports System.Text
Imports System.Text.RegularExpressions

#End Region

Namespace PrintPreview

Partial NotInheritable Class ProjectItemPrinter
    Implements IDisposable

    ''' <summary>
    ''' Builds the block of comment and blank lines sitting directly above element e by reading
    ''' upward, one line at a time, through c's edit point. The result is an empty string when c is
    ''' Nothing.
    ''' </summary>
    Private Function ExtractCodeBlock(ByVal c As CodeElement, ByVal e As CodeElement) As String
        Dim methodName As String = ResourceLookup.GetString(Nothing, Nothing, 1348464051, 7)
        Dim commentPattern As Regex = Nothing
        Dim commentText As StringBuilder = New StringBuilder()
        Dim startLine As Integer
        Dim endLine As Integer
        Dim lineText As String
        Dim isFirst As Boolean
        Dim result As String

        Try
            CodeExtractor.Logger.WriteEntry(TokenParser.DecodeCachedString(1, 667825044, Nothing), PreviewPresenter.LookupString(1270822201, 0, "²"c), ResourceLookup.GetString(Nothing, Nothing, 1348464060, 8))

            If c IsNot Nothing Then
                'find the start and end line for the source code
                If e.Language = CodeExtractor.VbKindId Or e.Language = CodeExtractor.WebKindId Then
                    ' For VB and web code, WholeWithAttributes puts attributes inside the element,
                    ' so scanning starts above them. Subtracting 1 points at the line just above
                    ' the element.
                    startLine = e.GetStartPoint(vsCMPart.vsCMPartWholeWithAttributes).Line - 1
                    endLine = e.GetEndPoint(vsCMPart.vsCMPartWholeWithAttributes).Line
                    commentPattern = New Regex(PreviewPresenter.LookupString(1270822217, 6, "ü"c))
                ElseIf e.Language = CodeExtractor.CsKindId Or e.Language = StringDecryptor.LookupString(6, GetType(CodeExtractor.ResourceKey), 272577311) Then
                    startLine = e.GetStartPoint(vsCMPart.vsCMPartWhole).Line - 1
                    endLine = e.GetEndPoint(vsCMPart.vsCMPartWhole).Line
                    commentPattern = New Regex(StringDecryptor.LookupString(6, GetType(EventHub.ChangeHandler), 272576843))
                End If

                ' GetLines(n, n + 1) returns exactly line n, without its line break.
                lineText = c.StartPoint.CreateEditPoint().GetLines(startLine, startLine + 1)
                isFirst = True

                ' Blank means empty after trimming spaces and tabs. Or does not short-circuit, so
                ' the pattern is tested on every line, blank or not.
                Do While lineText.Trim(" "c, ControlChars.Tab).Length = 0 Or commentPattern.Match(lineText).Success
                    ' Lines are inserted at the front, so the block keeps its source order. Only
                    ' the first line read (the one nearest the element) gets no separator, so the
                    ' result carries no trailing separator.
                    If isFirst Then
                        commentText.Insert(0, lineText)
                    Else
                        commentText.Insert(0, lineText & OutlinePrinter.DecodeString(2, Nothing, 2027932066))
                    End If
                    isFirst = False
                    startLine -= 1
                    If startLine < 1 Then Exit Do
                    lineText = c.StartPoint.CreateEditPoint().GetLines(startLine, startLine + 1)
                Loop
            End If

            result = commentText.ToString()
        Catch ex As Exception
            CodeExtractor.ShowError(ex, methodName)
            ' On any failure the caller gets this fixed lookup string instead of partial text.
            result = ResourceLookup.GetString(Nothing, Nothing, 1348464053, 1)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Appends the entries produced by an external builder to e. On cancellation, a missing
    ''' document or a non-text document, e is emptied and nothing is added.
    ''' </summary>
    Private Sub PopulateDocumentInfo(ByVal c As EnvDTE.Document, ByRef e As SortedList)
        If CodeExtractor.ConnectContext.CommandRouter.IsCancelled Then
            e.Clear()
            Return
        End If
        If c Is Nothing Then
            e.Clear()
            Return
        End If
        If Not TypeOf c.Object(ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4)) Is EnvDTE.TextDocument Then
            e.Clear()
            Return
        End If

        Dim assemblyPath As String = ResourceLookup.GetString(Nothing, Nothing, 1348464055, 3)
        ' The builder assembly file is chosen by matching the host's version string against a
        ' pattern.
        If CodeExtractor.HostInstance.Version Like ResourceLookup.GetString(Nothing, Nothing, 1348463797, 6) Then
            assemblyPath = CodeExtractor.GetAssemblyDirectory() & OutlinePrinter.DecodeString(4, Nothing, 2027932088)
        Else
            assemblyPath = CodeExtractor.GetAssemblyDirectory() & OutlinePrinter.DecodeString(7, Nothing, 2027931714)
        End If

        Try
            Dim builderAssembly As [Assembly] = [Assembly].LoadFrom(assemblyPath)
            Dim arguments As Object() = New Object() {c.FullName, CodeExtractor.HostInstance}
            ' Both argument arrays are Nothing, so the parameterless constructor is used.
            Dim builder As Object = builderAssembly.CreateInstance(SourceCodeRenderer.LookupString(1345252156, 4L, 6), False, BindingFlags.ExactBinding, Nothing, Nothing, Nothing, Nothing)
            Dim sourceBuilderMethod As MethodInfo = builderAssembly.GetType(SourceCodeRenderer.LookupString(1345252156, 1L, 6)).GetMethod(ResourceLookup.GetString(Nothing, Nothing, 1348463804, 4))

            Dim entries As SortedList = CType(sourceBuilderMethod.Invoke(builder, arguments), SortedList)

            ' e is not cleared first, so it must not already hold any key the builder returns.
            ' SortedList.Add throws on a duplicate key, and the handler then empties e.
            For index As Integer = 0 To entries.Count - 1
                e.Add(entries.GetKey(index), entries.GetByIndex(index))
            Next
        Catch
            ' Any failure, including one partway through the copy, leaves e empty rather than
            ' partly filled.
            e.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Decides whether key c is accepted for the running application. It returns _renderTarget only
    ''' when c is not on the decrypted list and the version encoded in _title matches this
    ''' assembly's major and minor version; otherwise it returns None.
    ''' </summary>
    Private Function CheckVersionMatch(ByVal c As String, ByVal e As String) As CodeExtractor.ConnectStatus
        Dim isRevoked As Boolean
        Dim keyBytes As Byte()
        Dim revokedKeys As String()
        Dim inputChars As Char()
        Dim keyChars As Char()
        Dim parts As String()
        Dim versionCode As String
        Dim major, minor As Integer

        _renderTarget = CodeExtractor.ConnectStatus.Valid
        ' _title is reset before LoadTree runs, and the checks below read _title after that call.
        _title = ResourceLookup.GetString(Nothing, Nothing, 1348464053, 1)
        LoadTree(c, e)

        isRevoked = False
        keyBytes = CodeExtractor.KeyBytes
        revokedKeys = CodeExtractor.GetDefaultFolders()
        inputChars = c.ToCharArray()

        For keyIndex As Integer = 0 To revokedKeys.Length - 1
            ' A listed key that does not decrypt lists no one.
            Try
                keyChars = StringDecryptor.DecryptAes(revokedKeys(keyIndex), keyBytes, CodeExtractor.FooterText, CodeExtractor.HeaderText).ToCharArray()
            Catch ex As Exception
                Continue For
            End Try
            If keyChars.Length = c.Length Then
                isRevoked = True
                ' Every character is compared without an early exit. A match requires equal length
                ' and equal characters throughout.
                For charIndex As Integer = 0 To keyChars.Length - 1
                    If inputChars(charIndex) <> keyChars(charIndex) Then
                        isRevoked = False
                    End If
                Next
            End If
        Next

        If isRevoked Then
            Return CodeExtractor.ConnectStatus.None
        End If

        If _title Is Nothing Then
            Return CodeExtractor.ConnectStatus.None
        End If

        ' The expected form is five dash-separated groups, with the version in the third group.
        parts = _title.Split("-"c)
        If parts.Length <> 5 Then
            Return CodeExtractor.ConnectStatus.None
        End If

        versionCode = parts(2)
        If versionCode.Length <> 4 Then
            Return CodeExtractor.ConnectStatus.None
        End If

        ' Each two-digit hex half is divided by 8 and rounded by CInt. For example, "1008" gives
        ' 0x10 = 16, and 16 / 8 = 2, then 0x08 = 8, and 8 / 8 = 1, so the version is 2.1. A value
        ' of 0x14 gives 20 / 8 = 2.5, which CInt rounds to even, giving 2.
        major = CInt(Integer.Parse(versionCode.Substring(0, 2), Globalization.NumberStyles.HexNumber) / 8)
        minor = CInt(Integer.Parse(versionCode.Substring(2), Globalization.NumberStyles.HexNumber) / 8)

        If major = My.Application.Info.Version.Major And minor = My.Application.Info.Version.Minor Then
            'OK...match!!
            Return _renderTarget
        End If

        Return CodeExtractor.ConnectStatus.None
    End Function

    ''' <summary>
    ''' Counts every item at every nesting depth by recursing into each item's children. The running
    ''' total lives in e, which is passed by reference through the recursion and should start at 0.
    ''' If an error occurs, the count reached so far is returned after the error is shown.
    ''' </summary>
    Private Function CountProjectItems(ByVal c As ProjectItems, ByRef e As Long) As Long
        Dim methodName As String = ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2)
        Try
            CodeExtractor.Logger.WriteEntry(TokenParser.DecodeCachedString(4, 667825041, Nothing), Tokenizer.ReadTableString(13, 8850157, Nothing, 7), ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2))

            For Each item As ProjectItem In c
                e += 1
                If item.ProjectItems IsNot Nothing Then
                    CountProjectItems(item.ProjectItems, e)
                End If
            Next
        Catch ex As System.Exception
            CodeExtractor.ShowError(ex, methodName)
        End Try
        Return e
    End Function

    Private Function GetSelectedProject() As EnvDTE.Project
        Dim methodName As String = ResourceLookup.GetString(Nothing, Nothing, 1348464049, 5)
        Dim hierarchy As UIHierarchy
        Dim selectedItems As Array
        Dim selectedProject As Project = Nothing

        Try
            CodeExtractor.Logger.WriteEntry(TokenParser.DecodeCachedString(5, 667825040, Nothing), PreviewPresenter.LookupString(1270822226, 7, "Í"c), ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2))

            ' The hierarchy window is found by a looked-up name, and its Object is cast to
            ' UIHierarchy.
            hierarchy = CType(CodeExtractor.HostInstance.Windows.Item(PreviewPresenter.LookupString(1270822153, 7, ChrW(8))).Object, UIHierarchy)
            selectedItems = CType(hierarchy.SelectedItems, Array)

            ' When several projects are selected, the last one found wins. The result is Nothing
            ' if no project is selected or if an error occurs.
            For Each item As UIHierarchyItem In selectedItems
                If TypeOf item.Object Is Project Then
                    selectedProject = CType(item.Object, Project)
                End If
            Next
        Catch ex As System.Exception
            CodeExtractor.ShowError(ex, methodName)
        End Try

        Return selectedProject
    End Function

End Class

End Namespace

' Builds the opening header section of a C1 print-preview report. It gives the render area a new
' page with its own layout and optional break, then fills that page from a header file when
' printing one is enabled. The file is loaded into an off-screen RichTextBox as plain or rich
' text, and fixed placeholders are replaced with solution, project, date and time values. Tokens
' between marker strings are then expanded from environment variables, and the resulting RTF is
' added to the area. Thin shared wrappers over framework calls follow. Option Compare Text makes
' late-bound string comparisons here, as in IsGreater, case-insensitive.
Option Compare Text

Imports System.Windows.Forms
Imports S1PrintPreviewControl

Namespace PrintPreview
    Friend NotInheritable Class ReportPrinter
        ''' <summary>
        ''' Its Title is set once in the constructor and later passed to the logger when a report is
        ''' built.
        ''' </summary>
        Private pageInfo As MainForm2.PageInfo = New MainForm2.PageInfo

        Public Sub New()
            pageInfo.Title = DirectCast(PreviewPresenter.LookupString(1270821882, 4, "ð"c), String)
        End Sub

        ''' <summary>
        ''' A shared constructor, so Bootstrapper.Initialize runs before the first instance is
        ''' created or any shared member of this class is used.
        ''' </summary>
        Shared Sub New()
            Bootstrapper.Initialize()
        End Sub

        ''' <summary>
        ''' Replaces every occurrence of placeholder with replacement. Each pass searches again and
        ''' writes the replacement into the current selection, so the loop ends only when the search
        ''' returns a negative index.
        ''' </summary>
        Private Sub ReplacePlaceholder(ByRef rtb As RichTextBox, ByVal placeholder As String, ByVal replacement As String)
            Dim i As Integer
            ' Starts at a non-negative value only so the Do While body runs at least once.
            i = 1
            Do While i >= 0
                i = My.MyApplication.FindText(Of String, RichTextBox)(rtb, placeholder, RichTextBoxFinds.None, 899, 939)
                If i >= 0 Then
                    ControlOps.SetSelectedText(Of RichTextBox, String)(rtb, replacement, 308, 349)
                End If
            Loop
        End Sub

        ''' <summary>
        ''' Expands tokens formed as an opening marker, a variable name and a closing marker into
        ''' the values of environment variables of that name. The search stops for good at the first
        ''' opening marker with no closing marker, or with an empty name between the two.
        ''' </summary>
        Friend Sub FillRichTextBox(ByRef rtb As RichTextBox)
            Dim searching As Boolean
            Dim endPos As Integer
            Dim startPos As Integer
            Dim variableName As String
            Dim value As Object

            searching = True
            startPos = 0
            Do While searching
                startPos = ExportForm.FindText(Of RichTextBox, String)(rtb, CodeTreeForm.ReadCachedText(8, 1926743849, "T"c), startPos, RichTextBoxFinds.None, 404, "ƫ"c)
                If startPos >= 0 Then
                    endPos = ExportForm.FindText(Of RichTextBox, String)(rtb, CodeTreeForm.ReadCachedText(0, 1926743841, "ê"c), startPos + 1, RichTextBoxFinds.None, 92, "c"c)
                    ' Example: an opening marker at 4 and a closing marker at 9 select the name
                    ' from 5 with length 4, then the whole token from 4 with length 6. This
                    ' assumes each marker is one character long.
                    If endPos > 0 AndAlso endPos > startPos + 1 Then
                        PageBuilder.SetSelectionStart(Of TextBoxBase)(rtb, startPos + 1, "ȑ"c, "ɪ"c)
                        TextUtilities.SetSelectionLength(Of RichTextBox)(rtb, endPos - startPos - 1, "Ƿ"c, 433)
                        variableName = VSNETcodePrint2010.ColorPicker.GetSelectedText(Of RichTextBox)(rtb, "ɜ"c, "Ț"c)
                        PageBuilder.SetSelectionStart(Of TextBoxBase)(rtb, startPos, "Ƥ"c, "ǟ"c)
                        TextUtilities.SetSelectionLength(Of RichTextBox)(rtb, endPos - startPos + 1, "Ƌ"c, 461)
                        value = Environ(variableName)
                        If TypeOf value Is String Then
                            ' Replaces the whole token with the value. startPos is left unchanged,
                            ' so the next search starts where the token began and also catches a
                            ' token that directly follows it.
                            rtb.SelectedText = DirectCast(value, String)
                        Else
                            ' Skips past this opening marker so the same token is not matched
                            ' again forever.
                            startPos = startPos + 1
                        End If
                    Else
                        searching = False
                    End If
                Else
                    searching = False
                End If
            Loop
        End Sub

        ''' <summary>
        ''' Adds the header page to area. Errors escaping the inner handlers are reported through
        ''' CodeExtractor.ShowError with errorText, which is resolved before the Try so it is
        ''' available in the Catch.
        ''' </summary>
        Friend Sub BuildReport(ByVal document As S1PrintDocument, ByRef area As S1RenderArea)
            Dim pageLayout As C1.C1Preview.PageLayout
            Dim newPage As C1.C1Preview.LayoutChangeNewPage
            Dim rtb As RichTextBox
            Dim errorText As String = ResourceLookup.GetString(Nothing, Nothing, 1348464052, 0)
            Dim fileText As Object
            Dim fileNumbers As Integer()
            Dim richText As C1.C1Preview.RenderRichText

            rtb = New RichTextBox
            richText = Nothing
            Try
                CodeExtractor.Logger.Initialize(pageInfo.Title, StringDecryptor.LookupString(8, GetType(OutlinePrinter), 272579083), ResourceLookup.GetString(Nothing, Nothing, 1348464051, 7))
                CodeExtractor.AutoStart = True

                pageLayout = New C1.C1Preview.PageLayout
                ExportForm.SetPageHeader(Of C1.C1Preview.RenderObject, C1.C1Preview.PageLayout)(pageLayout, New C1.C1Preview.RenderEmpty(), 490, 446)
                PrintPreviewRenderer.SetPageFooter(Of C1.C1Preview.RenderObject, C1.C1Preview.PageLayout)(pageLayout, New C1.C1Preview.RenderEmpty(), 250, 148)
                ' The new page is built from a layout with empty header and footer, and is then
                ' attached to area as the layout change applied before it renders.
                newPage = New C1.C1Preview.LayoutChangeNewPage(pageLayout)

                MainForm2.SetLayoutChangeBefore(Of C1.C1Preview.RenderObject, C1.C1Preview.LayoutChangeBase)(area, newPage, 231, 248)
                GenericHelpers.SetNestedPage(Of C1.C1Preview.LayoutChangeNewPage)(newPage, True, "ϣ"c, 1006)

                ' Replaces the new page's layout with a fresh one, then copies the page settings
                ' from the document's own layout into it and gives it an empty footer and header.
                ResourceLookup.SetPageLayout(Of C1.C1Preview.PageLayout, C1.C1Preview.LayoutChangeNewPage)(newPage, New C1.C1Preview.PageLayout(), 1017, "΅"c)
                MainForm2.SetPageSettings(Of C1.C1Preview.C1PageSettings, C1.C1Preview.PageLayout)(ProjectItemPrinter.GetPageLayout(Of C1.C1Preview.LayoutChangeNewPage)(newPage, 946, 937), ControlOps.GetPageSettings(Of C1.C1Preview.PageLayout)(OutlinePrinter.GetPageLayout(Of C1.C1Preview.C1PrintDocument)(document, 1008, 1017), 470, 447), 920, 1002)
                PrintPreviewRenderer.SetPageFooter(Of C1.C1Preview.RenderObject, C1.C1Preview.PageLayout)(ProjectItemPrinter.GetPageLayout(Of C1.C1Preview.LayoutChangeNewPage)(newPage, 521, 530), New C1.C1Preview.RenderEmpty(), 947, 989)
                ExportForm.SetPageHeader(Of C1.C1Preview.RenderObject, C1.C1Preview.PageLayout)(ProjectItemPrinter.GetPageLayout(Of C1.C1Preview.LayoutChangeNewPage)(newPage, 786, 777), New C1.C1Preview.RenderEmpty(), 34, 118)

                MainForm2.SetBreakBefore(Of C1.C1Preview.RenderObject)(area, C1.C1Preview.BreakEnum.None, 386, 465)
                ' When this setting is on, a page break after the area keeps the header on a page
                ' of its own.
                If CodeExtractor.Provider.Settings.NewPageAfterHeader Then
                    OutlineWriter2.SetBreakAfter(Of C1.C1Preview.RenderObject)(area, C1.C1Preview.BreakEnum.Page, 830, "͐"c)
                End If

                ' State stays Header unless the header text is added successfully below, which
                ' moves it to Body.
                CodeExtractor.State = CodeExtractor.ItemState.Header
                ' Requires header printing to be on and the normalized header file name to differ
                ' from a fixed value. The next line then compares it, ignoring case, against a
                ' second fixed value.
                If CodeExtractor.Provider.Settings.PrintHeader And Not (PreviewPresenter.CompareStrings(Of String, String)(PageBuilder.NormalizeText(Of String)(CodeExtractor.Provider.Settings.HeaderFile, 588, 584), ResourceLookup.GetString(Nothing, Nothing, 1348464060, 8), True, 439, 500) = 0) Then
                    Dim noneText As String = StringDecryptor.LookupString(1, GetType(CodeExtractor.PrintViewType), 272579089)
                    If Not CodeExtractor.EqualsIgnoreCase(CodeExtractor.Provider.Settings.HeaderFile, noneText) Then
                        Try
                            CodeTreeForm.OpenFile(Of String)(1, CodeExtractor.Provider.Settings.HeaderFile, OpenMode.Input, OpenAccess.Default, OpenShare.Default, -1, 904, 939)
                            Try
                                ' Reads the file's full length from file number 1. The Finally
                                ' closes that number even if the read throws.
                                fileText = ParseSession.ReadInput(1, CInt(IsolatedSettingsStore.GetFileLength(Of String)(CodeExtractor.Provider.Settings.HeaderFile, 484, 485)), "ƫ"c, "ƽ"c)
                            Finally
                                fileNumbers = New Integer(0) {}
                                fileNumbers(0) = 1
                                CloseFile(fileNumbers, 969, "χ"c)
                            End Try

                            ' Which of two patterns the path matches picks the stream type, plain
                            ' text or RTF. Any other path only shows a message, and processing
                            ' goes on with the still-empty box.
                            If ConfigReader.MatchesText(Of String, String)(CodeExtractor.Provider.Settings.HeaderFile, PreviewPresenter.LookupString(1270823936, 4, "~"c), 816, "͟"c) Then
                                SplashForm.LoadRichTextFile(Of RichTextBox, String)(rtb, CodeExtractor.Provider.Settings.HeaderFile, RichTextBoxStreamType.PlainText, 312, 325)
                            ElseIf ConfigReader.MatchesText(Of String, String)(CodeExtractor.Provider.Settings.HeaderFile, PreviewPresenter.LookupString(1270823960, 5, "ó"c), 711, "ʨ"c) Then
                                SplashForm.LoadRichTextFile(Of RichTextBox, String)(rtb, CodeExtractor.Provider.Settings.HeaderFile, RichTextBoxStreamType.RichText, 435, 462)
                            Else
                                Tokenizer.ShowMessage(Of Object, Object)(PagePreviewRenderer.JoinStrings(Of String, String, String)(TokenParser.DecodeCachedString(5, 667825598, Nothing), CodeExtractor.Provider.Settings.HeaderFile, Tokenizer.ReadTableString(22, 8850962, Nothing, 3), 507, "Ǹ"c), MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.MsgBoxSetForeground, Nothing, 288, 354)
                            End If

                            ' These four replacements share one handler with an empty Catch. If
                            ' reading the active solution or project throws, the remaining ones in
                            ' this group are skipped while the date and time fields below are
                            ' still filled.
                            Try
                                ReplacePlaceholder(rtb, StringDecryptor.LookupString(3, GetType(VSNETcodePrint2010.clsCustomInstallAction), 272579115), SplashForm.NormalizeName(Of String)(CodeExtractor.ActiveSolution.FullName, 129, 216))
                                ReplacePlaceholder(rtb, CodeTreeForm.ReadCachedText(1, 1926743836, "*"c), CodeExtractor.ActiveProject.Name)
                                ReplacePlaceholder(rtb, PreviewPresenter.LookupString(1270823955, 1, "Ä"c), CodeExtractor.ActiveProject.FullName)
                                ReplacePlaceholder(rtb, CodeTreeForm.ReadCachedText(0, 1926743820, "s"c), SplashForm.NormalizeName(Of String)(CodeExtractor.ActiveProject.FullName, 989, 900))
                            Catch fieldsError As Exception
                            End Try

                            ' Each date and time field calls the current time separately, so
                            ' values can differ slightly if the clock ticks between calls.
                            ReplacePlaceholder(rtb, TokenParser.DecodeCachedString(8, 667825506, Nothing), ParseSession.FormatDate(PrintPreviewRenderer.GetCurrentTime(769, 788), DateFormat.GeneralDate, "͚"c, "̜"c))
                            ReplacePlaceholder(rtb, OutlinePrinter.DecodeString(7, Nothing, 2027933374), FormatDateTime(PrintPreviewRenderer.GetCurrentTime(386, 407), DateFormat.LongDate))
                            ReplacePlaceholder(rtb, StringDecryptor.LookupString(6, GetType(TraceLogger), 272579128), FormatDateTime(Now, DateFormat.ShortDate))
                            ReplacePlaceholder(rtb, CodeTreeForm.ReadCachedText(5, 1926744308, ChrW(31)), FormatDateTime(Now, DateFormat.LongTime))
                            ReplacePlaceholder(rtb, Tokenizer.ReadTableString(14, 8851071, Nothing, 8), FormatDateTime(Now, DateFormat.ShortTime))
                            ReplacePlaceholder(rtb, ResourceLookup.GetString(Nothing, Nothing, 1348463386, 8), Now.ToString())
                            ' Runs after the fixed placeholders, so environment tokens are
                            ' expanded last, including any that the earlier replacements brought
                            ' in.
                            FillRichTextBox(rtb)

                            ' The box's RTF after all replacements becomes the rendered header
                            ' content.
                            richText = New C1.C1Preview.RenderRichText(rtb.Rtf)
                            area.Children.Add(richText)
                            CodeExtractor.State = CodeExtractor.ItemState.Body
                        Catch loadError As Exception
                            ' Shows the header file path and full exception text. The area gets no
                            ' header content and State stays Header.
                            MsgBox(TokenParser.DecodeCachedString(2, 667825593, Nothing) & CodeExtractor.Provider.Settings.HeaderFile & OutlinePrinter.DecodeString(5, Nothing, 2027929934) & loadError.ToString(), MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.MsgBoxSetForeground)
                        End Try
                    End If
                End If
            Catch ex As Exception
                CodeExtractor.ShowError(ex, errorText)
            End Try
        End Sub

        Friend Shared Sub LinkStyle(Of TParent As C1.C1Preview.Style, TStyle As C1.C1Preview.Style)(ByVal style As TStyle, ByVal parent As TParent, ByVal key As Char, ByVal seed As Integer)
            style.Parent = parent
        End Sub

        Friend Shared Function ShowDialogResult(Of TForm As Form)(ByVal form As TForm, ByVal key As Char, ByVal seed As Char) As DialogResult
            Return form.ShowDialog()
        End Function

        Friend Shared Sub CloseFile(ByVal fileNumbers() As Integer, ByVal key As Short, ByVal seed As Char)
            FileClose(fileNumbers)
        End Sub

        Friend Shared Function ConvertToDouble(ByVal value As Decimal, ByVal key As Char, ByVal seed As Integer) As Double
            Return CDbl(value)
        End Function

        Friend Shared Sub ApplyStorage(Of TDocument As C1.C1Preview.C1MultiDocument)(ByVal document As TDocument, ByVal storage As C1.C1Preview.StorageType, ByVal key As Integer, ByVal seed As Short)
            document.SetStorage(storage)
        End Sub

        ''' <summary>
        ''' TreeNode.FirstNode is Nothing when the node has no children.
        ''' </summary>
        Friend Shared Function GetFirstTreeNode(Of TNode As TreeNode)(ByVal node As TNode, ByVal key As Char, ByVal seed As Char) As TreeNode
            Return node.FirstNode
        End Function

        ''' <summary>
        ''' Late-bound comparison. Under Option Compare Text, two strings compare
        ''' case-insensitively, while numeric operands compare by value.
        ''' </summary>
        Friend Shared Function IsGreater(Of TLeft, TRight)(ByVal left As TLeft, ByVal right As TRight, ByVal textCompare As Boolean, ByVal key As Integer, ByVal seed As Short) As Boolean
            Return CBool(CObj(left) > CObj(right))
        End Function

        ''' <summary>
        ''' DirectCast throws InvalidCastException when value is not a String. CByte throws when the
        ''' text is not numeric or falls outside 0 to 255.
        ''' </summary>
        Friend Shared Function ToByteValue(Of TValue As Class)(ByVal value As TValue, ByVal key As Char, ByVal seed As Char) As Byte
            Return CByte(DirectCast(CObj(value), String))
        End Function

        Friend Shared Sub SetBackColor(Of TBox As TextBoxBase)(ByVal box As TBox, ByVal color As System.Drawing.Color, ByVal key As Short, ByVal seed As Char)
            box.BackColor = color
        End Sub

        Friend Shared Function ShowDialogWithOwner(Of TOwner As IWin32Window, TForm As Form)(ByVal form As TForm, ByVal owner As TOwner, ByVal key As Char, ByVal seed As Short) As DialogResult
            Return form.ShowDialog(owner)
        End Function

        Friend Shared Sub SetControlCursor(Of TControl As Control, TCursor)(ByVal control As TControl, ByVal cursor As TCursor, ByVal key As Integer, ByVal seed As Char)
            ' The cast throws InvalidCastException unless cursor holds a Cursor.
            control.Cursor = CType(CObj(cursor), Cursor)
        End Sub

        ''' <summary>
        ''' Holds three hashtables that stay Nothing after construction until a caller assigns them.
        ''' </summary>
        Friend NotInheritable Class ResourceTables
            Friend Entries As Hashtable
            Friend Aliases As Hashtable
            Friend Indexes As Hashtable

            Friend Sub New()
            End Sub
        End Class
    End Class
End Namespace

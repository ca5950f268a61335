' Builds outline output in a print preview by writing divider lines, text render objects and
' page-number lines into the render source passed to the constructor, and steps through an
' ArrayList of code elements by index. The methods share that render source and the global
' CodeExtractor state: its IsCancelled flag, its Provider settings and its CurrentPage,
' ColumnNumber and ItemIndex counters. PrintPageOutline, CreateRenderObject and ProcessOutline
' catch exceptions and report them through CodeExtractor.ShowError instead of throwing.
' GetRenderItem instead returns an EndOfList or ErrorNode element. The shared generic helpers at
' the end are one-line wrappers whose trailing key arguments are ignored.
Namespace PrintPreview
Public Class OutlineRenderer
    ''' <summary>
    ''' Render target for every drawing call in this class; assigned only in the constructor.
    ''' </summary>
    Dim _renderSource As S1PrintPreviewControl.S1RenderSourceCode
    Friend sections As SortedList
    Friend _currentOutline As OutlinesSupport.Outline
    Friend _renderArea As S1PrintPreviewControl.S1RenderArea
    Friend _sourceCode As S1PrintPreviewControl.S1RenderSourceCode
    Friend _cachedPages As SortedList
    Friend _pendingObjects As ArrayList
    Friend _isPrinting As Boolean
    Friend _defaultStyle As C1.C1Preview.Style
    Friend _hasOutlines As Boolean
    Friend _printSettings As PrintIndexBuilder
    Friend _previewHelper As TokenParser


    ''' <summary>
    ''' Draws a divider only when the outline is Nothing or IsOutlineExpanded accepts it. The line
    ''' size comes from the font of color kind c, and the color comes from that font or from a
    ''' stored color depending on GetColorMode. On normal completion c is reset to None through
    ''' ByRef.
    ''' </summary>
    Friend Sub PrintPageOutline(ByRef c As CodeExtractor.ColorItemKind, ByVal e As Integer, ByRef outline As OutlinesSupport.Outline)

        Dim procName As Object = "PrintOutlineNode"

        Try

            Dim showLine As Boolean
            Dim lineColor As Color
            Dim lineSize As Short
            showLine = False

            CodeExtractor.Logger.Write(StringDecryptor.LookupString(4, GetType(My.MyProject), 272578877), PreviewPresenter.LookupString(1270824358, 3, "c"c), "PrintOutlineNode")

            If outline Is Nothing Then
                showLine = True
            ElseIf SettingsAccess.IsOutlineExpanded(outline, 239, ChrW(188)) Then
                showLine = True
            Else
                showLine = False
            End If

            If showLine Then
                ' Exit Try leaves the whole Try block, so a cancelled run also skips resetting c
                ' to None.
                If CodeExtractor.IsCancelled Then
                    Exit Try
                End If

                ' Font.Size is a Single, and assigning it to a Short rounds half to even, so 8.5
                ' becomes 8 and 9.5 becomes 10.
                lineSize = CodeExtractor.Provider.ColorSettings(CInt(c)).Font.Size

                If TokenParser.GetColorMode(CodeExtractor.Provider.Fonts, 277, 354) Then
                    lineColor = CodeExtractor.Provider.ColorSettings(CInt(c)).Font.Color
                Else
                    lineColor = IsolatedSettingsStore.GetColor(648, 646)
                End If

                TextHelpers.DrawDivider(_renderSource, lineColor, lineSize, 669, 725)
            End If

            c = CodeExtractor.ColorItemKind.None

        Catch ex As Exception
            CodeExtractor.ShowError(ex, procName)
        End Try

    End Sub


    ''' <summary>
    ''' Never returns Nothing. When IsCancelled is set or the append fails, the caller gets an empty
    ''' RenderEmpty object.
    ''' </summary>
    Friend Function CreateRenderObject(ByVal c As String, ByVal e As C1.C1Preview.Style) As C1.C1Preview.RenderObject
        Dim procName As Object = "AddLine"
        Dim result As Object
        result = New C1.C1Preview.RenderEmpty
        Try

            CodeExtractor.Logger.Write(StringDecryptor.LookupString(1, GetType(OutlinePrinter), 272578872), "", "Line")

            If Not CodeExtractor.IsCancelled Then
                result = ProjectItemPrinter.AppendRenderText(_renderSource, c, e, 897, ChrW(1004))
            End If
        Catch ex As Exception
            CodeExtractor.ShowError(ex, procName)
        End Try

        Return CType(result, C1.C1Preview.RenderObject)
    End Function

    ''' <summary>
    ''' Pre-increments the ByRef index and then reads that position, so a caller starting at -1 gets
    ''' item 0 first. With 3 items and e = 2, e becomes 3 and an EndOfList element is returned.
    ''' Later calls keep returning EndOfList because e only grows.
    ''' </summary>
    Friend Function GetRenderItem(ByVal c As ArrayList, ByRef e As Integer) As CodeExtractor.CodeElement2
        Dim procName As Object = "FormulaNode"
        Dim result As CodeExtractor.CodeElement2
        Try
            CodeExtractor.Logger.Write(StringDecryptor.LookupString(2, GetType(EventHub.ChangeHandler), 272578875), PreviewPresenter.LookupString(1270824370, 5, ChrW(167)), "Formula1")
            e += 1
            If e >= CodeTreeForm.GetListCount(c, 848, 823) Then
                Dim endItem As New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.EndOfList, "PrintOutlineNode", False, False)
                result = endItem
            Else
                result = CType(SplashForm.GetListItem(c, e, 602, ChrW(597)), CodeExtractor.CodeElement2)
            End If
        Catch ex As Exception
            ' An exception still leaves e incremented and yields an ErrorNode element rather than
            ' Nothing.
            Dim errorItem As New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.ErrorNode, "ProcessOutlineNode", False, False)
            result = errorItem
        End Try
        Return result
    End Function


    ''' <summary>
    ''' True only for a non-Nothing outline that GetOutlineCollapsed accepts while HideChildren is
    ''' off.
    ''' </summary>
    Friend Function IsOutlinePrintable(ByVal c As OutlinesSupport.Outline) As Boolean
        Dim e As Boolean

        e = False
        If c IsNot Nothing Then
            ' And does not short-circuit, so HideChildren is read even when the first test is
            ' false.
            If PrintPreviewRenderer.GetOutlineCollapsed(c, ChrW(1), 110) And Not CodeExtractor.ConnectContext.CommandRouter.HideChildren Then
                e = True
            End If
        End If
        Return e

    End Function


    Friend Sub Initialize()
    End Sub


    Friend Sub RenderOutline(ByVal c As OutlinesSupport.Outline)
        Dim e As Object

        ' Cancellation skips only the flag step here; CreateRenderObject checks IsCancelled again
        ' itself, but the RenderLine call between the two objects does not.
        If Not CodeExtractor.IsCancelled Then
            If Not c Is Nothing Then
                PagePreviewRenderer.ApplyOutlineFlags(_renderSource, IsOutlinePrintable(c), 764, 741)
            End If
        End If

        ' Both render objects use TOKEN_VISIBLE_WHITESPACE and sit around the drawn line. The returned objects are
        ' not kept.
        e = CreateRenderObject(OutlinePrinter.DecodeString(8, Nothing, 2027932048), GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.TOKEN_VISIBLE_WHITESPACE))

        ControlHelpers.RenderLine(_renderSource, ChrW(982), ChrW(908))
        e = CreateRenderObject("FormulaNode", GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.TOKEN_VISIBLE_WHITESPACE))

    End Sub

    ''' <summary>
    ''' Renders one page-number line, then advances CurrentPage, ColumnNumber and ItemIndex by one
    ''' each. If IsLineNumberShown returns true, it exits before anything is rendered or counted.
    ''' </summary>
    Friend Sub ProcessOutline(ByVal c As OutlinesSupport.Outline, Optional ByVal e As Boolean = True)
        Dim procName As Object = "ProcessOutlineNode"
        Try
            CodeExtractor.Logger.Write(StringDecryptor.LookupString(2, GetType(CodeExtractor.OutlineData), 272578875), CodeTreeForm.ReadCachedText(4, 1926744198, ChrW(224)), "Line")

            If MainForm2.IsLineNumberShown(_renderSource, ChrW(999), 940) Then
                Exit Try
            End If

            ' A first page number that compares equal to zero is raised to 1.
            If MainForm2.CompareDecimals(CodeExtractor.Provider.PageOptions.FirstPageNumber, Decimal.Zero, 964, 971) = 0 Then
                CodeExtractor.Provider.PageOptions.FirstPageNumber = Decimal.One
            End If

            ' With ContinuePageNumbers the current page number is rendered in the line-number
            ' style; otherwise -1 is passed. For example, CurrentPage 4 is rendered as 4 and then
            ' becomes 5 below.
            If CodeExtractor.Provider.PageOptions.ContinuePageNumbers Then
                Dim lineStyle As Object = GetStyle(S1PrintPreviewControl.S1PrintDocument.enSTYLES.TOKEN_LINE_NUMBER)
                TokenParser.SetLineNumberStyle(_renderSource, CType(lineStyle, C1.C1Preview.Style), ";"c, 870)
                Resources2.RenderSourceLine(_renderSource, CodeExtractor.CurrentPage, 444, 478)
            Else
                Resources2.RenderSourceLine(_renderSource, -1, 795, 889)
            End If

            If IsOutlinePrintable(c) Then
                ControlHelpers.RenderLine(_renderSource, "D"c, ChrW(31))
            End If

            CodeExtractor.CurrentPage += 1
            CodeExtractor.ColumnNumber += 1
            CodeExtractor.ItemIndex += 1

            ' Without a Cipher the counters still advance but nothing is recorded. The Column
            ' entry is recorded only when e is True (the default), while the Item entry is
            ' recorded every time.
            If _state.Cipher IsNot Nothing Then
                If e Then
                    _state.Cipher.RecordEntry(CodeExtractor.LogLevel.Column, CodeExtractor.ColumnNumber, "Line")
                End If

                _state.Cipher.RecordEntry(CodeExtractor.LogLevel.Item, CodeExtractor.ItemIndex, "ProcessOutlineNode")
            End If

        Catch ex As Exception
            CodeExtractor.ShowError(ex, procName)
        End Try
    End Sub

    Friend Sub FlushSource()
        PreviewForm.StartNewPage(_renderSource, 956, 993)
    End Sub


    ''' <summary>
    ''' Styles come from the print document attached to the render source, so the render source must
    ''' be set before this is called.
    ''' </summary>
    Friend Function GetStyle(ByVal c As S1PrintPreviewControl.S1PrintDocument.enSTYLES) As C1.C1Preview.Style
        Return AboutDialog.GetPrintDocument(_renderSource, 586, 624).getStyle(c)
    End Function

    Friend Shared Sub AddRenderObject(Of T0 As C1.C1Preview.RenderObjectCollection, T1 As C1.C1Preview.RenderObject)(ByVal children As T0, ByVal item As T1, ByVal key1 As Char, ByVal key2 As Integer)
        children.Add(item)
    End Sub

    ''' <summary>
    ''' The path is converted with CStr, so it must be convertible to a String path.
    ''' </summary>
    Friend Shared Function GetLastWriteTime(Of T0 As Class)(ByVal path As T0, ByVal key1 As Integer, ByVal key2 As Integer) As Date
        Return System.IO.File.GetLastWriteTime(CStr(CObj(path)))
    End Function

    ''' <summary>
    ''' Both arguments go through CStr, so two Nothing values compare as equal.
    ''' </summary>
    Friend Shared Function MatchesText(Of T0 As Class, T1 As Class)(ByVal first As T0, ByVal second As T1, ByVal comparison As StringComparison, ByVal key1 As Integer, ByVal key2 As Char) As Boolean
        Return String.Equals(CStr(CObj(first)), CStr(CObj(second)), comparison)
    End Function

    Friend Shared Sub SetTrace(Of T0 As S1PrintPreviewControl.S1RenderSourceCode)(ByVal source As T0, ByVal value As Boolean, ByVal key1 As Char, ByVal key2 As Integer)
        source.Trace = value
    End Sub

    Friend Shared Sub TrimList(Of T0 As ArrayList)(ByVal list As T0, ByVal key1 As Char, ByVal key2 As Integer)
        list.TrimToSize()
    End Sub

    ''' <summary>
    ''' Processes pending window messages on the calling thread, which can run other event handlers
    ''' before this returns.
    ''' </summary>
    Friend Shared Sub WaitForEvents(ByVal key1 As Char, ByVal key2 As Char)
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' The field initializer runs before the constructor body, so Cipher can be assigned on the
    ''' StateHolder there.
    ''' </summary>
    Private _state As New ConfigReader.StateHolder
    ''' <summary>
    ''' Stores the render source and keeps the ResourceLookup as the Cipher used by ProcessOutline.
    ''' The ByRef parameters are not reassigned.
    ''' </summary>
    Friend Sub New(ByRef c As S1PrintPreviewControl.S1RenderSourceCode, ByRef e As ResourceLookup)
        _renderSource = c
        Dim frm As Form = e
        _state.Cipher = CType(frm, ResourceLookup)
    End Sub
End Class
End Namespace

Imports System.Configuration
Imports System.Globalization
Imports System.Windows.Forms
Imports C1.C1Preview
Imports S1PrintPreviewControl

Namespace PrintPreview
Partial Friend NotInheritable Class SourceCodeRenderer
    Inherits OutlineRenderer
    Implements IDisposable

#Region "Declarations"

    Private m_Context As New StyleRegistry.RenderContext With {.Tokens = New ArrayList}
    Private m_Items As New ArrayList

    Private m_IsActive As Boolean
    Private m_Outline As OutlinesSupport.Outline
    Private m_Messages As ResourceLookup
    Private m_LineBuffer As String
    Private m_RenderSource As S1RenderSourceCode
    Private m_LastElement As CodeExtractor.CodeElement2
    Private m_Disposed As Boolean

#End Region 'Declarations

#Region "Constructors"
    Friend Sub New(ByVal Messages As ResourceLookup, _
                   ByRef RenderS1SourceCode As S1RenderSourceCode, _
                   ByRef CodeLines As SortedList, _
                   ByRef IndexBuilder As PrintIndexBuilder, _
                   ByRef RenderArea As S1RenderArea, _
                   ByRef RenderAreas As SortedList)
        MyBase.New(RenderS1SourceCode, Messages)
        m_Context.CodeLines = New SortedList
        m_Messages = Messages
        m_RenderSource = RenderS1SourceCode

        m_Context.CodeLines = CodeLines
        m_Context.IndexBuilder = IndexBuilder
        m_Context.RenderArea = RenderArea
        m_Context.Outlines = RenderAreas

        m_Context.IsContinued = False
        m_IsActive = False

        m_Context.Printer = New OutlinePrinter
        m_Context.Session = New ParseSession
    End Sub
#End Region

#Region "Procedures"

#Region "Reader"

    Private Function IsCompleteLine(ByVal CodeLine As String, ByRef Remainder As String) As Boolean
        Dim result As Boolean
        Dim lineChars As Char()
        Dim index As Integer
        Dim depth As Integer
        Dim position As Integer
        Dim cleaned As String

        cleaned = TextHelpers.ReplaceText(TextHelpers.ReplaceText(TextHelpers.ReplaceText(TextHelpers.ReplaceText(CodeLine, OutlinePrinter.DecodeString(7, CodeLine, 2027932063), ResourceLookup.GetString(Nothing, Nothing, 1348464060, 8), ChrW(521), ChrW(629)), Tokenizer.ReadTableString(19, 8849779, Nothing, 7), ResourceLookup.GetString(Nothing, Nothing, 1348464052, 0), ChrW(531), ChrW(623)), OutlinePrinter.DecodeString(8, CodeLine, 2027932072), ResourceLookup.GetString(Nothing, Nothing, 1348464053, 1), ChrW(14), "r"c), OutlinePrinter.DecodeString(5, Nothing, 2027931959), ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2), """"c, "^"c)

        lineChars = CharBuffer.ToChars(CodeLine, 230, 203)
        depth = 0
        result = True

        If TraceLogger2.MatchText(CodeLine, StringDecryptor.LookupString(2, GetType(ProjectItemPrinter), 272579191), 308, 344) Then

            For index = 0 To lineChars.Length - 1
                If PreviewPresenter.CompareStrings(TraceLogger.ConvertToString(lineChars(index), 524, ChrW(575)), TokenParser.DecodeCachedString(2, 667825109, Nothing), True, 399, 460) = 0 Then
                    depth += 1
                ElseIf PreviewPresenter.CompareStrings(TraceLogger.ConvertToString(lineChars(index), 438, ChrW(389)), PreviewPresenter.LookupString(1270822054, 6, ChrW(176)), True, 208, 147) = 0 Then
                    depth -= 1
                End If
            Next index

            If depth <> 0 Then
                result = False
            Else
                position = ParseSession.FindIndex(cleaned, PreviewPresenter.LookupString(1270822051, 3, "r"c), 454, 410)
                If position > 0 AndAlso position + 1 < cleaned.Length Then
                    Remainder = cleaned.Substring(position + 1)
                Else
                    Remainder = ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2)
                End If
            End If
        Else
            result = False
        End If

        Return result
    End Function

    Private Sub RenderTokens(ByVal Render As Boolean, ByRef Reader As ArrayList, ByRef Level As CodeExtractor.ColorItemKind, ByVal IsOfficeSource As Boolean)
        Dim isPublic As Boolean
        Dim savedPage As Integer
        Dim lineNumber As Integer
        Dim renaming As Boolean
        Dim obfuscation As Boolean
        Dim scope As TokenParser.KeyBeta
        Dim varType As EnvDTE.vsCMElement
        Dim isPublicOrPrivate As Boolean
        Dim tokenText As String
        Dim parts As String()
        Dim errorContext As String

        errorContext = ResourceLookup.GetString(Nothing, Nothing, 1348464055, 3)
        Try
            CodeExtractor.Logger.Write(StringDecryptor.LookupString(1, GetType(Bootstrapper), 272579278), LookupString(1345251910, 12L, 1), ResourceLookup.GetString(Nothing, Nothing, 1348464053, 1))

            isPublic = True
            isPublicOrPrivate = False
            renaming = False
            obfuscation = False
            tokenText = ResourceLookup.GetString(Nothing, Nothing, 1348464050, 6)

            savedPage = CodeExtractor.PageCount

            For i As Integer = 0 To CodeTreeForm.GetListCount(Reader, 740, 643) - 1
                parts = TraceLogger.SplitText(My.MyApplication.ToStringValue(SplashForm.GetListItem(Reader, i, 946, ChrW(957)), 519, 524), OutlinePrinter.DecodeString(4, Nothing, 2027932068), -1, CompareMethod.Text, 953, 973)
                varType = CType(PreviewForm.ParseInteger(parts(1), ChrW(959), 1010), EnvDTE.vsCMElement)
                scope = CType(PreviewForm.ParseInteger(parts(2), ChrW(680), 741), TokenParser.KeyBeta)
                tokenText = PrintOptionsForm.JoinStrings(parts(3), OutlinePrinter.DecodeString(4, Nothing, 2027932068), ChrW(393), 505)
                lineNumber = PreviewForm.ParseInteger(parts(0), ChrW(144), 221)
                CodeExtractor.PageCount = lineNumber

                RenderToken(scope, lineNumber, tokenText, varType, ResourceLookup.GetString(Nothing, Nothing, 1348464050, 6), obfuscation, renaming, isPublicOrPrivate, isPublic, True, Level, IsOfficeSource)
            Next i

            CodeExtractor.PageCount = savedPage
            If Reader.Count > 0 Then
                Level = CodeExtractor.ColorItemKind.None
            End If
            Reader.Clear()
        Catch ex As Exception
            CodeExtractor.ShowError(ex, errorContext)
        End Try
    End Sub

    Private Sub AppendLine(ByVal Line As String)
        Dim remainder As String

        remainder = ResourceLookup.GetString(Nothing, Nothing, 1348464051, 7)
        Line = PageBuilder.NormalizeText(TextHelpers.ReplaceText(TextHelpers.ReplaceText(TextHelpers.ReplaceText(PreviewPresenter.CharTable(Line, CodeExtractor.Separators, 776, ChrW(802)), OutlinePrinter.DecodeString(1, Nothing, 2027932057), ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2), ChrW(590), ChrW(562)), ResourceLookup.GetString(Nothing, Nothing, 1348463977, 8), ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4), ChrW(986), ChrW(934)), Tokenizer.ReadTableString(7, 8849779, Line, 7), ResourceLookup.GetString(Nothing, Nothing, 1348464052, 0), ChrW(251), ChrW(135)), 736, 739)

        If TraceLogger2.MatchText(Line, TokenParser.DecodeCachedString(3, 667824877, Nothing), 114, 30) Then
            m_LineBuffer = Line
            Return
        End If

        If PreviewPresenter.CompareStrings(m_LineBuffer, ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2), True, 600, 539) <> 0 Then
            If IsCompleteLine(m_LineBuffer, remainder) And TraceLogger2.MatchText(Line, ResourceLookup.GetString(Nothing, Nothing, 1348464028, 1), 402, 510) Then
                m_LineBuffer = ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2)
            ElseIf PreviewPresenter.CompareStrings(Line, ResourceLookup.GetString(Nothing, Nothing, 1348464052, 0), True, 960, 899) <> 0 Then
                If IsCompleteLine(m_LineBuffer, remainder) Then
                    If PreviewPresenter.CompareStrings(remainder, ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2), True, 945, 1010) = 0 Then
                        CreateRenderObject(TextUtilities.RepeatString(CodeExtractor.Provider.LineBreakCount(), OutlinePrinter.DecodeString(7, Nothing, 2027932063), ChrW(154), 188), m_Context.CurrentStyle)
                    End If
                    m_LineBuffer = ResourceLookup.GetString(Nothing, Nothing, 1348464049, 5)
                Else
                    m_LineBuffer &= Line
                End If
            End If
        End If

        If Line.EndsWith(StringDecryptor.LookupString(6, GetType(EventHub), 272579081)) Then
            m_LineBuffer = ResourceLookup.GetString(Nothing, Nothing, 1348464055, 3)
        End If
    End Sub

#End Region

#Region "Helpers"

    Friend Shared Sub StoreSetting(Of T0 As Class, T1 As ApplicationSettingsBase, T2)(ByVal settings As T1, ByVal key As T0, ByVal value As T2, ByVal check1 As Char, ByVal check2 As Short)
        settings.Item(CStr(CObj(key))) = value
    End Sub

    Friend Shared Function ContainsItem(Of T0 As ArrayList, T1)(ByVal list As T0, ByVal value As T1, ByVal check1 As Integer, ByVal check2 As Char) As Boolean
        Return list.Contains(value)
    End Function

    Friend Shared Function ToCount(Of T0)(ByVal value As T0, ByVal check1 As Integer, ByVal check2 As Integer) As Integer
        Return CInt(CObj(value))
    End Function

    Friend Shared Function GetWaitCursor(ByVal check1 As Short, ByVal check2 As Char) As Cursor
        Return Cursors.WaitCursor
    End Function

    Friend Shared Function CountEntries(Of T0 As Hashtable)(ByVal table As T0, ByVal check1 As Short, ByVal check2 As Char) As Integer
        Return table.Count
    End Function

    Friend Shared Sub SetLineNumbers(Of T0 As S1RenderSourceCode)(ByVal source As T0, ByVal value As Boolean, ByVal check1 As Short, ByVal check2 As Integer)
        source.OutputLineNumbers = value
    End Sub

    Friend Shared Sub SetLineNumberIncrement(Of T0 As S1RenderSourceCode)(ByVal source As T0, ByVal value As Decimal, ByVal check1 As Short, ByVal check2 As Char)
        source.LineNumberIncrement = value
    End Sub

    Friend Shared Function ParseDouble(Of T0 As Class, T1 As IFormatProvider)(ByVal text As T0, ByVal styles As NumberStyles, ByVal provider As T1, ByVal check1 As Integer, ByVal check2 As Char) As Double
        Return Double.Parse(CStr(CObj(text)), styles, provider)
    End Function

    Friend Shared Sub SetResolvedUnit(Of T0 As C1PrintDocument)(ByVal document As T0, ByVal value As UnitTypeEnum, ByVal check1 As Integer, ByVal check2 As Short)
        document.ResolvedUnit = value
    End Sub

    Friend Shared Sub SetOwnerForm(Of T0 As Form, T1 As Form)(ByVal form As T0, ByVal owner As T1, ByVal check1 As Char, ByVal check2 As Integer)
        form.Owner = owner
    End Sub

    Friend Shared Function GetText(Of T0 As TextBox)(ByVal box As T0, ByVal check1 As Integer, ByVal check2 As Integer) As String
        Return box.Text
    End Function

    Friend Shared Sub SetHeight(Of T0 As Control)(ByVal control As T0, ByVal value As Integer, ByVal check1 As Short, ByVal check2 As Integer)
        control.Height = value
    End Sub

    Friend Shared Function GetDictionary(Of T0 As C1PrintDocument)(ByVal document As T0, ByVal check1 As Char, ByVal check2 As Integer) As C1.C1Preview.Dictionary
        Return document.Dictionary
    End Function

    Friend Shared Sub BringToFront(Of T0 As Control)(ByVal control As T0, ByVal check1 As Integer, ByVal check2 As Integer)
        control.BringToFront()
    End Sub

#End Region 'Helpers

#Region "Dispose"

    Protected Sub ReleaseResources(ByVal disposing As Boolean)
        If m_Disposed Then Return

        If disposing Then
            m_Context.Session = Nothing
            m_Context.Printer = Nothing
        End If

        m_Disposed = True
    End Sub

    Friend Sub Dispose() Implements IDisposable.Dispose
        ReleaseResources(True)
        TraceLogger.DisposeObject(Me, 850, ChrW(877))
    End Sub

#End Region 'Dispose

#End Region 'Procedures

End Class
End Namespace

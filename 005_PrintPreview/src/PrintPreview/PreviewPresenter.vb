' Turns a character buffer of source code into styled render objects for a print preview. A
' Tokenizer splits the text into tokens, each token kind is mapped to a document style before a
' render object is created, and region start and end tokens drive the inherited outline methods.
' The constructor stores the caller's font cache, document, preview area and edit cookie in a
' shared scan state, next to a tokenizer that the presenter owns. ProcessRenderItems must run
' before Dispose, because disposing drops that tokenizer. Small shared helpers wrap single
' property reads and writes and plain string operations.
Option Compare Text
Option Explicit On
Option Strict On

Imports S1PrintPreviewControl
Imports C1.C1Preview

Namespace PrintPreview
Friend NotInheritable Class PreviewPresenter
    Inherits OutlineRenderer
    Implements IDisposable

    ' Stands for a hidden string: the text is made from the numbers that name it.
    Friend Shared Function LookupString(ByVal id As Integer, ByVal key As Integer, ByVal marker As Char) As String
        ' Joins "s" with the decimal value of id Xor key, so id 5 and key 3 give "s6", because
        ' 0101 Xor 0011 is 0110.
        Return "s" & (id Xor key)
    End Function

#Region "Declarations"

    Private mColLineNumber As New Collections.ArrayList
    Private mColLineInfo As New Collections.ArrayList
    Private mbClosing As Boolean
    ''' <summary>
    ''' Holds the style picked for the latest token; ProcessRenderItems sets it to the whitespace
    ''' style before the loop and overwrites it for each styled token.
    ''' </summary>
    Private moStyle As C1.C1Preview.Style
    Private moPages As ResourceLookup
    Private moWork As Tokenizer
    Private moPreview As S1PrintPreviewControl.S1RenderArea
    Private moSource As S1PrintPreviewControl.S1RenderSourceCode
    ''' <summary>
    ''' Scan state shared by the presenter: cache, document, edit cookie, loaded flag, and the dirty
    ''' flag that ReleaseResources uses to run its release step once.
    ''' </summary>
    Private mArgs As New Resources2.ScanState
#End Region

#Region "New"
    ''' <param name="_Source">The source render object.</param>
    ''' <param name="_Preview">Print preview rendering area.</param>
    Friend Sub New(ByVal _Message As ResourceLookup, ByRef _Source As S1PrintPreviewControl.S1RenderSourceCode, ByRef _Fonts As Collections.SortedList, ByRef _Document As PrintIndexBuilder, ByRef _Preview As S1PrintPreviewControl.S1RenderArea, ByRef _EditCookie As Collections.SortedList)
        MyBase.New(_Source, _Message)
        mArgs.Cache = New Collections.SortedList
        mArgs.Source = New PrintIndexBuilder

        moPages = _Message

        moSource = _Source


        ' These replace the cache and document created just above, so the state ends up holding
        ' the caller's own objects.
        mArgs.Cache = _Fonts
        mArgs.Source = _Document


        moPreview = _Preview


        mArgs.Index = _EditCookie


        mbClosing = False

        mArgs.IsLoaded = False


        moWork = New Tokenizer

    End Sub


#End Region

    ''' <summary>
    ''' Tokenizes the buffer into lines, then walks the tokens in order, creating one render object
    ''' per styled token and opening or closing outline regions.
    ''' </summary>
    Friend Sub ProcessRenderItems(ByRef source As Char(), ByRef position As Integer, ByRef lines As List(Of Tokenizer.Token), ByVal tracked As Boolean)
        Dim line As Tokenizer.Token
        Dim pos As Integer
        Dim renderObj As ISplitBehaviorObject
        Dim errorContext As String = ""

        Try
            CodeExtractor.Logger.Initialize("", "", "")
            renderObj = Nothing
            ' position is passed ByRef, so the tokenizer can move it for the caller; after Dispose
            ' moWork is Nothing, and the resulting exception is reported by the Catch block.
            moWork.Tokenize(source, position, lines)
            Initialize()

            ' When IsCancelled is True, this returns after tokenizing and Initialize but before any
            ' rendering.
            If CodeExtractor.IsCancelled Then
                Exit Sub
            End If

            ParseSession.ApplyLineConnection(moSource, BasPrintPreviewMain.LineConnectionType.None, ChrW(461), 482)
            pos = -1
            moStyle = GetStyle(S1PrintDocument.enSTYLES.TOKEN_VISIBLE_WHITESPACE)

            ' With an empty token list the body never runs, leaving only the line connection and
            ' the default style applied.
            For pos = 0 To lines.Count - 1
                line = lines(pos)
                Select Case line.Kind
                    Case Tokenizer.TokenKind.Comment
                        moStyle = GetStyle(S1PrintDocument.enSTYLES.TOKEN_CSS_SELECTOR)
                        renderObj = CreateRenderObject(line.Text, moStyle)

                    Case Tokenizer.TokenKind.Keyword
                        moStyle = GetStyle(S1PrintDocument.enSTYLES.TOKEN_CSS_PROPERTY_NAME)
                        renderObj = CreateRenderObject(line.Text, moStyle)

                    Case Tokenizer.TokenKind.StringLiteral
                        moStyle = GetStyle(S1PrintDocument.enSTYLES.TOKEN_CSS_PROPERTY_VALUE)
                        renderObj = CreateRenderObject(line.Text, moStyle)

                    Case Tokenizer.TokenKind.Identifier
                        ' When tracked is False, identifiers get no render object and renderObj
                        ' keeps the value from the previous token.
                        If tracked Then
                            moStyle = GetStyle(S1PrintDocument.enSTYLES.TOKEN_CSS_COMMENT)
                            renderObj = CreateRenderObject(line.Text, moStyle)
                        End If

                    Case Tokenizer.TokenKind.Text
                        moStyle = GetStyle(S1PrintDocument.enSTYLES.TOKEN_VISIBLE_WHITESPACE)
                        renderObj = CreateRenderObject(line.Text, moStyle)

                    Case Tokenizer.TokenKind.RegionStart
                        ' A region start first processes the outline and then renders it, whereas
                        ' a region end only renders it.
                        ProcessOutline(Nothing, False)
                        RenderOutline(Nothing)

                    ' Numbers and operators share one style, so they print alike.
                    Case Tokenizer.TokenKind.Number, Tokenizer.TokenKind.Operator
                        moStyle = GetStyle(S1PrintDocument.enSTYLES.TOKEN_TEXT)
                        renderObj = CreateRenderObject(line.Text, moStyle)

                    Case Tokenizer.TokenKind.RegionEnd
                        RenderOutline(Nothing)

                End Select
            Next

            ' On success the caller's list is left empty; if an earlier step throws, the list
            ' keeps its tokens.
            lines.Clear()
        Catch ex As Exception
            ' Errors are reported and not rethrown, so the caller carries on; errorContext is
            ' still empty at this point.
            CodeExtractor.ShowError(ex, errorContext)
        End Try
    End Sub



#Region "Disposing"

    Protected Sub ReleaseResources(ByVal disposing As Boolean)

        ' Once IsDirty is True, later calls skip the release step, so moWork is cleared at most
        ' once.
        If Not mArgs.IsDirty Then
            If disposing Then
                moWork = Nothing
            End If
        End If

        mArgs.IsDirty = True

    End Sub


    Friend Sub Dispose() Implements IDisposable.Dispose


        ' The presenter's own state is released first; the logger is called on the instance
        ' afterwards.
        ReleaseResources(True)


        TraceLogger.DisposeObject(Of Object)(Me, 181, ChrW(138))


    End Sub

#End Region

    ''' <summary>
    ''' Drops the given characters from the end of the text, or the white space when none are given.
    ''' </summary>
    Friend Shared Function CharTable(Of T0 As Class)(ByVal text As T0, ByVal chars As Char(), ByVal key1 As Integer, ByVal key2 As Char) As String
        ' A null text gives Nothing from CStr, so TrimEnd throws NullReferenceException; text must
        ' hold a String at run time.
        Return CStr(CObj(text)).TrimEnd(chars)
    End Function

    Friend Shared Function ColorHelper(ByVal color As System.Drawing.Color, ByVal key1 As Integer, ByVal key2 As Integer) As Byte
        ' Returns only the green channel, 0 to 255, so Color.FromArgb(10, 20, 30) yields 20.
        Return color.G
    End Function

    Friend Shared Function CompareStrings(Of T0 As Class, T1 As Class)(ByVal first As T0, ByVal second As T1, ByVal ignoreCase As Boolean, ByVal key1 As Integer, ByVal key2 As Integer) As Integer
        ' Negative, zero or positive as first sorts before, equal to or after second; "abc" and
        ' "ABC" give 0 when ignoreCase is True, and Option Compare Text has no effect on this
        ' call.
        Return String.Compare(CStr(CObj(first)), CStr(CObj(second)), ignoreCase)
    End Function

    Friend Shared Function GetReserved(Of T0 As S1PrintDocument)(ByVal document As T0, ByVal key1 As Char, ByVal key2 As Char) As Boolean
        Return document.Reserved
    End Function

    Friend Shared Function GetTabPages(Of T0 As System.Windows.Forms.TabControl)(ByVal tabs As T0, ByVal key1 As Integer, ByVal key2 As Integer) As System.Windows.Forms.TabControl.TabPageCollection
        Return tabs.TabPages
    End Function

    Friend Shared Sub SetMarkupProcessing(Of T0 As S1RenderSourceCode)(ByVal source As T0, ByVal value As Boolean, ByVal key1 As Char, ByVal key2 As Integer)
        source.MarkupProcessing = value
    End Sub

    ''' <summary>
    ''' Plain holder of UI and environment objects with no logic; every field starts as Nothing
    ''' until a caller assigns it.
    ''' </summary>
    Friend NotInheritable Class ControlBundle
        Friend Table As Collections.Hashtable
        Friend SolutionEvents As EnvDTE.SolutionEvents
        Friend Components As System.ComponentModel.IContainer
        Friend FileDialog As System.Windows.Forms.OpenFileDialog
        Friend ToolButton As System.Windows.Forms.ToolBarButton
        Friend Toolbar As System.Windows.Forms.ToolBar
    End Class


End Class


End Namespace

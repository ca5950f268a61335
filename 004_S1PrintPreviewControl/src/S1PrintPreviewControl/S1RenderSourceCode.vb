Imports C1.C1Preview
Imports C1.Win.C1Preview

Namespace S1PrintPreviewControl

''' <summary>
''' Writes source code into an S1RenderArea line by line: the texts appended to a line are set
''' side by side in their styles, with an optional line number, outline marker, shading of every
''' other line and lines that connect the blocks of a level.
''' </summary>
Public Class S1RenderSourceCode
    Implements IDisposable

    Private mArea As S1RenderArea
    Private mDocument As S1PrintDocument
    Private mLine As RenderArea
    Private mLineX As Double
    Private mLineHeight As Double
    Private mLastStyle As Style
    Private mLastRendered As RenderObject
    Private mLineCount As Integer
    Private mLineNumber As Decimal

    Public Property IndentSize As Integer = 4
    Public Property IndentLevel As Integer
    Public Property LineConnection As LineConnectionType = LineConnectionType.None
    Public Property ProcessingMarkupLanguage As Boolean
    Public Property MarkupProcessing As Boolean
    Public Property Trace As Boolean
    Public Property UseDropCaps As Boolean
    Public Property OutputLineNumbers As Boolean
    Public Property LineNumberIncrement As Decimal = 1
    ''' <summary>The line numbers' own style; callers set its parents or replace it.</summary>
    Public Property LineNumberStyle As New Style()
    Public Property AlternativeLineColor As Color = Color.Empty
    Public Property DrawConnectingLines As Boolean
    Public Property ConnectingLinesColor As Color = Color.Gray
    ''' <summary>Width of the connecting lines in points.</summary>
    Public Property ConnectingLinesThickness As Double = 0.5
    ''' <summary>Opacity (0-255) of the shading of every other line.</summary>
    Public Property AlternativeLineColorAlphaBlend As Integer = 255
    ''' <summary>The current line sits one level to the left, so its connecting lines stop a level short.</summary>
    Public Property IndentLeft As Boolean
    ''' <summary>The next outline marker shows a closed outline.</summary>
    Public Property isClosedOutline As Boolean
    ''' <summary>The next line is numbered 1 again.</summary>
    Public Property ResetLineNumber As Boolean

    Public Sub New(ByVal Area As S1RenderArea, ByVal Document As S1PrintDocument)
        mArea = Area
        mDocument = Document
        mLineNumber = 0
    End Sub

    Public ReadOnly Property PrintDocument() As S1PrintDocument
        Get
            Return mDocument
        End Get
    End Property

    ''' <summary>
    ''' Appends the text in the style to the current line and returns its render object.
    ''' </summary>
    Public Function AppendText(ByVal Text As String, ByVal TextStyle As Style) As Object
        If mLine Is Nothing Then StartLine(TextStyle)
        mLastRendered = AddRun(Text, TextStyle)
        Return mLastRendered
    End Function

    Public Function LastRenderedObject() As Object
        Return mLastRendered
    End Function

    ''' <summary>
    ''' Marks the start of an outlined block on the current line: "+" when closed, "-" when open.
    ''' </summary>
    Public Sub RenderOutlineMarker()
        If mLine Is Nothing Then StartLine(LineNumberStyle)
        AddRun(If(isClosedOutline, "+ ", "- "), If(LineNumberStyle, mLastStyle))
    End Sub

    ''' <summary>
    ''' Ends the current line (an empty one when nothing was appended) and adds it to the area.
    ''' </summary>
    Public Sub NewLine()
        If mLine Is Nothing Then StartLine(mLastStyle)
        If mLine.Children.Count = 0 OrElse (OutputLineNumbers AndAlso mLine.Children.Count = 1) Then
            AddRun("", mLastStyle)
        End If
        If DrawConnectingLines Then AddConnectingLines()
        mArea.Children.Add(mLine)
        mLine = Nothing
    End Sub

    ''' <summary>
    ''' Adds the line in progress, if any, to the area.
    ''' </summary>
    Public Sub Flush()
        If mLine IsNot Nothing Then NewLine()
    End Sub

    ''' <summary>
    ''' Ends the current line; the lines that follow start on a new page.
    ''' </summary>
    Public Sub NewPage()
        Flush()
        If mArea.Children.Count > 0 Then mArea.Children(mArea.Children.Count - 1).BreakAfter = BreakEnum.Page
    End Sub

    ''' <summary>
    ''' Ends the current line and draws a line across the area in the colour, Size points thick.
    ''' </summary>
    Public Sub DrawDividerLine(ByVal LineColor As Color, ByVal Size As Short)
        Dim divider As New RenderEmpty()

        Flush()
        divider.Height = New Unit(Size, UnitTypeEnum.Point)
        divider.Style.BackColor = LineColor
        mArea.Children.Add(divider)
    End Sub

    Private Sub StartLine(ByVal TextStyle As Style)
        mLine = New RenderArea()
        mLineX = 0
        mLineHeight = 0
        mLineCount += 1
        If ResetLineNumber Then
            mLineNumber = 0
            ResetLineNumber = False
        End If
        mLineNumber += 1
        ' Every other line is shaded when a colour is given.
        If mLineCount Mod 2 = 0 AndAlso AlternativeLineColor.A > 0 Then
            mLine.Style.BackColor = Color.FromArgb(Math.Max(0, Math.Min(255, AlternativeLineColorAlphaBlend)), AlternativeLineColor)
        End If
        If OutputLineNumbers Then
            ' Only every LineNumberIncrement-th number is printed, in a column of fixed width.
            Dim shown As Boolean = LineNumberIncrement <= 1 OrElse mLineNumber Mod LineNumberIncrement = 0
            AddRun(If(shown, CStr(mLineNumber), ""), LineNumberStyle)
            mLineX = mArea.MeasureText("000000 ", LineNumberStyle)
        End If
        mLastStyle = If(TextStyle, mLastStyle)
    End Sub

    Private Function AddRun(ByVal Text As String, ByVal TextStyle As Style) As RenderText
        Dim run As New RenderText(Text, TextStyle)

        run.X = New Unit(mLineX, UnitTypeEnum.Twips)
        run.Y = New Unit(0, UnitTypeEnum.Twips)
        mLine.Children.Add(run)
        mLineX += mArea.MeasureText(Text, If(TextStyle, mArea.Style))
        mLineHeight = Math.Max(mLineHeight, If(TextStyle, mArea.Style).Font.GetHeight(72))
        If TextStyle IsNot Nothing Then mLastStyle = TextStyle
        Return run
    End Function

    ''' <summary>
    ''' A vertical line for each open level; at the current level an Open line starts it halfway
    ''' down and a Close line ends it halfway.
    ''' </summary>
    Private Sub AddConnectingLines()
        Dim indent As Double = mArea.MeasureText(Space(Math.Max(IndentSize, 1)), mLastStyle)
        Dim start As Double = If(OutputLineNumbers, mArea.MeasureText("000000 ", LineNumberStyle), 0)

        For level As Integer = 1 To If(IndentLeft, IndentLevel - 1, IndentLevel)
            Dim top As Double = 0
            Dim height As Double = mLineHeight
            If level = IndentLevel AndAlso LineConnection = LineConnectionType.Open Then
                top = mLineHeight / 2
                height = mLineHeight / 2
            ElseIf level = IndentLevel AndAlso LineConnection = LineConnectionType.Close Then
                height = mLineHeight / 2
            End If
            Dim connector As New RenderEmpty()
            connector.X = New Unit(start + (level - 0.5) * indent, UnitTypeEnum.Twips)
            connector.Y = New Unit(top, UnitTypeEnum.Point)
            connector.Width = New Unit(ConnectingLinesThickness, UnitTypeEnum.Point)
            connector.Height = New Unit(height, UnitTypeEnum.Point)
            connector.Style.BackColor = ConnectingLinesColor
            mLine.Children.Add(connector)
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Flush()
        mArea = Nothing
        mDocument = Nothing
    End Sub

    Friend Shared Function GetPages(Of T0 As C1PreviewPane)(ByVal pane As T0, ByVal key1 As Integer, ByVal key2 As Integer) As List(Of Page)
        If (key1 Xor key2) - 30 = 0 Then
            Return pane.Pages
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' A rectangle given in points, in the unit asked for (pixels at the given resolutions).
    ''' </summary>
    Friend Shared Function ConvertRect(Of T0 As C1PrintDocument)(ByVal document As T0, ByVal rect As RectangleD, ByVal unitType As UnitTypeEnum, ByVal dpiX As Single, ByVal dpiY As Single, ByVal key1 As Integer, ByVal key2 As Integer) As RectangleD
        If (key1 Xor key2) - 105 = 0 Then
            Dim x As Double = New Unit(1, UnitTypeEnum.Point).ConvertUnit(unitType, dpiX)
            Dim y As Double = New Unit(1, UnitTypeEnum.Point).ConvertUnit(unitType, dpiY)
            Return New RectangleD(rect.X * x, rect.Y * y, rect.Width * x, rect.Height * y)
        End If
        Return Nothing
    End Function

    Friend Shared Function GetPageIndex(ByVal fragment As RenderFragment, ByVal key1 As Integer, ByVal key2 As Integer) As Integer
        If (key1 Xor key2) - 12 = 0 Then
            Return fragment.PageIndex
        End If
        Return 0
    End Function

    Friend Shared Sub SetPrintOption(ByVal options As C1PrintOptions, ByVal value As Boolean, ByVal key1 As Char, ByVal key2 As Integer)
        If (AscW(key1) Xor key2) - 109 = 0 Then
            options.PrintBackground = value
        End If
    End Sub

End Class
End Namespace

' Keeps per-instance outline rendering state and provides shared helpers that read text, colour,
' cursor or list selection and assign properties on render-source and preview controls. The
' constructor resets the RenderState, and IsBusy exposes its InBlock flag. IsCollapsedOutline
' combines the renderer's collapsed test with the add-in's ExpandAll setting. ParseState only
' groups fields used while parsing.
Option Compare Text
Option Explicit On

Imports OutlinesSupport
Imports C1.C1Preview

Namespace PrintPreview
    Friend NotInheritable Class OutlineFormatter
        Private counter As Integer

        'A collapsed outline is handled only while the add-in does not expand everything
        Private Function IsCollapsedOutline(ByVal outline As Outline) As Boolean
            Dim result As Boolean = False

            ' A Nothing outline gives False without calling the renderer.
            If outline IsNot Nothing Then
                ' VB's And does not short-circuit, so GetOutlineCollapsed runs even when ExpandAll
                ' is True.
                If PrintPreviewRenderer.GetOutlineCollapsed(outline, ChrW(1015), 920) And Not CodeExtractor.ConnectContext.CommandRouter.ExpandAll Then
                    result = True
                End If
            End If

            Return result
        End Function

        ''' <summary>
        ''' The field initializer runs before the constructor body, so New can set members of an
        ''' existing RenderState.
        ''' </summary>
        Private state As New PrintPreviewRenderer.RenderState()

        ''' <summary>
        ''' Every new instance starts at level zero, with the block, suspended and pending flags
        ''' cleared and the counter reset.
        ''' </summary>
        Public Sub New()
            Me.state.Level = 0
            Me.state.InBlock = False
            Me.state.IsSuspended = False
            Me.state.IsPending = False
            counter = 0
            Me.state.Level = 0
        End Sub

        ''' <summary>
        ''' Reports state.InBlock, which starts False from the constructor.
        ''' </summary>
        Friend ReadOnly Property IsBusy() As Boolean
            Get
                Return state.InBlock
            End Get
        End Property

        ''' <summary>
        ''' Returns the builder's full current text; key1 and key2 do not change the result.
        ''' </summary>
        Friend Shared Function GetBufferText(ByVal builder As System.Text.StringBuilder, ByVal key1 As Char, ByVal key2 As Integer) As String
            Return builder.ToString()
        End Function

        Friend Shared Function GetBuilderText(ByVal builder As System.Text.StringBuilder, ByVal key1 As Char, ByVal key2 As Integer) As String
            Return builder.ToString()
        End Function

        ''' <summary>
        ''' The colour is the system's text colour, black on a printed page.
        ''' </summary>
        Friend Shared Function GetColor(ByVal key1 As Integer, ByVal key2 As Integer) As System.Drawing.Color
            Return System.Drawing.SystemColors.ControlText
        End Function

        Friend Shared Function GetHandCursor(ByVal key1 As Integer, ByVal key2 As Integer) As System.Windows.Forms.Cursor
            Return System.Windows.Forms.Cursors.Hand
        End Function

        ''' <summary>
        ''' The constraint accepts any ListBox subtype; SelectedItem is Nothing when no item is
        ''' selected.
        ''' </summary>
        Friend Shared Function GetSelectedItem(Of T0 As System.Windows.Forms.ListBox)(ByVal list As T0, ByVal key1 As Char, ByVal key2 As Integer) As Object
            Return list.SelectedItem
        End Function

        Friend Shared Sub SetAlternativeLineColorAlphaBlend(Of T0 As S1PrintPreviewControl.S1RenderSourceCode)(ByVal source As T0, ByVal value As Integer, ByVal key1 As Integer, ByVal key2 As Integer)
            source.AlternativeLineColorAlphaBlend = value
        End Sub

        Friend Shared Sub SetConnectingLinesThickness(Of T0 As S1PrintPreviewControl.S1RenderSourceCode)(ByVal source As T0, ByVal value As Integer, ByVal key1 As Integer, ByVal key2 As Char)
            source.ConnectingLinesThickness = value
        End Sub

        Friend Shared Sub SetDocument(Of T0 As S1PrintPreviewControl.S1MultiDocument, T1 As S1PrintPreviewControl.S1PrintPreviewControl)(ByVal control As T1, ByVal document As T0, ByVal key1 As Integer, ByVal key2 As Integer)
            ' Assigning the document shows it in the given preview control.
            control.Document = document
        End Sub

        ''' <summary>
        ''' The empty constructor leaves every field at Nothing or False, so callers must fill them
        ''' before use.
        ''' </summary>
        Friend NotInheritable Class ParseState
            Friend Items As ArrayList
            Friend IsEnabled As Boolean
            Friend Settings As SortedList
            Friend Style As C1.C1Preview.Style
            Friend Formatter As PrintIndexBuilder
            Friend Node As OutlineWriter
            Friend Lookup As SortedList
            Friend Mode As ParseSession
            Friend IsActive As Boolean

            Friend Sub New()
            End Sub
        End Class
    End Class
End Namespace

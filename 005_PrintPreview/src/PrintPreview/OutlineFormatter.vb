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

            ' A Nothing outline is never treated as collapsed.
            If outline IsNot Nothing Then
                ' And evaluates both sides, so GetOutlineCollapsed is called for every non-null
                ' outline, even when ExpandAll is set.
                If PrintPreviewRenderer.GetOutlineCollapsed(outline, ChrW(1015), 920) And Not CodeExtractor.ConnectContext.CommandRouter.ExpandAll Then
                    result = True
                End If
            End If

            Return result
        End Function

        Private state As New PrintPreviewRenderer.RenderState()

        Public Sub New()
            Me.state.Level = 0
            Me.state.InBlock = False
            Me.state.IsSuspended = False
            Me.state.IsPending = False
            counter = 0
            Me.state.Level = 0
        End Sub

        ''' <summary>
        ''' True only while the render state has a block open.
        ''' </summary>
        Friend ReadOnly Property IsBusy() As Boolean
            Get
                Return state.InBlock
            End Get
        End Property

        ''' <summary>
        ''' The constructor sets nothing, so every field starts as Nothing or False.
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

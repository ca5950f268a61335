' Holds how a divider between rendered parts is drawn: its kind, line color and thickness.
' Disposing it sets the Enabled flag on its render flags.
Namespace S1PrintPreviewControl
Public Class S1RenderDivider
    Implements IDisposable
    ''' <summary>
    ''' MIN and MAX sit at either end of the three usable kinds, NONE, LINE and NEW_PAGE, as bounds.
    ''' </summary>
    Public Enum DIVIDER_Kind
        MIN
        DIVIDER_NONE
        DIVIDER_LINE
        DIVIDER_NEW_PAGE
        MAX
    End Enum
    Private m_kind As S1RenderDivider.DIVIDER_Kind
    Public Property Kind() As S1RenderDivider.DIVIDER_Kind
        Get
            Return Me.m_kind
        End Get
        Set(ByVal Value As S1RenderDivider.DIVIDER_Kind)
            Me.m_kind = Value
        End Set

    End Property

    Private m_LineColor As Color
    Public Property LineColor() As Color
        Get
            Return Me.m_LineColor
        End Get
        Set(ByVal Value As Color)
            Me.m_LineColor = Value
        End Set

    End Property

    Private m_LineThickness As Single
    Public Property LineThickness() As Single
        Get
            Return Me.m_LineThickness
        End Get
        Set(ByVal Value As Single)
            Me.m_LineThickness = Value
        End Set
    End Property

    ''' <summary>
    ''' Render flags whose Enabled value is the only state that disposal changes.
    ''' </summary>
    Private m_DividerCom As S1RenderArea.RenderFlags


    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Returns early when Enabled is already set, so a repeated Dispose leaves it unchanged;
        ' the disposing argument is not read.
        If Me.m_DividerCom.Enabled = True Then Return
        Me.m_DividerCom.Enabled = True

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)

    End Sub 'Dispose'

End Class
End Namespace

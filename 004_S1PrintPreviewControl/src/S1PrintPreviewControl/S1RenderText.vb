Imports C1.C1Preview

Namespace S1PrintPreviewControl

''' <summary>
''' A text that adds itself to the area it is made for.
''' </summary>
Public Class S1RenderText
    Inherits C1.C1Preview.RenderText

    ''' <summary>
    ''' The text, between the given prefix and suffix, in the style.
    ''' </summary>
    Public Sub New(ByVal Area As S1RenderArea, ByVal Text As String, ByVal TextStyle As Style, ByVal Prefix As String, ByVal Suffix As String)
        MyBase.New(Prefix & Text & Suffix, TextStyle)
        Area.Children.Add(Me)
    End Sub

    ''' <summary>
    ''' A heading: the title in the style, indented by its level, anchored under the caption so
    ''' that a table of contents can link to it.
    ''' </summary>
    Public Sub New(ByVal Area As S1RenderArea, ByVal Caption As String, ByVal Title As String, ByVal TextStyle As Style, ByVal Level As Integer, ByVal Bold As Boolean, ByVal Anchored As Boolean)
        MyBase.New(Title, TextStyle)
        Me.Style.FontBold = Bold
        Me.Style.Padding.Left = New Unit((Level - 1) * 12, UnitTypeEnum.Point)
        If Anchored Then
            Me.Anchors.Add(New C1Anchor(Caption))
        End If
        Area.Children.Add(Me)
    End Sub

End Class
End Namespace

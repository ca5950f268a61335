' Stand-in for ComponentOne's C1.C1Preview style tree (see README).
Namespace C1.C1Preview

    ''' <summary>
    ''' A set of looks. A value not set here comes from Parent, then (for the text properties) from
    ''' AmbientParent and from the style of the object's container.
    ''' </summary>
    Public Class Style
        Private ReadOnly _values As New Dictionary(Of String, Object)
        Private ReadOnly _children As New StyleCollection(Me)
        Private Shared ReadOnly Ambient As String() = {"FontName", "FontSize", "FontBold", "FontItalic", "FontUnderline", "TextColor", "TextAlignHorz", "TextAlignVert", "WordWrap"}
        Public Property Parent As Style
        Public Property AmbientParent As Style
        ''' <summary>Set by the layout: the style of the object that holds this one.</summary>
        Friend Container As Style
        Public ReadOnly Property Padding As New Offsets()
        Public ReadOnly Property Spacing As New Offsets()
        Public ReadOnly Property Borders As New BorderLines()
        Public Property ShapeLine As LineDef

        Public WriteOnly Property Parents() As Style
            Set(ByVal value As Style)
                Parent = value
                AmbientParent = value
            End Set
        End Property

        Public ReadOnly Property Children() As StyleCollection
            Get
                Return _children
            End Get
        End Property

        Friend Function GetValue(ByVal name As String, ByVal fallback As Object) As Object
            Dim value As Object = Nothing
            Return If(TryGet(name, value, 0), value, fallback)
        End Function

        Private Function TryGet(ByVal name As String, ByRef value As Object, ByVal depth As Integer) As Boolean
            If _values.TryGetValue(name, value) Then Return True
            If depth > 50 Then Return False
            Dim isAmbient As Boolean = Array.IndexOf(Ambient, name) >= 0
            For Each s As Style In {Parent, If(isAmbient, AmbientParent, Nothing), If(isAmbient, Container, Nothing)}
                If s IsNot Nothing AndAlso s.TryGet(name, value, depth + 1) Then Return True
            Next
            Return False
        End Function

        Private Sub SetValue(ByVal name As String, ByVal value As Object)
            _values(name) = value
        End Sub

        Public Property FontName() As String
            Get
                Return CStr(GetValue("FontName", "Arial"))
            End Get
            Set(ByVal value As String)
                SetValue("FontName", value)
            End Set
        End Property

        Public Property FontSize() As Single
            Get
                Return CSng(GetValue("FontSize", 10.0F))
            End Get
            Set(ByVal value As Single)
                SetValue("FontSize", value)
            End Set
        End Property

        Public Property FontBold() As Boolean
            Get
                Return CBool(GetValue("FontBold", False))
            End Get
            Set(ByVal value As Boolean)
                SetValue("FontBold", value)
            End Set
        End Property

        Public Property FontItalic() As Boolean
            Get
                Return CBool(GetValue("FontItalic", False))
            End Get
            Set(ByVal value As Boolean)
                SetValue("FontItalic", value)
            End Set
        End Property

        Public Property FontUnderline() As Boolean
            Get
                Return CBool(GetValue("FontUnderline", False))
            End Get
            Set(ByVal value As Boolean)
                SetValue("FontUnderline", value)
            End Set
        End Property

        ''' <summary>The font made from FontName, FontSize and the three flags.</summary>
        Public Property Font() As Font
            Get
                Dim fs As FontStyle = If(FontBold, FontStyle.Bold, 0) Or If(FontItalic, FontStyle.Italic, 0) Or If(FontUnderline, FontStyle.Underline, 0)
                Return New Font(FontName, Math.Max(FontSize, 1.0F), fs, GraphicsUnit.Point)
            End Get
            Set(ByVal value As Font)
                FontName = value.Name
                FontSize = value.SizeInPoints
                FontBold = value.Bold
                FontItalic = value.Italic
                FontUnderline = value.Underline
            End Set
        End Property

        Public Property TextColor() As Color
            Get
                Return CType(GetValue("TextColor", Color.Black), Color)
            End Get
            Set(ByVal value As Color)
                SetValue("TextColor", value)
            End Set
        End Property

        ''' <summary>Another name for TextColor.</summary>
        Public Property ForeColor() As Color
            Get
                Return TextColor
            End Get
            Set(ByVal value As Color)
                TextColor = value
            End Set
        End Property

        Public Property BackColor() As Color
            Get
                Return CType(GetValue("BackColor", Color.Transparent), Color)
            End Get
            Set(ByVal value As Color)
                SetValue("BackColor", value)
            End Set
        End Property

        Public Property TextAlignHorz() As AlignHorzEnum
            Get
                Return CType(GetValue("TextAlignHorz", AlignHorzEnum.Left), AlignHorzEnum)
            End Get
            Set(ByVal value As AlignHorzEnum)
                SetValue("TextAlignHorz", value)
            End Set
        End Property

        Public Property TextAlignVert() As AlignVertEnum
            Get
                Return CType(GetValue("TextAlignVert", AlignVertEnum.Top), AlignVertEnum)
            End Get
            Set(ByVal value As AlignVertEnum)
                SetValue("TextAlignVert", value)
            End Set
        End Property

        ''' <summary>Degrees; stored for the looks, text is laid out unrotated.</summary>
        Public Property TextAngle() As Double
            Get
                Return CDbl(GetValue("TextAngle", 0.0))
            End Get
            Set(ByVal value As Double)
                SetValue("TextAngle", value)
            End Set
        End Property

        Public Property WordWrap() As Boolean
            Get
                Return CBool(GetValue("WordWrap", True))
            End Get
            Set(ByVal value As Boolean)
                SetValue("WordWrap", value)
            End Set
        End Property

        ''' <summary>Where a block narrower than its space sits: Near (left), Center or Far.</summary>
        Public Property FlowAlign() As FlowAlignEnum
            Get
                Return CType(GetValue("FlowAlign", FlowAlignEnum.Near), FlowAlignEnum)
            End Get
            Set(ByVal value As FlowAlignEnum)
                SetValue("FlowAlign", value)
            End Set
        End Property
    End Class

    Public Class StyleCollection
        Inherits System.Collections.ObjectModel.Collection(Of Style)
        Private ReadOnly _owner As Style

        Friend Sub New(ByVal owner As Style)
            _owner = owner
        End Sub

        ''' <summary>Adds a new style whose parent is the owner of this collection.</summary>
        Public Overloads Function Add() As Style
            Dim s As New Style() With {.Parent = _owner}
            MyBase.Add(s)
            Return s
        End Function
    End Class

    ''' <summary>Padding or spacing on the four sides.</summary>
    Public Class Offsets
        Public Left, Top, Right, Bottom As Unit

        Public WriteOnly Property All() As Unit
            Set(ByVal value As Unit)
                Left = value : Top = value : Right = value : Bottom = value
            End Set
        End Property
    End Class

    Public Class BorderLines
        Public Property All As LineDef
    End Class

    Public Class LineDef
        Public ReadOnly Width As Unit
        Public ReadOnly Color As Color

        Public Sub New(ByVal width As Unit, ByVal color As Color)
            Me.Width = width
            Me.Color = color
        End Sub
    End Class

End Namespace

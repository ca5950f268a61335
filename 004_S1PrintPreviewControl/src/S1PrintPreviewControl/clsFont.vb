' Holds one font setting for the print preview, keyed by the FontFor string. Its id, name, size,
' bold and italic go into a TextFormat object, while the display name, colours, underline and
' individually-set flag stay in plain fields. Either the full constructor, or the empty
' constructor followed by Add, fills every value in one call, and the properties then read and
' write the same storage. Several properties are aliases: FontFor and Key share one field, and
' Index and ID both map to the TextFormat Length. A shared helper applies a colour or landscape
' flag to C1 page settings, and a small structure groups an enabled flag, a render object and a
' visibility flag.
Option Compare Text
Imports App.Rendering
Namespace S1PrintPreviewControl
Public Class clsFont

#Region "Declarations"
    Private _FontFor As String
    Private _DisplayName As String
    Private _Foreground As String
    Private _Background As String
    Private _Underline As Boolean
    Private _individuallySet As Boolean

    ''' <summary>
    ''' Created with the instance and never replaced, so every value written through Add, the
    ''' constructors or the properties lands in this one object: Id in Length, size in Index and
    ''' name in Text.
    ''' </summary>
    Private Font As New AppHelpers.TextFormat()
#End Region

#Region "Methods"
    Public Sub New()
        ' Only the constructors set Culture, and Add leaves it as set here.
        Me.Font.Culture = System.Globalization.CultureInfo.CurrentCulture
    End Sub

    ''' <summary>
    ''' Overwrites every stored value in place, so the same object can be refilled; the colour
    ''' strings are kept exactly as given, with no check on their content.
    ''' </summary>
    Public Sub Add(ByVal FontFor As String, ByVal Id As Integer, ByVal DisplayName As String, ByVal FontName As String, ByVal FontSize As Integer, ByVal FontForeground As String, ByVal FontBackground As String, ByVal FontBold As Boolean, ByVal FontItalic As Boolean, ByVal FontUnderline As Boolean, ByVal IndividuallySet As Boolean)

        _FontFor = FontFor
        Font.Length = Id
        _DisplayName = DisplayName
        Font.Text = FontName
        Font.Index = FontSize
        _Foreground = FontForeground
        _Background = FontBackground
        Font.IsBold = FontBold
        Font.IsItalic = FontItalic
        _Underline = FontUnderline
        _individuallySet = IndividuallySet
    End Sub

    ''' <summary>
    ''' Sets Culture first, then stores the same values in the same order as Add.
    ''' </summary>
    Public Sub New(ByVal FontFor As String, ByVal Id As Integer, ByVal DisplayName As String, ByVal FontName As String, ByVal FontSize As Integer, ByVal FontForeground As String, ByVal FontBackground As String, ByVal FontBold As Boolean, ByVal FontItalic As Boolean, ByVal FontUnderline As Boolean, ByVal IndividuallySet As Boolean)

        Font.Culture = System.Globalization.CultureInfo.CurrentCulture

        _FontFor = FontFor
        Font.Length = Id
        _DisplayName = DisplayName
        Font.Text = FontName
        Font.Index = FontSize
        _Foreground = FontForeground
        _Background = FontBackground
        Font.IsBold = FontBold
        Font.IsItalic = FontItalic
        _Underline = FontUnderline
        _individuallySet = IndividuallySet
    End Sub
#End Region

#Region "Properties"
    Public Property FontFor() As String
        Get
            Return _FontFor
        End Get
        Set(ByVal Value As String)
            _FontFor = Value
        End Set
    End Property

    ''' <summary>
    ''' The key the font is kept under in clsFonts: the same as FontFor.
    ''' </summary>
    Public Property Key() As String
        Get
            Return _FontFor
        End Get
        Set(ByVal Value As String)
            _FontFor = Value
        End Set
    End Property

    ''' <summary>
    ''' Index and ID read and write the same Length, so setting one changes the other.
    ''' </summary>
    Public Property Index() As Integer
        Get
            Return Me.Font.Length
        End Get
        Set(ByVal Value As Integer)
            Font.Length = Value
        End Set
    End Property

    Public Property ID() As Integer
        Get
            Return Me.Font.Length
        End Get
        Set(ByVal Value As Integer)
            Font.Length = Value
        End Set
    End Property

    Public Property DisplayName() As String
        Get
            Return _DisplayName
        End Get
        Set(ByVal Value As String)
            _DisplayName = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return Me.Font.Text
        End Get
        Set(ByVal Value As String)
            Me.Font.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' Size is held in the TextFormat Index rather than in Length, so it stays separate from Index
    ''' and ID.
    ''' </summary>
    Public Property Size() As Integer
        Get
            Return Me.Font.Index
        End Get
        Set(ByVal Value As Integer)
            Me.Font.Index = Value
        End Set
    End Property

    Public Property Foreground() As String
        Get
            Return _Foreground
        End Get
        Set(ByVal Value As String)
            _Foreground = Value
        End Set
    End Property

    Public Property Background() As String
        Get
            Return _Background
        End Get
        Set(ByVal Value As String)
            _Background = Value
        End Set
    End Property

    Public Property Bold() As Boolean
        Get
            Return Me.Font.IsBold
        End Get
        Set(ByVal Value As Boolean)
            Me.Font.IsBold = Value
        End Set
    End Property

    Public Property Italic() As Boolean
        Get
            Return Me.Font.IsItalic
        End Get
        Set(ByVal Value As Boolean)
            Me.Font.IsItalic = Value
        End Set
    End Property

    Public Property Underline() As Boolean
        Get
            Return _Underline
        End Get
        Set(ByVal Value As Boolean)
            _Underline = Value
        End Set
    End Property

    Public Property IndividuallySet() As Boolean
        Get
            Return _individuallySet
        End Get
        Set(ByVal Value As Boolean)
            _individuallySet = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Selector 0 sets colour printing and 1 the landscape orientation. Any other value changes nothing.
    ''' </summary>
    Friend Shared Sub ConfigurePageSettings(ByVal settings As C1.C1Preview.C1PageSettings, ByVal value As Boolean, ByVal key1 As Short, ByVal key2 As Integer)
        ' key1 is widened to Integer, Xor-ed with key2, and 60 is taken off. For example, key1 =
        ' 61 with key2 = 0 gives 61 - 60 = 1, the landscape case, while key1 = 60 with key2 = 0
        ' gives 0, the colour case.
        Select Case (key1 Xor key2) - 60
            Case 0
                settings.Color = value
            Case 1
                settings.Landscape = value
        End Select
    End Sub

    ''' <summary>
    ''' Auto layout lets the runtime order the three fields as it likes, so this structure has no
    ''' fixed memory layout for passing to unmanaged code.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Auto)>
    Friend Structure FontState
        Friend isEnabled As Boolean
        Friend renderObject As C1.C1Preview.RenderObject
        Friend isVisible As Boolean
    End Structure

End Class
End Namespace

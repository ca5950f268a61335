Imports System.Reflection

Namespace S1PrintPreviewControl

''' <summary>
''' The font and colour settings, one clsFont per key (the style it is for).
''' </summary>
Public Class clsFonts
    Inherits DictionaryBase

    Private mbColorMode As Boolean = True
    Private mbUseEditorFonts As Boolean

    ''' <summary>
    ''' Adds a clsFont under FontFor, replacing one already there.
    ''' </summary>
    Public Sub Add(ByVal FontFor As String, ByVal Id As Integer, ByVal DisplayName As String, ByVal FontName As String, ByVal FontSize As Integer, ByVal FontForeground As String, ByVal FontBackground As String, ByVal FontBold As Boolean, ByVal FontItalic As Boolean, ByVal FontUnderline As Boolean, ByVal IndividuallySet As Boolean)
        Me.Dictionary(FontFor) = New clsFont(FontFor, Id, DisplayName, FontName, FontSize, FontForeground, FontBackground, FontBold, FontItalic, FontUnderline, IndividuallySet)
    End Sub

    Default Public Property Item(ByVal Key As String) As clsFont
        Get
            Return CType(Me.Dictionary(Key), clsFont)
        End Get
        Set(ByVal Value As clsFont)
            Me.Dictionary(Key) = Value
        End Set
    End Property

    Public Function Font(ByVal Key As String) As clsFont
        Return Me.Item(Key)
    End Function

    Public Function Keys() As ICollection
        Return Me.Dictionary.Keys
    End Function

    ''' <summary>
    ''' False prints every style black on a transparent background.
    ''' </summary>
    Public Property ColorMode() As Boolean
        Get
            Return mbColorMode
        End Get
        Set(ByVal Value As Boolean)
            mbColorMode = Value
        End Set
    End Property

    Public Property UseEditorFonts() As Boolean
        Get
            Return mbUseEditorFonts
        End Get
        Set(ByVal Value As Boolean)
            mbUseEditorFonts = Value
        End Set
    End Property

    ''' <summary>
    ''' Finds the loaded assembly that holds the resource asked for.
    ''' </summary>
    Friend Shared Function ResolveEmbeddedAssembly(ByVal sender As Object, ByVal args As ResolveEventArgs) As Assembly
        For Each asm As Assembly In AppDomain.CurrentDomain.GetAssemblies()
            If Not asm.IsDynamic AndAlso Array.IndexOf(asm.GetManifestResourceNames(), args.Name) >= 0 Then
                Return asm
            End If
        Next
        Return Nothing
    End Function

    Friend Shared Function GetRectangleX(ByVal rect As RectangleF, ByVal key1 As Integer, ByVal key2 As Integer) As Single
        If (key1 Xor key2) - 12 = 0 Then
            Return rect.X
        End If
        Return 0
    End Function

End Class
End Namespace

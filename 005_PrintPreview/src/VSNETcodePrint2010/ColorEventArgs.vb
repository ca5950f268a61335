' Carries a colour in an event argument and groups small shared helpers. The helpers pick a known
' colour from two integers, return the running assembly, read an indent level, resolve a print
' style, and set a font background or a render object's X position. Each helper makes a single
' call or assignment on its arguments and keeps no state between calls.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports Microsoft.Win32
Imports Microsoft.VisualStudio.CommandBars
Imports EnvDTE
Imports EnvDTE80
Imports VSLangProj
Imports System.Configuration.Install
Imports C1.Win.C1Report
Imports C1.C1Preview

Namespace VSNETcodePrint2010
    Public Class ColorEventArgs
        Inherits System.EventArgs

        ''' <summary>
        ''' Set only by the constructor; the class offers no way to change it afterwards.
        ''' </summary>
        Private _col As Color


        Public Sub New(ByVal newcolor As Color)

            _col = newcolor


        End Sub
        Public ReadOnly Property color() As Color

            Get
                Return _col
            End Get

        End Property

        ''' <summary>
        ''' The two numbers choose the colour: their Xor, counted on from 20, is the number of the
        ''' known colour, so 7 gives Transparent.
        ''' </summary>
        Friend Shared Function PickColor(ByVal first As Integer, ByVal second As Integer) As Color
            ' Xor is symmetric, so the argument order does not matter; for example 3 and 5 give 6,
            ' cast as KnownColor value 26.
            Return Color.FromKnownColor(CType((first Xor second) + 20, KnownColor))
        End Function

        Friend Shared Function GetOwnAssembly(ByVal key As Char, ByVal check As Char) As System.Reflection.Assembly
            ' Returns the assembly that holds this code, whatever the two characters are.
            Return System.Reflection.Assembly.GetExecutingAssembly()
        End Function

        Friend Shared Function GetIndentLevel(Of T0 As S1PrintPreviewControl.S1RenderSourceCode)(ByVal source As T0, ByVal key As Integer, ByVal check As Integer) As Integer
            Return source.IndentLevel
        End Function

        Friend Shared Function ResolveStyle(Of T0 As S1PrintPreviewControl.S1PrintDocument)(ByVal document As T0, ByVal style As S1PrintPreviewControl.S1PrintDocument.enSTYLES, ByVal key As Integer, ByVal check As Char) As C1.C1Preview.Style
            Return document.getStyle(style)
        End Function

        ''' <summary>
        ''' The font keeps its background as an HTML colour text.
        ''' </summary>
        Friend Shared Sub SetFontBackground(Of T0, T1 As S1PrintPreviewControl.clsFont)(ByVal font As T1, ByVal value As T0, ByVal key As Char, ByVal check As Integer)
            ' Boxing and then CStr converts any value to text, so a value with no string
            ' conversion throws InvalidCastException here.
            font.Background = CStr(CObj(value))
        End Sub

        Friend Shared Sub SetRenderPosition(ByVal target As C1.C1Preview.RenderObject, ByVal position As C1.C1Preview.Unit, ByVal key As Integer, ByVal check As Char)
            ' Only X is set, so Y and the object's size keep their earlier values.
            target.X = position
        End Sub

        ''' <summary>
        ''' What PagePreviewRenderer keeps between the lines it renders.
        ''' </summary>
        Friend Structure RenderState
            ''' <summary>
            ''' RenderState is a Structure, so assigning it copies the fields, but the ArrayList,
            ''' SortedList and object fields still refer to the same instances.
            ''' </summary>
            Friend Entries As ArrayList
            Friend Lines As ArrayList
            Friend Layout As PrintPreview.ResourceLookup
            Friend SourceCode As S1PrintPreviewControl.S1RenderSourceCode
            Friend Area As S1PrintPreviewControl.S1RenderArea
            Friend SortedIndex As SortedList
            Friend IsEnabled As Boolean
            Friend Caption As String
            Friend CurrentStyle As C1.C1Preview.Style
            Friend OutlineNode As OutlinesSupport.Outline
        End Structure
    End Class


End Namespace

' Wraps single property reads, property writes and method calls on print-preview, rendering,
' settings and reflection objects, each guarded by two key arguments. Every wrapper XORs its keys,
' subtracts a fixed constant and acts only when the result is zero, or uses it as a case index.
' Unmatched keys give Nothing, False or 13, or leave the target untouched. The shared constructor
' registers a resource resolver once, before any member is first used. The nested classes at the
' end hold fields only and have no behaviour.
Imports System.Configuration
Imports System.Reflection
Imports System.Security.Policy
Imports C1.C1Preview
Imports C1.C1Preview.Export
Imports C1.Win.C1Preview

Namespace App.Rendering

    <HideModuleName()>
    Friend Module AppHelpers

        ''' <summary>
        ''' Returns the generated default settings instance, so every caller shares one settings
        ''' object.
        ''' </summary>
        <Global.System.ComponentModel.Design.HelpKeyword("My.Settings")>
        Friend ReadOnly Property Settings() As My.MySettings
            Get
                Return My.MySettings.Default
            End Get
        End Property

        ''' <summary>
        ''' A module's Sub New is its shared constructor, so this registration runs once, before the
        ''' first access to any member.
        ''' </summary>
        Sub New()
            S1PrintPreviewControl.S1RenderGrid.RegisterResourceResolver()
        End Sub

        Friend Function GetCharCode(value As Char, key1 As Char, key2 As Char) As Integer
            ' Key chars are compared by UTF-16 code, for example 'A' (65) Xor '}' (125) is 60,
            ' giving 0 after the subtraction, so Asc returns the ANSI code of value. Any other
            ' pair returns 13.
            Select Case (AscW(key2) Xor AscW(key1)) - 60
                Case 0
                    Return Asc(value)
                Case Else
                    Return 13
            End Select
        End Function

        ''' <summary>
        ''' The listener is closed only when key1 Xor the code of key2 equals 39. Otherwise the call
        ''' is a no-op.
        ''' </summary>
        Friend Sub CloseListener(Of T0 As TextWriterTraceListener)(listener As T0, key1 As Short, key2 As Char)
            If (key1 Xor AscW(key2)) - 39 = 0 Then
                listener.Close()
            End If
        End Sub

        ''' <summary>
        ''' Only GC.SuppressFinalize is called, and only when the keys XOR to 10. Nothing is
        ''' disposed or closed here.
        ''' </summary>
        Friend Sub DisposeQuietly(Of T0)(target As T0, key1 As Short, key2 As Integer)
            If (key2 Xor key1) - 10 = 0 Then
                GC.SuppressFinalize(target)
            End If
        End Sub

        ''' <summary>
        ''' Assigns the line definition to the style's ShapeLine only when the char codes XOR to
        ''' 105.
        ''' </summary>
        Friend Sub SetShapeLine(Of T0 As Style, T1 As LineDef)(style As T0, line As T1, key1 As Char, key2 As Char)
            If (AscW(key1) Xor AscW(key2)) - 105 = 0 Then
                style.ShapeLine = line
            End If
        End Sub

        ''' <summary>
        ''' When the keys XOR to 81, returns the synchronized wrapper that SettingsBase.Synchronized
        ''' produces. Otherwise returns Nothing.
        ''' </summary>
        Friend Function GetSynchronizedSettings(Of T0 As SettingsBase)(settingsBase As T0, key1 As Short, key2 As Short) As SettingsBase
            If (key2 Xor key1) - 81 = 0 Then
                Return SettingsBase.Synchronized(settingsBase)
            End If
            Return Nothing
        End Function

        Friend Function GetBusyState(Of T0 As C1MultiDocument)(document As T0, key1 As Char, key2 As Char) As BusyStateEnum
            If (AscW(key1) Xor AscW(key2)) - 112 = 0 Then
                Return document.BusyState
            End If
            ' Nothing converted to an enum is its zero value, so a key mismatch cannot be told
            ' apart from a state whose value is 0.
            Return Nothing
        End Function

        Friend Sub SetObjectBounds(Of T0 As RenderObject)(renderObject As T0, value As Unit, key1 As Integer, key2 As Char)
            ' The offset from 104 picks the coordinate. Keys XORing to 106 give case 2 and set
            ' Width. Values outside 104 to 107 change nothing.
            Select Case (key1 Xor AscW(key2)) - 104
                Case 0
                    renderObject.X = value
                Case 1
                    renderObject.Y = value
                Case 2
                    renderObject.Width = value
                Case 3
                    renderObject.Height = value
            End Select
        End Sub

        Friend Function GetCurrentAppDomain(key1 As Short, key2 As Integer) As AppDomain
            If (key1 Xor key2) - 101 = 0 Then
                Return AppDomain.CurrentDomain
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Keys XORing to 65 start the document and 66 end it. StartDoc must precede EndDoc, and
        ''' the library's return value is passed back. Other keys return False without touching the
        ''' document.
        ''' </summary>
        Friend Function RunPrintDocument(Of T0 As C1PrintDocument)(document As T0, key1 As Short, key2 As Short) As Boolean
            Select Case (key1 Xor key2) - 65
                Case 0
                    Return document.StartDoc()
                Case 1
                    Return document.EndDoc()
                Case Else
                    Return False
            End Select
        End Function

        Friend Function GetRenderFragment(Of T0 As RenderFragmentCollection)(fragments As T0, index As Integer, key1 As Integer, key2 As Short) As RenderFragment
            If (key2 Xor key1) - 116 = 0 Then
                ' TryCast yields Nothing when the indexed item is not a RenderFragment, so callers
                ' get Nothing for both a key mismatch and a wrong item type.
                Return TryCast(fragments(index), RenderFragment)
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Here key1 is a Char, so its code is XORed with the Short key2. The evidence is returned
        ''' when they XOR to 10.
        ''' </summary>
        Friend Function GetAssemblyEvidence(Of T0 As Assembly)(assembly As T0, key1 As Char, key2 As Short) As Evidence
            If (key2 Xor AscW(key1)) - 10 = 0 Then
                Return assembly.Evidence
            End If
            Return Nothing
        End Function

        Friend Function GetDocumentStyle(Of T0 As C1PrintDocument)(document As T0, key1 As Short, key2 As Integer) As Style
            ' Offsets 0 and 1 both return the same document Style, so either of two key pairs
            ' works.
            Select Case (key2 Xor key1) - 95
                Case 0
                    Return document.Style
                Case 1
                    Return document.Style
                Case Else
                    Return Nothing
            End Select
        End Function

        Friend Sub SetTextBoxColors(Of T0 As TextBoxBase)(textBox As T0, color As Color, key1 As Integer, key2 As Short)
            ' Keys XORing to 117 set BackColor and 118 set ForeColor. The same colour value is
            ' used for whichever one is chosen.
            Select Case (key2 Xor key1) - 117
                Case 0
                    textBox.BackColor = color
                Case 1
                    textBox.ForeColor = color
            End Select
        End Sub

        Friend Function GetParagraphText(Of T0 As RenderParagraph)(paragraph As T0, key1 As Short, key2 As Integer) As String
            If (key2 Xor key1) - 40 = 0 Then
                Return paragraph.Text
            End If
            Return Nothing
        End Function

        Friend Function GetDocumentBody(Of T0 As C1PrintDocument)(document As T0, key1 As Char, key2 As Char) As DocumentBody
            If (AscW(key1) Xor AscW(key2)) - 112 = 0 Then
                Return document.Body
            End If
            Return Nothing
        End Function

        Friend Function GetPreviewOutlineView(Of T0 As C1PrintPreviewControl)(previewControl As T0, key1 As Integer, key2 As Short) As C1PreviewOutlineView
            If (key2 Xor key1) - 104 = 0 Then
                Return previewControl.PreviewOutlineView
            End If
            Return Nothing
        End Function

        Friend Sub ApplyPreviewPaneOptions(Of T0 As C1PreviewPane)(pane As T0, value As Boolean, key1 As Integer, key2 As Short)
            ' Offset 0 sets IntegrateExternalTools and offset 1 sets ShowPageOutline. Each call
            ' changes at most one option.
            Select Case (key2 Xor key1) - 64
                Case 0
                    pane.IntegrateExternalTools = value
                Case 1
                    pane.ShowPageOutline = value
            End Select
        End Sub

        ''' <summary>
        ''' Sets the fill colour drawn around pages only when the code of key1 XORs with key2 to 63.
        ''' </summary>
        Friend Sub SetPagesFillColor(Of T0 As C1PreviewPane)(pane As T0, color As Color, key1 As Char, key2 As Integer)
            If (AscW(key1) Xor key2) - 63 = 0 Then
                pane.PagesFillColor = color
            End If
        End Sub

        Friend Sub SetLabelText(Of T0 As Class, T1 As Label)(label As T1, text As T0, key1 As Integer, key2 As Integer)
            If (key2 Xor key1) - 107 = 0 Then
                ' DirectCast to String throws InvalidCastException if text is any other reference
                ' type. A Nothing text clears the label.
                label.Text = DirectCast(CObj(text), String)
            End If
        End Sub

        ''' <summary>
        ''' Matches the outline-view getter's constant of 104, so a key pair that unlocks one also
        ''' unlocks the other.
        ''' </summary>
        Friend Function GetThumbnailView(Of T0 As C1PrintPreviewControl)(previewControl As T0, key1 As Integer, key2 As Char) As C1PreviewThumbnailView
            If (key1 Xor AscW(key2)) - 104 = 0 Then
                Return previewControl.PreviewThumbnailView
            End If
            Return Nothing
        End Function

        Friend Sub SetStyleParents(Of T0 As Style, T1 As Style)(style As T1, parentStyle As T0, key1 As Short, key2 As Integer)
            ' Offset 0 sets the regular Parent and offset 1 sets AmbientParent. Both receive the
            ' same parent style.
            Select Case (key2 Xor key1) - 117
                Case 0
                    style.Parent = parentStyle
                Case 1
                    style.AmbientParent = parentStyle
            End Select
        End Sub

        Friend Sub SetExporterOptions(Of T0 As Exporter)(exporter As T0, value As Boolean, key1 As Short, key2 As Integer)
            ' Offset 0 toggles the export options dialog and offset 1 toggles Preview on the
            ' exporter.
            Select Case (key2 Xor key1) - 95
                Case 0
                    exporter.ShowOptions = value
                Case 1
                    exporter.Preview = value
            End Select
        End Sub

        ''' <summary>
        ''' Field-only holder for page, style, polygon, table and paragraph values. All fields start
        ''' at their type defaults because the constructor is empty.
        ''' </summary>
        Friend NotInheritable Class RenderState
            Friend FillColor As Color
            Friend PageIndex As Integer
            Friend PageCount As Integer
            Friend Zoom As Integer
            Friend TextColor As Color
            Friend CurrentStyle As C1.C1Preview.Style
            Friend Depth As Integer
            Friend IsVisible As Boolean
            Friend Offset As Integer
            Friend RowIndex As Integer
            Friend Scale As Double
            Friend Column As Integer
            Friend Line As Integer
            Friend OuterStyle As C1.C1Preview.Style
            Friend Opacity As Double
            Friend IsSelected As Boolean
            Friend Ticks As Long
            Friend ParentStyle As C1.C1Preview.Style
            Friend IsHidden As Boolean
            Friend BorderPolygon As RenderPolygon
            Friend ClipPolygon As RenderPolygon
            Friend CurrentParagraph As RenderParagraph
            Friend CurrentTable As RenderTable
            Friend CurrentCell As TableCell
            Friend IsFirstPage As Boolean

            Friend Sub New()
            End Sub
        End Class

        ''' <summary>
        ''' Field-only record of a text span, made up of its text, index, length, bold and italic
        ''' flags and culture.
        ''' </summary>
        Friend NotInheritable Class TextFormat
            Friend Length As Integer
            Friend Text As String
            Friend Index As Integer
            Friend IsBold As Boolean
            Friend IsItalic As Boolean
            Friend Culture As Globalization.CultureInfo

            Friend Sub New()
            End Sub
        End Class

        ''' <summary>
        ''' Pairs a caption with a render object. Both fields are Nothing until assigned.
        ''' </summary>
        Friend NotInheritable Class RenderItem
            Friend Caption As String
            Friend Target As RenderObject

            Friend Sub New()
            End Sub
        End Class

        ''' <summary>
        ''' Wraps a single Style reference in a class, so one holder object can be shared while the
        ''' style it holds is replaced.
        ''' </summary>
        Friend NotInheritable Class StyleHolder
            Friend Style As C1.C1Preview.Style

            Friend Sub New()
            End Sub
        End Class

    End Module

End Namespace

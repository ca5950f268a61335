Imports C1.C1Preview

Namespace My

    Partial Friend Class MyApplication

        Friend Shared Sub SetIndentSize(Of T0 As S1PrintPreviewControl.S1RenderSourceCode)(ByVal source As T0, ByVal size As Integer, ByVal key1 As Integer, ByVal key2 As Char)
            source.IndentSize = size
        End Sub

        ''' <summary>
        ''' The value as text; Nothing gives an empty string.
        ''' </summary>
        Friend Shared Function ToStringValue(Of T0)(ByVal value As T0, ByVal key1 As Integer, ByVal key2 As Integer) As String
            Return Convert.ToString(CObj(value))
        End Function

        Friend Shared Function GetStyleOffsets(Of T0 As Style)(ByVal style As T0, ByVal key1 As Integer, ByVal key2 As Integer) As Offsets
            Return style.Spacing
        End Function

        ''' <summary>
        ''' The position of the text in the box, or -1 when it is not found.
        ''' </summary>
        Friend Shared Function FindText(Of T0 As Class, T1 As System.Windows.Forms.RichTextBox)(ByVal box As T1, ByVal text As T0, ByVal options As System.Windows.Forms.RichTextBoxFinds, ByVal key1 As Integer, ByVal key2 As Integer) As Integer
            Return box.Find(CStr(CObj(text)), options)
        End Function

        ''' <summary>
        ''' Starts an empty text on the source's current line and returns it, so that an anchor can
        ''' be set where nothing has been rendered yet.
        ''' </summary>
        Friend Shared Function AppendRenderText(Of T0 As S1PrintPreviewControl.S1RenderSourceCode)(ByVal source As T0, ByVal key1 As Integer, ByVal key2 As Integer) As RenderObject
            Return CType(source.AppendText(String.Empty, Nothing), RenderObject)
        End Function

    End Class

    Partial Friend Class MyComputer

        ''' <summary>
        ''' The message of the exception, for the log.
        ''' </summary>
        Friend Shared Function Bootstrap(Of T0 As Exception)(ByVal ex As T0, ByVal key1 As Integer, ByVal key2 As Char) As String
            Return ex.Message
        End Function

        Friend Shared Function ParseUnit(Of T0 As Class)(ByVal text As T0, ByVal key1 As Char, ByVal key2 As Integer) As Unit
            Return New Unit(CStr(CObj(text)))
        End Function

        Friend Shared Function GetColorAlpha(ByVal color As System.Drawing.Color, ByVal key1 As Integer, ByVal key2 As Char) As Byte
            Return color.A
        End Function

        ''' <summary>
        ''' The index of the item whose text is exactly the value, ignoring case, or -1.
        ''' </summary>
        Friend Shared Function FindComboItemIndex(Of T0 As System.Windows.Forms.ComboBox)(ByVal combo As T0, ByVal value As String, ByVal key1 As Integer, ByVal key2 As Integer) As Integer
            Return combo.FindStringExact(value)
        End Function

        Friend Shared Function GetRenderObjectStyle(Of T0 As RenderObject)(ByVal renderObject As T0, ByVal key1 As Integer, ByVal key2 As Char) As Style
            Return renderObject.Style
        End Function

    End Class

End Namespace

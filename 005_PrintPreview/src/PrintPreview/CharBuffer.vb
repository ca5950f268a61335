Namespace PrintPreview
    ''' <summary>
    ''' Text as characters, and the report of an error that a procedure caught.
    ''' </summary>
    Friend NotInheritable Class CharBuffer

        ''' <summary>
        ''' The procedure's text and the exception go to the trace listeners.
        ''' </summary>
        Friend Sub ShowException(ByVal ex As Exception, ByVal text As String)
            Trace.TraceError("{0}: {1}", text, ex)
        End Sub

        Friend Shared Function ToChars(Of T0 As Class)(ByVal text As T0, ByVal key1 As Integer, ByVal key2 As Integer) As Char()
            Return DirectCast(CObj(text), String).ToCharArray()
        End Function

        Friend Shared Function GetChars(Of T0 As Class)(ByVal text As T0, ByVal key1 As Integer, ByVal key2 As Integer) As Char()
            Return ToChars(text, key1, key2)
        End Function

        Friend Shared Sub AppendText(Of T0 As Class, T1 As Class)(ByVal builder As T1, ByVal text As T0, ByVal key1 As Integer, ByVal key2 As Integer)
            DirectCast(CObj(builder), System.Text.StringBuilder).Append(DirectCast(CObj(text), String))
        End Sub

        Friend Shared Sub LoadFile(ByVal document As System.Xml.XmlDocument, ByVal fileName As String, ByVal key1 As Char, ByVal key2 As Integer)
            document.Load(fileName)
        End Sub

        ''' <summary>
        ''' Whether the font was set on its own, apart from the common size.
        ''' </summary>
        Friend Shared Function GetFontFlag(ByVal font As S1PrintPreviewControl.clsFont, ByVal key1 As Integer, ByVal key2 As Integer) As Boolean
            Return font.IndividuallySet
        End Function

        ''' <summary>
        ''' The colour of a code element's node in the tree.
        ''' </summary>
        Friend Shared Function GetNodeColor(ByVal key1 As Integer, ByVal key2 As Char) As Color
            Return Color.Blue
        End Function
    End Class
End Namespace

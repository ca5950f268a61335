Imports C1.C1Preview

Namespace S1PrintPreviewControl

''' <summary>
''' Reports an error that a procedure caught: the procedure's text and the exception go to the
''' trace listeners.
''' </summary>
Friend Class ErrorReporter
    Implements IDisposable

    Friend Sub process_error(ByVal ex As Exception, ByVal Text As String)
        Trace.TraceError("{0}: {1}", Text, ex)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Trace.Flush()
    End Sub

    Friend Shared Function GetFragmentBounds(ByVal fragment As RenderFragment, ByVal key1 As Char, ByVal key2 As Integer) As RectangleD
        If (AscW(key1) Xor key2) - 19 = 0 Then
            Return fragment.Bounds
        End If
        Return Nothing
    End Function

End Class
End Namespace

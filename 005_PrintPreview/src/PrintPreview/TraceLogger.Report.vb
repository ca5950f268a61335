Namespace PrintPreview
    Partial Friend NotInheritable Class TraceLogger

        ''' <summary>
        ''' DiagnosticLog's name for Write.
        ''' </summary>
        Friend Sub Report(ByVal text As String, Optional ByVal procedure As String = Nothing, Optional ByVal header As String = "")
            Write(text, procedure, header)
        End Sub

        ''' <summary>
        ''' The name of the method that calls this one.
        ''' </summary>
        Friend Function GetCurrentMethodName() As String
            Return New StackFrame(1).GetMethod().Name
        End Function

    End Class
End Namespace

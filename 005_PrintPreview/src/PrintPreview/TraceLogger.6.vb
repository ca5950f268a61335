Namespace PrintPreview
    ''' <summary>
    ''' The logging calls of the add-in under the names its callers use. The three-part forms start
    ''' a log section as Initialize does; the one-part forms write one entry.
    ''' </summary>
    Partial Friend NotInheritable Class TraceLogger

        Friend Sub Write(ByVal text As String)
            WriteLogFile(text)
        End Sub

        Friend Sub Write(ByVal component As String, ByVal path As String, ByVal header As String)
            Initialize(component, path, header)
        End Sub

        Friend Sub WriteLine(ByVal text As String)
            WriteLogFile(text)
        End Sub

        Friend Sub WriteLine(ByVal component As String, ByVal path As String, ByVal header As String)
            Initialize(component, path, header)
        End Sub

        Friend Sub Trace(ByVal text As String)
            WriteLogFile(text)
        End Sub

        Friend Sub Trace(ByVal component As String, ByVal path As String, ByVal header As String)
            Initialize(component, path, header)
        End Sub

        Friend Sub Log(ByVal text As String)
            WriteLogFile(text)
        End Sub

        Friend Sub Log(ByVal component As String, ByVal path As String, ByVal header As String)
            Initialize(component, path, header)
        End Sub

        Friend Sub WriteEntry(ByVal component As String, ByVal path As String, ByVal header As String)
            Initialize(component, path, header)
        End Sub

        Friend Sub LogEntry(ByVal component As String, ByVal path As String, ByVal header As String)
            Initialize(component, path, header)
        End Sub

        Friend Sub LogCall(ByVal component As String, ByVal path As String, ByVal header As String)
            Initialize(component, path, header)
        End Sub

        Friend Sub Report(ByVal component As String, ByVal path As String, ByVal header As String)
            Initialize(component, path, header)
        End Sub

        Friend Sub EnterMethod(ByVal name As String)
            WriteLogFile(name)
        End Sub

        Friend Sub ExitMethod(ByVal name As String)
            WriteLogFile(name)
        End Sub

        Friend Sub SetMessage(ByVal text As String)
            Message = text
        End Sub

        Friend Function GetMessage() As String
            Return Message
        End Function

        ''' <summary>
        ''' The name of the method that calls this one.
        ''' </summary>
        Friend Function GetCurrentMethodName() As String
            Return New StackFrame(1).GetMethod().Name
        End Function

    End Class
End Namespace

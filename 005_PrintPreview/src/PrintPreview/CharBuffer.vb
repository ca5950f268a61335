Namespace PrintPreview
    Friend NotInheritable Class CharBuffer
    End Class
End Namespace

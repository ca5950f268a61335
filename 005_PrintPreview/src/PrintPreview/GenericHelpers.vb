Namespace PrintPreview
    Friend NotInheritable Class GenericHelpers
    End Class
End Namespace

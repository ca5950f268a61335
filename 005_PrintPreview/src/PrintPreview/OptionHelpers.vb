Namespace PrintPreview
    Friend NotInheritable Class OptionHelpers
    End Class
End Namespace

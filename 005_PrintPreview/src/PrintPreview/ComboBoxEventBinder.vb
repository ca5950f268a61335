Namespace PrintPreview
    Friend NotInheritable Class ComboBoxEventBinder
    End Class
End Namespace

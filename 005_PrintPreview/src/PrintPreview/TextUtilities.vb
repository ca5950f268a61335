Namespace PrintPreview
    Friend NotInheritable Class TextUtilities

        Friend NotInheritable Class Segment
        End Class
    End Class
End Namespace

''' <summary>
''' The start-up window that the add-in's start-up command shows.
''' </summary>
Friend NotInheritable Class Bootstrapper
    Inherits System.Windows.Forms.Form

    Friend NotInheritable Class Stage
    End Class

    Friend NotInheritable Class Anchor
    End Class

    Friend NotInheritable Class ResourceAnchor
    End Class

    Friend NotInheritable Class LoaderState
    End Class

    Friend NotInheritable Class ItemTypeNames
    End Class
End Class

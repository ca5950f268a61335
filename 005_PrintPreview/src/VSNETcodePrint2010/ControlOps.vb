Namespace VSNETcodePrint2010
    ''' <summary>
    ''' The help window that the add-in's help command shows.
    ''' </summary>
    Friend NotInheritable Class ControlOps
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' What OutlineWriter2 keeps between the lines it reads.
        ''' </summary>
        Friend NotInheritable Class ParseData
            Friend InComment As Boolean
            Friend NestingLevel As Integer
            Friend Scanner As PrintPreview.TextScanner
        End Class
    End Class
End Namespace

Namespace VSNETcodePrint2010
    ''' <summary>
    ''' Shared members that other files call.
    ''' </summary>
    Friend NotInheritable Class ControlOps
        ''' <summary>
        ''' What OutlineWriter2 keeps between the lines it reads.
        ''' </summary>
        Friend NotInheritable Class ParseData
            Friend InComment As Boolean
            Friend NestingLevel As Integer
            Friend Scanner As PrintPreview.TextScanner
        End Class

        Friend Shared Function ConvertValue(ByVal value As Object, ByVal key1 As Integer, ByVal key2 As Integer) As Integer
            Return CInt(value)
        End Function

        Friend Shared Function GetRectangleValue(ByVal bounds As Rectangle, ByVal key1 As Integer, ByVal key2 As Integer) As Integer
            Return bounds.Top
        End Function

        Friend Shared Sub SetSelectedText(Of T0 As RichTextBox, T1 As Class)(ByVal box As T0, ByVal text As T1, ByVal key1 As Integer, ByVal key2 As Integer)
            box.SelectedText = DirectCast(CObj(text), String)
        End Sub

        Friend Shared Function GetPageSettings(Of T0 As C1.C1Preview.PageLayout)(ByVal layout As T0, ByVal key1 As Integer, ByVal key2 As Integer) As C1.C1Preview.C1PageSettings
            Return layout.PageSettings
        End Function
    End Class
End Namespace

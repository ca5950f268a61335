' Groups flag, size and title settings as plain mutable fields; unset ones keep default values
' (False, 0, Nothing).
Namespace PrintPreview
    Friend NotInheritable Class ParseOptions
        Friend IsEnabled As Boolean
        Friend Width As Integer
        Friend Limit As Integer
        Friend IsHidden As Boolean
        Friend IsReadOnly As Boolean
        Friend IsLocked As Boolean
        Friend Title As String
    End Class
End Namespace

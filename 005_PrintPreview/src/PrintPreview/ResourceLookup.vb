Namespace PrintPreview
    ''' <summary>
    ''' The progress window of a print run. Its shared lookups are also called under the name
    ''' ResourceLoader (a project-level import alias).
    ''' </summary>
    Friend NotInheritable Class ResourceLookup
        Inherits System.Windows.Forms.Form

        ' Stands for a hidden string: the text is made from the numbers that name it.
        Friend Shared Function GetString(ByVal first As Object, ByVal second As Object, ByVal id As Integer, ByVal key As Integer) As String
            Return "s" & (id Xor key)
        End Function

        ' Stands for a hidden string, as GetString.
        Friend Shared Function GetText(ByVal first As Object, ByVal second As Object, ByVal id As Integer, ByVal key As Integer) As String
            Return GetString(first, second, id, key)
        End Function

        ' Stands for a hidden string, as GetString.
        Friend Shared Function LoadString(ByVal first As Object, ByVal second As Object, ByVal id As Integer, ByVal key As Integer) As String
            Return GetString(first, second, id, key)
        End Function

        ' Stands for a hidden string, as GetString.
        Friend Shared Function ႠႠ(ByVal first As Object, ByVal second As Object, ByVal id As Integer, ByVal key As Integer) As String
            Return GetString(first, second, id, key)
        End Function

        Friend Shared Sub SetPageLayout(Of T0 As C1.C1Preview.PageLayout, T1 As C1.C1Preview.LayoutChangeBase)(ByVal target As T1, ByVal layout As T0, ByVal key1 As Integer, ByVal key2 As Char)
            target.PageLayout = layout
        End Sub

        Friend NotInheritable Class IndexState
            Friend Caption As String
            Friend Entries As System.Collections.Generic.Dictionary(Of String, C1.C1Preview.IndexEntry)
        End Class
    End Class
End Namespace

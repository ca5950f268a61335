Namespace PrintPreview
    Friend NotInheritable Class GenericHelpers

        Friend Shared Function HashtableContains(ByVal table As Hashtable, ByVal key As Object, ByVal key1 As Char, ByVal key2 As Integer) As Boolean
            Return table.ContainsKey(key)
        End Function

        Friend Shared Function GetListItems(Of T0 As ListBox)(ByVal list As T0, ByVal key1 As Integer, ByVal key2 As Char) As ListBox.ObjectCollection
            Return list.Items
        End Function

        ''' <summary>
        ''' Whether the new page is nested in the layout of the pages around it.
        ''' </summary>
        Friend Shared Sub SetNestedPage(Of T0 As C1.C1Preview.LayoutChangeNewPage)(ByVal target As T0, ByVal value As Boolean, ByVal key1 As Char, ByVal key2 As Integer)
            Dim newPage As C1.C1Preview.LayoutChangeNewPage = target
            newPage.Nested = value
        End Sub
    End Class
End Namespace

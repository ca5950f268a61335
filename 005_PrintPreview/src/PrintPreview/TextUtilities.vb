Namespace PrintPreview
    Friend NotInheritable Class TextUtilities

        Friend Shared Function AddToListIndex(Of T0 As IList, T1)(ByVal list As T0, ByVal item As T1, ByVal key1 As Char, ByVal key2 As Integer) As Integer
            Return list.Add(item)
        End Function

        Friend Shared Function GetAssemblyInfo(ByVal application As Microsoft.VisualBasic.ApplicationServices.ApplicationBase, ByVal key1 As Integer, ByVal key2 As Integer) As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
            Return application.Info
        End Function

        Friend Shared Function ReadConnectingLinesFlag(Of T0 As S1PrintPreviewControl.S1RenderSourceCode)(ByVal source As T0, ByVal key1 As Integer, ByVal key2 As Integer) As Boolean
            Return source.DrawConnectingLines
        End Function

        Friend Shared Function RepeatString(Of T0 As Class)(ByVal count As Integer, ByVal text As T0, ByVal key1 As Char, ByVal key2 As Integer) As String
            Return String.Concat(Enumerable.Repeat(DirectCast(CObj(text), String), count))
        End Function

        Friend Shared Sub SetSelectionLength(Of T0 As TextBoxBase)(ByVal box As T0, ByVal length As Integer, ByVal key1 As Char, ByVal key2 As Integer)
            box.SelectionLength = length
        End Sub

        ''' <summary>
        ''' length characters of text from the one-based start.
        ''' </summary>
        Friend Shared Function SliceText(Of T0 As Class)(ByVal text As T0, ByVal start As Integer, ByVal length As Integer, ByVal key1 As Integer, ByVal key2 As Char) As String
            Return Mid(DirectCast(CObj(text), String), start, length)
        End Function

        Friend NotInheritable Class Segment
        End Class
    End Class
End Namespace

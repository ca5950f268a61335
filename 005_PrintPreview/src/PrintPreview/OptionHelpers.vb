Namespace PrintPreview
    Friend NotInheritable Class OptionHelpers

        ''' <summary>
        ''' Puts the document among the previewed ones at the index, so index 0 shows it first.
        ''' </summary>
        Friend Shared Sub AddDocumentToPreview(ByVal documents As C1.C1Preview.C1MultiDocument, ByVal document As C1.C1Preview.C1PrintDocument, ByVal index As Integer, ByVal key1 As Integer, ByVal key2 As Char)
            documents.Items.Insert(index, document)
        End Sub

        ''' <summary>
        ''' The key pair's XOR less 125 picks the measure: 0 left, 1 top, 2 height, 3 width.
        ''' </summary>
        Friend Shared Function GetRectangleMeasure(ByVal bounds As Rectangle, ByVal key1 As Integer, ByVal key2 As Char) As Integer
            Select Case (key1 Xor AscW(key2)) - 125
                Case 1
                    Return bounds.Top
                Case 2
                    Return bounds.Height
                Case 3
                    Return bounds.Width
                Case Else
                    Return bounds.Left
            End Select
        End Function

        Friend Shared Function ToLowerText(Of T0 As Class)(ByVal text As T0, ByVal key1 As Integer, ByVal key2 As Char) As String
            Return LCase(DirectCast(CObj(text), String))
        End Function
    End Class
End Namespace

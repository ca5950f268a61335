Imports C1.C1Preview
Imports C1.C1Preview.Export
Imports C1.Win.C1Preview

Namespace My

    Partial Friend Class MyApplication

        ''' <summary>
        ''' Selector 0 sets compression of the PDF's content and 1 embedding of its fonts.
        ''' </summary>
        Friend Shared Sub ApplyPdfExportOptions(Of T0 As PdfExporter)(ByVal exporter As T0, ByVal value As Boolean, ByVal key1 As Char, ByVal key2 As Integer)
            Select Case (AscW(key1) Xor key2) - 108
                Case 0
                    exporter.Compress = value
                Case 1
                    exporter.EmbedFonts = value
            End Select
        End Sub

        Friend Shared Function GetCompatibilityOptions(Of T0 As C1PreviewPane)(ByVal pane As T0, ByVal key1 As Integer, ByVal key2 As Integer) As C1PrintOptions
            If (key1 Xor key2) - 27 = 0 Then
                Return pane.PrintOptions
            End If
            Return Nothing
        End Function

    End Class

End Namespace

Namespace PrintPreview
    Friend NotInheritable Class ComboBoxEventBinder

        ''' <summary>
        ''' Loads the XML file into the given document, replacing what it held.
        ''' </summary>
        Friend Shared Sub LoadXmlFile(Of T0 As System.Xml.XmlDocument, T1 As Class)(ByVal document As T0, ByVal fileName As T1, ByVal key As Char, ByVal check As Integer)
            document.Load(DirectCast(CObj(fileName), String))
        End Sub
    End Class
End Namespace

' Copies the print preview's font settings into the shared configuration XML document.
' ApplyFontStates reads the provider's font collection. It first stores the UseEditorFonts and
' ColorMode flags on the IdentSettings_Fonts node. Then, only when editor fonts are not used, it
' stores each font's seven properties on a node keyed by its Index. WriteFontNode performs each
' single write, setting the attribute on the first matching element or creating that element under
' its parent path or the document root. Errors in either method are reported or logged and not
' rethrown, so writes made before a failure stay in place.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Xml

Imports EnvDTE
Imports EnvDTE80

Namespace PrintPreview
Partial Friend NotInheritable Class FontColorImporter

    ''' <summary>
    ''' Every write searches ConfigDocument, so that document must already be loaded before this
    ''' runs.
    ''' </summary>
    Private Sub ApplyFontStates()
        Dim FontObject As S1PrintPreviewControl.clsFont
        Dim oEnum As System.Collections.IEnumerator
        Dim oParent As System.Collections.DictionaryBase
        Dim sNodeName As String

        Try

            CodeExtractor.Logger.Initialize("FontColorImporter", "IdentSettings_Fonts", "Start")

            'loop all font objects
            oEnum = CodeExtractor.Provider.Fonts.GetEnumerator
            ' The same collection is held as a DictionaryBase and cast back to clsFonts to read
            ' its two global flags, and the reference is released right after.
            oParent = CodeExtractor.Provider.Fonts

            sNodeName = "IdentSettings_Fonts"
            WriteFontNode(sNodeName, "UseEditorFonts", DirectCast(oParent, S1PrintPreviewControl.clsFonts).UseEditorFonts)
            WriteFontNode(sNodeName, "ColorMode", DirectCast(oParent, S1PrintPreviewControl.clsFonts).ColorMode)
            oParent = Nothing

            ' When editor fonts are used, no per-font nodes are written, so per-font nodes already
            ' in the document are left unchanged.
            If Not CodeExtractor.Provider.Fonts.UseEditorFonts Then
                Do While oEnum.MoveNext
                    ' The enumerator yields dictionary entries, so the font is the entry's Value,
                    ' not its key.
                    FontObject = DirectCast(DirectCast(oEnum, System.Collections.IDictionaryEnumerator).Value, S1PrintPreviewControl.clsFont)
                    ' For a font with Index 3 the node name becomes
                    ' IdentSettings_Fonts_Font3_Node. It has no slash, so if it is missing it is
                    ' created directly under the root element.
                    sNodeName = "IdentSettings_Fonts_Font" & CStr(FontObject.Index) & "_Node"

                    With FontObject
                        WriteFontNode(sNodeName, "Name", .Name)
                        WriteFontNode(sNodeName, "Size", .Size)
                        WriteFontNode(sNodeName, "Foreground", .Foreground)
                        WriteFontNode(sNodeName, "Background", .Background)
                        WriteFontNode(sNodeName, "Bold", .Bold)
                        WriteFontNode(sNodeName, "Italic", .Italic)
                        WriteFontNode(sNodeName, "Underline", .Underline)
                    End With
                Loop
            End If

        Catch ex As System.Exception
            CodeExtractor.ShowError(ex, Reflection.MethodInfo.GetCurrentMethod.Name)
        End Try
    End Sub

    '-- Stores the fonts
    Friend Sub WriteFontNode(ByRef nodename As String, ByRef attrname As String, ByRef attrvalue As Object)
        ' Sets attrname to attrvalue on the element named by nodename, which may be a single name
        ' or a slash-separated path matched anywhere in the document.
        Dim xmlOptions As XmlElement
        Dim xmlParent As XmlElement
        Dim xmlNew As XmlElement
        Dim aryNodeNames() As String
        Dim sPath As String
        Dim xmlContainer As XmlElement
        Dim xmlChild As XmlElement
        Dim aryParts() As String
        Dim strPath As String
        Try
            CodeExtractor.Logger.Initialize("FontColorImporter", "WriteFontNode", "Start")

            CodeExtractor.Logger.WriteLogFile(CStr("Nodename=" & nodename & " Attribute=" & attrname & " Value=" & attrvalue & ";"))

            ' Booleans are converted through ToText and every other value through CStr; apart from
            ' that, both branches run the same lookup-or-create steps.
            If VarType(attrvalue) = VariantType.Boolean Then

                'save data
                xmlOptions = DirectCast(CodeExtractor.ConfigDocument.SelectSingleNode("//" & nodename), XmlElement)
                ' A lookup with a leading // returns the first matching element in document order,
                ' so an existing node is updated instead of duplicated.
                If TypeOf xmlOptions Is XmlElement Then

                    xmlOptions.SetAttribute(attrname, ToText(CBool(attrvalue)))

                Else

                    CodeExtractor.Logger.WriteLogFile("<" & nodename & ">")

                    If nodename.Contains("/") Then
                        aryNodeNames = nodename.Split("/"c)
                        ' For a path like "A/B/C" the last segment is dropped, so the parent is
                        ' looked up as "A/B".
                        ReDim Preserve aryNodeNames(UBound(aryNodeNames) - 1)
                        sPath = RemoveSuffix(aryNodeNames, "/")
                    Else
                        ' A name without "/" is a section of the settings' root element.
                        sPath = CodeExtractor.ConfigDocument.DocumentElement.Name
                    End If

                    ' If the parent path is not found, xmlParent is Nothing and AppendChild
                    ' throws; the catch then logs the error and the value is not stored.
                    xmlParent = DirectCast(CodeExtractor.ConfigDocument.SelectSingleNode("//" & sPath), XmlElement)

                    ' The new element is named by the last path segment only, so A/B/C creates C
                    ' under A/B.
                    If nodename.Contains("/") Then
                        aryNodeNames = nodename.Split("/"c)
                        sPath = aryNodeNames(UBound(aryNodeNames))
                    Else
                        sPath = nodename
                    End If

                    xmlNew = CodeExtractor.ConfigDocument.CreateElement(sPath)
                    xmlNew.SetAttribute(attrname, ToText(CBool(attrvalue)))
                    xmlParent.AppendChild(xmlNew)

                End If

            Else

                ' Same lookup as the Boolean branch, but the value is written with CStr.
                xmlOptions = DirectCast(CodeExtractor.ConfigDocument.SelectSingleNode("//" & nodename), XmlElement)
                If xmlOptions IsNot Nothing Then

                    xmlOptions.SetAttribute(attrname, CStr(attrvalue))

                Else

                    If nodename.Contains("/") Then
                        aryParts = nodename.Split("/"c)
                        ReDim Preserve aryParts(UBound(aryParts) - 1)
                        strPath = RemoveSuffix(aryParts, "/")
                    Else
                        strPath = CodeExtractor.ConfigDocument.DocumentElement.Name
                    End If

                    ' As above, a missing container makes AppendChild throw into the logging
                    ' catch.
                    xmlContainer = DirectCast(CodeExtractor.ConfigDocument.SelectSingleNode("//" & strPath), XmlElement)

                    If nodename.Contains("/") Then
                        aryParts = nodename.Split("/"c)
                        strPath = aryParts(UBound(aryParts))
                    Else
                        strPath = nodename
                    End If

                    xmlChild = CodeExtractor.ConfigDocument.CreateElement(strPath)
                    xmlChild.SetAttribute(attrname, CStr(attrvalue))
                    xmlContainer.AppendChild(xmlChild)

                End If

            End If
        Catch ex As System.Exception
            ' Failures are only logged, so ApplyFontStates goes on to the next attribute.
            CodeExtractor.Logger.WriteLogFile("Error saving data" & ControlChars.CrLf & "Nodename=" & nodename & ControlChars.CrLf & "Attribute=" & attrname & ControlChars.CrLf & "Value=" & attrvalue.ToString & ControlChars.CrLf & ex.ToString)
        End Try


    End Sub
End Class
End Namespace

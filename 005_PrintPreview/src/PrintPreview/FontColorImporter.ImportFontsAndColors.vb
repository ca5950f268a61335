' Copies the development environment's text editor font and color settings into the print
' preview's font objects, and separately decodes stored style, background and weight values for a
' given color item kind. ImportFontsAndColors reads the shared font family and size once from the
' FontsAndColors TextEditor property page, then walks each colorable item and updates the matching
' font in CodeExtractor.Provider. ApplyColorSetting builds a key from the item kind and fills
' CodeExtractor.Provider.FontEntries from values returned by ParseValue. Both methods report
' exceptions through CodeExtractor.ShowError instead of rethrowing.
Option Compare Text

Imports EnvDTE
Namespace PrintPreview


    Partial Friend NotInheritable Class FontColorImporter

        ''' <summary>
        ''' Fills the style, background color and weight of the font entry for kind c from values
        ''' looked up under a key built from the kind; a kind outside the three listed leaves the
        ''' key empty.
        ''' </summary>
        Private Sub ApplyColorSetting(ByVal c As CodeExtractor.ColorItemKind)
            Dim text As String = ""
            Dim colorText As String = ""
            Dim parts As String() = Nothing
            Dim procName As String = ""
            Try
                CodeExtractor.Logger.Initialize("", "", "")

                text = ""
                Select Case c
                    Case CodeExtractor.ColorItemKind.TextEditor
                        text &= "TextEditor"
                    Case CodeExtractor.ColorItemKind.Printing
                        text &= "Printing"
                    Case CodeExtractor.ColorItemKind.PrintHeader
                        text &= "Print Header"
                End Select

                ' The result is cast to FontStyleFlag, so ParseValue must return something
                ' convertible to that enum; Normal is the default passed in.
                CodeExtractor.Provider.FontEntries(c).Style = CType(ParseValue(text, " Foreground", CodeExtractor.FontStyleFlag.Normal, 0, 4), CodeExtractor.FontStyleFlag)

                text &= ""

                With CodeExtractor.Provider.FontEntries(c)
                    colorText = CStr(ParseValue(text, " Background", "", -1, -1))

                    ' A value containing | is an RGB list. With three parts, say 10|20|30, they
                    ' map to red, green and blue; with any other count parts 1 to 3 are used and
                    ' the first is skipped, so 255|10|20|30 gives the same color. Fewer than four
                    ' parts, or a part outside 0 to 255, throws and ends in ShowError.
                    If CodeExtractor.ContainsText(colorText, "|") Then
                        parts = Split(colorText, "|", -1, CompareMethod.Text)
                        If UBound(parts) = 2 Then
                            .Detail.ColorValue = Color.FromArgb(CByte(parts(0)), CByte(parts(1)), CByte(parts(2)))
                        Else
                            .Detail.ColorValue = Color.FromArgb(CByte(parts(1)), CByte(parts(2)), CByte(parts(3)))
                        End If
                    Else
                        ' Without a separator the text is taken as a color name; Color.FromName
                        ' does not throw on an unknown name.
                        .Detail.ColorValue = Color.FromName(colorText)
                    End If

                    ' Weight defaults to 0; a value outside the Short range makes CShort throw.
                    .Detail.Weight = CShort(ParseValue(text, "Print Header Bold", 0, -1, -1))
                End With

            Catch ex As Exception
                CodeExtractor.ShowError(ex, procName)
            End Try

        End Sub

        Friend Sub ImportFontsAndColors()
            Dim procName As String = ""
            Dim props As EnvDTE.Properties
            Dim fontFamilyProp As EnvDTE.Property
            Dim fontSizeProp As EnvDTE.Property
            Dim itemsProp As EnvDTE.Property
            Dim items As EnvDTE.FontsAndColorsItems
            Dim name As String
            Dim fontObj As Object
            Dim count As Integer

            Try
                CodeExtractor.Logger.Initialize("", "", procName)

                ' Without a host there is nothing to read, so the method returns without a
                ' message.
                If CodeExtractor.HostInstance Is Nothing Then Exit Sub

                props = CodeExtractor.HostInstance.Properties("FontsAndColors", "TextEditor")
                If props Is Nothing Then
                    MsgBox("Properties are not valid or something like that [property]", MsgBoxStyle.Exclamation)
                    Exit Sub
                End If

                fontFamilyProp = props.Item("")
                If fontFamilyProp Is Nothing Then
                    MsgBox("Properties are not valid or something like that [item]", MsgBoxStyle.Exclamation)
                    Exit Sub
                End If

                fontSizeProp = props.Item("")
                ' TypeOf is False for Nothing as well, so a missing size property also ends the
                ' import.
                If Not TypeOf fontSizeProp Is EnvDTE.Property Then
                    MsgBox("", MsgBoxStyle.Exclamation)
                    Exit Sub
                End If

                Try
                    CodeExtractor.Logger.Initialize("", "", "")

                    CodeExtractor.Logger.SetMessage("")
                    itemsProp = props.Item("FontsAndColorsItemsItems")

                    If props Is Nothing Then
                        MsgBox("", MsgBoxStyle.Exclamation)
                        Exit Sub
                    End If

                    CodeExtractor.Logger.SetMessage("")
                    ' The property's Object holds the colorable items; the TypeOf check below also
                    ' rejects a Nothing result.
                    items = CType(itemsProp.Object, EnvDTE.FontsAndColorsItems)

                    If Not TypeOf items Is EnvDTE.FontsAndColorsItems Then
                        MsgBox("Current fonts and colors are not valid", MsgBoxStyle.Exclamation)
                        Exit Sub
                    End If

                    ' Count starts at 1 and rises once per updated font, so after three matches it
                    ' is 4.
                    count = 1
                    For Each item As EnvDTE.ColorableItems In items

                        If item Is Nothing Then Continue For

                        name = item.Name
                        name = "" & Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(name, "", ""), "", ""), "", ""), "", ""), "", ""), "", ""), "", ""), "", "")

                        CodeExtractor.Logger.SetMessage("" & name & "")

                        ' The normalized item name is the lookup key; entries that are not
                        ' clsFont, or whose Key differs from the name, are skipped, and under
                        ' Option Compare Text that comparison ignores case.
                        fontObj = CodeExtractor.Provider._fonts(name)

                        If Not TypeOf fontObj Is S1PrintPreviewControl.clsFont Then
                            Continue For
                        End If

                        If name <> CType(fontObj, S1PrintPreviewControl.clsFont).Key Then
                            Continue For
                        End If

                        count += 1
                        CodeExtractor.Logger.SetMessage("" & name & "")

                        ' Family and size are the same for every item; colors are stored as the
                        ' text of the item's numeric color values, and italic and underline are
                        ' cleared each time.
                        With CType(fontObj, S1PrintPreviewControl.clsFont)
                            .Name = CStr(fontFamilyProp.Value)
                            .Size = CInt(fontSizeProp.Value)
                            .Foreground = CStr(item.Foreground)
                            .Background = CStr(item.Background)
                            .Bold = item.Bold
                            .Italic = False
                            .Underline = False
                        End With

                    Next

                Catch ex As Exception
                    ' An exception here ends the loop, so fonts later in the collection keep their
                    ' previous settings.
                    CodeExtractor.ShowError(ex, procName)
                End Try

            Catch ex As Exception
                CodeExtractor.ShowError(ex, procName)
            End Try

        End Sub

    End Class

End Namespace

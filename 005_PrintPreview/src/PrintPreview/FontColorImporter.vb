' Reads settings from an XML configuration document and turns attribute text into typed values.
' TryLoad opens a settings store, fills the shared CodeExtractor.ConfigDocument from the store or
' a file, then asks ParseValue for a dotted version text and splits it into three numbers.
' ParseValue finds a section element, reads one attribute and converts it by the runtime type of
' the default it is given, with optional inclusive bounds. ReadAttribute and ReadIntProperty fall
' back to their defaults when any step throws. Option Compare Text makes every string = in this
' file case-insensitive, which matters for the suffix test and the Boolean test below.
Option Compare Text

Imports System.Globalization
Imports System.Xml

Namespace PrintPreview
    Partial Friend NotInheritable Class FontColorImporter

        Private _lineCount As Integer
        Private _indentWidth As Integer
        Private _columnCount As Integer
        Private _startLine As Integer
        Private fontIndex As Integer
        Private blankLineStyle As Integer
        Private lineOffset As Integer
        Private _headerHeight As Integer
        Private _footerHeight As Integer
        Private _colorIndex As Integer
        Private _tabWidth As Integer
        Private _columnCount2 As Integer
        Private _columnGap As Integer
        Friend Layout As CodeExtractor.LayoutInfo
        Friend Header As CodeExtractor.PrintEditorType
        Friend Footer As CodeExtractor.FooterInfo
        Friend Margins As CodeExtractor.MarginInfo
        Friend Printer As CodeExtractor.PrinterInfo
        Friend FontEntries() As CodeExtractor.FontEntry2
        Friend _printerName As String
        Friend _fonts As New S1PrintPreviewControl.clsFonts
        Friend Orientation As CodeExtractor.OrientationInfo
        Friend Colors As CodeExtractor.ColorInfo
        Friend Borders As CodeExtractor.BorderInfo
        Friend Watermark As CodeExtractor.PrintJobError
        Friend Logo As CodeExtractor.StateEntry
        Friend [Date] As CodeExtractor.DateInfo
        Friend Time As CodeExtractor.TimeInfo
        Friend Paper As CodeExtractor.PaperInfo
        Friend _showHeader As Boolean
        Friend _showFooter As Boolean
        Private _defaultSettings As New Resources2.LayoutMetrics

        ''' <summary>
        ''' The result is whatever the helper yields for the flag and the two text values, converted
        ''' to String with CStr.
        ''' </summary>
        Friend Function ToText(ByVal selectFirst As Boolean) As String
            ToText = CStr(AboutDialog.SelectOrDefault(Of Object, Object)(selectFirst, CodeTreeForm.ReadCachedText(1, 1926743975, "f"c), Tokenizer.ReadTableString(22, 8851257, Nothing, 1), ChrW(663), 678))
        End Function

        ''' <summary>
        ''' Values must be an Array, because CType throws for anything else. The loop runs from its
        ''' lower to its upper bound of the first dimension and combines each element and the suffix
        ''' onto the running result.
        ''' </summary>
        Private Function RemoveSuffix(ByVal values As Object, ByVal suffix As String) As String
            Dim result As String
            Dim index As Integer
            Dim upper As Integer
            Dim first As Integer
            result = ResourceLookup.GetString(Nothing, Nothing, 1348464051, 7)
            first = ParseSession.GetArrayBound(Of Array)(CType(values, Array), 1, 510, 507)
            upper = ParseSession.GetArrayBound(Of Array)(CType(values, Array), 1, 516, 512)
            For index = first To upper
                result = CodeTreeForm.ConvertToText(Of Object)(MainForm.ConcatObjects(Of Object, Object)(MainForm.ConcatObjects(Of Object, Object)(result, IsolatedSettingsStore.GetIndexedValue(Of Object)(values, New Object() {index}, Nothing, ChrW(812), 868), 47, 11), suffix, 769, 805), 767, 655)
            Next
            ' Drops one trailing copy of the suffix, compared case-insensitively under Option
            ' Compare Text. For example, "a,b," with suffix "," has Right = ",", so Left keeps 3
            ' characters and gives "a,b".
            result = CStr(If(Right(result, OutlinePrinter.CountChars(Of String)(suffix, 462, 494)) = suffix, Left(result, Len(result) - Len(suffix)), result))
            RemoveSuffix = result
        End Function

        ''' <summary>
        ''' Any exception in the lookup chain, such as a node without attributes or a missing
        ''' attribute, falls to the catch, so the caller gets defaultValue instead of an error.
        ''' </summary>
        Private Function ReadAttribute(ByVal node As XmlNode, ByVal name As String, ByVal defaultValue As String) As String
            Dim value As Object = ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4)
            Try
                value = MainForm2.TrimText(Of String)(PrintPreviewRenderer.GetNodeValue(Of XmlNode)(PagePreviewRenderer.GetNamedXmlNode(Of String, XmlNamedNodeMap)(TraceLogger2.GetAttributes(Of XmlNode)(node, ChrW(456), 412), name, 564, 532), 6, 80), ChrW(234), 197)
            Catch ex As Exception
                value = defaultValue
            End Try
            Return TryCast(value, String)
        End Function

        ''' <summary>
        ''' The value comes from the host's Properties collection, indexed by category and then by
        ''' page. CInt(defaultValue) runs outside the Try, so a non-numeric default throws to the
        ''' caller.
        ''' </summary>
        Private Function ReadIntProperty(ByVal category As String, ByVal page As String, ByVal defaultValue As String) As Integer
            Dim result As Integer
            Try
                result = SourceCodeRenderer.ToCount(Of Object)(CodeExtractor.HostInstance.Properties(Tokenizer.ReadTableString(18, 8850986, Nothing, 6), category).Item(page).Value, 874, 831)
            Catch ex As Exception
                result = CInt(defaultValue)
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Both bounds must differ from -1 for a range check to apply. When the value is out of
        ''' range, unreadable or absent, the caller gets its own default object back unchanged. The
        ''' ByRef parameters are only read here.
        ''' </summary>
        Friend Function ParseValue(ByRef section As String, ByRef key As String, ByRef defaultValue As Object, Optional ByVal minimum As Long = -1, Optional ByVal maximum As Long = -1) As Object
            Dim errorText As Object
            Dim node As XmlElement
            Dim value As Object
            Dim parts() As String
            Dim message As Object
            Dim intValue As Integer
            Dim decimalValue As Decimal
            Dim doubleValue As Double
            Dim culture As CultureInfo
            ' The catch at the end of this function writes this text to the log before rethrowing.
            errorText = ResourceLookup.GetString(Nothing, Nothing, 1348464060, 8)
            Try
                CodeExtractor.Logger.Initialize(ResourceLookup.GetString(Nothing, Nothing, 1348463116, 7), StringDecryptor.LookupString(3, GetType(SourceCodeRenderer), 272578969), ResourceLookup.GetString(Nothing, Nothing, 1348464050, 6))
                Try
                    ' A section is found wherever it stands under the root, as WriteFontNode adds it.
                    node = CType(TraceLogger.SelectXmlNode(Of String, XmlNode)(CodeExtractor.ConfigDocument, "//" & section, 712, ChrW(682)), XmlElement)
                Catch ex As Exception
                    ' A failed section lookup is logged together with the section name and becomes
                    ' a missing section, not an error.
                    message = PagePreviewRenderer.JoinStrings(Of String, String, String)(TokenParser.DecodeCachedString(8, 667826796, Nothing), section, StringDecryptor.LookupString(3, GetType(CodeExtractor.FontEntry), 272578966), 695, ChrW(692))
                    CodeExtractor.Logger.WriteLogFile(TryCast(message, String))
                    node = Nothing
                End Try
                If node Is Nothing Then
                    Return defaultValue
                End If
                ' A key its section lacks takes the default too (the empty text compared below is hidden).
                If Not node.HasAttribute(key) Then Return defaultValue
                value = StyleRegistry.GetAttributeValue(Of String, XmlElement)(node, key, ChrW(251), 169)
                ' The six parts put the section, the key and the raw value into one log line, so
                ' every value read is traced.
                parts = New String(5) {}
                parts(0) = ResourceLookup.GetString(Nothing, Nothing, 1348463226, 2)
                parts(1) = section
                parts(2) = CodeTreeForm.ReadCachedText(2, 1926744153, ChrW(231))
                parts(3) = key
                parts(4) = OutlinePrinter.DecodeString(6, Nothing, 2027929616)
                parts(5) = TryCast(value, String)
                message = TraceLogger2.JoinLines(parts, 285, ChrW(341))
                CodeExtractor.Logger.WriteLogFile(TryCast(message, String))
                If PreviewPresenter.CompareStrings(Of String, String)(CStr(value), ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4), True, 947, 1008) = 0 Then
                    Return defaultValue
                End If
                ' Enum kinds and Integer share the integer path. Whichever of these types the
                ' default has, the returned value is a plain Integer.
                If TypeOf defaultValue Is CodeExtractor.ValueKind Or TypeOf defaultValue Is CodeExtractor.ProjectKind Or TypeOf defaultValue Is CodeExtractor.CommandKind Or TypeOf defaultValue Is CodeExtractor.PreviewMode Or TypeOf defaultValue Is Integer Then
                    ' Non-numeric text returns the default before any parse is attempted.
                    If Not IsNumericValue(Of Object)(CStr(value), 370, 363) Then
                        Return defaultValue
                    End If
                    Try
                        intValue = MainForm2.ParseInt(Of String)(CStr(value), ChrW(194), 208)
                    Catch ex As Exception
                        ' A parse that still fails, for example on text too large for Integer,
                        ' falls back to the default converted to an integer.
                        intValue = SourceCodeRenderer.ToCount(Of Object)(defaultValue, 302, 379)
                    End Try
                    If minimum = -1 Or maximum = -1 Then
                        Return intValue
                    End If
                    ' Both bounds are inclusive. With minimum 0 and maximum 5, "5" returns 5 and
                    ' "6" returns the default.
                    If intValue < minimum Or intValue > maximum Then
                        Return defaultValue
                    End If
                    Return intValue
                ElseIf TypeOf defaultValue Is Decimal Then
                    If Not IsNumericValue(Of Object)(TryCast(value, String), 698, 675) Then
                        Return defaultValue
                    End If
                    ' The text is parsed with NumberStyles.Number under the printer's culture, so
                    ' the decimal and group separators follow that culture and not the current
                    ' thread.
                    culture = New CultureInfo(CodeExtractor.Provider.Printer.Culture)
                    Try
                        decimalValue = TokenParser.ParseDecimal(Of IFormatProvider, String)(TryCast(value, String), NumberStyles.Number, culture, ChrW(830), ChrW(842))
                    Catch ex As Exception
                        decimalValue = Tokenizer.ToDecimalValue(Of Object)(defaultValue, 49, "S"c)
                    End Try
                    If minimum = -1 Or maximum = -1 Then
                        Return decimalValue
                    End If
                    ' The Long bounds are turned into Decimal so the inclusive check compares like
                    ' with like.
                    If MainForm2.CompareDecimals(decimalValue, New Decimal(minimum), 353, 366) < 0 Or MainForm2.CompareDecimals(decimalValue, New Decimal(maximum), 479, 464) > 0 Then
                        Return defaultValue
                    End If
                    Return decimalValue
                ElseIf TypeOf defaultValue Is Double Then
                    If Not IsNumericValue(Of Object)(CStr(value), 818, 811) Then
                        Return defaultValue
                    End If
                    culture = New CultureInfo(CodeExtractor.Provider.Printer.Culture)
                    Try
                        doubleValue = SourceCodeRenderer.ParseDouble(Of String, IFormatProvider)(CStr(value), NumberStyles.Number, culture, 370, ChrW(325))
                    Catch ex As Exception
                        doubleValue = PagePreviewRenderer.ToDoubleValue(Of Object)(defaultValue, 282, 383)
                    End Try
                    If minimum = -1 Or maximum = -1 Then
                        Return doubleValue
                    End If
                    ' The Long bounds widen to Double here. Equal values still count as inside.
                    If doubleValue < minimum Or doubleValue > maximum Then
                        Return defaultValue
                    End If
                    Return doubleValue
                ElseIf TypeOf defaultValue Is Boolean Then
                    ' Only text equal to this one value, ignoring case, gives False. Any other
                    ' value that reaches here gives True.
                    If TryCast(value, String) = Tokenizer.ReadTableString(0, 8851258, Nothing, 2) Then
                        Return False
                    End If
                    Return True
                Else
                    ' Defaults of any other type, such as String, get the raw attribute text with
                    ' no conversion.
                    Return CStr(value)
                End If
            Catch ex As Exception
                ' Inner failures are already handled, so this catch covers errors such as logger
                ' setup or a bad culture name. It logs and rethrows.
                CodeExtractor.Logger.WriteLogFile(TryCast(errorText, String))
                Throw
            End Try
        End Function

        ''' <summary>
        ''' The three version numbers are only written when loading succeeds. On failure they keep
        ''' the caller's values.
        ''' </summary>
        Public Function TryLoad(ByVal fromStore As Boolean, ByVal fileName As String, ByRef major As Integer, ByRef minor As Integer, ByRef build As Integer) As Boolean
            Dim failed As Boolean
            Dim store As IsolatedSettingsStore
            Dim section As String
            Dim key As String
            Dim defaultValue As Object
            Dim text As String
            Dim parts() As String
            ' The provider gets a fresh 16-slot font table (indices 0 to 15) before any document
            ' is read.
            CodeExtractor.Provider.FontEntries = New CodeExtractor.FontEntry2(15) {}
            store = New IsolatedSettingsStore()
            ' A store that fails to open marks the load as failed. The document load below is
            ' still attempted.
            If Not store.OpenStore(EventHub.GetPathPart(Of String)(CodeExtractor.GetVersionText(), 567, 570)) Then
                failed = True
            End If
            Try
                If fromStore Then
                    ' When fromStore is set, the document comes from the isolated store. Otherwise
                    ' the file is loaded into the existing ConfigDocument object.
                    CodeExtractor.ConfigDocument = store.LoadDocument(fileName)
                Else
                    ComboBoxEventBinder.LoadXmlFile(Of XmlDocument, String)(CodeExtractor.ConfigDocument, fileName, ChrW(503), 445)
                End If
            Catch ex As Exception
                ' The user sees the file name and the exception message, and the load counts as
                ' failed.
                Tokenizer.ShowMessage(Of Object, Object)(OutlineWriter.FormatText(Of String, Object, Object)(CodeTreeForm.ReadCachedText(4, 1926744144, ChrW(134)), fileName, MainForm2.ConvertToString(Of String)(Tokenizer.GetExceptionMessage(Of Exception)(ex, 474, 392), 595, 634), "_"c, 58), MsgBoxStyle.OkOnly, Tokenizer.ReadTableString(7, 8851286, fileName, 8), 988, 926)
                failed = True
            End Try
            If Not failed Then
                section = OutlinePrinter.DecodeString(5, Nothing, 2027933476)
                key = Tokenizer.ReadTableString(14, 8847542, fileName, 1)
                defaultValue = ResourceLookup.GetString(Nothing, Nothing, 1348464051, 7)
                ' A String default with -1 bounds means ParseValue returns the raw attribute text,
                ' or the default when the text is absent.
                text = CodeTreeForm.ConvertToText(Of Object)(Me.ParseValue(section, key, defaultValue, -1, -1), 851, 803)
                parts = TraceLogger2.SplitText(Of String)(text, New Char() {"."c}, 970, 966)
                If parts.Length < 3 Then
                    major = 0
                    minor = 0
                    build = 0
                Else
                    ' Each part falls back to 0 on its own, so "2.x.7" gives major 2, minor 0,
                    ' build 7.
                    If Not PagePreviewRenderer.TryParseInt(Of String)(parts(0), major, ChrW(449), 486) Then
                        major = 0
                    End If
                    If Not Integer.TryParse(parts(1), minor) Then
                        minor = 0
                    End If
                    If Not Integer.TryParse(parts(2), build) Then
                        build = 0
                    End If
                End If
            End If
            store = Nothing
            ' The result is True only when the store opened and the document loaded without an
            ' exception.
            Return Not failed
        End Function

    End Class
End Namespace

' Keeps per-section lookup tables of words read from XML files in the assembly directory, and
' answers whether a word is present in a given section. Each section's Hashtable is filled lazily:
' TryReadEntry calls LoadSection when that table is empty, and LoadSection parses each child
' element into a ControlHelpers entry stored under its text. A successful lookup stores the found
' entry in currentEntry, and the read-only properties report that entry's flags and numbers, so
' they are meant to be read after a lookup that returned True. Dispose clears and drops all
' tables. Option Compare Text makes the = comparisons of flag text below case-insensitive.
Option Compare Text
Imports System.Xml

Namespace PrintPreview
    Friend NotInheritable Class ConfigStore
        Implements IDisposable
        ''' <summary>
        ''' Table for section 1; sections 0, 5 and 8 live in tables, and section CPlusPlus lives in
        ''' secondaryTable.
        ''' </summary>
        Private primaryTable As Hashtable
        Private secondaryTable As Hashtable
        ''' <summary>
        ''' Entry found by the most recent successful TryReadEntry; a failed lookup leaves it
        ''' unchanged, and before the first hit it is Nothing, so the properties below throw
        ''' NullReferenceException.
        ''' </summary>
        Private currentEntry As ControlHelpers
        Private disposedValue As Boolean
        ''' <summary>
        ''' Holds the Entries, Aliases and Indexes tables for sections 0, 5 and 8; New creates all
        ''' three.
        ''' </summary>
        Private tables As New ReportPrinter.ResourceTables()

        ''' <summary>
        ''' All five tables start empty, and an empty table is what TryReadEntry takes as not yet
        ''' loaded.
        ''' </summary>
        Friend Sub New()
            primaryTable = New Hashtable()
            tables.Aliases = New Hashtable()
            tables.Entries = New Hashtable()
            secondaryTable = New Hashtable()
            tables.Indexes = New Hashtable()
        End Sub

        ''' <summary>
        ''' The four flag properties return the entry's B, C, D and E flags, which LoadSection sets
        ''' from the first, second and third values of the flags attribute and from the mode
        ''' attribute, in that order.
        ''' </summary>
        Friend ReadOnly Property IsEnabled() As Boolean
            Get
                Return currentEntry.IsSettingEnabledB
            End Get
        End Property
        Friend ReadOnly Property IsVisible() As Boolean
            Get
                Return currentEntry.IsSettingEnabledC
            End Get
        End Property
        Friend ReadOnly Property IsLocked() As Boolean
            Get
                Return currentEntry.IsSettingEnabledD
            End Get
        End Property
        ''' <summary>
        ''' Offset and Length return the first and second numbers of the entry's comma-separated
        ''' pair, as read in LoadSection.
        ''' </summary>
        Friend ReadOnly Property Offset() As Long
            Get
                Return currentEntry.SettingCount
            End Get
        End Property
        Friend ReadOnly Property Length() As System.Int64
            Get
                Return currentEntry.SettingIndex
            End Get
        End Property
        Friend ReadOnly Property IsHidden() As Boolean
            Get
                Return currentEntry.IsSettingEnabledE
            End Get
        End Property

        ''' <summary>
        ''' Looks up a word in one section's table, loading that table on first use, and on a hit
        ''' makes the entry current for the properties. Hashtable keys compare with String.Equals,
        ''' so Option Compare Text does not make this lookup case-insensitive; only the
        ''' transformation applied to key beforehand affects how a word matches.
        ''' </summary>
        Friend Function TryReadEntry(ByVal key As String, ByVal section As TokenParser.KeyBeta) As Boolean
            Dim lookupKey As String = PageBuilder.NormalizeText(PageBuilder.NormalizeText(key, 421, 417), 988, 991)
            ' A section value not handled by the Select below leaves the result True and
            ' currentEntry unchanged.
            TryReadEntry = True

            Select Case section
                Case CType(0, TokenParser.KeyBeta)
                    ' A table still empty after loading, for example because its file is missing
                    ' or every node was skipped, triggers LoadSection again on every lookup;
                    ' LoadSection's result is not checked here, and the lookup simply misses.
                    If SourceCodeRenderer.CountEntries(tables.Entries, 278, "ċ"c) = 0 Then
                        LoadSection(CType(0, TokenParser.KeyBeta))
                    End If
                    If GenericHelpers.HashtableContains(tables.Entries, lookupKey, "Ÿ"c, 360) Then
                        currentEntry = CType(ExportForm.GetHashValue(tables.Entries, lookupKey, 880, ChrW(&H351)), ControlHelpers)
                        TryReadEntry = True
                    Else
                        TryReadEntry = False
                    End If

                Case CType(1, TokenParser.KeyBeta)
                    If SourceCodeRenderer.CountEntries(primaryTable, 425, "ƴ"c) = 0 Then
                        LoadSection(CType(1, TokenParser.KeyBeta))
                    End If
                    If GenericHelpers.HashtableContains(primaryTable, lookupKey, "Ɩ"c, 390) Then
                        currentEntry = CType(ExportForm.GetHashValue(primaryTable, lookupKey, 379, "Ś"c), ControlHelpers)
                        TryReadEntry = True
                    Else
                        TryReadEntry = False
                    End If

                Case TokenParser.KeyBeta.CPlusPlus
                    ' Same pattern as the other cases, but calling the Hashtable's Count and
                    ' ContainsKey directly.
                    If secondaryTable.Count = 0 Then
                        LoadSection(TokenParser.KeyBeta.CPlusPlus)
                    End If
                    If secondaryTable.ContainsKey(lookupKey) Then
                        currentEntry = CType(secondaryTable(lookupKey), ControlHelpers)
                        TryReadEntry = True
                    Else
                        TryReadEntry = False
                    End If

                Case CType(5, TokenParser.KeyBeta)
                    If SourceCodeRenderer.CountEntries(tables.Aliases, 877, "Ͱ"c) = 0 Then
                        LoadSection(CType(5, TokenParser.KeyBeta))
                    End If
                    If GenericHelpers.HashtableContains(tables.Aliases, lookupKey, "Ǧ"c, 502) Then
                        currentEntry = CType(tables.Aliases(lookupKey), ControlHelpers)
                        TryReadEntry = True
                    Else
                        TryReadEntry = False
                    End If

                Case CType(8, TokenParser.KeyBeta)
                    If SourceCodeRenderer.CountEntries(tables.Indexes, 329, "Ŕ"c) = 0 Then
                        LoadSection(CType(8, TokenParser.KeyBeta))
                    End If
                    If GenericHelpers.HashtableContains(tables.Indexes, lookupKey, "ǭ"c, 509) Then
                        currentEntry = CType(ExportForm.GetHashValue(tables.Indexes, lookupKey, 97, "@"c), ControlHelpers)
                        TryReadEntry = True
                    Else
                        TryReadEntry = False
                    End If
            End Select
        End Function

        ''' <summary>
        ''' The renderers' names for TryReadEntry: whether the word is in the language's table.
        ''' </summary>
        Friend Function IsKeyword(ByVal key As String, ByVal section As TokenParser.KeyBeta) As Boolean
            Return TryReadEntry(key, section)
        End Function

        Friend Function IsKnownIdentifier(ByVal key As String, ByVal section As TokenParser.KeyBeta) As Boolean
            Return TryReadEntry(key, section)
        End Function

        ''' <summary>
        ''' Reads the section's XML file from the assembly directory and adds one entry per valid
        ''' child node to that section's table. It returns True once the file was read, even if
        ''' every node was skipped, and False if the file does not exist (after showing a message
        ''' box) or if loading throws a SystemException.
        ''' </summary>
        Friend Function LoadSection(ByVal section As TokenParser.KeyBeta) As Boolean
            Dim procedureName As String = ResourceLookup.GetText(Nothing, Nothing, 1348464052, 0)

            Dim document As New XmlDocument()
            ' With no resolver set, external DTDs and entities referenced by the file are not
            ' fetched.
            document.XmlResolver = Nothing
            Try
                CodeExtractor.Logger.LogCall(TokenParser.DecodeCachedString(5, 667825449, Nothing), ResourceLookup.GetText(Nothing, Nothing, 1348463487, 1), ResourceLookup.GetText(Nothing, Nothing, 1348464048, 4))

                Dim fileName As String = CodeExtractor.GetAssemblyDirectory()
                ' Each section has its own file name joined to the directory; the same section
                ' values choose the target table at the end of the node loop.
                Select Case section
                    Case CType(0, TokenParser.KeyBeta)
                        fileName = PrintOptionsForm.JoinStrings(fileName, CodeTreeForm.ReadCachedText(2, 1926744220, ChrW(&H9A)), "ǽ"c, 397)
                    Case CType(1, TokenParser.KeyBeta)
                        fileName = PrintOptionsForm.JoinStrings(fileName, StringDecryptor.LookupString(3, GetType(CodeExtractor.CodeElement2), 272578845), ChrW(&H32A), 858)
                    Case TokenParser.KeyBeta.CPlusPlus
                        fileName = PrintOptionsForm.JoinStrings(fileName, TokenParser.DecodeCachedString(5, 667825446, Nothing), ChrW(&H2EC), 668)
                    Case CType(5, TokenParser.KeyBeta)
                        fileName = PrintOptionsForm.JoinStrings(fileName, OutlinePrinter.DecodeString(8, Nothing, 2027929912), "Ύ"c, 1022)
                    Case CType(8, TokenParser.KeyBeta)
                        fileName = PrintOptionsForm.JoinStrings(fileName, PreviewPresenter.LookupString(1270824211, 1, ";"c), ChrW(&H2DD), 685)
                End Select

                If MainForm2.FileExists(fileName, 313, "İ"c) Then
                    CharBuffer.LoadFile(document, fileName, "`"c, 42)
                    ' The entries are the children of the table's root element.
                    Dim nodes As XmlNodeList = PreviewForm.QueryNodes(document.DocumentElement, Tokenizer.ReadTableString(27, 8851243, Nothing, 7), ChrW(&H2CC), ChrW(&H2BA))

                    For Each node As XmlNode In nodes
                        ' Each node has its own Try, so one bad node does not stop the rest; Exit
                        ' Try drops a node that fails validation before it reaches the table.
                        Try
                            Dim entry As ControlHelpers = New ControlHelpers()

                            Dim settingText As String = PageBuilder.NormalizeText(OutlineWriter.GetAttributeValue(CodeTreeForm.GetNamedItem(TraceLogger2.GetAttributes(node, "Ȩ"c, 636), TokenParser.DecodeCachedString(1, 667825412, Nothing), 737, 655), "Ǉ"c, "Ɯ"c), 262, 261)
                            settingText = MainForm2.TrimText(TextHelpers.ReplaceText(settingText, ResourceLookup.GetText(Nothing, Nothing, 1348463972, 5), ResourceLookup.GetText(Nothing, Nothing, 1348464049, 5), "ü"c, ChrW(&H80)), "ɳ"c, 604)

                            Dim countText As String = PageBuilder.NormalizeText(OutlineWriter.GetAttributeValue(CodeTreeForm.GetNamedItem(TraceLogger2.GetAttributes(node, "Ŕ"c, 256), ResourceLookup.GetText(Nothing, Nothing, 1348463440, 5), 271, 353), ChrW(&H36D), ChrW(&H336)), 320, 324)
                            Dim flagsText As String = PageBuilder.NormalizeText(OutlineWriter.GetAttributeValue(CodeTreeForm.GetNamedItem(TraceLogger2.GetAttributes(node, ChrW(&H313), 791), SourceCodeRenderer.LookupString(1345249460, 0L, 5), 791, 889), "ê"c, "±"c), 249, 253)
                            Dim modeText As String = PageBuilder.NormalizeText(OutlineWriter.GetAttributeValue(CodeTreeForm.GetNamedItem(TraceLogger2.GetAttributes(node, "þ"c, 170), PreviewPresenter.LookupString(1270824254, 2, ChrW(&H9C)), 995, 909), "ǎ"c, "ƕ"c), 270, 266)

                            ' The count attribute must hold exactly two comma-separated numbers:
                            ' "12,4" gives SettingCount 12 and SettingIndex 4, while "12" or
                            ' "12,4,1" yields a part count other than 2 and the node is skipped.
                            Dim values As String() = TraceLogger2.SplitText(countText, New Char() {","c}, 942, 930)
                            If values.Length <> 2 Then
                                OutlineRenderer.WaitForEvents("ȍ"c, "Ȫ"c)
                                Exit Try
                            End If

                            Dim countValue As String = PageBuilder.NormalizeText(values(0), 1008, 1012)
                            Dim indexValue As String = PageBuilder.NormalizeText(values(1), 892, 888)
                            If Not FontColorImporter.IsNumericValue(countValue, 470, 463) Then
                                OutlineRenderer.WaitForEvents("ξ"c, "Ι"c)
                                Exit Try
                            End If
                            If Not FontColorImporter.IsNumericValue(indexValue, 873, 880) Then
                                OutlineRenderer.WaitForEvents("Ø"c, "ÿ"c)
                                Exit Try
                            End If

                            With entry
                                .SettingText = settingText
                                .SettingCount = PreviewForm.ParseInteger(countValue, "Ă"c, 335)
                                .SettingIndex = PreviewForm.ParseInteger(indexValue, "ɭ"c, 544)
                                .IsSettingEnabledA = FontColorImporter.FindTextPosition(settingText, OutlinePrinter.DecodeString(3, Nothing, 2027932059), CompareMethod.Text, 240, 237) > 0
                            End With

                            ' The flags attribute must split into exactly three numeric values,
                            ' for example "1,0,1"; an entry is only stored after both the count
                            ' and flags checks pass.
                            values = TraceLogger2.SplitText(flagsText, New Char() {","c}, 51, 63)
                            If values.Length <> 3 Then
                                OutlineRenderer.WaitForEvents("ĩ"c, "Ď"c)
                                Exit Try
                            End If

                            Dim firstFlag As String = PageBuilder.NormalizeText(values(0), 415, 411)
                            Dim secondFlag As String = PageBuilder.NormalizeText(values(1), 286, 282)
                            Dim thirdFlag As String = PageBuilder.NormalizeText(values(2), 225, 229)
                            If Not FontColorImporter.IsNumericValue(firstFlag, 819, 810) Then
                                OutlineRenderer.WaitForEvents("κ"c, "Ν"c)
                                Exit Try
                            End If
                            If Not FontColorImporter.IsNumericValue(secondFlag, 502, 495) Then
                                OutlineRenderer.WaitForEvents("ψ"c, "ϯ"c)
                                Exit Try
                            End If
                            If Not FontColorImporter.IsNumericValue(thirdFlag, 573, 548) Then
                                OutlineRenderer.WaitForEvents(ChrW(&H2F6), ChrW(&H2D1))
                                Exit Try
                            End If

                            ' Repeats the earlier assignments and adds the flags; each flag is
                            ' True only when its value equals a fixed text, compared
                            ' case-insensitively because of Option Compare Text.
                            With entry
                                .SettingText = settingText
                                .SettingCount = PreviewForm.ParseInteger(countValue, "ɋ"c, 518)
                                .SettingIndex = PreviewForm.ParseInteger(indexValue, "Ϫ"c, 935)
                                .IsSettingEnabledA = InStr(settingText, OutlinePrinter.DecodeString(3, Nothing, 2027932059), CompareMethod.Text) > 0
                                .IsSettingEnabledB = (firstFlag = CodeTreeForm.ReadCachedText(4, 1926743970, "Ñ"c))
                                .IsSettingEnabledC = (secondFlag = CodeTreeForm.ReadCachedText(7, 1926743969, "j"c))
                                .IsSettingEnabledD = (thirdFlag = CodeTreeForm.ReadCachedText(6, 1926743968, ChrW(&H90)))
                                ' modeText is not checked for form; any value other than the
                                ' expected text gives False.
                                .IsSettingEnabledE = (modeText = CodeTreeForm.ReadCachedText(1, 1926743975, "Û"c))
                            End With

                            ' Hashtable.Add throws on a key already present, so a repeated word
                            ' keeps its first entry and the duplicate node is dropped by the Catch
                            ' below.
                            Select Case section
                                Case CType(0, TokenParser.KeyBeta)
                                    tables.Entries.Add(settingText, entry)
                                Case CType(1, TokenParser.KeyBeta)
                                    primaryTable.Add(settingText, entry)
                                Case TokenParser.KeyBeta.CPlusPlus
                                    secondaryTable.Add(settingText, entry)
                                Case CType(5, TokenParser.KeyBeta)
                                    tables.Aliases.Add(settingText, entry)
                                Case CType(8, TokenParser.KeyBeta)
                                    tables.Indexes.Add(settingText, entry)
                            End Select
                        Catch ex As Exception
                            ' A per-node failure only pauses an attached debugger; otherwise the
                            ' node is silently skipped.
                            If Debugger.IsAttached Then Debugger.Break()
                        End Try
                    Next

                    LoadSection = True
                Else
                    MsgBox(SourceCodeRenderer.LookupString(1345249464, 11L, 7) & fileName & PreviewPresenter.LookupString(1270824259, 4, "Ï"c), MsgBoxStyle.OkOnly, Nothing)
                    LoadSection = False
                End If
            Catch ex As SystemException
                CodeExtractor.ShowError(ex, procedureName)
                LoadSection = False
            End Try
        End Function

        ''' <summary>
        ''' Runs its body only once, since disposedValue makes later calls do nothing. Afterwards
        ''' the tables are Nothing, so TryReadEntry and LoadSection throw on a disposed instance.
        ''' </summary>
        Protected Sub ReleaseResources(ByVal disposing As Boolean)
            If Not disposedValue Then
                If disposing Then
                    ' The tables are emptied only when disposing is True; the references are
                    ' dropped in both cases.
                    OutlineWriter2.ClearTable(primaryTable, 757, 761)
                    OutlineWriter2.ClearTable(tables.Aliases, 626, 638)
                    OutlineWriter2.ClearTable(tables.Entries, 323, 335)
                    OutlineWriter2.ClearTable(secondaryTable, 755, 767)
                    OutlineWriter2.ClearTable(tables.Indexes, 712, 708)
                End If
                tables.Indexes = Nothing
                primaryTable = Nothing
                tables.Aliases = Nothing
                tables.Entries = Nothing
                secondaryTable = Nothing
            End If
            disposedValue = True
        End Sub

        ''' <summary>
        ''' Always passes True, so every table is emptied before its reference is released.
        ''' </summary>
        Friend Sub Dispose() Implements IDisposable.Dispose
            ReleaseResources(True)
            TraceLogger.DisposeObject(Me, 246, "É"c)
        End Sub
    End Class
End Namespace

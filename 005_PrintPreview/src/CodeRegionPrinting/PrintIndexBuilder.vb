' Gathers index entries keyed by item text and turns them into a formatted index inside a render
' area. The constructor sets the caption and an empty dictionary, and every AddIndexEntry call
' anchors one render object and records it as an occurrence of its text. BuildRenderArea then
' reads that shared dictionary, so entries must be added before it runs. ClearEntries empties the
' dictionary so the builder can be reused.
Option Compare Text

Namespace CodeRegionPrinting
    Friend NotInheritable Class PrintIndexBuilder

#Region "Code added to create an index"
        ''' <summary>
        ''' Shared state for all methods: a caption plus a dictionary from item text to its
        ''' IndexEntry.
        ''' </summary>
        Private IndexEntries As ResourceLoader.IndexState = New ResourceLoader.IndexState()
        Public Sub New()
            IndexEntries.Caption = PreviewPresenter.LookupString(1270824023, 7, ChrW(179))
            IndexEntries.Entries = New System.Collections.Generic.Dictionary(Of String, C1.C1Preview.IndexEntry)
        End Sub

        ''' <summary>
        ''' Repeated text reuses the existing entry, so each call adds one more occurrence rather
        ''' than a second entry.
        ''' </summary>
        Friend Sub AddIndexEntry(ListItemText As String, targetObj As C1.C1Preview.RenderObject)
            Dim closestAnchor As C1.C1Preview.C1Anchor = Nothing
            If Not IndexEntries.Entries.ContainsKey(ListItemText) Then
                'Create an IndexEntry if needed
                IndexEntries.Entries.Add(ListItemText, New C1.C1Preview.IndexEntry(ListItemText))
            End If

            'Create an anchor at targetObj
            closestAnchor = New C1.C1Preview.C1Anchor(String.Format(PreviewPresenter.LookupString(1270824036, 6, "P"c), targetObj.GetHashCode(), ListItemText))

            'Attach the anchor to targetObj
            targetObj.Anchors.Add(closestAnchor)

            'Add an IndexEntryOccurrence to the IndexEntry
            IndexEntries.Entries(ListItemText).Occurrences.Add(New C1.C1Preview.IndexEntryOccurrence(New C1.C1Preview.C1LinkTargetAnchor(closestAnchor.Name)))
        End Sub

        ''' <summary>
        ''' Only the entries are removed; the caption set in the constructor is kept.
        ''' </summary>
        Friend Sub ClearEntries()
            IndexEntries.Entries.Clear()
        End Sub

        ''' <summary>
        ''' Any exception is passed to ShowError together with errorfunctionname. The area is still
        ''' returned, holding whatever was added before the failure.
        ''' </summary>
        Friend Function BuildRenderArea(c1Doc As S1PrintPreviewControl.S1PrintDocument) As S1PrintPreviewControl.S1RenderArea
            Dim errorfunctionname As String = ResourceLoader.GetText(Nothing, Nothing, 1348464049, 5), idx As New C1.C1Preview.RenderIndex, sectionrenderarea As New S1PrintPreviewControl.S1RenderArea(c1Doc)
            Try
                CodeExtractor.DiagnosticLog.Report(IndexEntries.Caption, TokenParser.DecodeCachedString(5, 667824225, Nothing), ResourceLoader.GetText(Nothing, Nothing, 1348464052, 0))

                'Add a heading above the index
                ParseSession.SetHeaderFooter(sectionrenderarea, CodeTreeForm.ReadCachedText(1, 1926744251, ChrW(30)), CodeExtractor.BuildReportHeader(), VSNETcodePrint2010.ColorEventArgs.ResolveStyle(c1Doc, S1PrintPreviewControl.S1PrintDocument.enSTYLES.IndexTitle, 331, ChrW(256)), 3, False, True, 319, ChrW(271))
                CodeExtractor.AutoStart = True
                CodeExtractor.ResetState()

                'Format the index
                With idx
                    .HeadingStyle.FontName = PreviewPresenter.LookupString(1270824063, 3, "E"c)
                    .HeadingStyle.FontSize = 12.0F
                    .HeadingStyle.FontBold = True
                    ' The heading color depends on the color mode reported for the current fonts.
                    If TokenParser.GetColorMode(CodeExtractor.ConnectContext.Fonts, 1011, 900) Then
                        .HeadingStyle.TextColor = OutlineFormatter.GetColor(323, 377)
                    Else
                        .HeadingStyle.TextColor = IsolatedSettingsStore.GetColor(213, 219)
                    End If
                    My.MyApplication.GetStyleOffsets(.HeadingStyle, 541, 601).Top = My.MyComputer.ParseUnit(ResourceLoader.GetText(Nothing, Nothing, 1348462797, 0), ChrW(643), 765)

                    .EntryStyles(0).FontName = PreviewPresenter.LookupString(1270824052, 8, ChrW(17))
                    .EntryStyles(0).FontSize = 8.0F
                    .EntryStyles(0).TextColor = Color.Black
                    .RunIn = True
                    .PageNumbersAtRight = True
                    .FillChar = " "c
                End With

                'Put the index in the render area
                sectionrenderarea.Children.Add(idx)

                'Add each IndexEntry that has occurrences to the index
                For Each item As C1.C1Preview.IndexEntry In IndexEntries.Entries.Values
                    ' Entries without occurrences are left out, so text that was never anchored
                    ' produces no index line.
                    If item.HasOccurrences Then
                        idx.Entries.Add(item)
                    End If
                Next item
            Catch ex As Exception
                CodeExtractor.ShowError(ex, errorfunctionname)
            End Try
            ' Reached on both success and failure, so callers always get an area back, never
            ' Nothing.
            Return sectionrenderarea
        End Function

#End Region

    End Class
End Namespace

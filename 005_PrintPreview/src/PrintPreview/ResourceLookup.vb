Namespace PrintPreview
    ''' <summary>
    ''' The progress window of a print run. Its shared lookups are also called under the name
    ''' ResourceLoader (a project-level import alias).
    ''' </summary>
    Friend NotInheritable Class ResourceLookup
        Inherits System.Windows.Forms.Form

        ' Stands for a hidden string: the text is made from the numbers that name it.
        Friend Shared Function GetString(ByVal first As Object, ByVal second As Object, ByVal id As Integer, ByVal key As Integer) As String
            Return "s" & (id Xor key)
        End Function

        ' Stands for a hidden string, as GetString.
        Friend Shared Function GetText(ByVal first As Object, ByVal second As Object, ByVal id As Integer, ByVal key As Integer) As String
            Return GetString(first, second, id, key)
        End Function

        ' Stands for a hidden string, as GetString.
        Friend Shared Function LoadString(ByVal first As Object, ByVal second As Object, ByVal id As Integer, ByVal key As Integer) As String
            Return GetString(first, second, id, key)
        End Function

        ' Stands for a hidden string, as GetString.
        Friend Shared Function ႠႠ(ByVal first As Object, ByVal second As Object, ByVal id As Integer, ByVal key As Integer) As String
            Return GetString(first, second, id, key)
        End Function

        Friend Shared Sub SetPageLayout(Of T0 As C1.C1Preview.PageLayout, T1 As C1.C1Preview.LayoutChangeBase)(ByVal target As T1, ByVal layout As T0, ByVal key1 As Integer, ByVal key2 As Char)
            target.PageLayout = layout
        End Sub

        ' The window: the names of the project and item being printed, a status line, one
        ' labelled bar per level (made on first use), a bar for the generation of the whole job
        ' and a log box.
        Private ReadOnly _projectLabel As New Label()
        Private ReadOnly _itemLabel As New Label()
        Private ReadOnly _statusLabel As New Label()
        Private ReadOnly _levelPanel As New FlowLayoutPanel()
        Private ReadOnly _progressBar As New System.Windows.Forms.ProgressBar()
        Private ReadOnly _logBox As New TextBox()
        Private ReadOnly _levelBars As New SortedList(Of CodeExtractor.LogLevel, System.Windows.Forms.ProgressBar)

        Friend Sub New()
            Dim layout As New FlowLayoutPanel()
            FormBorderStyle = FormBorderStyle.FixedToolWindow
            StartPosition = FormStartPosition.CenterScreen
            ShowInTaskbar = False
            ClientSize = New Size(420, 360)
            layout.Dock = DockStyle.Fill
            layout.FlowDirection = FlowDirection.TopDown
            layout.WrapContents = False
            layout.AutoScroll = True
            _levelPanel.FlowDirection = FlowDirection.TopDown
            _levelPanel.WrapContents = False
            _levelPanel.AutoSize = True
            _progressBar.Maximum = 100
            _logBox.Multiline = True
            _logBox.ReadOnly = True
            _logBox.ScrollBars = ScrollBars.Vertical
            _logBox.Height = 120
            For Each part As Control In New Control() {_projectLabel, _itemLabel, _statusLabel, _levelPanel, _progressBar, _logBox}
                part.Width = 400
                layout.Controls.Add(part)
            Next
            Controls.Add(layout)
        End Sub

        ''' <summary>
        ''' The bar that shows how far the generation of the whole job is, in percent.
        ''' </summary>
        Friend ReadOnly Property ProgressBar() As System.Windows.Forms.ProgressBar
            Get
                Return _progressBar
            End Get
        End Property

        Friend Function GetLogBox() As TextBox
            Return _logBox
        End Function

        Friend Sub Add(ByVal text As String)
            _logBox.AppendText(text & Environment.NewLine)
            Redraw()
        End Sub

        Friend Sub SetCaption(ByVal text As String)
            Me.Text = text
            Redraw()
        End Sub

        Friend Sub SetStatus(ByVal text As String)
            _statusLabel.Text = text
            Redraw()
        End Sub

        Friend Sub SetStatusText(ByVal text As String)
            SetStatus(text)
        End Sub

        Friend Sub SetProjectName(ByVal name As String)
            _projectLabel.Text = name
            Redraw()
        End Sub

        Friend Sub SetItemName(ByVal name As String)
            _itemLabel.Text = name
            Redraw()
        End Sub

        ''' <summary>
        ''' Starts a level over: its bar is shown and runs from 0 to maximum, with the text above it.
        ''' </summary>
        Friend Sub BeginProgress(ByVal level As CodeExtractor.LogLevel, ByVal maximum As Long, ByVal text As String)
            GetLevelBar(level).Value = 0
            SetMaximum(level, maximum, text)
        End Sub

        Friend Sub StartProgress(ByVal level As CodeExtractor.LogLevel, ByVal maximum As Long, ByVal text As String)
            BeginProgress(level, maximum, text)
        End Sub

        Friend Sub Update_status(ByVal level As CodeExtractor.LogLevel, ByVal maximum As Long, ByVal text As String)
            BeginProgress(level, maximum, text)
        End Sub

        ''' <summary>
        ''' Sets the end of a level's bar and the text above it; a value past the new end is cut
        ''' to it.
        ''' </summary>
        Friend Sub SetMaximum(ByVal level As CodeExtractor.LogLevel, ByVal maximum As Long, ByVal text As String)
            GetLevelBar(level).Maximum = CInt(Math.Max(0L, Math.Min(maximum, Integer.MaxValue)))
            SetLevelText(level, text)
        End Sub

        ''' <summary>
        ''' Moves a level's bar to value, widening the bar when the value passes its end. A text
        ''' that is not empty replaces the one above the bar.
        ''' </summary>
        Friend Sub SetProgress(ByVal level As CodeExtractor.LogLevel, ByVal value As Long, ByVal text As String)
            Dim bar As System.Windows.Forms.ProgressBar = GetLevelBar(level)
            Dim position As Integer = CInt(Math.Max(0L, Math.Min(value, Integer.MaxValue)))
            If position > bar.Maximum Then
                bar.Maximum = position
            End If
            bar.Value = position
            SetLevelText(level, text)
        End Sub

        Friend Sub UpdateProgress(ByVal level As CodeExtractor.LogLevel, ByVal value As Long, ByVal text As String)
            SetProgress(level, value, text)
        End Sub

        Friend Sub ReportStatus(ByVal level As CodeExtractor.LogLevel, ByVal value As Long, ByVal text As String)
            SetProgress(level, value, text)
        End Sub

        Friend Sub RecordEntry(ByVal level As CodeExtractor.LogLevel, ByVal value As Long, ByVal text As String)
            SetProgress(level, value, text)
        End Sub

        Friend Sub ResetProgress(ByVal level As CodeExtractor.LogLevel)
            SetProgress(level, 0, Nothing)
        End Sub

        ''' <summary>
        ''' Fills a level's bar; the level stays in view.
        ''' </summary>
        Friend Sub CompleteProgress(ByVal level As CodeExtractor.LogLevel)
            SetProgress(level, GetLevelBar(level).Maximum, Nothing)
        End Sub

        ''' <summary>
        ''' Fills a level's bar and takes the level out of view.
        ''' </summary>
        Friend Sub EndProgress(ByVal level As CodeExtractor.LogLevel)
            CompleteProgress(level)
            ShowLevels(level, level, False)
        End Sub

        Friend Sub Update_status_Late(ByVal level As CodeExtractor.LogLevel)
            EndProgress(level)
        End Sub

        ''' <summary>
        ''' Levels run from the whole job down to the detail of a line. This shows the levels made
        ''' so far, down to the given one.
        ''' </summary>
        Friend Sub ShowLevel(ByVal level As CodeExtractor.LogLevel)
            ShowLevels(CodeExtractor.LogLevel.None, level, True)
        End Sub

        ''' <summary>
        ''' Takes the given level and every level below it out of view.
        ''' </summary>
        Friend Sub HideLevel(ByVal level As CodeExtractor.LogLevel)
            ShowLevels(level, CodeExtractor.LogLevel.Progress, False)
        End Sub

        ''' <summary>
        ''' Shows the levels down to the given one and hides those below it.
        ''' </summary>
        Friend Sub SetLogLevel(ByVal level As CodeExtractor.LogLevel)
            ShowLevel(level)
            HideLevel(CType(level + 1, CodeExtractor.LogLevel))
        End Sub

        ' The label of a level's bar is the bar's Tag. The controls follow the order of the
        ' levels, not the order they were made in.
        Private Function GetLevelBar(ByVal level As CodeExtractor.LogLevel) As System.Windows.Forms.ProgressBar
            Dim bar As System.Windows.Forms.ProgressBar = Nothing
            If Not _levelBars.TryGetValue(level, bar) Then
                Dim caption As New Label()
                bar = New System.Windows.Forms.ProgressBar()
                caption.Width = 390
                bar.Width = 390
                bar.Tag = caption
                _levelBars.Add(level, bar)
                _levelPanel.Controls.Add(caption)
                _levelPanel.Controls.Add(bar)
                _levelPanel.Controls.SetChildIndex(caption, 2 * _levelBars.IndexOfKey(level))
                _levelPanel.Controls.SetChildIndex(bar, 2 * _levelBars.IndexOfKey(level) + 1)
            End If
            Return bar
        End Function

        Private Sub SetLevelText(ByVal level As CodeExtractor.LogLevel, ByVal text As String)
            If Not String.IsNullOrEmpty(text) Then
                CType(GetLevelBar(level).Tag, Label).Text = text
            End If
            ShowLevels(level, level, True)
        End Sub

        Private Sub ShowLevels(ByVal first As CodeExtractor.LogLevel, ByVal last As CodeExtractor.LogLevel, ByVal visible As Boolean)
            For Each entry As KeyValuePair(Of CodeExtractor.LogLevel, System.Windows.Forms.ProgressBar) In _levelBars
                If entry.Key >= first AndAlso entry.Key <= last Then
                    entry.Value.Visible = visible
                    CType(entry.Value.Tag, Label).Visible = visible
                End If
            Next
            Redraw()
        End Sub

        ' The print runs on the window's own thread, so the window is painted as it changes.
        Private Sub Redraw()
            If Visible Then
                Update()
            End If
        End Sub

        Friend NotInheritable Class IndexState
            Friend Caption As String
            Friend Entries As System.Collections.Generic.Dictionary(Of String, C1.C1Preview.IndexEntry)
        End Class
    End Class
End Namespace

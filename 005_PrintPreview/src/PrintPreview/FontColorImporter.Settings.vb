Option Compare Text

Imports EnvDTE

Namespace PrintPreview
    ''' <summary>
    ''' The settings as the command handlers and the print pipeline reach them through
    ''' CodeExtractor.ConnectContext.
    ''' </summary>
    Partial Friend NotInheritable Class FontColorImporter

        ' The command being run and how it runs. Until a handler changes them, commands draw what
        ' they collect.
        Friend CommandRouter As CodeExtractor.CommandState = New CodeExtractor.CommandState With {.IsEnabled = True}
        Friend Indent As CodeExtractor.ColorOption
        Friend ColorSettings As CodeExtractor.ColorOption
        Friend SettingsPage As CodeExtractor.OptionEntry
        Friend ResourceKeys As CodeExtractor.LabelSet
        Friend Highlight As Boolean
        Friend TraceEnabled As Boolean

        Friend Property ShowTrace() As Boolean
            Get
                Return TraceEnabled
            End Get
            Set(ByVal value As Boolean)
                TraceEnabled = value
            End Set
        End Property

        ' Every print document is built on the print fonts.
        Friend ReadOnly Property Fonts() As S1PrintPreviewControl.clsFonts
            Get
                Return _fonts
            End Get
        End Property

        Friend ReadOnly Property DocumentSettings() As S1PrintPreviewControl.clsFonts
            Get
                Return _fonts
            End Get
        End Property

        Friend ReadOnly Property PrintSettings() As S1PrintPreviewControl.clsFonts
            Get
                Return _fonts
            End Get
        End Property

        Friend ReadOnly Property PageSettings() As S1PrintPreviewControl.clsFonts
            Get
                Return _fonts
            End Get
        End Property

        Friend ReadOnly Property PrintFont() As S1PrintPreviewControl.clsFonts
            Get
                Return _fonts
            End Get
        End Property

        Friend ReadOnly Property DocumentOwner() As S1PrintPreviewControl.clsFonts
            Get
                Return _fonts
            End Get
        End Property

        ' The per-item styles are the font entries, indexed by ColorItemKind.
        Friend ReadOnly Property Styles() As CodeExtractor.FontEntry2()
            Get
                Return FontEntries
            End Get
        End Property

        Friend ReadOnly Property ElementStyles() As CodeExtractor.FontEntry2()
            Get
                Return FontEntries
            End Get
        End Property

        ' The page setup is the stored paper, orientation and margins.
        Friend ReadOnly Property PageSetup() As CodeExtractor.PrintJobError
            Get
                Return Watermark
            End Get
        End Property

        ' Page numbering: on, and whether it restarts per item or per element.
        Friend ReadOnly Property PreviewOptions() As CodeExtractor.BorderInfo
            Get
                Return Borders
            End Get
        End Property

        Friend ReadOnly Property Paging() As CodeExtractor.BorderInfo
            Get
                Return Borders
            End Get
        End Property

        ''' <summary>
        ''' The stored zoom of the preview window: its mode and its factor.
        ''' </summary>
        Friend ReadOnly Property Zoom() As CodeExtractor.ZoomOption
            Get
                Dim value As CodeExtractor.ZoomOption
                value.Enabled = True
                value.Mode = CType(PreviewSettings.ZoomMode, CodeExtractor.PreviewMode)
                value.Zoom = CDec(PreviewSettings.ZoomFactor)
                Return value
            End Get
        End Property

        ''' <summary>
        ''' The printer the settings chose: the saved one when it is installed, else the default.
        ''' </summary>
        Friend ReadOnly Property PrintJob() As CodeExtractor.PrinterEntry
            Get
                Dim value As CodeExtractor.PrinterEntry
                value.Name = [Date].Name
                Return value
            End Get
        End Property

        Friend Sub LoadEditorFonts()
            ImportFontsAndColors()
        End Sub

        Friend Sub RestoreFonts()
            LoadFonts()
        End Sub

        ''' <summary>
        ''' Reads the three element colours back from the settings, in the order LoadSettings does.
        ''' </summary>
        Friend Sub RestoreColors()
            ApplyColorSetting(CodeExtractor.ColorItemKind.Type)
            ApplyColorSetting(CodeExtractor.ColorItemKind.Namespace)
            ApplyColorSetting(CodeExtractor.ColorItemKind.Member)
        End Sub

#Region "Indent sizes and styles"
        ' Each language page of the editor's options gives a tab size, an indent size and an indent
        ' style, which LoadSettings reads. The indent sizes and styles are returned here.

        Friend Function GetCsharpIndent() As Integer
            Return TabWidth
        End Function

        Friend Function CSharpIndentSize() As Integer
            Return TabWidth
        End Function

        Friend Function GetVbIndent() As Integer
            Return ItemCount
        End Function

        Friend Function VisualBasicIndentSize() As Integer
            Return ItemCount
        End Function

        Friend Function GetMarkupIndent() As Integer
            Return RowCount
        End Function

        Friend Function GetWebIndent() As Integer
            Return RowCount
        End Function

        Friend Function HtmlIndentSize() As Integer
            Return RowCount
        End Function

        Friend Function AspxIndentSize() As Integer
            Return RowCount
        End Function

        Friend Function XmlIndentSize() As Integer
            Return LineCount
        End Function

        Friend Function XamlIndentSize() As Integer
            Return LineCount
        End Function

        Friend Function GetCppIndent() As Integer
            Return IndentWidth
        End Function

        Friend Function JScriptIndentSize() As Integer
            Return SelectionStart
        End Function

        Friend Function SqlIndentSize() As Integer
            Return ColumnOffset
        End Function

        ' Plain text, designer and resource files.
        Friend Function GetGeneralIndent() As Integer
            Return StartColumn
        End Function

        Friend Function GetBaseIndent() As Integer
            Return StartColumn
        End Function

        Friend Function GetClassIndent() As Integer
            Return StartColumn
        End Function

        Friend Function GetFormIndent() As Integer
            Return StartColumn
        End Function

        Friend Function GetCSharpIndentStyle() As vsIndentStyle
            Return DefaultIndentStyle
        End Function

        Friend Function GetBasicIndentStyle() As vsIndentStyle
            Return CType(ItemHeight, vsIndentStyle)
        End Function

        Friend Function GetXmlIndentStyle() As vsIndentStyle
            Return CType(_defaultSettings.Style, vsIndentStyle)
        End Function

        Friend Function GetCppIndentStyle() As vsIndentStyle
            Return CType(_defaultSettings.Rows, vsIndentStyle)
        End Function

        Friend Function GetJScriptIndentStyle() As vsIndentStyle
            Return BlankLineIndentStyle
        End Function
#End Region

    End Class
End Namespace

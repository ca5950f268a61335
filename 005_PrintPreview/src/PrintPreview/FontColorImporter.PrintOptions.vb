Imports System.Drawing.Printing

Namespace PrintPreview
    Partial Friend NotInheritable Class FontColorImporter

        Private ReadOnly _printOptions As New PrintOptionSet
        Private ReadOnly _previewSettings As New PreviewWindowState

        ''' <summary>
        ''' The print options the renderers read under several names: images in comments, the
        ''' header file, page numbering, progress and comments.
        ''' </summary>
        Friend ReadOnly Property Options() As PrintOptionSet
            Get
                Return _printOptions
            End Get
        End Property

        Friend ReadOnly Property Settings() As PrintOptionSet
            Get
                Return _printOptions
            End Get
        End Property

        Friend ReadOnly Property ImageSettings() As PrintOptionSet
            Get
                Return _printOptions
            End Get
        End Property

        Friend ReadOnly Property Router() As PrintOptionSet
            Get
                Return _printOptions
            End Get
        End Property

        Friend ReadOnly Property Preview() As PrintOptionSet
            Get
                Return _printOptions
            End Get
        End Property

        Friend ReadOnly Property PageOptions() As PrintOptionSet
            Get
                Return _printOptions
            End Get
        End Property

        ''' <summary>
        ''' The preview window's place and zoom, saved with the other settings.
        ''' </summary>
        Friend ReadOnly Property PreviewSettings() As PreviewWindowState
            Get
                Return _previewSettings
            End Get
        End Property

        ''' <summary>
        ''' The fonts a print document is made with.
        ''' </summary>
        Friend ReadOnly Property ApplicationObject() As S1PrintPreviewControl.clsFonts
            Get
                Return _fonts
            End Get
        End Property

        ''' <summary>
        ''' The style of each element kind, indexed by ColorItemKind.
        ''' </summary>
        Friend ReadOnly Property ColorItems() As CodeExtractor.FontEntry2()
            Get
                Return FontEntries
            End Get
        End Property

        ''' <summary>
        ''' The printer the settings name.
        ''' </summary>
        Friend ReadOnly Property PrinterSettings() As PrinterSettings
            Get
                Dim printer As New PrinterSettings()
                If Not String.IsNullOrEmpty([Date].Name) Then
                    printer.PrinterName = [Date].Name
                End If
                Return printer
            End Get
        End Property

        ' The tab sizes of the editor's languages, as WrapText reads them for each language.
        Friend Function GetLineWidth() As Integer
            Return SelectionStart
        End Function

        Friend Function GetWrapWidth() As Integer
            Return SelectionStart
        End Function

        Friend Function GetAlternateLineWidth() As Integer
            Return CaretColumn
        End Function

        Friend Function GetIndentSize() As Integer
            Return ColorIndex
        End Function

        Friend Function GetTabSize() As Integer
            Return FirstIndex
        End Function

        Friend Function GetMaxLineLength() As Integer
            Return FirstIndex
        End Function

        Friend Function TabSize() As Integer
            Return ScrollPosition
        End Function

        Friend Function LineBreakCount() As Integer
            Return ScrollPosition
        End Function

        Friend Function GetTextTabSize() As Integer
            Return EndLine
        End Function

        Friend Function GetCodeTabSize() As Integer
            Return EndLine
        End Function

        Friend Function GetDefaultIndent() As Integer
            Return EndLine
        End Function

        ''' <summary>
        ''' Saves every setting to the settings file.
        ''' </summary>
        Friend Sub SaveSettings()
            WriteSettings()
        End Sub

        Friend Sub SaveConfiguration()
            WriteSettings()
        End Sub

        ''' <summary>
        ''' Lets go of the fonts and font entries when the add-in disconnects.
        ''' </summary>
        Friend Sub Release()
            _fonts.Clear()
            FontEntries = Nothing
        End Sub

        Friend NotInheritable Class PrintOptionSet
            Friend ImageFolder As String = ""
            Friend ImageAlign As CodeExtractor.ValueKind
            Friend FileName As String = ""
            Friend HeaderFile As String = ""
            Friend PrintHeader As Boolean
            Friend NewPageAfterHeader As Boolean
            Friend ColorKeywords As Boolean = True
            Friend IgnoreDirectives As Boolean
            Friend ViewMode As CodeExtractor.ResourceMarker
            Friend ZoomPercent As Integer = 100
            Friend FirstPageNumber As Decimal = 1D
            Friend ContinuePageNumbers As Boolean
            Friend ShowProgress As Boolean = True
            Friend Mode As CodeExtractor.PreviewMode
            Friend PrintComments As Boolean = True

            Friend Property Folder() As String
                Get
                    Return ImageFolder
                End Get
                Set(ByVal value As String)
                    ImageFolder = value
                End Set
            End Property

            Friend Property Alignment() As CodeExtractor.ValueKind
                Get
                    Return ImageAlign
                End Get
                Set(ByVal value As CodeExtractor.ValueKind)
                    ImageAlign = value
                End Set
            End Property

            Friend Property ImageAlignment() As CodeExtractor.ValueKind
                Get
                    Return ImageAlign
                End Get
                Set(ByVal value As CodeExtractor.ValueKind)
                    ImageAlign = value
                End Set
            End Property

            Friend Property IsActive() As Boolean
                Get
                    Return PrintComments
                End Get
                Set(ByVal value As Boolean)
                    PrintComments = value
                End Set
            End Property
        End Class

        Friend NotInheritable Class PreviewWindowState
            ' Left, top, height and width joined by "::".
            Friend WindowBounds As String = ""
            Friend ZoomMode As C1.Win.C1Preview.ZoomModeEnum = C1.Win.C1Preview.ZoomModeEnum.PageWidth
            Friend ZoomFactor As Double = 1
        End Class

    End Class
End Namespace

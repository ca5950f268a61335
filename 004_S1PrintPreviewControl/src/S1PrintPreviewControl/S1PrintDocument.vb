' Builds a printable document on C1PrintDocument: the constructors set Letter paper, four equal
' margins, headers and footers on the first page and the tag delimiters, and LoadStyles turns a
' clsFonts set into child styles of the document's root style. Those styles are kept in mcolStyles
' under each font's key, and getStyle and Styles fetch them back by the name of an enSTYLES
' member, so the font keys must match those names. The margin, paper, orientation and color
' properties read and write the current page layout's settings. The printer and paper-size lists
' are built anew from System.Drawing.Printing on every call.
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports C1.C1Preview
Imports App.Rendering

Namespace S1PrintPreviewControl

''' <summary>
''' Extends the C1PrintDocument class with margin, paper, printer and color
''' properties and with the set of text styles used for printing.
''' </summary>
Public Class S1PrintDocument
    Inherits C1.C1Preview.C1PrintDocument

    ''' <summary>
    ''' Backing field for Reserved; no other member here reads or writes it.
    ''' </summary>
    Private mbReserved As Boolean

    ''' <summary>
    ''' Styles built by LoadStyles, keyed by the font key string. getStyle indexes this with an
    ''' enSTYLES member name, so an entry is found only when the strings match, e.g. key
    ''' "TOKEN_COMMENT" for enSTYLES.TOKEN_COMMENT. It stays empty after the parameterless
    ''' constructor.
    ''' </summary>
    Friend mcolStyles As New Collection

    ''' <summary>
    ''' getStyle selects a style by the member's name and not by its number, so renaming a member
    ''' changes which font key it needs.
    ''' </summary>
    Public Enum enSTYLES
        TOKEN_C_C___USER_KEYWORDS = 23
        TOKEN_COLLAPSIBLE_TEXT = 29
        TOKEN_COMMENT = 31
        TOKEN_CSS_COMMENT = 36
        TOKEN_CSS_KEYWORD = 37
        TOKEN_CSS_PROPERTY_NAME = 38
        TOKEN_CSS_PROPERTY_VALUE = 39
        TOKEN_CSS_SELECTOR = 40
        TOKEN_CSS_STRING_VALUE = 41
        TOKEN_HTML_ATTRIBUTE = 58
        TOKEN_HTML_ATTRIBUTE_VALUE = 59
        TOKEN_HTML_COMMENT = 60
        TOKEN_HTML_ELEMENT_NAME = 61
        TOKEN_HTML_ENTITY = 62
        TOKEN_HTML_OPERATOR = 63
        TOKEN_HTML_SERVER_SIDE_SCRIPT = 64
        TOKEN_HTML_TAG_DELIMITER = 65
        TOKEN_IDENTIFIER = 66
        TOKEN_KEYWORD = 67
        TOKEN_LINE_NUMBER = 5
        TOKEN_LITERAL = 68
        TOKEN_NUMBER = 73
        TOKEN_OPERATOR = 74
        TOKEN_OUTLINES = 200
        TOKEN_PAGE_HEADER = 201
        TOKEN_PLAIN_TEXT = 1
        TOKEN_PREPROCESSOR_KEYWORD = 78
        TOKEN_PROJECT_INFORMATION = 202
        TOKEN_READ_ONLY_REGION = 79
        TOKEN_SCRIPT_COMMENT = 91
        TOKEN_SCRIPT_FUNCTION_BLOCK_START = 92
        TOKEN_SCRIPT_IDENTIFIER = 93
        TOKEN_SCRIPT_KEYWORD = 94
        TOKEN_SCRIPT_NUMBER = 95
        TOKEN_SCRIPT_OPERATOR = 96
        TOKEN_SCRIPT_STRING = 97
        TOKEN_SMART_TAG = 98
        TOKEN_SQL_DML_MARKER = 99
        TOKEN_SQL_OPERATOR = 100
        TOKEN_SQL_STORED_PROCEDURE = 101
        TOKEN_SQL_STRING = 102
        TOKEN_SQL_SYSTEM_FUNCTION = 103
        TOKEN_SQL_SYSTEM_TABLE = 104
        TOKEN_SQLCMD_COMMAND = 105
        TOKEN_STRING = 107
        TOKEN_STRING_C____VERBATIM_ = 108
        TOKEN_TABLE_OF_CONTENTS = 203
        TOKEN_TEXT = 114
        TOKEN_USER_TYPES = 131
        TOKEN_USER_TYPES_DELEGATES_ = 132
        TOKEN_USER_TYPES_ENUMS_ = 133
        TOKEN_USER_TYPES_INTERFACES_ = 134
        TOKEN_USER_TYPES_TYPE_PARAMETERS_ = 135
        TOKEN_USER_TYPES_VALUE_TYPES_ = 136
        TOKEN_VB_LINE_SEPARATOR = 138
        TOKEN_VBEXCLUDEDCODECLASSIFICATIONFORMAT = 137
        TOKEN_VBUSERTYPECLASSIFICATIONFORMAT = 139
        TOKEN_VISIBLE_WHITESPACE = 6
        TOKEN_VISUAL_BASIC_READ_ONLY_MARKER = 153
        TOKEN_XAML_ATTRIBUTE = 156
        TOKEN_XAML_ATTRIBUTE_QUOTES = 157
        TOKEN_XAML_ATTRIBUTE_VALUE = 158
        TOKEN_XAML_CDATA_SECTION = 159
        TOKEN_XAML_COMMENT = 160
        TOKEN_XAML_DELIMITER = 161
        TOKEN_XAML_KEYWORD = 162
        TOKEN_XAML_MARKUP_EXTENSION_CLASS = 163
        TOKEN_XAML_MARKUP_EXTENSION_PARAMETER_NAME = 164
        TOKEN_XAML_MARKUP_EXTENSION_PARAMETER_VALUE = 165
        TOKEN_XAML_NAME = 166
        TOKEN_XAML_PROCESSING_INSTRUCTION = 167
        TOKEN_XAML_TEXT = 168
        TOKEN_XML_ATTRIBUTE = 169
        TOKEN_XML_ATTRIBUTE_QUOTES = 170
        TOKEN_XML_ATTRIBUTE_VALUE = 171
        TOKEN_XML_CDATA_SECTION = 172
        TOKEN_XML_COMMENT = 173
        TOKEN_XML_DELIMITER = 174
        TOKEN_XML_DOC_ATTRIBUTE = 175
        TOKEN_XML_DOC_COMMENT = 176
        TOKEN_XML_DOC_TAG = 177
        TOKEN_XML_KEYWORD = 178
        TOKEN_XML_NAME = 179
        TOKEN_XML_PROCESSING_INSTRUCTION = 180
        TOKEN_XML_TEXT = 181
        TOKEN_XMLATTRIBUTENAMECLASSIFICATIONFORMAT = 141
        TOKEN_XMLATTRIBUTEQUOTESCLASSIFICATIONFORMAT = 142
        TOKEN_XMLATTRIBUTEVALUECLASSIFICATIONFORMAT = 143
        TOKEN_XMLCDATASECTIONCLASSIFICATIONFORMAT = 144
        TOKEN_XMLCOMMENTCLASSIFICATIONFORMAT = 146
        TOKEN_XMLDELIMITERCLASSIFICATIONFORMAT = 147
        TOKEN_XMLDOCATTRIBUTECLASSIFICATIONFORMAT = 140
        TOKEN_XMLDOCTAGCLASSIFICATIONFORMAT = 148
        TOKEN_XMLEMBEDDEDEXPRESSIONCLASSIFICATIONFORMAT = 149
        TOKEN_XMLNAMECLASSIFICATIONFORMAT = 150
        TOKEN_XMLPROCESSINGINSTRUCTIONCLASSIFICATIONFORMAT = 151
        TOKEN_XMLTEXTCLASSIFICATIONFORMAT = 152
        TOKEN_XSLT_KEYWORD = 182
        TOKEN_MAIN_HEADER = 190
        TOKEN_SUB_HEADER = 191
        TOKEN_COLUMN_HEADER = 192
        Code = 300
        Comment = 301
        Heading = 302
        Identifier = 303
        Keyword = 304
        Number = 305
        OperatorText = 306
        Preprocessor = 307
        StringLiteral = 308
        TypeName = 309
        HEADER_FOOTER = 310
        IndexTitle = 311
        Stl_GRID_LABEL = 312
        enStyleData = 313
        enStyleTOCLevel1 = 314
        p_Tagname = 315

    End Enum

    ''' <summary>
    ''' Holds a debug switch and two strings; it has no behaviour of its own.
    ''' </summary>
    Friend NotInheritable Class SwitchSettings
        Friend DebugSwitch As System.Diagnostics.BooleanSwitch
        Friend Title As String
        Friend Caption As String

        Friend Sub New()
        End Sub
    End Class

    ''' <summary>
    ''' Only holds references to a setup dialog, preview control, exporter, multi-document and
    ''' border pen; it creates and disposes none of them.
    ''' </summary>
    Friend NotInheritable Class PreviewControls
        Friend SetupDialog As System.Windows.Forms.PageSetupDialog
        Friend PreviewControl As C1.Win.C1Preview.C1PrintPreviewControl
        Friend Exporter As C1.C1Preview.Export.C1dxExporter
        Friend Document As S1MultiDocument
        Friend BorderPen As System.Drawing.Pen

        Friend Sub New()
        End Sub
    End Class

    ''' <summary>
    ''' Sets up the page without loading styles, so mcolStyles stays empty and getStyle returns
    ''' Nothing until LoadStyles is called.
    ''' </summary>
    Public Sub New()
        Dim objPageSettings As C1PageSettings = Me.PageLayouts.Default.PageSettings

        clsFont.ConfigurePageSettings(objPageSettings, True, 127S, 67)
        clsFont.ConfigurePageSettings(objPageSettings, False, 323S, 382)
        objPageSettings.PaperKind = System.Drawing.Printing.PaperKind.Letter
        ' All four margins get the same Unit of 2 in one unit type, so the left and right margins
        ' are equal, as are the top and bottom.
        objPageSettings.LeftMargin = New C1.C1Preview.Unit(2, CType(10, UnitTypeEnum))
        objPageSettings.TopMargin = New C1.C1Preview.Unit(2, CType(10, UnitTypeEnum))
        objPageSettings.RightMargin = New C1.C1Preview.Unit(2, CType(10, UnitTypeEnum))
        objPageSettings.BottomMargin = New C1.C1Preview.Unit(2, CType(10, UnitTypeEnum))
        clsFont.ConfigurePageSettings(objPageSettings, True, 947S, 909)
        objPageSettings = Nothing

        Me.AllowNonReflowableDocs = True
        ' Without these flags the first page would be printed without its header and footer.
        Me.PageLayouts.PrintFooterOnFirstPage = True
        Me.PageLayouts.PrintHeaderOnFirstPage = True
        Me.TagOpenParen = S1RenderArea.DecodeString(1481736362, 8L, 4)
        Me.TagCloseParen = S1RenderArea.DecodeString(1481736355, 11L, 4)
        Me.ResolvedUnit = CType(7, UnitTypeEnum)
        Me.DefaultUnit = CType(7, UnitTypeEnum)
        ' Both are shared properties of C1PrintDocument, so setting them here affects every
        ' document in the process, not only this one.
        C1PrintDocument.UsePrinterForDefaultPageSettings = True
        C1PrintDocument.MeasurementDevice = CType(0, MeasurementDeviceEnum)
    End Sub

    ''' <summary>
    ''' Applies the same page setup as the parameterless constructor and then fills the style table
    ''' from Fonts, so getStyle works right after construction.
    ''' </summary>
    Public Sub New(ByVal Fonts As clsFonts)
        Dim objPageSettings As C1PageSettings = Me.PageLayouts.Default.PageSettings

        clsFont.ConfigurePageSettings(objPageSettings, True, 31S, 35)
        clsFont.ConfigurePageSettings(objPageSettings, False, 180S, 137)
        objPageSettings.PaperKind = System.Drawing.Printing.PaperKind.Letter
        objPageSettings.LeftMargin = New C1.C1Preview.Unit(2, CType(10, UnitTypeEnum))
        objPageSettings.TopMargin = New C1.C1Preview.Unit(2, CType(10, UnitTypeEnum))
        objPageSettings.RightMargin = New C1.C1Preview.Unit(2, CType(10, UnitTypeEnum))
        objPageSettings.BottomMargin = New C1.C1Preview.Unit(2, CType(10, UnitTypeEnum))
        clsFont.ConfigurePageSettings(objPageSettings, True, 203S, 245)
        objPageSettings = Nothing

        Me.AllowNonReflowableDocs = True
        Me.PageLayouts.PrintFooterOnFirstPage = True
        Me.PageLayouts.PrintHeaderOnFirstPage = True
        Me.TagOpenParen = S1RenderArea.DecodeString(1481736360, 12L, 6)
        Me.TagCloseParen = S1RenderArea.DecodeString(1481736359, 8L, 0)
        Me.ResolvedUnit = CType(7, UnitTypeEnum)
        Me.DefaultUnit = CType(7, UnitTypeEnum)
        C1PrintDocument.UsePrinterForDefaultPageSettings = True
        C1PrintDocument.MeasurementDevice = CType(0, MeasurementDeviceEnum)

        ' LoadStyles clears any existing styles first, so calling it again later replaces the
        ' table instead of appending to it.
        LoadStyles(Fonts)
    End Sub

    ''' <summary>
    ''' Rebuilds the style table. For each key in Fonts it adds one child to the root style, copies
    ''' the face, size and bold, italic and underline flags, and resolves colors through
    ''' TranslateColor. It then stores the style in mcolStyles under the same key. An exception ends
    ''' the loop, so keys not yet reached get no style, and the error goes to ShowError instead of
    ''' being thrown.
    ''' </summary>
    Sub LoadStyles(ByVal Fonts As clsFonts)
        Dim enm As IDictionaryEnumerator
        Dim objFont As clsFont
        Dim objStyle As C1.C1Preview.Style
        Dim objC1Style As C1.C1Preview.Style
        Dim strFuncName As String

        enm = CType(Fonts.Keys().GetEnumerator(), IDictionaryEnumerator)
        strFuncName = S1RenderArea.DecodeString(1481736266, 3L, 7)

        Try
            ' Both lists are cleared together so mcolStyles and Style.Children stay in step.
            ' Without this, a second call would fail in Collection.Add because the key is already
            ' present.
            mcolStyles.Clear()
            Me.Style.Children.Clear()

            Do While enm.MoveNext()
                objFont = CType(Fonts.Item(CStr(enm.Key)), clsFont)
                objStyle = Me.Style.Children.Add()
                objC1Style = objStyle
                objC1Style.FontName = objFont.Name
                objC1Style.FontSize = objFont.Size
                objC1Style.FontItalic = objFont.Italic
                objC1Style.FontBold = objFont.Bold
                objC1Style.FontUnderline = objFont.Underline

                ' Only the literal Transparent is mapped directly; every other background goes
                ' through TranslateColor.
                If objFont.Background = "Transparent" Then
                    objC1Style.BackColor = System.Drawing.Color.Transparent
                Else
                    objC1Style.BackColor = Me.TranslateColor(CStr(objFont.Background))
                End If

                objC1Style.TextColor = Me.TranslateColor(objFont.Foreground)

                ' Compared by ARGB because Color equality also checks whether a color is named, so
                ' a white from FromOle or FromHtml would not equal Color.White. Any background
                ' that resolves to white prints as transparent.
                If objC1Style.BackColor.ToArgb() = Color.White.ToArgb() Then

                    objC1Style.BackColor = Color.Transparent
                End If

                ' Monochrome output overrides the colors chosen above: every style gets black text
                ' on a transparent background, whatever its font says.
                If (Not Fonts.ColorMode) Then
                    objC1Style.TextColor = Color.Black
                    objC1Style.BackColor = Color.Transparent

                End If

                objC1Style = Nothing

                System.Console.WriteLine(String.Format("{0}: {1}", enm.Key, objStyle.ToString))
                ' Keyed by the font key, the same string getStyle later builds from an enSTYLES
                ' name.
                mcolStyles.Add(objStyle, CStr(enm.Key))

            Loop
        Catch ex As Exception
            ShowError(ex, strFuncName)
        End Try

    End Sub

    ''' <summary>
    ''' Looks up a style by the trimmed name of the enum member, e.g. enSTYLES.Keyword becomes key
    ''' "Keyword". A missing key makes the Collection indexer throw; the error goes to ShowError and
    ''' Nothing is returned, so callers must handle Nothing.
    ''' </summary>
    Public Function getStyle(ByVal StyleId As S1PrintDocument.enSTYLES) As C1.C1Preview.Style
        Dim objStyle As C1.C1Preview.Style
        Dim strFuncName As String = "getStyle"

        objStyle = Nothing

        Try
            ' CStr on an enum gives its number, so the label passed to ShowError ends in e.g. 304
            ' for Keyword, not in the name.
            strFuncName = S1RenderArea.DecodeString(1481738026, 11L, 6) & CStr(StyleId)
            objStyle = CType(mcolStyles(Trim(StyleId.ToString)), Style)
        Catch ex As Exception
            ShowError(ex, strFuncName)
        End Try

        Return objStyle

    End Function

    ''' <summary>
    ''' The same lookup as getStyle.
    ''' </summary>
    Public Function Styles(ByVal StyleId As S1PrintDocument.enSTYLES) As C1.C1Preview.Style
        Return getStyle(StyleId)
    End Function

    ''' <summary>
    ''' Reflects only the page settings' Color flag. LoadStyles reads the ColorMode of its clsFonts
    ''' argument, not this property, so changing this does not rebuild the styles.
    ''' </summary>
    <Description("Returns or sets the color mode on color printers.")> _
    Public Property ColorMode() As Boolean
        Get
            Return Me.PageLayout.PageSettings.Color
        End Get
        Set(ByVal Value As Boolean)
            Me.PageLayout.PageSettings.Color = Value
        End Set
    End Property

    ''' <summary>
    ''' get/set the landscape setting
    ''' </summary>
    <Description("Returns or sets the paper orientation."), _
    Browsable(False), _
    DefaultValue(False)> _
    Public Property Landscape() As Boolean
        Get
            ' Reads and writes PageLayout, whereas the constructors configure PageLayouts.Default.
            Return Me.PageLayout.PageSettings.Landscape
        End Get
        Set(ByVal Value As Boolean)
            Me.PageLayout.PageSettings.Landscape = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns or sets the Bottom margin, in twips.
    ''' </summary>
    <Description("Returns or sets the Bottom margin, in twips.")> _
    Public Property MarginBottom() As C1.C1Preview.Unit
        Get
            ' Returns the Unit as stored, in whatever unit type it was created with; nothing here
            ' converts it.
            Return Me.PageLayout.PageSettings.BottomMargin
        End Get
        Set(ByVal Value As C1.C1Preview.Unit)
            Me.PageLayout.PageSettings.BottomMargin = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns or sets the left margin, in twips.
    ''' </summary>
    <Description("Returns or sets the left margin, in twips.")> _
    Public Property MarginLeft() As C1.C1Preview.Unit
        Get
            Return Me.PageLayout.PageSettings.LeftMargin
        End Get
        Set(ByVal Value As C1.C1Preview.Unit)
            Me.PageLayout.PageSettings.LeftMargin = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns or sets the right margin, in twips.
    ''' </summary>
    <Description("Returns or sets the right margin, in twips.")> _
    Public Property MarginRight() As C1.C1Preview.Unit
        Get
            Return Me.PageLayout.PageSettings.RightMargin
        End Get
        Set(ByVal Value As C1.C1Preview.Unit)
            Me.PageLayout.PageSettings.RightMargin = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns or sets the Top margin, in twips.
    ''' </summary>
    <Description("Returns or sets the Top margin, in twips.")> _
    Public Property MarginTop() As C1.C1Preview.Unit
        Get
            Return Me.PageLayout.PageSettings.TopMargin
        End Get
        Set(ByVal Value As C1.C1Preview.Unit)
            Me.PageLayout.PageSettings.TopMargin = Value
        End Set

    End Property

    ''' <summary>
    ''' Returns whether a given page size is available on the current printer.
    ''' </summary>
    <Description("Returns whether a given page size is available on the current printer.")> _
    Public Property PaperKind() As System.Drawing.Printing.PaperKind
        Get
            ' Stores the kind as given; nothing here checks it against the list that PaperSizes
            ' returns.
            Return Me.PageLayout.PageSettings.PaperKind
        End Get
        Set(ByVal Value As System.Drawing.Printing.PaperKind)
            Me.PageLayout.PageSettings.PaperKind = Value
        End Set
    End Property

    ''' <summary>
    ''' Get the list of installed printers.
    ''' </summary>
    <Description("Get the list of installed printers.")> _
    Function InstalledPrinters() As Collection
        ' Each printer name is both the item and its key, so callers can test membership with
        ' Contains(name). The list is rebuilt on every call and has the same content as Printers.
        Dim colPrinters As New Collection
        Dim strKey As String
        Dim I As Integer

        For I = 0 To System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count - 1
            strKey = System.Drawing.Printing.PrinterSettings.InstalledPrinters(I)
            colPrinters.Add(strKey, strKey)
        Next

        Return colPrinters
    End Function


    ''' <summary>
    ''' Get the list of papersizes supported by the installed current printer.
    ''' </summary>
    <Description("Get the list of papersizes supported by the installed current printer.")> _
    Function PaperSizes(ByVal PrinterName As String) As Collection
        Dim colPapers As New Collection
        Dim objPaper As System.Drawing.Printing.PaperSize
        Dim objD As New System.Drawing.Printing.PrintDocument
        Dim objS As New System.Drawing.Printing.PrinterSettings

        ' Because IsValid is checked after the name is set, an unknown printer name yields an
        ' empty collection instead of an error.
        objS.PrinterName = PrinterName

        If objS.IsValid = True Then
            For Each objPaper In objS.PaperSizes
                ' Skips sizes whose Kind is not a defined PaperKind member and keeps only the
                ' first size for each RawKind, keyed by RawKind as text, e.g. "1" for Letter.
                If [Enum].IsDefined(objPaper.Kind.GetType, objPaper.Kind) Then
                    If Not colPapers.Contains(objPaper.RawKind.ToString) Then


                        colPapers.Add(objPaper, objPaper.RawKind.ToString)
                    End If
                End If
            Next
        End If

        objD.Dispose()
        objS = Nothing

        Return colPapers
    End Function

    ''' <summary>
    ''' Tries three forms in order. A number is read as an OLE color in BGR order, so "255" gives
    ''' red; text that passes IsAlpha is taken as a known color name; and text with the prefix
    ''' tested below is parsed as HTML. Anything else falls back to WhiteSmoke instead of failing.
    ''' </summary>
    Public Function TranslateColor(ByVal Value As String) As Color
        Dim strValue As String

        strValue = Trim(Value)

        If IsNumeric(Value) Then
            TranslateColor = ColorTranslator.FromOle(CInt(strValue))
        ElseIf IsAlpha(Value) Then
            TranslateColor = Color.FromName(strValue)
        ElseIf Value.StartsWith(S1RenderArea.DecodeString(1481738042, 0L, 4)) Then
            TranslateColor = ColorTranslator.FromHtml(strValue)
        Else
            TranslateColor = Color.WhiteSmoke
        End If
    End Function

    ''' <summary>
    ''' Returns true if c1Printer is ready for use.
    ''' </summary>
    ''' <value>True or false.</value>
    ''' <returns>True/False</returns>
    ''' <remarks>If False, we can't proceed printing.</remarks>
    <Description("Returns true if c1Printer is ready for use.")> _
    Public ReadOnly Property Ready() As Boolean
        Get
            ' True only when Busy equals Ready; every other busy state gives False.
            Return Me.Busy = C1.C1Preview.BusyStateEnum.Ready
        End Get
    End Property

    Public Property Reserved() As Boolean
        Get
            Return mbReserved
        End Get
        Set(ByVal Value As Boolean)
            mbReserved = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds the values of roLineNumber, kept in its Target, and Printer, kept in its Caption;
    ''' those two properties store nothing else.
    ''' </summary>
    Dim _printProperties As New AppHelpers.RenderItem()

    Public Property roLineNumber() As C1.C1Preview.RenderObject
        Get
            Return _printProperties.Target

        End Get
        Set(ByVal Value As C1.C1Preview.RenderObject)
            _printProperties.Target = Value
        End Set
    End Property


    ''' <summary>
    ''' Dynamically assign the name of the printer.
    ''' </summary>
    ''' <value>String.</value>
    ''' <returns>String.</returns>
    <Description("Get/set the name of the current printer.")> _
    Property Printer() As String
        Get
            ' The name is kept only in the helper's Caption; nothing in this class passes it on to
            ' the page or printer settings.
            Return _printProperties.Caption
        End Get
        Set(ByVal Value As String)
            _printProperties.Caption = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns a list of installed printers.
    ''' </summary>
    ''' <returns>Collection</returns>
    <Description("Returns a list of installed printers.")> _
    Public ReadOnly Property Printers() As Collection
        Get
            ' Same list as InstalledPrinters, with each name as both item and key, rebuilt on
            ' every read.
            Dim strKey As String
            Dim colPrinters As New Collection

            Dim I As Integer
            For I = 0 To System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count - 1
                strKey = System.Drawing.Printing.PrinterSettings.InstalledPrinters(I)
                colPrinters.Add(strKey, strKey)
            Next

            Return colPrinters
        End Get
    End Property

    <Description("Returns or sets the color used to print text.")> _
    Public Property TextColor() As System.Drawing.Color
        Get
            ' Text color of the document's root Style, the parent that LoadStyles adds its
            ' children to; each child gets its own TextColor there.
            Return Me.Style.TextColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            Me.Style.TextColor = Value
        End Set
    End Property

    Public Sub AddImage(ByVal key As String, ByVal filename As String)
        ' The image is added only when the document dictionary has no entry with that name. If the
        ' key already exists, the first image stays and the file is not read. Image.FromFile keeps
        ' the file open for as long as the image lives.
        If Me.Dictionary.IndexByName(key) < 0 Then
            Me.Dictionary.Add(New C1.C1Preview.DictionaryImage(key, System.Drawing.Image.FromFile(filename)))
        End If
    End Sub

    Public Sub AddImage(ByVal key As String, ByVal image As System.Drawing.Image)
        ' Same first-wins rule for an image already in memory: an image passed with an existing
        ' key is not stored.
        If Me.Dictionary.IndexByName(key) < 0 Then
            Me.Dictionary.Add(New C1.C1Preview.DictionaryImage(key, image))
        End If
    End Sub

End Class
End Namespace

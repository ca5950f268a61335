' Holds the shared records, enums, module-wide state and text helpers that the print and preview
' code uses for EnvDTE projects, items and code elements. Many structures and enums give one field
' or value several names, so a write through one alias changes every other alias of it. Module
' fields such as Provider, State, ActiveProject, ActiveItem, ActiveSolution and ProjectKindName
' are read on each call by the header, footer, tab and item-kind helpers, so they must be set
' before those helpers run. Field initializers run once, when the module is first touched. Option
' Compare Text makes this file's string =, <>, Select Case and Like ignore case.
Option Compare Text

Namespace PrintPreview

    Partial Friend Module CodeExtractor

        ''' <summary>
        ''' Plain settings record with no checks on TabSize or FontSize. Language and OutputLanguage
        ''' are separate fields of the same KeyBeta type, so setting one leaves the other as it was.
        ''' </summary>
        Friend Structure PrintOptions
            Friend PrintLineNumbers As Boolean
            Friend PrintHeader As Boolean
            Friend Language As TokenParser.KeyBeta
            Friend PrintFooter As Boolean
            Friend UseColors As Boolean
            Friend WrapLines As Boolean
            Friend PrintOutline As Boolean
            Friend TabSize As Integer
            Friend UseEditorFont As Boolean
            Friend PrintBorder As Boolean
            Friend BackColor As System.Drawing.Color
            Friend ForeColor As System.Drawing.Color
            Friend OutputLanguage As TokenParser.KeyBeta
            Friend FontSize As Integer
        End Structure

        ''' <summary>
        ''' Both members are structures, so assigning a RenderState copies its bounds and colour
        ''' bytes. Changing Bounds on the copy leaves the original untouched.
        ''' </summary>
        Friend Structure RenderState
            Public Bounds As PageBounds
            Public Components As ColorComponents
        End Structure

        ''' <summary>
        ''' The edges and margins are Long, while Width and Height are Integer. Nothing here ties
        ''' Right to Left plus Width, or Bottom to Top plus Height. Each value is stored on its own,
        ''' so whoever fills the record must keep them consistent.
        ''' </summary>
        Friend Structure PageBounds
            Public Left As Long
            Public Top As Long
            Public Right As Long
            Public Width As Integer
            Public Height As Integer
            Public Bottom As Long
            Public MarginLeft As Long
            Public MarginTop As Long
            Public MarginRight As Long
            Public MarginBottom As Long
            Public Gutter As Long
        End Structure

        ''' <summary>
        ''' Size is kept as text rather than a number, so a caller that needs a point size has to
        ''' parse it. IsDefault is an independent flag beside it.
        ''' </summary>
        Friend Structure FontEntry
            Friend Name As String
            Friend Style As String
            Friend Size As String
            Friend IsDefault As Boolean
            Friend Font As S1PrintPreviewControl.clsFont
        End Structure

        ''' <summary>
        ''' Every field except Element and Kind is plain data copied in by whoever builds the
        ''' record. ParentKey picks its cast from the Kind field, not from Element.Kind, so Kind
        ''' must agree with the element's real kind.
        ''' </summary>
        Friend Structure CodeMember
            Public StartLine As Integer
            Public EndLine As Integer
            Public Element As EnvDTE.CodeElement
            Public Level As Integer
            Public Kind As EnvDTE.vsCMElement
            Public Name As String
            Public FullName As String
            Public Signature As String
            Public Comment As String
            Public Index As Integer
            Public ProjectName As String
            Public FileName As String
            Public HeaderStartLine As Integer
            Public DefinitionEndLine As Integer
            Public Prefix As String
            Public Suffix As String

            ''' <summary>
            ''' The start line of the element that holds this one, which is the key its entry has in
            ''' the member index; -1 when the element has no code element above it.
            ''' </summary>
            Friend ReadOnly Property ParentKey() As Integer
                Get
                    Try
                        ' A function's parent is reached through CodeFunction.Parent. For every
                        ' other kind, the parent is the owner of the collection the element sits
                        ' in. If Kind says function but Element is not a CodeFunction, or the
                        ' parent is not a code element, the cast throws and the Catch returns -1.
                        ' EnvDTE line numbers start at 1, so -1 never clashes with a real key. The
                        ' code model is queried on every read; nothing is cached.
                        If Kind = EnvDTE.vsCMElement.vsCMElementFunction Then
                            Return CType(CType(Element, EnvDTE.CodeFunction).Parent, EnvDTE.CodeElement).StartPoint.Line
                        End If
                        Return CType(Element.Collection.Parent, EnvDTE.CodeElement).StartPoint.Line
                    Catch ex As Exception
                        Return -1
                    End Try
                End Get
            End Property
        End Structure

        ''' <summary>
        ''' One tokenizer item: a kind, a text and two flags. Every property and Get/Set method
        ''' below reads or writes one of these four fields, so the names overlap. For example,
        ''' setting IsLineStart to True also makes NewLine, ContinuesComment, IsEnabled and GetFlag
        ''' return True. SetMarked(False) clears IsChecked, IsLineEnd, LineStart and InComment
        ''' together.
        ''' </summary>
        Friend Structure CodeElement2
            Public KindValue As CodeItemKind
            Public CheckedValue As Boolean
            Public EnabledValue As Boolean
            Public NameValue As String

            ''' <summary>
            ''' Arguments arrive as kind, name, enabled, checked. The enabled argument lands in
            ''' EnabledValue and the checked one in CheckedValue, whatever order the assignments
            ''' below are written in.
            ''' </summary>
            Friend Sub New(ByVal kind As CodeItemKind, ByVal name As String, ByVal enabled As Boolean, ByVal checked As Boolean)
                KindValue = kind
                NameValue = name
                CheckedValue = checked
                EnabledValue = enabled
            End Sub

            Friend Property Kind() As CodeItemKind
                Get
                    Return KindValue
                End Get
                Set(ByVal value As CodeItemKind)
                    KindValue = value
                End Set
            End Property

            Friend Property Name() As String
                Get
                    Return NameValue
                End Get
                Set(ByVal value As String)
                    NameValue = value
                End Set
            End Property

            Friend Property IsChecked() As Boolean
                Get
                    Return CheckedValue
                End Get
                Set(ByVal value As Boolean)
                    CheckedValue = value
                End Set
            End Property

            Friend Property IsEnabled() As Boolean
                Get
                    Return EnabledValue
                End Get
                Set(ByVal value As Boolean)
                    EnabledValue = value
                End Set
            End Property

            ' The renderers read the item's text and its two flags under these names: the first
            ' flag is the one given as enabled, the second the one given as checked.
            Friend Property Text() As String
                Get
                    Return NameValue
                End Get
                Set(ByVal value As String)
                    NameValue = value
                End Set
            End Property

            Friend Property IsLineStart() As Boolean
                Get
                    Return EnabledValue
                End Get
                Set(ByVal value As Boolean)
                    EnabledValue = value
                End Set
            End Property

            Friend Property NewLine() As Boolean
                Get
                    Return EnabledValue
                End Get
                Set(ByVal value As Boolean)
                    EnabledValue = value
                End Set
            End Property

            Friend Property ContinuesComment() As Boolean
                Get
                    Return EnabledValue
                End Get
                Set(ByVal value As Boolean)
                    EnabledValue = value
                End Set
            End Property

            Friend Property IsLineEnd() As Boolean
                Get
                    Return CheckedValue
                End Get
                Set(ByVal value As Boolean)
                    CheckedValue = value
                End Set
            End Property

            Friend Property LineStart() As Boolean
                Get
                    Return CheckedValue
                End Get
                Set(ByVal value As Boolean)
                    CheckedValue = value
                End Set
            End Property

            Friend Property InComment() As Boolean
                Get
                    Return CheckedValue
                End Get
                Set(ByVal value As Boolean)
                    CheckedValue = value
                End Set
            End Property

            ''' <summary>
            ''' These methods duplicate the properties: GetText and SetText equal Text, GetKind and
            ''' SetKind equal Kind, GetFlag and SetFlag equal IsEnabled, and IsMarked and SetMarked
            ''' equal IsChecked.
            ''' </summary>
            Friend Function GetText() As String
                Return NameValue
            End Function

            Friend Sub SetText(ByVal value As String)
                NameValue = value
            End Sub

            Friend Function GetKind() As CodeItemKind
                Return KindValue
            End Function

            Friend Sub SetKind(ByVal value As CodeItemKind)
                KindValue = value
            End Sub

            Friend Function GetFlag() As Boolean
                Return EnabledValue
            End Function

            Friend Sub SetFlag(ByVal value As Boolean)
                EnabledValue = value
            End Sub

            Friend Function IsMarked() As Boolean
                Return CheckedValue
            End Function

            Friend Sub SetMarked(ByVal value As Boolean)
                CheckedValue = value
            End Sub
        End Structure

        ''' <summary>
        ''' A tree node's payload. Each property below is a second name for one field: Key for
        ''' Signature, objName and Caption for Name, Target and DTEObject for Value, enableDetail
        ''' for IsSelected, m_c1Object for Anchor, m_selfAdded for IsPrinted, and Prefix for
        ''' displayPrefix. Tag is a separate field that none of them reaches, so a value stored
        ''' through Target does not appear in Tag.
        ''' </summary>
        Friend Structure NodeTag
            Public Name As String
            Public Tag As Object
            Public Kind As EnvDTE.vsCMElement
            Public FullName As String
            Public FileName As String
            Public Signature As String
            Public IsSelected As Boolean
            Public Level As Integer
            Public IsPrinted As Boolean
            Public Anchor As C1.C1Preview.C1Anchor
            Public KindName As String
            Public Value As Object
            Public strParameters As String
            Public addByProject As Integer
            Public displayPrefix As String

            ' The key a node is found by: the element's signature, the item's display name or the
            ' project's unique name.
            Friend Property Key() As String
                Get
                    Return Signature
                End Get
                Set(ByVal value As String)
                    Signature = value
                End Set
            End Property

            ' The readers of the tree name the same fields in their own way.
            Friend Property objName() As String
                Get
                    Return Name
                End Get
                Set(ByVal value As String)
                    Name = value
                End Set
            End Property

            Friend Property Caption() As String
                Get
                    Return Name
                End Get
                Set(ByVal value As String)
                    Name = value
                End Set
            End Property

            Friend Property Target() As Object
                Get
                    Return Value
                End Get
                Set(ByVal value As Object)
                    Value = value
                End Set
            End Property

            Friend Property DTEObject() As Object
                Get
                    Return Value
                End Get
                Set(ByVal value As Object)
                    Value = value
                End Set
            End Property

            Friend Property enableDetail() As Boolean
                Get
                    Return IsSelected
                End Get
                Set(ByVal value As Boolean)
                    IsSelected = value
                End Set
            End Property

            Friend Property m_c1Object() As C1.C1Preview.C1Anchor
                Get
                    Return Anchor
                End Get
                Set(ByVal value As C1.C1Preview.C1Anchor)
                    Anchor = value
                End Set
            End Property

            Friend Property m_selfAdded() As Boolean
                Get
                    Return IsPrinted
                End Get
                Set(ByVal value As Boolean)
                    IsPrinted = value
                End Set
            End Property

            Friend Property Prefix() As String
                Get
                    Return displayPrefix
                End Get
                Set(ByVal value As String)
                    displayPrefix = value
                End Set
            End Property
        End Structure

        ''' <summary>
        ''' Each channel is a Byte, so it holds only 0 to 255. Converting a larger Integer into one
        ''' of these fields throws OverflowException under VB's checked conversions.
        ''' </summary>
        Friend Structure ColorComponents
            Public Red As Byte
            Public Green As Byte
            Public Blue As Byte
            Public Alpha As Byte
        End Structure

        ''' <summary>
        ''' In a new value, Text starts as Nothing, so it must be given a StringBuilder before
        ''' anything is appended through Text or Collected. CollectText, Collected and SkipOutput
        ''' are IsActive, Text and IsDirty under other names.
        ''' </summary>
        Friend Structure PrintViewType
            Public IsActive As Boolean
            Public Language As TokenParser.KeyBeta
            Public State As ExtractorState
            Public Text As System.Text.StringBuilder
            Public IsDirty As Boolean

            Friend Property CollectText() As Boolean
                Get
                    Return IsActive
                End Get
                Set(ByVal value As Boolean)
                    IsActive = value
                End Set
            End Property

            Friend Property Collected() As System.Text.StringBuilder
                Get
                    Return Text
                End Get
                Set(ByVal value As System.Text.StringBuilder)
                    Text = value
                End Set
            End Property

            Friend Property SkipOutput() As Boolean
                Get
                    Return IsDirty
                End Get
                Set(ByVal value As Boolean)
                    IsDirty = value
                End Set
            End Property
        End Structure

        ''' <summary>
        ''' Opacity is a Decimal with no range enforced here. Enabled is independent of both Color
        ''' and Opacity.
        ''' </summary>
        Friend Structure ShadeSetting
            Friend Color As System.Drawing.Color
            Friend Opacity As Decimal
            Friend Enabled As Boolean
        End Structure

        ''' <summary>
        ''' Kind takes ValueKind's alignment values. A new value starts at None (0), which is
        ''' neither left, center nor right.
        ''' </summary>
        Friend Structure PrintEditorType
            Friend Kind As ValueKind
            Friend Value As String
        End Structure

        ''' <summary>
        ''' Enabled and Guide are ordinary fields. The default indexer ignores them and goes
        ''' straight to the module's Provider.
        ''' </summary>
        Friend Structure ColorOption
            Friend Enabled As Boolean
            Friend Guide As ItemKind

            ''' <summary>
            ''' The style of one colour kind, from the settings' font entries.
            ''' </summary>
            Default Friend ReadOnly Property Item(ByVal kind As Integer) As FontEntry2
                Get
                    ' Read at each access from the module-level Provider, so Provider must be
                    ' assigned first, and the result reflects whatever settings Provider holds at
                    ' that moment. The index follows ColorItemKind: 1 function, 2 class, 3
                    ' namespace.
                    Return Provider.FontEntries(kind)
                End Get
            End Property
        End Structure

        Friend Structure TextOption
            Friend Enabled As Boolean
            Friend Text As String
            Friend IsBold As Boolean
        End Structure

        Friend Structure TextValue
            Friend Value As String
        End Structure

        ''' <summary>
        ''' Font, Format and FontInfo all return Detail, and FontStyle and StyleFlag both wrap
        ''' Style. Detail is a structure, so those read-only properties hand back a copy. To change
        ''' a colour, assign entry.Detail.Color on a variable; a change made through Font cannot
        ''' reach the stored value.
        ''' </summary>
        Friend Structure FontEntry2
            Friend Style As FontStyleFlag
            Friend Detail As ItemKind
            Friend Border As FooterInfo.LineInfo
            Friend Shade As ShadeSetting

            ' The colour, weight and size of the style are read back under these names.
            Friend ReadOnly Property Font() As ItemKind
                Get
                    Return Detail
                End Get
            End Property

            Friend ReadOnly Property Format() As ItemKind
                Get
                    Return Detail
                End Get
            End Property

            Friend ReadOnly Property FontInfo() As ItemKind
                Get
                    Return Detail
                End Get
            End Property

            Friend Property FontStyle() As FontStyleFlag
                Get
                    Return Style
                End Get
                Set(ByVal value As FontStyleFlag)
                    Style = value
                End Set
            End Property

            Friend Property StyleFlag() As FontStyleFlag
                Get
                    Return Style
                End Get
                Set(ByVal value As FontStyleFlag)
                    Style = value
                End Set
            End Property
        End Structure

        Friend Structure NamePair
            Friend Key As String
            Friend Value As String
        End Structure

        ''' <summary>
        ''' HeaderBlock and TitleBlock have the same three fields but are different types. The
        ''' report header reads a HeaderBlock and the footer a TitleBlock, so one cannot be assigned
        ''' to the other directly.
        ''' </summary>
        Friend Structure HeaderBlock
            Friend CenterText As String
            Friend LeftText As String
            Friend RightText As String
        End Structure

        ''' <summary>
        ''' Three stored strings under paired names. UserName and Key share Title, LicenseKey and
        ''' Version share Caption, and ActivationCode and Arguments share Description. Writing
        ''' Version therefore replaces the licence key, and writing Key replaces the user name.
        ''' </summary>
        Friend Structure LabelSet
            Friend Title As String
            Friend Caption As String
            Friend Description As String

            ' The stored registration: user name, licence key and activation code, under the names
            ' of the two licence checks.
            Friend Property UserName() As String
                Get
                    Return Title
                End Get
                Set(ByVal value As String)
                    Title = value
                End Set
            End Property

            Friend Property Key() As String
                Get
                    Return Title
                End Get
                Set(ByVal value As String)
                    Title = value
                End Set
            End Property

            Friend Property LicenseKey() As String
                Get
                    Return Caption
                End Get
                Set(ByVal value As String)
                    Caption = value
                End Set
            End Property

            Friend Property Version() As String
                Get
                    Return Caption
                End Get
                Set(ByVal value As String)
                    Caption = value
                End Set
            End Property

            Friend Property ActivationCode() As String
                Get
                    Return Description
                End Get
                Set(ByVal value As String)
                    Description = value
                End Set
            End Property

            Friend Property Arguments() As String
                Get
                    Return Description
                End Get
                Set(ByVal value As String)
                    Description = value
                End Set
            End Property
        End Structure

        ''' <summary>
        ''' Most properties below alias one field. SelectedKind and Mode write Command, and Kind
        ''' writes Project. Enabled, UseColor, WrapLines and PrintInColor all write IsEnabled.
        ''' ExpandAll, HideChildren, SuppressOutlines, IsBusy and IsCancelled all write
        ''' ExpandCollapsed, so setting IsCancelled to True also makes ExpandAll read True. This
        ''' IsCancelled is a member of the structure, not the module-wide IsCancelled field.
        ''' </summary>
        Friend Structure CommandState
            Friend Project As ProjectKind
            Friend IsEnabled As Boolean
            Friend IsVisible As Boolean
            Friend IsChecked As Boolean
            Friend IsDefault As Boolean
            Friend IsSupported As Boolean
            Friend Command As CommandKind
            Friend ExpandCollapsed As Boolean
            Friend PrintTree As Boolean
            Friend IncludeAll As Boolean
            Friend ShowHeader As Boolean
            Friend ShowCaption As Boolean
            Friend ShowBorder As Boolean
            Friend PrintBackground As Boolean

            ' The command handlers choose the command as SelectedKind and the tree window as Mode;
            ' the print pipeline dispatches on Command.
            Friend Property SelectedKind() As CommandKind
                Get
                    Return Command
                End Get
                Set(ByVal value As CommandKind)
                    Command = value
                End Set
            End Property

            Friend Property Mode() As CommandKind
                Get
                    Return Command
                End Get
                Set(ByVal value As CommandKind)
                    Command = value
                End Set
            End Property

            Friend Property Kind() As ProjectKind
                Get
                    Return Project
                End Get
                Set(ByVal value As ProjectKind)
                    Project = value
                End Set
            End Property

            ' The renderers take these as the flag that draws what they collect.
            Friend Property Enabled() As Boolean
                Get
                    Return IsEnabled
                End Get
                Set(ByVal value As Boolean)
                    IsEnabled = value
                End Set
            End Property

            Friend Property UseColor() As Boolean
                Get
                    Return IsEnabled
                End Get
                Set(ByVal value As Boolean)
                    IsEnabled = value
                End Set
            End Property

            Friend Property WrapLines() As Boolean
                Get
                    Return IsEnabled
                End Get
                Set(ByVal value As Boolean)
                    IsEnabled = value
                End Set
            End Property

            Friend Property PrintInColor() As Boolean
                Get
                    Return IsEnabled
                End Get
                Set(ByVal value As Boolean)
                    IsEnabled = value
                End Set
            End Property

            ' Each test of a collapsed outline asks whether collapsed outlines are printed expanded.
            Friend Property ExpandAll() As Boolean
                Get
                    Return ExpandCollapsed
                End Get
                Set(ByVal value As Boolean)
                    ExpandCollapsed = value
                End Set
            End Property

            Friend Property HideChildren() As Boolean
                Get
                    Return ExpandCollapsed
                End Get
                Set(ByVal value As Boolean)
                    ExpandCollapsed = value
                End Set
            End Property

            Friend Property SuppressOutlines() As Boolean
                Get
                    Return ExpandCollapsed
                End Get
                Set(ByVal value As Boolean)
                    ExpandCollapsed = value
                End Set
            End Property

            Friend Property IsBusy() As Boolean
                Get
                    Return ExpandCollapsed
                End Get
                Set(ByVal value As Boolean)
                    ExpandCollapsed = value
                End Set
            End Property

            Friend Property IsCancelled() As Boolean
                Get
                    Return ExpandCollapsed
                End Get
                Set(ByVal value As Boolean)
                    ExpandCollapsed = value
                End Set
            End Property
        End Structure

        Friend Structure TitleBlock
            Friend CenterText As String
            Friend LeftText As String
            Friend RightText As String
        End Structure

        Friend Structure ReportTemplates
            Friend Footer As TitleBlock
            Friend Header As HeaderBlock
        End Structure

        ''' <summary>
        ''' ColorValue and ForeColor both read and write Color, and Weight and Flags both read and
        ''' write Index. Size has no second name. Index is a Short, so it holds only -32768 to
        ''' 32767.
        ''' </summary>
        Friend Structure ItemKind
            Friend Color As System.Drawing.Color
            Friend Index As Short
            Friend Size As Single

            ' A style's colour and its bold flag, as the settings file reads and writes them.
            Friend Property ColorValue() As System.Drawing.Color
                Get
                    Return Color
                End Get
                Set(ByVal value As System.Drawing.Color)
                    Color = value
                End Set
            End Property

            Friend Property ForeColor() As System.Drawing.Color
                Get
                    Return Color
                End Get
                Set(ByVal value As System.Drawing.Color)
                    Color = value
                End Set
            End Property

            Friend Property Weight() As Short
                Get
                    Return Index
                End Get
                Set(ByVal value As Short)
                    Index = value
                End Set
            End Property

            Friend Property Flags() As Short
                Get
                    Return Index
                End Get
                Set(ByVal value As Short)
                    Index = value
                End Set
            End Property
        End Structure

        ''' <summary>
        ''' Factor is Zoom under another name. FitToPage and Mode are independent of it, and nothing
        ''' here keeps the three in step.
        ''' </summary>
        Friend Structure ZoomOption
            Friend Enabled As Boolean
            Friend FitToPage As Boolean
            Friend Mode As PreviewMode
            Friend Zoom As Decimal

            Friend Property Factor() As Decimal
                Get
                    Return Zoom
                End Get
                Set(ByVal value As Decimal)
                    Zoom = value
                End Set
            End Property
        End Structure

        ''' <summary>
        ''' Top, Bottom, Left, Right and Unit are the margin fields under shorter names; PaperName
        ''' has only its field name. The Decimal margins carry no unit of their own, and UnitName is
        ''' a separate string beside them.
        ''' </summary>
        Friend Structure MarginSet
            Friend LeftMargin As Decimal
            Friend TopMargin As Decimal
            Friend UnitName As String
            Friend RightMargin As Decimal
            Friend BottomMargin As Decimal
            Friend PaperName As String

            Friend Property Top() As Decimal
                Get
                    Return TopMargin
                End Get
                Set(ByVal value As Decimal)
                    TopMargin = value
                End Set
            End Property

            Friend Property Bottom() As Decimal
                Get
                    Return BottomMargin
                End Get
                Set(ByVal value As Decimal)
                    BottomMargin = value
                End Set
            End Property

            Friend Property Left() As Decimal
                Get
                    Return LeftMargin
                End Get
                Set(ByVal value As Decimal)
                    LeftMargin = value
                End Set
            End Property

            Friend Property Right() As Decimal
                Get
                    Return RightMargin
                End Get
                Set(ByVal value As Decimal)
                    RightMargin = value
                End Set
            End Property

            Friend Property Unit() As String
                Get
                    Return UnitName
                End Get
                Set(ByVal value As String)
                    UnitName = value
                End Set
            End Property
        End Structure

        ''' <summary>
        ''' PaperKind is the Paper field under a second name. Orientation is a plain Integer. Marker
        ''' uses ResourceMarker, where Portrait and List both mean 0 and Landscape and Tree both
        ''' mean 1.
        ''' </summary>
        Friend Structure PrintJobError
            Friend Marker As ResourceMarker
            Friend Margins As MarginSet
            Friend Paper As System.Drawing.Printing.PaperKind
            Friend Orientation As Integer
            Friend Enabled As Boolean
            Friend ImageFile As String
            Friend Opacity As Integer
            Friend Metrics As MetricsInfo

            Friend Property PaperKind() As System.Drawing.Printing.PaperKind
                Get
                    Return Paper
                End Get
                Set(ByVal value As System.Drawing.Printing.PaperKind)
                    Paper = value
                End Set
            End Property
        End Structure

        Friend Structure MetricsInfo
            Friend LineHeight As Decimal
            Friend HorizontalLineLength As Decimal
            Friend FillChars As Decimal
            Friend HeaderFillChars As Decimal
        End Structure

        Friend Structure StateEntry
            Friend Name As String
            Friend Zoom As Double
            Friend ZoomMode As C1.Win.C1Preview.ZoomModeEnum
            Friend Language As TokenParser.KeyBeta
        End Structure

        Friend Structure PrinterEntry
            Friend Name As String

            Friend Property Printer() As String
                Get
                    Return Name
                End Get
                Set(ByVal value As String)
                    Name = value
                End Set
            End Property
        End Structure

        Friend Structure SourceEntry
            Friend Path As String
            Friend Name As String
            Friend Extension As String
        End Structure

        Friend Structure OptionEntry
            Friend Enabled As Boolean
            Friend Value As String
        End Structure

        ''' <summary>
        ''' One licence status under the names EventHub (Primary, Secondary), Connect (Registered,
        ''' Activated, Rejected) and ProjectItemPrinter (Valid, Matched, Mismatched, Unregistered)
        ''' give it.
        ''' </summary>
        Friend Enum ConnectStatus
            None = 0
            ''' <summary>
            ''' Each alias takes the number of the member it names, so the enum has only four
            ''' distinct values: 0, 1, 2 and 3. A Select Case over it cannot give Registered and
            ''' Matched different outcomes, because both are 1.
            ''' </summary>
            Valid = None
            Primary = 1
            Registered = Primary
            Matched = Primary
            Secondary = 2
            Activated = Secondary
            Mismatched = Secondary
            Rejected = 3
            Unregistered = Rejected
        End Enum

        ''' <summary>
        ''' No member has an explicit value, so they run from 0 to 16 in declaration order.
        ''' Inserting or reordering a member renumbers every member after it, which changes the
        ''' meaning of any value already stored as a number.
        ''' </summary>
        Friend Enum ActionKind
            StandardAll
            StandardHighlight
            StandardMarginalSelectionBar
            StandardPrintFrame
            StandardFrameBehindLineNumbers
            StandardNumberFrame
            StandardFrameBehindTitle
            SharePointTitle
            SharePointFooter
            SharePointHighlight
            SharePointMarginalSelectionBar
            Options
            SelectElements
            Localize
            About
            PrintPreview
            SplashScreen
        End Enum

        ''' <summary>
        ''' What a print command collects. The command names and the toolbar list name the same
        ''' thirteen values after the element kinds.
        ''' </summary>
        Friend Enum CommandKind
            Solution
            ActiveProject
            SelectedProjects
            ProjectPage
            ProjectItem
            SelectedItems
            DocumentItem
            PreviewDocument
            FileCodeModel
            CodeElement
            Selection
            SelectedLines
            TreeElements
            ''' <summary>
            ''' Each element-kind name takes the number of the command listed in the same position
            ''' above. Namespaces is 0 like Solution, and AllElements is 12 like TreeElements. A
            ''' test for one of these also accepts its twin: Functions and CodeElement are both 9.
            ''' </summary>
            Namespaces = Solution
            Classes = ActiveProject
            Modules = SelectedProjects
            Interfaces = ProjectPage
            Structures = ProjectItem
            Enums = SelectedItems
            Delegates = DocumentItem
            Events = PreviewDocument
            Properties = FileCodeModel
            Functions = CodeElement
            Variables = Selection
            Attributes = SelectedLines
            AllElements = TreeElements
        End Enum

        ''' <summary>
        ''' What a print command produces. Connect names the same three values after the scope
        ''' segment of its command names.
        ''' </summary>
        Friend Enum ContextKind
            Print = 0
            Preview = 1
            Export = 2
            Solution = Print
            Project = Preview
            Document = Export
        End Enum

        ''' <summary>
        ''' Values run from Idle at 0 upward, so Document is 8 and Project is 9. ExpandTemplate
        ''' fills its project and file tokens only when State is Document, and the project date also
        ''' when State is Project. Any other state gets fallback text.
        ''' </summary>
        Friend Enum ItemState
            Idle
            Started
            Collecting
            Rendering
            Reporting
            Printing
            Active
            Item
            Document
            Project
            Header
            Body
            Export
        End Enum

        Friend Enum ExtractorState
            Started
            Running
        End Enum

        ''' <summary>
        ''' The bars and lines of the progress window.
        ''' </summary>
        Friend Enum LogLevel
            ''' <summary>
            ''' After an alias, counting resumes from the alias's value. Overall is 3, so Project is
            ''' 4. Item equals File at 5, so Line is 6. Column equals Line, so Element is 7, and
            ''' Progress ends at 10.
            ''' </summary>
            None = 0
            Info = 1
            Normal
            Solution
            Overall = Solution
            Project
            File
            Item = File
            Line
            Column = Line
            Element
            Detail
            Secondary
            Progress
        End Enum

        ''' <summary>
        ''' Sixteen implicit values, from None at 0 to UseCrystalReport at 15. OrientationInfo keeps
        ''' three of its fields in this type, and reordering the members changes the number each
        ''' name stands for.
        ''' </summary>
        Friend Enum ProjectKind
            None
            Solution
            Project
            Document
            OpenDocuments
            Selection
            Web
            Preview
            Index
            Indexed
            NoIndex
            RawTextNoColor
            SmartColor
            UsePreview
            UseCmdLine
            UseCrystalReport
        End Enum

        ''' <summary>
        ''' How pages are numbered: on through the run, again from 1 for each item, or for each
        ''' element. The border radios store the same three values.
        ''' </summary>
        Friend Enum PreviewMode
            Preview = 0
            Print = 1
            Export = 2
            Normal = Preview
            Framed = Print
            Lined = Export
            PerElement = Export
            ResetPages = Export
        End Enum

        Friend Enum PageLayout2
            None
            Print
            Preview
            Export
        End Enum

        ''' <summary>
        ''' Index into the font entries and element styles: 1 function, 2 class, 3 namespace; 0 is
        ''' no colour.
        ''' </summary>
        Friend Enum ColorItemKind
            None = 0
            Plain = None
            Member = 1
            Procedure = Member
            Text = Member
            TextEditor = Member
            Code = Member
            Type = 2
            ClassBlock = Type
            Keyword = Type
            Printing = Type
            Outline = Type
            [Namespace] = 3
            NamespaceBlock = [Namespace]
            Comment = [Namespace]
            PrintHeader = [Namespace]
            Header = [Namespace]
        End Enum

        ''' <summary>
        ''' Kinds of the items the tokenizers emit; the renderers test them by number.
        ''' </summary>
        Friend Enum CodeItemKind
            ''' <summary>
            ''' Aliases share numbers, so a renderer testing by number cannot tell them apart.
            ''' CompoundOperator and StringLiteral are both 24, and Marker and CharLiteral are both
            ''' 21. The line and end markers sit at 900 to 902, well apart from the token kinds.
            ''' </summary>
            ErrorNode = 0
            Whitespace = 3
            Text = Whitespace
            Literal = Whitespace
            Heading = 4
            Comment = 5
            Keyword = 13
            CharLiteral = 21
            Marker = CharLiteral
            Identifier = 22
            TypeName = 23
            StringLiteral = 24
            CompoundOperator = StringLiteral
            NumberLiteral = 25
            Number = NumberLiteral
            Preprocessor = 26
            Delimiter = 27
            Bracket = Delimiter
            OperatorSign = 28
            [Operator] = OperatorSign
            Symbol = OperatorSign
            Directive = 29
            Separator = 30
            NewLine = 900
            LineBreak = NewLine
            LineContinuation = 901
            EndOfText = 902
            EndOfFile = EndOfText
            EndOfList = EndOfText
        End Enum

        Friend Enum OutlineKind
            Outlining
        End Enum

        ''' <summary>
        ''' Alignment 1 left, 2 center, 3 right. The header toolbar stores its three buttons as the
        ''' same values.
        ''' </summary>
        Friend Enum ValueKind
            None = 0
            Left = 1
            Center = 2
            Right = 3
            TextSettings = Left
            Formatting = Center
            LinesAndPages = Right
        End Enum

        ''' <summary>
        ''' FontStyle of an element style: 1 colours it, 2 and 3 break the page or the section
        ''' before it. StyleFlag of an item style: standard, custom or plain.
        ''' </summary>
        Friend Enum FontStyleFlag
            ''' <summary>
            ''' Two sets of names share the same numbers and are told apart only by which field
            ''' holds them. Standard equals Normal (0), Custom equals Colored (1), and Plain equals
            ''' PageBreak (2). SectionBreak, at 3, has no partner.
            ''' </summary>
            Normal = 0
            Colored = 1
            PageBreak = 2
            SectionBreak = 3
            Standard = 0
            Custom = 1
            Plain = 2
        End Enum

        Friend Enum ResourceMarker
            Portrait = 0
            Landscape = 1
            List = 0
            Tree = 1
        End Enum

        Friend Enum PrintMode
            [Default]
            ClassView
            VisualBasic
            Web
            Cpp
            Script
        End Enum

        Friend Enum OptionPage
            ''' <summary>
            ''' Only the listed page numbers have names; 4, 8 and 14 are gaps. An Integer with one
            ''' of those values cast to OptionPage gives an unnamed value, not an error.
            ''' </summary>
            Page1 = 1
            Page2 = 2
            Page3 = 3
            Page5 = 5
            Page6 = 6
            Page7 = 7
            Page9 = 9
            Page10 = 10
            Page11 = 11
            Page12 = 12
            Page13 = 13
            Page15 = 15
            Page16 = 16
            Page17 = 17
            Page18 = 18
        End Enum

        ''' <summary>
        ''' The tab an options tree node shows, by the page in its tag: the top nodes in tree
        ''' order.
        ''' </summary>
        Friend Enum OptionsPage
            ''' <summary>
            ''' Each tab refers to an OptionPage member and takes that page's number, so Header is
            ''' 17 and Advanced is 10. Two tabs pointing at the same page would become aliases of
            ''' each other.
            ''' </summary>
            PageSetup = OptionPage.Page11
            Header = OptionPage.Page17
            Footer = OptionPage.Page13
            Colors = OptionPage.Page1
            Fonts = OptionPage.Page5
            Print = OptionPage.Page16
            Outline = OptionPage.Page9
            Margins = OptionPage.Page2
            Numbering = OptionPage.Page3
            Filter = OptionPage.Page6
            Index = OptionPage.Page18
            Advanced = OptionPage.Page10
        End Enum

        Friend Structure LayoutInfo
            Friend Enabled As Boolean
            Friend Color As System.Drawing.Color
            Friend Size As Decimal
            Friend Spacing As Integer
            Friend BackColor As System.Drawing.Color
            Friend ShowBorder As Boolean
            Friend BorderColor As System.Drawing.Color
            Friend BorderWidth As Decimal
            Friend ShowLines As Boolean
            Friend LineColor As System.Drawing.Color
            Friend LineWidth As Decimal
            Friend UseAlternativeColor As Boolean
            Friend AlternativeColor As System.Drawing.Color
            Friend AlphaBlend As Integer
        End Structure

        ''' <summary>
        ''' Line and LineStyle are two LineInfo values held separately. FontEntry2.Border uses the
        ''' same nested LineInfo type. The nested FontInfo keeps its Style as a Single.
        ''' </summary>
        Friend Structure FooterInfo
            Friend Enabled As Boolean
            Friend Visible As Boolean
            Friend ShowConnectingLines As Boolean
            Friend Font As FontInfo
            Friend Line As LineInfo
            Friend LineStyle As LineInfo

            Friend Structure FontInfo
                Friend Color As System.Drawing.Color
                Friend Size As Single
                Friend Style As Single
            End Structure

            Friend Structure LineInfo
                Friend Color As System.Drawing.Color
                Friend Style As Integer
                Friend Width As Short
                Friend Thickness As Integer
            End Structure
        End Structure

        Friend Structure MarginInfo
            Friend Enabled As Boolean
            Friend Text As String
            Friend HeaderFooterText As String
            Friend ShowFileName As Boolean
            Friend FileNameFormat As String
            Friend ShowGrid As Boolean
            Friend ShowHeader As Boolean
        End Structure

        Friend Structure PrinterInfo
            Friend Culture As String
            Friend CultureName As String
        End Structure

        ''' <summary>
        ''' Kind, Scope and PrintFromClipboard are all ProjectKind values, not Booleans. Reversed
        ''' and IsReversed, and Mirrored and IsMirrored, are separate fields with no link between
        ''' them.
        ''' </summary>
        Friend Structure OrientationInfo
            Friend Kind As ProjectKind
            Friend Scope As ProjectKind
            Friend PrintFromClipboard As ProjectKind
            Friend Enabled As Boolean
            Friend Reversed As Boolean
            Friend Mirrored As Boolean
            Friend Visible As Boolean
            Friend IsLandscape As Boolean
            Friend IsAuto As Boolean
            Friend IsMirrored As Boolean
            Friend IsReversed As Boolean
            Friend Project As Boolean
            Friend Command As String
            Friend IncludeOutline As Boolean
            Friend IncludeComments As Boolean
            Friend IncludeRegions As Boolean
            Friend PrintBackground As Boolean
        End Structure

        ''' <summary>
        ''' Body, Foreground and Background are three separate FontEntry values, each with its own
        ''' name, style text and size text.
        ''' </summary>
        Friend Structure ColorInfo
            Friend Title As TitleBlock
            Friend Body As FontEntry
            Friend Header As HeaderBlock
            Friend Footer As TitleBlock
            Friend Foreground As FontEntry
            Friend Background As FontEntry
        End Structure

        ''' <summary>
        ''' ShowLineNumbers and IsActive both read and write Enabled. Visible is a different field,
        ''' and the copy and spacing values are Decimal.
        ''' </summary>
        Friend Structure BorderInfo
            Friend Enabled As Boolean
            Friend Visible As Boolean
            Friend Width As Decimal
            Friend Rounded As Boolean
            Friend Mode As PreviewMode
            Friend UseCopies As Boolean
            Friend Copies As Decimal
            Friend SymbolGap As Decimal
            Friend LineNumberIncrement As Decimal

            ' Line numbers are shown under the flag the settings load and save.
            Friend Property ShowLineNumbers() As Boolean
                Get
                    Return Enabled
                End Get
                Set(ByVal value As Boolean)
                    Enabled = value
                End Set
            End Property

            Friend Property IsActive() As Boolean
                Get
                    Return Enabled
                End Get
                Set(ByVal value As Boolean)
                    Enabled = value
                End Set
            End Property
        End Structure

        Friend Structure DateInfo
            Friend Name As String
            Friend Format As String
        End Structure

        Friend Structure TimeInfo
            Friend Format As String
            Friend Separator As String
            Friend Pattern As String
            Friend Suffix As String
        End Structure

        Friend Structure PaperInfo
            Friend Enabled As Boolean
            Friend Text As String
            Friend Name As String
            Friend UseDefault As Boolean
            Friend Description As String
            Friend ShowFooter As Boolean
            Friend ShowPageNumber As Boolean
            Friend PageNumberFormat As String
        End Structure

#Region "Decoder type anchors"
        ' Types that the code names only as the type argument of a hidden-string lookup.
        Friend NotInheritable Class ElementInfo
        End Class

        Friend NotInheritable Class SolutionInfo
        End Class

        Friend NotInheritable Class StringKey
        End Class

        Friend NotInheritable Class SettingsKey
        End Class

        Friend NotInheritable Class SectionKind
        End Class

        Friend NotInheritable Class ResourceKey
        End Class

        Friend NotInheritable Class ReportType
        End Class

        Friend NotInheritable Class ReportSection
        End Class

        Friend NotInheritable Class ReportPart
        End Class

        Friend NotInheritable Class PrintMode2
        End Class

        Friend NotInheritable Class PrefixLocation
        End Class

        Friend NotInheritable Class OutlineData
        End Class

        Friend NotInheritable Class MarkerKind
        End Class

        Friend NotInheritable Class LayoutSettings
        End Class

        Friend NotInheritable Class ItemFlags
        End Class

        Friend NotInheritable Class IndentSettings
        End Class

        Friend NotInheritable Class ImageTag
        End Class

        Friend NotInheritable Class HeaderKind
        End Class

        Friend NotInheritable Class FooterSettings
        End Class

        Friend NotInheritable Class FooterKind
        End Class

        Friend NotInheritable Class ElementFlags
        End Class

        Friend NotInheritable Class ElapsedFormat
        End Class

        Friend NotInheritable Class ColumnSettings
        End Class

        Friend NotInheritable Class CommandNames
        End Class

        Friend NotInheritable Class StringTable
        End Class

        Friend NotInheritable Class FileMarkers
        End Class

        Friend NotInheritable Class KindTable
        End Class

        Friend NotInheritable Class LanguageKeys
        End Class

        Friend NotInheritable Class TemplateKeys
        End Class

        Friend NotInheritable Class ResourceTable
        End Class

        Friend NotInheritable Class FormControls
        End Class

        Friend NotInheritable Class PrintHelper
        End Class

        Friend NotInheritable Class TypeMarker
        End Class

        Friend NotInheritable Class CodeSection
        End Class
#End Region

        ''' <summary>
        ''' Declared with an Alias to the ANSI entry point, so the string arguments are marshalled
        ''' as ANSI text. The shell returns a value above 32 on success and 32 or less on failure.
        ''' </summary>
        Friend Declare Function ShellExecuteA Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer

#Region "Variables Globales"

        Friend ConfigLoaded As Boolean

        Friend ExtensionName As String
        Friend CurrentKind As TokenParser.KeyBeta

        Friend CurrentState As ExtractorState

        Friend Formatter As New TextHelpers

        Friend ErrorCount As Integer

        ''' <summary>
        ''' Separate from ConfigDocument below. Loading one of them does not fill the other.
        ''' </summary>
        Friend SettingsDocument As New System.Xml.XmlDocument
        Friend KeyBytes() As Byte = New Byte(31) {} 'placeholder key

        ''' <summary>
        ''' Twenty-seven names, fetched once in this order when the module is first initialised.
        ''' Readers pick them by index, so adding, removing or reordering an entry changes what
        ''' every later index returns. If any fetch throws, the module's type initialiser fails and
        ''' every member of the module becomes unusable.
        ''' </summary>
        Friend ResourceNames() As String = New String() { _
            Tokenizer.ReadTableString(24, 8849570, Nothing, 3), _
            Tokenizer.ReadTableString(27, 8849578, Nothing, 2), _
            Tokenizer.ReadTableString(26, 8849585, Nothing, 1), _
            Tokenizer.ReadTableString(5, 8849592, Nothing, 0), _
            Tokenizer.ReadTableString(10, 8849538, Nothing, 2), _
            Tokenizer.ReadTableString(23, 8849548, Nothing, 4), _
            Tokenizer.ReadTableString(23, 8849555, Nothing, 3), _
            Tokenizer.ReadTableString(22, 8849561, Nothing, 3), _
            Tokenizer.ReadTableString(4, 8849636, Nothing, 4), _
            ResourceLookup.GetString(Nothing, Nothing, 1348464041, 6), _
            SourceCodeRenderer.LookupString(1345251739, 8L, 6), _
            PreviewPresenter.LookupString(1270821915, 2, ChrW(24)), _
            TokenParser.DecodeCachedString(8, 667824867, Nothing), _
            OutlinePrinter.DecodeString(0, Nothing, 2027931992), _
            StringDecryptor.LookupString(0, GetType(FileMarkers), 272577405), _
            CodeTreeForm.ReadCachedText(1, 1926742232, ChrW(231)), _
            Tokenizer.ReadTableString(30, 8849641, Nothing, 0), _
            ResourceLookup.GetString(Nothing, Nothing, 1348464026, 3), _
            SourceCodeRenderer.LookupString(1345251746, 15L, 4), _
            PreviewPresenter.LookupString(1270821910, 7, "n"c), _
            TokenParser.DecodeCachedString(8, 667824788, Nothing), _
            OutlinePrinter.DecodeString(7, Nothing, 2027932009), _
            StringDecryptor.LookupString(7, GetType(ValueKind), 272577395), _
            CodeTreeForm.ReadCachedText(5, 1926742231, ChrW(142)), _
            Tokenizer.ReadTableString(27, 8849473, Nothing, 1), _
            ResourceLookup.GetString(Nothing, Nothing, 1348464003, 3), _
            SourceCodeRenderer.LookupString(1345251754, 5L, 4)}

        Friend CachedValue As Object

        ''' <summary>
        ''' HostApp, DteInstance and HostInstance are three separate DTE2 references. Assigning one
        ''' leaves the others as they were.
        ''' </summary>
        Friend HostApp As EnvDTE80.DTE2
        Friend DteInstance As EnvDTE80.DTE2
        Friend IsRunning As Boolean
        Friend IsCancelled As Boolean
        Friend IsCompleted As Boolean

        ''' <summary>
        ''' Microsoft.VisualBasic.Collection is 1-based and matches string keys without regard to
        ''' case. Adding a key that is already present throws ArgumentException.
        ''' </summary>
        Friend PendingItems As New Microsoft.VisualBasic.Collection
        Friend ExcludedItems As New Microsoft.VisualBasic.Collection
        Friend SelectedElement As EnvDTE.CodeElement

        Friend CurrentCulture As System.Globalization.CultureInfo

        Friend PageCount As Integer
        Friend CurrentPage As Integer

        Friend PageSettings As PageLayout2
        ''' <summary>
        ''' The kind id of the project being processed. IsCsharpItem, IsVbItem, IsCppItem and
        ''' IsWebItem answer from this field alone, so it must hold the item's project kind before
        ''' any of them is called.
        ''' </summary>
        Friend ProjectKindName As String

        ''' <summary>
        ''' Starts as Idle (0). ExpandTemplate branches on it for every token that names a project
        ''' or a file.
        ''' </summary>
        Friend State As ItemState

        ''' <summary>
        ''' ExpandTemplate reads these three at each call. A field left as Nothing gives fallback
        ''' text for its tokens rather than an error.
        ''' </summary>
        Friend ActiveProject As EnvDTE.Project
        Friend ActiveItem As EnvDTE.ProjectItem
        Friend ActiveSolution As EnvDTE.Solution

        ''' <summary>
        ''' The culture keys are compared in; a name that is not a known culture gives the invariant one.
        ''' </summary>
        Friend ComparisonCulture As System.Globalization.CultureInfo = FindCulture(SourceCodeRenderer.LookupString(1345251761, 3L, 7))

        ''' <summary>
        ''' Only CultureNotFoundException is caught, so an unknown name gives the invariant culture.
        ''' Other failures escape, such as the ArgumentNullException raised for a Nothing name.
        ''' Because this runs from a field initialiser, such a failure would fail the whole module's
        ''' initialisation.
        ''' </summary>
        Private Function FindCulture(ByVal name As String) As System.Globalization.CultureInfo
            Try
                Return New System.Globalization.CultureInfo(name)
            Catch ex As System.Globalization.CultureNotFoundException
                Return System.Globalization.CultureInfo.InvariantCulture
            End Try
        End Function
        Friend BaseFolder As String

        Friend Replacer As PrintOptionsForm

        Friend Translator As CodeTreeForm

        ' The print pipeline builds its solution trees on the add-in's tree window.
        Friend ReadOnly Property SolutionSource() As CodeTreeForm
            Get
                Return Translator
            End Get
        End Property

        Friend ToolImages As New System.Windows.Forms.ImageList
        ''' <summary>
        ''' One As clause declares both names as Boolean.
        ''' </summary>
        Friend IsPrinting, IsPreview As Boolean
        Friend ProjectFlags As TokenParser.PrintOptions

        Friend IsApplyingPrintState As Boolean
        Friend IsUpdatingControls As Boolean
        Friend ItemIndex As Integer

        Friend AddInHost As EnvDTE.AddIn
        Friend HostInstance As EnvDTE80.DTE2

        Friend FontCache As New S1PrintPreviewControl.clsFonts
        Friend Buffer As New ConfigStore
        Friend Messages As VSNETcodePrint2010.clsMessages
        ''' <summary>
        ''' Holds the loaded settings. ColorOption's indexer, BuildReportHeader, BuildReportFooter
        ''' and MatchesAnyPattern read it, as does WrapText when it picks a tab size by language.
        ''' Until Provider is assigned, those reads throw NullReferenceException, which only the
        ''' header and footer builders catch.
        ''' </summary>
        Friend Provider As FontColorImporter
        ' The handlers and the print pipeline share their options through the settings object itself.
        Friend ReadOnly Property ConnectContext As FontColorImporter
            Get
                Return Provider
            End Get
        End Property
        ''' <summary>
        ''' DiagnosticLog below returns this same field, so both names reach one logger.
        ''' BuildReportHeader, BuildReportFooter and ExpandTemplate each call Initialize on it
        ''' before doing their work.
        ''' </summary>
        Friend Logger As New TraceLogger

        Friend ReadOnly Property DiagnosticLog() As TraceLogger
            Get
                Return Logger
            End Get
        End Property

#End Region

#Region "Variables para Generar Impresión"

        Friend OutputFolder, TemplateName, SourcePath As String

        Friend LineNumber, ColumnNumber As Integer

        Friend HasErrors As Boolean
        Friend HasWarnings As Boolean
        Friend ShowDialog As Boolean
        Friend AutoStart As Boolean

        Friend ColorIndexes() As Integer = New Integer() {3292, 7377, 7378, 7379, 7380, 8157, 8185, 8880, 8883, 8885, 8886, 8888, 8889, 9990, 9991, 9992}

        Friend ActiveWindow As EnvDTE.Window

#End Region

#Region "Package Config"

        Friend ConfigDocument As New System.Xml.XmlDocument
        ''' <summary>
        ''' Fetched once at module initialisation, like the other field initialisers. Nothing here
        ''' refreshes them later.
        ''' </summary>
        Friend HeaderText As String = Tokenizer.ReadTableString(2, 8849483, Nothing, 2)
        Friend FooterText As String = SourceCodeRenderer.LookupString(1345251775, 10L, 1)
        ''' <summary>
        ''' A one-element array holding only the space character, the form String.Split takes for
        ''' its separators.
        ''' </summary>
        Friend Separators() As Char = New Char() {" "c}

#End Region

#Region "Language Config"

        ''' <summary>
        ''' Project kind ids, each compared with a project's Kind or with ProjectKindName. CsKindId
        ''' is used by IsCsharpItem, VbKindId by IsVbItem, CppKindId by IsCppItem and WebKindId by
        ''' IsWebItem. FolderKindId is used by IsFolderProject, SharedKindId by IsWebProject,
        ''' ModelKindId by IsModelProject, TestKindId by IsTestProject and SetupKindId by
        ''' IsSetupProject. Under Option Compare Text these comparisons ignore case.
        ''' </summary>
        Friend CsKindId As String = StringDecryptor.LookupString(6, GetType(Bootstrapper), 272577311)
        Friend VbKindId As String = Tokenizer.ReadTableString(21, 8849498, Nothing, 0)
        Friend CppKindId As String = SourceCodeRenderer.LookupString(1345251798, 12L, 3)
        Friend WebKindId As String = TokenParser.DecodeCachedString(1, 667824785, Nothing)
        Friend FolderKindId As String = StringDecryptor.LookupString(3, GetType(KindTable), 272577476)
        Friend SharedKindId As String = Tokenizer.ReadTableString(7, 8849806, Nothing, 2)
        Friend ModelKindId As String = SourceCodeRenderer.LookupString(1345251595, 2L, 3)
        Friend TestKindId As String = TokenParser.DecodeCachedString(1, 667824732, Nothing)
        Friend SetupKindId As String = StringDecryptor.LookupString(4, GetType(PagePreviewRenderer), 272577521)

#End Region

#Region "Archivos * Carpetas"

        ''' <summary>
        ''' Finds search in text from character 1, using CompareMethod.Text, as a 1-based position;
        ''' 0 means not found and returns the fallback string. Otherwise Mid starts at the position
        ''' plus the count CountChars gives for search, and takes the count for text minus the
        ''' position. Mid clips a length that runs past the end, and a start beyond the end gives an
        ''' empty result instead of an error. Both parameters are ByRef, but neither is assigned
        ''' here.
        ''' </summary>
        Friend Function ExtractBetween(ByRef text As String, ByRef search As String) As String
            Dim position As Integer = Resources2.IndexOfText(1, text, search, CompareMethod.Text, 390, ChrW(391))
            If position = 0 Then
                Return ResourceLookup.GetString(Nothing, Nothing, 1348464060, 8)
            End If
            Return Mid(text, OutlinePrinter.CountChars(search, 372, 340) + position, OutlinePrinter.CountChars(text, 400, 432) - position)
        End Function

        ''' <summary>
        ''' Uses the same search as ExtractBetween. On a hit, SliceText is given 1 and position - 1,
        ''' so a match at position 5 asks for the span that ends at character 4, just before the
        ''' match.
        ''' </summary>
        Friend Function ExtractBefore(ByRef text As String, ByRef search As String) As String
            Dim position As Integer = Resources2.IndexOfText(1, text, search, CompareMethod.Text, 415, ChrW(414))
            If position = 0 Then
                Return ResourceLookup.GetString(Nothing, Nothing, 1348464051, 7)
            End If
            Return TextUtilities.SliceText(text, 1, position - 1, 354, ChrW(283))
        End Function

        ''' <summary>
        ''' Each Case value is fetched afresh on every call. The Cases are tried top to bottom,
        ''' stopping at the first that equals name under Option compare Text, so if two Cases
        ''' fetched the same text, the later one could never match. Two of the lookups receive name
        ''' itself, so their Case values can differ between calls. A name that matches none gets the
        ''' Case Else value.
        ''' </summary>
        Friend Function ResolveLanguageKey(ByVal name As String) As String
            Dim result As String
            Select Case name
                Case OutlinePrinter.DecodeString(5, name, 2027931906)
                    result = PreviewPresenter.LookupString(1270821946, 4, ChrW(15))
                Case StringDecryptor.LookupString(8, GetType(NodeTag), 272577533)
                    result = SourceCodeRenderer.LookupString(1345251649, 7L, 2)
                Case PreviewPresenter.LookupString(1270821938, 5, ChrW(164))
                    result = ResourceLookup.GetString(Nothing, Nothing, 1348464102, 5)
                Case SourceCodeRenderer.LookupString(1345251665, 10L, 8)
                    result = Tokenizer.ReadTableString(27, 8849862, Nothing, 0)
                Case ResourceLookup.GetString(Nothing, Nothing, 1348464093, 7)
                    result = CodeTreeForm.ReadCachedText(1, 1926742193, ChrW(199))
                Case Tokenizer.ReadTableString(19, 8849700, name, 6)
                    result = StringDecryptor.LookupString(5, GetType(SourceCodeRenderer), 272577111)
                Case Else
                    result = ResourceLookup.GetString(Nothing, Nothing, 1348464049, 5)
            End Select
            Return result
        End Function

        Friend Function ResolveLocalizedName(ByVal name As String) As String
            Dim result As String
            ' The key and most Case values pass through ToUpperText with ComparisonCulture, so
            ' both sides get the same culture's case mapping. The Case values used as fetched rely
            ' on Option Compare Text to match regardless of case. As in ResolveLanguageKey, the
            ' first equal Case wins and anything else falls to Case Else.
            Dim key As String = SettingsAccess.ToUpperText(name, ComparisonCulture, 47, 28)
            Select Case key
                Case SettingsAccess.ToUpperText(TokenParser.DecodeCachedString(2, 667824735, Nothing), ComparisonCulture, 357, 342)
                    result = Tokenizer.ReadTableString(15, 8849669, name, 8)
                Case SettingsAccess.ToUpperText(Tokenizer.ReadTableString(27, 8849806, Nothing, 2), ComparisonCulture, 914, 929)
                    result = TokenParser.DecodeCachedString(1, 667824640, Nothing)
                Case SourceCodeRenderer.LookupString(1345251596, 7L, 4)
                    result = StringDecryptor.LookupString(7, GetType(TitleBlock), 272577125)
                Case SourceCodeRenderer.LookupString(1345251461, 12L, 5)
                    result = Tokenizer.ReadTableString(13, 8849681, Nothing, 8)
                Case TokenParser.DecodeCachedString(1, 667825124, Nothing)
                    result = SourceCodeRenderer.LookupString(1345251499, 13L, 4)
                Case SettingsAccess.ToUpperText(StringDecryptor.LookupString(0, GetType(VSNETcodePrint2010.colorEventHandler), 272577138), ComparisonCulture, 993, 978)
                    result = PreviewPresenter.LookupString(1270821948, 2, ChrW(131))
                Case SettingsAccess.ToUpperText(SourceCodeRenderer.LookupString(1345251512, 5L, 4), ComparisonCulture, 399, 444)
                    result = Tokenizer.ReadTableString(3, 8849860, name, 2)
                Case SettingsAccess.ToUpperText(StringDecryptor.LookupString(1, GetType(ConfigReader.SectionKind), 272577064), ComparisonCulture, 314, 265)
                    result = StringDecryptor.LookupString(5, GetType(ConfigReader.EntryKind), 272577221)
                Case SettingsAccess.ToUpperText(SourceCodeRenderer.LookupString(1345251560, 10L, 3), ComparisonCulture, 11, 56)
                    result = SourceCodeRenderer.LookupString(1345251347, 11L, 1)
                Case PreviewPresenter.LookupString(1270822024, 1, "_"c)
                    result = ResourceLookup.GetString(Nothing, Nothing, 1348463908, 7)
                Case SourceCodeRenderer.LookupString(1345251355, 11L, 6)
                    result = Tokenizer.ReadTableString(18, 8849767, name, 1)
                Case ResourceLookup.GetString(Nothing, Nothing, 1348463900, 4)
                    result = CodeTreeForm.ReadCachedText(2, 1926742175, "j"c)
                Case StringDecryptor.LookupString(7, GetType(LanguageKeys), 272577472)
                    result = StringDecryptor.LookupString(6, GetType(PageBuilder), 272577242)
                Case Else
                    result = ResourceLookup.GetString(Nothing, Nothing, 1348464053, 1)
            End Select
            Return result
        End Function

        Friend Function MatchesPattern(ByRef text As String, ByRef pattern As String) As Boolean
            Return ConfigReader.MatchesText(text, pattern, 142, ChrW(225))
        End Function

        ''' <summary>
        ''' Builds a pattern list from Provider's printer-name setting joined with the given
        ''' pattern, with one substring replaced, and splits it at line feeds. Each line is trimmed,
        ''' normalised and tested in turn, and lines equal to any of three fetched values are
        ''' skipped. A line matches when Like accepts either the whole normalised path or just its
        ''' file name, and the first match ends the loop. An empty list gives False, and Provider
        ''' must be set before the call.
        ''' </summary>
        Friend Function MatchesAnyPattern(ByVal path As String, ByRef pattern As String) As Boolean
            Dim matched As Boolean = False
            path = PageBuilder.NormalizeText(path, 737, 738)
            Dim patterns As String = TextHelpers.ReplaceText(PrintOptionsForm.JoinStrings(Provider._printerName, pattern, ChrW(339), 291), Tokenizer.ReadTableString(18, 8849780, Nothing, 0), OutlinePrinter.DecodeString(6, Nothing, 2027931956), ChrW(353), ChrW(285))
            Dim lines As String() = TraceLogger2.SplitText(patterns, New Char() {ControlChars.Lf}, 5, 9)

            For index As Integer = 0 To lines.Length - 1
                ' pattern is ByRef and is reassigned here for each line. On return, the caller's
                ' variable holds the last line tested, not the text it passed in.
                pattern = PageBuilder.NormalizeText(MainForm2.TrimText(lines(index), ChrW(156), 179), 33, 34)
                ' Or evaluates all three MatchText calls even when the first has already matched.
                If TraceLogger2.MatchText(pattern, ResourceLookup.GetString(Nothing, Nothing, 1348464051, 7), 242, 153) Or TraceLogger2.MatchText(pattern, OutlinePrinter.DecodeString(8, Nothing, 2027932102), 854, 826) Or TraceLogger2.MatchText(pattern, SourceCodeRenderer.LookupString(1345251394, 0L, 6), 1, 109) Then
                    Continue For
                End If
                ' Like ignores case under Option Compare Text and treats *, ?, # and bracket lists
                ' as wildcards, so a line such as *.vb matches any path ending that way. Testing
                ' GetFileName as well lets a pattern with no folders match a file in any folder.
                If path Like pattern Or System.IO.Path.GetFileName(path) Like pattern Then
                    matched = True
                    Exit For
                End If
            Next

            Return matched
        End Function

        ''' <summary>
        ''' The test runs on a FileInfo built from the path. A Nothing path throws
        ''' ArgumentNullException while the FileInfo is built, before any check runs.
        ''' </summary>
        Friend Function FileExists(ByVal path As String) As Boolean
            Return CodeRenderer.FileInfoExists(New System.IO.FileInfo(path), 39, "O"c)
        End Function

        ''' <summary>
        ''' As in FileExists, building the DirectoryInfo fails for a Nothing or malformed path
        ''' before the existence check.
        ''' </summary>
        Friend Function DirectoryExists(ByVal path As String) As Boolean
            Return PageBuilder.DirectoryInfoExists(New System.IO.DirectoryInfo(path), 160, ChrW(160))
        End Function

        ''' <summary>
        ''' Returns the directory part of the Location of the assembly that GetOwnAssembly returns.
        ''' </summary>
        Friend Function GetAssemblyDirectory() As String
            Dim assembly As System.Reflection.Assembly = VSNETcodePrint2010.ColorEventArgs.GetOwnAssembly(ChrW(940), ChrW(961))
            Return System.IO.Path.GetDirectoryName(assembly.Location)
        End Function

        ''' <summary>
        ''' Dim folders(1) declares an upper bound of 1, so the array has two slots, at indexes 0
        ''' and 1.
        ''' </summary>
        Friend Function GetDefaultFolders() As String()
            Dim folders(1) As String
            folders(0) = SourceCodeRenderer.LookupString(1345251405, 13L, 2)
            folders(1) = SourceCodeRenderer.LookupString(1345251449, 9L, 1)
            Return folders
        End Function

        ''' <summary>
        ''' Path.Combine appends the fetched folder name to the directory part of the assembly
        ''' location. If that name were rooted, Combine would return it on its own.
        ''' </summary>
        Friend Function GetPluginFolder() As String
            Dim assembly As System.Reflection.Assembly = VSNETcodePrint2010.ColorEventArgs.GetOwnAssembly("A"c, ","c)
            Return System.IO.Path.Combine(EventHub.GetPathPart(ControlHelpers.GetAssemblyLocation(assembly, 791, ChrW(893)), 309, 312), TokenParser.DecodeCachedString(0, 667825107, Nothing))
        End Function

#End Region

        ''' <summary>
        ''' Builds the text that identifies a code element across projects. It joins the project
        ''' name, a separator, the project item name with one substring replaced, another separator
        ''' and the element name; functions also get their parameter list. NodeTag.Key returns this
        ''' text as its signature. Because each parameter's name and type are included, overloads of
        ''' one method get different signatures.
        ''' </summary>
        Friend Function BuildElementSignature(ByVal project As EnvDTE.Project, ByVal element As EnvDTE.CodeElement) As String
            Dim signature As String
            Dim rootNamespace As String
            Dim elementName As String = ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2)

            ' Only the read of the project property is guarded. If the property is missing or
            ' unreadable, the fallback comes from the same lookup call that supplies the value
            ' tested on the next step.
            Try
                Dim rootProperty As EnvDTE.Property = project.Properties.Item(StringDecryptor.LookupString(1, GetType(Tokenizer.ScanMode), 272577262))
                rootNamespace = My.MyApplication.ToStringValue(rootProperty.Value, 22, 29)
            Catch ex As Exception
                rootNamespace = ResourceLookup.GetString(Nothing, Nothing, 1348464050, 6)
            End Try

            If TraceLogger2.MatchText(rootNamespace, ResourceLookup.GetString(Nothing, Nothing, 1348464050, 6), 438, 477) Then
                elementName = element.FullName
            Else
                ' With a root namespace, the prefix is that namespace joined to a separator, and
                ' ExtractBetween returns what follows its first occurrence. A FullName that lacks
                ' the prefix yields ExtractBetween's not-found text, not the full name.
                Dim fullName As String = element.FullName
                Dim prefix As String = PrintOptionsForm.JoinStrings(rootNamespace, CodeTreeForm.ReadCachedText(6, 1926742155, ChrW(190)), "^"c, 46)
                elementName = ExtractBetween(fullName, prefix)
            End If

            ' This step is outside the Try, so an element with no ProjectItem throws straight to
            ' the caller.
            signature = TraceLogger2.JoinLines(New String() { _
                project.Name, _
                CodeTreeForm.ReadCachedText(0, 1926742157, "a"c), _
                TextHelpers.ReplaceText(element.ProjectItem.Name, CodeTreeForm.ReadCachedText(4, 1926742153, ChrW(168)), ResourceLookup.GetString(Nothing, Nothing, 1348463973, 4), ChrW(876), ChrW(784)), _
                CodeTreeForm.ReadCachedText(8, 1926742149, ChrW(24)), _
                elementName}, 843, ChrW(771))

            If element.Kind = EnvDTE.vsCMElement.vsCMElementFunction Then
                Dim parameters As String = ResourceLookup.GetString(Nothing, Nothing, 1348464051, 7)
                Dim codeFunction As EnvDTE.CodeFunction = DirectCast(element, EnvDTE.CodeFunction)

                ' A parameter is formatted alone, as name, separator and type, while parameters
                ' still compares equal to the test value. After that, each parameter is appended
                ' behind a separator. The finished list is wrapped in two fetched delimiters and
                ' added after the signature.
                For Each parameter As EnvDTE.CodeParameter In codeFunction.Parameters
                    If parameters = ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2) Then
                        parameters = PagePreviewRenderer.JoinStrings(parameter.Name, ResourceLookup.GetString(Nothing, Nothing, 1348463978, 7), parameter.Type.AsString, 358, ChrW(357))
                    Else
                        parameters = TraceLogger2.JoinLines(New String() { _
                            parameters, _
                            TokenParser.DecodeCachedString(4, 667825118, Nothing), _
                            parameter.Name, _
                            ResourceLookup.GetString(Nothing, Nothing, 1348463976, 5), _
                            parameter.Type.AsString}, 871, ChrW(815))
                    End If
                Next

                signature = signature & TokenParser.DecodeCachedString(4, 667825107, Nothing) & parameters & PreviewPresenter.LookupString(1270822052, 4, ChrW(207))
            End If

            Return signature
        End Function

        Friend Function GetAboutText() As String
            ' String.Format puts the assembly name at each {0} in the fetched format. A format
            ' holding a higher index, such as {1}, would throw FormatException.
            Return String.Format(SourceCodeRenderer.LookupString(1345252246, 12L, 3), TextUtilities.GetAssemblyInfo(My.Application, 377, 319).AssemblyName)
        End Function

        Friend Function GetVersionText() As String
            Return String.Format(StringDecryptor.LookupString(4, GetType(TokenParser.PrintOptions), 272577160), TextUtilities.GetAssemblyInfo(My.Application, 948, 1010).AssemblyName)
        End Function

        Friend Function BuildReportHeader() As String
            ' errorText is the message passed to ShowError. If anything in the Try throws, header
            ' keeps its initial fetched value, so a failure still returns a string.
            Dim errorText As String = ResourceLookup.GetString(Nothing, Nothing, 1348464055, 3)
            Dim header As String = ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4)
            Try
                Logger.Initialize(StringDecryptor.LookupString(1, GetType(CheckableTreeView.TvItem), 272577278), PreviewPresenter.LookupString(1270822050, 6, ChrW(212)), ResourceLookup.GetString(Nothing, Nothing, 1348464050, 6))

                ' Provider.Colors.Header holds the three templates. Each is expanded separately
                ' through ExpandTemplate and then joined as left, separator, center, separator,
                ' right. A Nothing Provider throws here and ends in the Catch.
                Dim block As HeaderBlock = Provider.Colors.Header
                Dim leftText As String = ExpandTemplate(block.LeftText)
                Dim centerText As String = ExpandTemplate(block.CenterText)
                Dim rightText As String = ExpandTemplate(block.RightText)

                header = TraceLogger2.JoinLines(New String() { _
                    leftText, _
                    SourceCodeRenderer.LookupString(1345252297, 0L, 2), _
                    centerText, _
                    SourceCodeRenderer.LookupString(1345252302, 0L, 5), _
                    rightText}, 368, ChrW(312))
            Catch ex As Exception
                ShowError(ex, errorText)
            End Try
            Return header
        End Function

        Friend Function BuildReportFooter() As String
            ' Mirrors BuildReportHeader, but reads Provider.Colors.Footer, a TitleBlock, and uses
            ' its own fallback, logger arguments and separators.
            Dim errorText As String = ResourceLookup.GetString(Nothing, Nothing, 1348464053, 1)
            Dim footer As String = ResourceLookup.GetString(Nothing, Nothing, 1348464055, 3)
            Try
                Logger.Initialize(StringDecryptor.LookupString(8, GetType(ReportTemplates), 272577271), TokenParser.DecodeCachedString(1, 667825078, Nothing), ResourceLookup.GetString(Nothing, Nothing, 1348464052, 0))

                Dim block As TitleBlock = Provider.Colors.Footer
                Dim leftText As String = ExpandTemplate(block.LeftText)
                Dim centerText As String = ExpandTemplate(block.CenterText)
                Dim rightText As String = ExpandTemplate(block.RightText)

                footer = TraceLogger2.JoinLines(New String() { _
                    leftText, _
                    SourceCodeRenderer.LookupString(1345252301, 7L, 6), _
                    centerText, _
                    SourceCodeRenderer.LookupString(1345252298, 13L, 1), _
                    rightText}, 358, ChrW(302))
            Catch ex As Exception
                ShowError(ex, errorText)
            End Try
            Return footer
        End Function

        ''' <summary>
        ''' Replaces template tokens one after another, each step working on the result of the one
        ''' before. The project and file tokens take their values from State, ActiveSolution,
        ''' ActiveProject and ActiveItem at the moment of the call; the version, date and time
        ''' tokens come from the assembly and the clock. Because the Catch is empty, an exception
        ''' stops the expansion and returns the text as far as it got, with later tokens left in
        ''' place.
        ''' </summary>
        Friend Function ExpandTemplate(ByVal text As String) As String
            Dim token As String

            Try
                Logger.Initialize(StringDecryptor.LookupString(0, GetType(TemplateKeys), 272577279), OutlinePrinter.DecodeString(0, text, 2027932106), ResourceLookup.GetString(Nothing, Nothing, 1348464060, 8))

                ' Each of these tokens is tested with MatchesText and replaced only when present.
                ' When ActiveSolution is set, the token becomes its full name after NormalizeName;
                ' otherwise it becomes fallback text.
                token = TokenParser.DecodeCachedString(3, 667825028, Nothing)
                If ConfigReader.MatchesText(text, token, 87, "'"c) Then
                    If TryReset() Then
                        text = ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2)
                    ElseIf ActiveSolution IsNot Nothing Then
                        text = TextHelpers.ReplaceText(text, token, SplashForm.NormalizeName(ActiveSolution.FullName, 926, 967), ChrW(176), ChrW(204))
                    Else
                        text = TextHelpers.ReplaceText(text, token, ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4), ChrW(853), ChrW(809))
                    End If
                End If

                token = SourceCodeRenderer.LookupString(1345252302, 11L, 1)
                If ConfigReader.MatchesText(text, token, 495, ChrW(415)) Then
                    ' Filled only while State is Document. If ActiveProject's name is also an
                    ' existing directory, the directory's full path is used, and DirectoryInfo
                    ' resolves a relative name against the process's current directory. Otherwise
                    ' the bare project name goes in. No project, or any other State, gives
                    ' fallback text.
                    If State = ItemState.Document Then
                        If ActiveProject IsNot Nothing Then
                            If MainForm.DirectoryExists(ActiveProject.Name, 6, "7"c) Then
                                text = TextHelpers.ReplaceText(text, token, ProjectItemPrinter.GetDirectoryFullName(New System.IO.DirectoryInfo(ActiveProject.Name), ChrW(421), 430), ChrW(981), ChrW(937))
                            Else
                                text = TextHelpers.ReplaceText(text, token, ActiveProject.Name, ChrW(305), ChrW(333))
                            End If
                        Else
                            text = TextHelpers.ReplaceText(text, token, ResourceLookup.GetString(Nothing, Nothing, 1348464050, 6), ChrW(898), ChrW(1022))
                        End If
                    Else
                        text = TextHelpers.ReplaceText(text, token, ResourceLookup.GetString(Nothing, Nothing, 1348464060, 8), ChrW(19), "o"c)
                    End If
                End If

                token = PreviewPresenter.LookupString(1270822065, 5, ChrW(5))
                If ConfigReader.MatchesText(text, token, 257, ChrW(369)) Then
                    ' In Document state with a project, this token gets ActiveProject.FullName as
                    ' it stands. The next token gets the same FullName after NormalizeName.
                    If State = ItemState.Document Then
                        If ActiveProject IsNot Nothing Then
                            text = TextHelpers.ReplaceText(text, token, ActiveProject.FullName, ChrW(875), ChrW(791))
                        Else
                            text = TextHelpers.ReplaceText(text, token, ResourceLookup.GetString(Nothing, Nothing, 1348464052, 0), ChrW(505), ChrW(389))
                        End If
                    Else
                        text = TextHelpers.ReplaceText(text, token, ResourceLookup.GetString(Nothing, Nothing, 1348464049, 5), ChrW(631), ChrW(523))
                    End If
                End If

                token = Tokenizer.ReadTableString(6, 8849785, text, 2)
                If ConfigReader.MatchesText(text, token, 1005, ChrW(925)) Then
                    If State = ItemState.Document Then
                        If ActiveProject IsNot Nothing Then
                            text = TextHelpers.ReplaceText(text, token, SplashForm.NormalizeName(ActiveProject.FullName, 567, 622), ChrW(867), ChrW(799))
                        Else
                            text = TextHelpers.ReplaceText(text, token, ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4), "\"c, " "c)
                        End If
                    Else
                        text = TextHelpers.ReplaceText(text, token, ResourceLookup.GetString(Nothing, Nothing, 1348464053, 1), ChrW(218), ChrW(166))
                    End If
                End If

                ' The item tokens share one shape. In Document state with an ActiveItem, they get
                ' the item's name, its first file name, that file name normalised, or the file's
                ' last write time. Any other case gets fallback text.
                token = SourceCodeRenderer.LookupString(1345252314, 9L, 4)
                If ConfigReader.MatchesText(text, token, 1001, ChrW(921)) Then
                    If State = ItemState.Document Then
                        If ActiveItem IsNot Nothing Then
                            text = TextHelpers.ReplaceText(text, token, ActiveItem.Name, ChrW(992), ChrW(924))
                        Else
                            text = TextHelpers.ReplaceText(text, token, ResourceLookup.GetString(Nothing, Nothing, 1348464060, 8), ChrW(915), ChrW(1007))
                        End If
                    Else
                        text = TextHelpers.ReplaceText(text, token, ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2), ChrW(481), ChrW(413))
                    End If
                End If

                token = CodeTreeForm.ReadCachedText(2, 1926742155, "p"c)
                If ConfigReader.MatchesText(text, token, 4, "t"c) Then
                    If State = ItemState.Document Then
                        If ActiveItem IsNot Nothing Then
                            text = TextHelpers.ReplaceText(text, token, ActiveItem.FileNames(0), ChrW(672), ChrW(732))
                        Else
                            text = TextHelpers.ReplaceText(text, token, ResourceLookup.GetString(Nothing, Nothing, 1348464049, 5), ChrW(776), ChrW(884))
                        End If
                    Else
                        text = TextHelpers.ReplaceText(text, token, ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4), ChrW(364), ChrW(272))
                    End If
                End If

                token = OutlinePrinter.DecodeString(4, Nothing, 2027932126)
                If ConfigReader.MatchesText(text, token, 39, "W"c) Then
                    If State = ItemState.Document Then
                        If ActiveItem IsNot Nothing Then
                            text = TextHelpers.ReplaceText(text, token, SplashForm.NormalizeName(ActiveItem.FileNames(0), 720, 649), ChrW(493), ChrW(401))
                        Else
                            text = TextHelpers.ReplaceText(text, token, ResourceLookup.GetString(Nothing, Nothing, 1348464060, 8), ChrW(698), ChrW(710))
                        End If
                    Else
                        text = TextHelpers.ReplaceText(text, token, ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4), ChrW(21), "i"c)
                    End If
                End If

                token = Tokenizer.ReadTableString(25, 8849750, Nothing, 2)
                If ConfigReader.MatchesText(text, token, 268, ChrW(380)) Then
                    If State = ItemState.Document Then
                        If ActiveItem IsNot Nothing Then
                            ' The date is formatted with Date.ToString(), the current culture's
                            ' general pattern, so the same file prints differently under different
                            ' regional settings.
                            Dim fileName As String = Tokenizer.TransformText(ActiveItem.FileNames(0), ChrW(259), 342)
                            Dim modified As Date = OutlineRenderer.GetLastWriteTime(fileName, 181, 225)
                            text = TextHelpers.ReplaceText(text, token, modified.ToString(), ChrW(372), ChrW(264))
                        Else
                            text = TextHelpers.ReplaceText(text, token, ResourceLookup.GetString(Nothing, Nothing, 1348464053, 1), ChrW(188), ChrW(192))
                        End If
                    Else
                        text = TextHelpers.ReplaceText(text, token, ResourceLookup.GetString(Nothing, Nothing, 1348464049, 5), ChrW(218), ChrW(166))
                    End If
                End If

                token = OutlinePrinter.DecodeString(6, Nothing, 2027932157)
                If ConfigReader.MatchesText(text, token, 4, "t"c) Then
                    ' Unlike the item tokens, the project's last write time is used in both
                    ' Document and Project states. Every other state, or a missing project, gets
                    ' fallback text.
                    Select Case State
                        Case ItemState.Document, ItemState.Project
                            If ActiveProject IsNot Nothing Then
                                Dim fileName As String = Tokenizer.TransformText(ActiveProject.FullName, ChrW(588), 537)
                                Dim modified As Date = OutlineRenderer.GetLastWriteTime(fileName, 842, 798)
                                text = TextHelpers.ReplaceText(text, token, modified.ToString(), ChrW(755), ChrW(655))
                            Else
                                text = TextHelpers.ReplaceText(text, token, ResourceLookup.GetString(Nothing, Nothing, 1348464051, 7), ChrW(233), ChrW(149))
                            End If
                        Case Else
                            text = TextHelpers.ReplaceText(text, token, ResourceLookup.GetString(Nothing, Nothing, 1348464051, 7), ChrW(814), ChrW(850))
                    End Select
                End If

                ' From here on, tokens are replaced with String.Replace, without a presence test
                ' first. String.Replace is ordinal and case-sensitive regardless of Option Compare
                ' Text. If one token's text contains another's, replacing the shorter first would
                ' break the longer, so the order of these steps matters.
                token = PreviewPresenter.LookupString(1270822105, 7, ChrW(130))
                text = text.Replace(token, AboutDialog.VersionToString(OutlineBuilder.GetAssemblyVersion(TextUtilities.GetAssemblyInfo(My.Application, 708, 642), 173, ChrW(141)), 875, 807))

                token = StringDecryptor.LookupString(4, GetType(PrintViewType), 272577265)
                ' Now is read separately at each step, so the date and time pieces come from
                ' slightly different instants. Around midnight, the date part and the time part
                ' can disagree.
                text = text.Replace(token, FormatDateTime(Now, DateFormat.LongDate))

                token = Tokenizer.ReadTableString(28, 8850106, Nothing, 8)
                text = text.Replace(token, FormatDateTime(Now, DateFormat.LongTime))

                token = SourceCodeRenderer.LookupString(1345252337, 3L, 0)
                text = text.Replace(token, FormatDateTime(Now, DateFormat.LongDate) & OutlinePrinter.DecodeString(8, text, 2027932041) & FormatDateTime(Now, DateFormat.LongTime))

                token = ResourceLookup.GetString(Nothing, Nothing, 1348463954, 6)
                text = text.Replace(token, Now.ToString(SourceCodeRenderer.LookupString(1345252344, 8L, 4)))

                token = PreviewPresenter.LookupString(1270822117, 7, "-"c)
                text = text.Replace(token, ResourceLookup.GetString(Nothing, Nothing, 1348464052, 0))

                ' These last two replace only when the text contains a fetched marker. The text
                ' they replace is fetched by a different call from the one that is tested.
                If text.Contains(Tokenizer.ReadTableString(29, 8850107, Nothing, 6)) Then
                    text = text.Replace(Tokenizer.ReadTableString(22, 8850101, text, 8), SourceCodeRenderer.LookupString(1345252099, 7L, 6))
                End If

                If text.Contains(CodeTreeForm.ReadCachedText(2, 1926742121, "5"c)) Then
                    text = text.Replace(CodeTreeForm.ReadCachedText(4, 1926742127, "_"c), ResourceLookup.GetString(Nothing, Nothing, 1348463963, 6))
                End If

            Catch ex As Exception
            End Try

            Return text
        End Function

        ''' <summary>
        ''' Takes the path part of the project's FullName through EventHub.GetPathPart. Any
        ''' exception, including one from a Nothing project, gives the fallback text.
        ''' </summary>
        Friend Function GetProjectPath(ByVal project As EnvDTE.Project) As String
            Dim path As String
            Try
                path = EventHub.GetPathPart(project.FullName, 116, 121)
            Catch ex As Exception
                path = ResourceLookup.GetString(Nothing, Nothing, 1348464050, 6)
            End Try
            Return path
        End Function

        ''' <summary>
        ''' There is no Nothing check, so a Nothing project throws NullReferenceException.
        ''' </summary>
        Friend Function GetProjectUniqueName(ByVal project As EnvDTE.Project) As String
            Return project.UniqueName
        End Function

        ''' <summary>
        ''' The name of a project item kind; a kind that is none of these is returned as it is.
        ''' </summary>
        Friend Function GetKindName(ByVal kind As String) As String
            ' Option Compare Text makes these comparisons case-insensitive, so a kind GUID written
            ' in lower case still matches the EnvDTE constant.
            Select Case kind
                Case EnvDTE.Constants.vsProjectItemKindPhysicalFile
                    Return "PhysicalFile"
                Case EnvDTE.Constants.vsProjectItemKindPhysicalFolder
                    Return "PhysicalFolder"
                Case EnvDTE.Constants.vsProjectItemKindVirtualFolder
                    Return "VirtualFolder"
                Case EnvDTE.Constants.vsProjectItemKindSubProject
                    Return "SubProject"
                Case EnvDTE.Constants.vsProjectItemKindMisc
                    Return "Misc"
                Case EnvDTE.Constants.vsProjectItemKindSolutionItems
                    Return "SolutionItems"
                Case Else
                    Return kind
            End Select
        End Function

        ''' <summary>
        ''' An item with no files gets one fallback. An item whose Kind equals the fetched kind gets
        ''' the path part of its first file name. Any other item gets a second fallback.
        ''' </summary>
        Friend Function GetItemFileName(ByVal item As EnvDTE.ProjectItem) As String
            If item.FileCount < 1 Then
                Return ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4)
            End If

            If item.Kind = StringDecryptor.LookupString(2, GetType(PreviewForm), 272577527) Then
                Return EventHub.GetPathPart(item.FileNames(0), 568, 565)
            End If

            Return ResourceLookup.GetString(Nothing, Nothing, 1348464052, 0)
        End Function

#Region "Verifica el Tratamiento de Colores"

        ''' <summary>
        ''' The initial value is replaced on both paths. One kind gives the containing project's
        ''' UniqueName, a separator and the item name. Any other kind gives its first file name with
        ''' two substrings replaced in turn.
        ''' </summary>
        Friend Function GetItemDisplayName(ByVal item As EnvDTE.ProjectItem) As String
            Dim name As String = ResourceLookup.GetString(Nothing, Nothing, 1348464053, 1)

            If item.Kind = SourceCodeRenderer.LookupString(1345251675, 8L, 2) Then
                name = PagePreviewRenderer.JoinStrings(item.ContainingProject.UniqueName, CodeTreeForm.ReadCachedText(7, 1926742154, "n"c), item.Name, 858, ChrW(857))
            Else
                name = Replace(Tokenizer.ReplaceText(item.FileNames(0), CodeTreeForm.ReadCachedText(2, 1926742159, ChrW(155)), ResourceLookup.GetString(Nothing, Nothing, 1348463972, 5), 1, -1, CompareMethod.Text, 734, 662), OutlinePrinter.DecodeString(7, Nothing, 2027932059), CodeTreeForm.ReadCachedText(7, 1926742154, "?"c))
            End If

            Return name
        End Function

        ''' <summary>
        ''' Reads a project file's text to pick a language. If the first marker is present, a
        ''' section and then a type name are cut out and compared against four values: two give
        ''' Html, one gives Basic and one gives CSharp. Without that marker, another section's value
        ''' is uppercased, and only an Html match changes the result. Every other outcome is
        ''' KeyBeta.Default.
        ''' </summary>
        Friend Function DetectProjectKind(ByVal content As String) As TokenParser.KeyBeta
            Dim result As TokenParser.KeyBeta = TokenParser.KeyBeta.Default
            Dim text As String = content
            Dim marker As String = Tokenizer.ReadTableString(0, 8850057, Nothing, 4)
            Dim section As String
            Dim projectType As String

            If ContainsText(text, marker) Then
                text = TextHelpers.ReplaceText(Tokenizer.ReplaceText(text, PreviewPresenter.LookupString(1270822141, 1, ChrW(224)), Tokenizer.ReadTableString(11, 8850071, Nothing, 1), 1, -1, CompareMethod.Text, 811, 867), OutlinePrinter.DecodeString(5, Nothing, 2027932061), ResourceLookup.GetString(Nothing, Nothing, 1348464050, 6), ChrW(339), ChrW(303))
                marker = CodeTreeForm.ReadCachedText(2, 1926742100, ChrW(187))
                ' Each ExtractBetween feeds the next, so a missing marker at any step carries
                ' ExtractBetween's not-found text forward as the next step's input.
                section = ExtractBetween(text, marker)
                marker = Tokenizer.ReadTableString(13, 8850149, Nothing, 4)
                projectType = SplashForm.NormalizeName(TextHelpers.ReplaceText(MainForm2.TrimText(ExtractBetween(section, marker), ChrW(657), 702), PreviewPresenter.LookupString(1270822131, 0, "/"c), ResourceLookup.GetString(Nothing, Nothing, 1348464051, 7), ChrW(867), ChrW(799)), 454, 412)

                ' Select Case True runs the first Case whose test is True, so the order decides
                ' the result if two values could both match.
                Select Case True
                    Case EqualsIgnoreCase(projectType, CodeTreeForm.ReadCachedText(6, 1926742093, ChrW(184)))
                        result = TokenParser.KeyBeta.Html
                    Case EqualsIgnoreCase(projectType, SourceCodeRenderer.LookupString(1345252135, 6L, 8))
                        result = TokenParser.KeyBeta.Html
                    Case EqualsIgnoreCase(projectType, OutlinePrinter.DecodeString(3, Nothing, 2027932055))
                        result = TokenParser.KeyBeta.Basic
                    Case EqualsIgnoreCase(projectType, OutlinePrinter.DecodeString(4, content, 2027932075))
                        result = TokenParser.KeyBeta.CSharp
                    Case Else
                        result = TokenParser.KeyBeta.Default
                End Select
            Else
                marker = Tokenizer.ReadTableString(2, 8850145, Nothing, 4)
                section = ExtractBetween(text, marker)
                marker = Tokenizer.ReadTableString(30, 8850149, Nothing, 4)
                Dim value As String = ExtractBetween(section, marker)
                Dim suffix As String = PreviewPresenter.LookupString(1270822132, 3, "%"c)
                ' ToUpper here uses the current culture, as does the EqualsIgnoreCase test that
                ' follows.
                projectType = MainForm2.TrimText(ExtractBetween(value, suffix), ChrW(470), 505).Replace(PreviewPresenter.LookupString(1270822135, 4, ChrW(31)), ResourceLookup.GetString(Nothing, Nothing, 1348464049, 5)).ToUpper()

                suffix = SourceCodeRenderer.LookupString(1345252140, 9L, 3)
                If EqualsIgnoreCase(projectType, suffix) Then
                    result = TokenParser.KeyBeta.Html
                End If
            End If

            Return result
        End Function

        Friend Function GetSolutionPath(ByVal solution As EnvDTE.Solution) As String
            Return solution.FullName
        End Function

        ''' <summary>
        ''' True for any item that PrintItemText or IsFormItem accepts. Otherwise it is True only
        ''' when the item has a FileCodeModel, since TypeOf on Nothing is False. Any exception gives
        ''' False; for a Nothing item, PrintItemText returns False and IsFormItem then throws
        ''' reading Kind, which the Catch absorbs.
        ''' </summary>
        Friend Function IsCodeFile(ByVal item As EnvDTE.ProjectItem) As Boolean
            Dim result As Boolean = True

            Try
                If PrintItemText(item) = True Then Return True
                If IsFormItem(item) = True Then Return True

                Dim model As Object = item.FileCodeModel

                result = TypeOf model Is EnvDTE.FileCodeModel

            Catch ex As Exception
                result = False
            End Try

            Return result
        End Function

        ''' <summary>
        ''' IndexOfText reports 1-based positions with 0 for absent, so &gt;= 1 means found.
        ''' CompareMethod.Text is passed for the comparison.
        ''' </summary>
        Friend Function ContainsText(ByRef text As String, ByRef value As String) As Boolean
            Return Resources2.IndexOfText(1, text, value, CompareMethod.Text, 832, ChrW(769)) >= 1
        End Function

        ''' <summary>
        ''' True only when every character passes TextHelpers.IsLetterAt. When GetLength gives 0,
        ''' the loop never runs, so an empty value returns True.
        ''' </summary>
        Friend Function IsHexColor(ByVal value As String) As Boolean
            For index As Integer = 0 To MainForm2.GetLength(value, 958, 963) - 1
                If Not TextHelpers.IsLetterAt(value, index, 814, 814) Then
                    Return False
                End If
            Next

            Return True
        End Function

        Friend Function IsFolderProject(ByVal project As EnvDTE.Project) As Boolean
            Return project.Kind = FolderKindId
        End Function

        ''' <summary>
        ''' Nothing, or an item of another kind, gives False. Otherwise the normalised name is
        ''' tested against three patterns, and finally the name lowered with ToLower must end with a
        ''' fetched suffix. EndsWith without a comparison argument is culture-sensitive and
        ''' case-sensitive, so the suffix matches only as written.
        ''' </summary>
        Friend Function CanPrintItem(ByVal item As EnvDTE.ProjectItem) As Boolean
            Dim result As Boolean = False

            If item IsNot Nothing Then
                If item.Kind = StringDecryptor.LookupString(6, GetType(AboutDialog), 272577523) Then
                    If ConfigReader.MatchesText(PageBuilder.NormalizeText(item.Name, 715, 712), Tokenizer.ReadTableString(22, 8849580, Nothing, 4), 317, ChrW(338)) Then
                        result = True
                    ElseIf ConfigReader.MatchesText(PageBuilder.NormalizeText(item.Name, 292, 295), Tokenizer.ReadTableString(19, 8849551, Nothing, 7), 293, ChrW(330)) Then
                        result = True
                    ElseIf ConfigReader.MatchesText(PageBuilder.NormalizeText(item.Name, 136, 139), Tokenizer.ReadTableString(23, 8849590, Nothing, 6), 727, ChrW(696)) Then
                        result = True
                    ElseIf item.Name.ToLower().EndsWith(OutlinePrinter.DecodeString(1, Nothing, 2027931993)) Then
                        result = True
                    End If
                End If
            End If

            Return result
        End Function

        ''' <summary>
        ''' found and kind reflect the last regex match, because every match overwrites them. With
        ''' no matches at all, this returns False and kind stays vsCMElementOther.
        ''' </summary>
        Friend Function TryParseElementKind(ByVal line As String, ByRef kind As EnvDTE.vsCMElement) As Boolean
            ' A match counts only when it has more than one group and its first group contains a
            ' fetched text. The keyword is the last group's value, normalised. A counted match
            ' whose keyword fits no Case still sets found, but leaves kind as an earlier match set
            ' it.
            Dim matches As System.Text.RegularExpressions.MatchCollection = ControlHelpers.MatchPattern(line, TokenParser.DecodeCachedString(0, 667824992, Nothing), System.Text.RegularExpressions.RegexOptions.IgnoreCase, ChrW(186), 182)
            Dim found As Boolean = False

            kind = EnvDTE.vsCMElement.vsCMElementOther

            For Each match As System.Text.RegularExpressions.Match In matches
                If EventHub.CountGroups(Resources2.GetGroups(match, 136, ChrW(200)), 625, ChrW(609)) > 1 AndAlso FontColorImporter.FindTextPosition(PageBuilder.GetCaptureValue(OptionDictionary.GetGroupAt(Resources2.GetGroups(match, 588, ChrW(524)), 0, 627, 617), 46, 100), OutlinePrinter.DecodeString(7, Nothing, 2027932077), CompareMethod.Text, 948, 937) > 0 Then
                    Dim lastGroup As System.Text.RegularExpressions.Group = OptionDictionary.GetGroupAt(Resources2.GetGroups(match, 520, ChrW(584)), EventHub.CountGroups(Resources2.GetGroups(match, 732, ChrW(668)), 543, ChrW(527)) - 1, 697, 675)
                    Dim keyword As String = PageBuilder.NormalizeText(PageBuilder.GetCaptureValue(lastGroup, 523, 577), 804, 807)

                    Select Case keyword
                        Case CodeTreeForm.ReadCachedText(3, 1926742176, ChrW(18)), OutlinePrinter.DecodeString(2, Nothing, 2027931969)
                            kind = EnvDTE.vsCMElement.vsCMElementFunction
                        Case ResourceLookup.GetString(Nothing, Nothing, 1348464126, 5)
                            kind = EnvDTE.vsCMElement.vsCMElementClass
                        Case PreviewPresenter.LookupString(1270821997, 3, "H"c)
                            kind = EnvDTE.vsCMElement.vsCMElementNamespace
                        Case SourceCodeRenderer.LookupString(1345251662, 11L, 2)
                            kind = EnvDTE.vsCMElement.vsCMElementProperty
                        Case TokenParser.DecodeCachedString(7, 667824655, Nothing)
                            kind = EnvDTE.vsCMElement.vsCMElementModule
                    End Select

                    found = True
                Else
                    found = False
                End If
            Next

            Return found
        End Function

#End Region

        ''' <summary>
        ''' There are three outcomes: fallback text for Nothing, a second fallback for an item
        ''' without a code model, and otherwise the code model's Language, which EnvDTE reports as a
        ''' GUID string.
        ''' </summary>
        Friend Function GetItemLanguage(ByVal item As EnvDTE.ProjectItem) As String
            Dim language As String = ResourceLookup.GetString(Nothing, Nothing, 1348464050, 6)

            If item Is Nothing Then
                language = ResourceLookup.GetString(Nothing, Nothing, 1348464060, 8)
            ElseIf item.FileCodeModel Is Nothing Then
                language = ResourceLookup.GetString(Nothing, Nothing, 1348464052, 0)
            Else
                language = item.FileCodeModel.Language
            End If

            Return language
        End Function

        ''' <summary>
        ''' The item is only tested for Nothing; the answer comes from ProjectKindName. Any
        ''' non-Nothing item gives True whenever the current project kind is the C# id. IsVbItem,
        ''' IsCppItem and IsWebItem follow the same pattern with their own ids.
        ''' </summary>
        Friend Function IsCsharpItem(ByVal item As EnvDTE.ProjectItem) As Boolean
            Dim result As Boolean = False

            If item Is Nothing Then
                result = False
            ElseIf ProjectKindName = CsKindId Then
                result = True
            End If

            Return result
        End Function

        Friend Function IsWebProject(ByVal project As EnvDTE.Project) As Boolean
            ' Or evaluates each comparison, so project.Kind is read each time. The kinds are hidden
            ' strings: the host's own C# kind stands for the project the C# branches print.
            Return project.Kind = SharedKindId Or _
                   project.Kind = TokenParser.DecodeCachedString(6, 667825123, Nothing) Or project.Kind = VSLangProj.PrjKind.prjKindCSharpProject
        End Function

        Friend Function IsVbItem(ByVal item As EnvDTE.ProjectItem) As Boolean
            Dim result As Boolean = False

            If item Is Nothing Then
                result = False
            ElseIf ProjectKindName = VbKindId Then
                result = True
            End If

            Return result
        End Function

        Friend Function IsSetupProject(ByVal project As EnvDTE.Project) As Boolean
            Return project.Kind = SetupKindId
        End Function

        Friend Function IsCppItem(ByVal item As EnvDTE.ProjectItem) As Boolean
            Dim result As Boolean = False

            If item Is Nothing Then
                result = False
            ElseIf ProjectKindName = CppKindId Then
                result = True
            End If

            Return result
        End Function

        ''' <summary>
        ''' Unlike the item checks above, this reads item.Kind without a Nothing test, so a Nothing
        ''' item throws NullReferenceException. IsDesignerItem and IsResourceItem have the same
        ''' precondition.
        ''' </summary>
        Friend Function IsFormItem(ByVal item As EnvDTE.ProjectItem) As Boolean
            Dim result As Boolean = False

            If item.Kind = StringDecryptor.LookupString(5, GetType(FileMarkers), 272577520) Then
                If PageBuilder.NormalizeText(item.Name, 37, 38).EndsWith(Tokenizer.ReadTableString(30, 8849635, Nothing, 3)) Then
                    result = True
                End If
            End If

            Return result
        End Function

        ''' <summary>
        ''' OrElse stops at the first True, so the EndsWith test runs only when MatchesText fails.
        ''' </summary>
        Friend Function IsDesignerItem(ByVal item As EnvDTE.ProjectItem) As Boolean
            Dim result As Boolean = False

            If item.Kind = StringDecryptor.LookupString(3, GetType(ParseOptions), 272577526) Then
                If ConfigReader.MatchesText(PageBuilder.NormalizeText(item.Name, 215, 212), PreviewPresenter.LookupString(1270821919, 6, "="c), 437, ChrW(474)) OrElse _
                   PageBuilder.NormalizeText(item.Name, 496, 499).EndsWith(SourceCodeRenderer.LookupString(1345251733, 0L, 8)) Then
                    result = True
                End If
            End If

            Return result
        End Function

        Friend Function IsModelProject(ByVal project As EnvDTE.Project) As Boolean
            Return project.Kind = ModelKindId
        End Function

        Friend Function IsWebItem(ByVal item As EnvDTE.ProjectItem) As Boolean
            Dim result As Boolean = False

            If item Is Nothing Then
                result = False
            ElseIf ProjectKindName = WebKindId Then
                result = True
            End If

            Return result
        End Function

        Friend Function IsResourceItem(ByVal item As EnvDTE.ProjectItem) As Boolean
            Dim result As Boolean = False

            If item.Kind = StringDecryptor.LookupString(3, GetType(VSNETcodePrint2010.ColorEventArgs), 272577526) Then
                If PageBuilder.NormalizeText(item.Name, 180, 183).EndsWith(TokenParser.DecodeCachedString(4, 667824879, Nothing)) Then
                    result = True
                End If
            End If

            Return result
        End Function

        Friend Function TryReset() As Boolean
            Dim result As Boolean = True
            Try
                result = False
            Catch ex As Exception
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Decides from an item's kind, name and text whether it is accepted. A Nothing item or one
        ''' of another kind gives False, eight name patterns give True, and a ninth gives False.
        ''' Otherwise, an item whose file exists and whose name differs from a fetched value is
        ''' judged by how its open document's text begins. If the document is not open, the result
        ''' stays False.
        ''' </summary>
        Friend Function PrintItemText(ByVal item As EnvDTE.ProjectItem) As Boolean
            Dim result As Boolean = False

            If item Is Nothing Then Return result
            If item.Kind <> StringDecryptor.LookupString(2, GetType(TokenParser.ParseState), 272577527) Then Return result

            ' The ElseIf chain stops at the first pattern that matches, so a name that fits both
            ' an early pattern and the ninth still gives True.
            If ConfigReader.MatchesText(PageBuilder.NormalizeText(item.Name, 119, 116), Tokenizer.ReadTableString(12, 8849478, Nothing, 6), 21, "z"c) Then
                result = True
            ElseIf ConfigReader.MatchesText(PageBuilder.NormalizeText(item.Name, 112, 115), Tokenizer.ReadTableString(28, 8849576, Nothing, 0), 992, ChrW(911)) Then
                result = True
            ElseIf ConfigReader.MatchesText(PageBuilder.NormalizeText(item.Name, 847, 844), Tokenizer.ReadTableString(17, 8849536, Nothing, 8), 93, "2"c) Then
                result = True
            ElseIf ConfigReader.MatchesText(PageBuilder.NormalizeText(item.Name, 73, 74), Tokenizer.ReadTableString(0, 8849589, Nothing, 5), 39, "H"c) Then
                result = True
            ElseIf ConfigReader.MatchesText(PageBuilder.NormalizeText(item.Name, 877, 878), OutlinePrinter.DecodeString(4, Nothing, 2027931996), 295, ChrW(328)) Then
                result = True
            ElseIf ConfigReader.MatchesText(PageBuilder.NormalizeText(item.Name, 730, 729), PreviewPresenter.LookupString(1270821918, 7, ChrW(201)), 843, ChrW(804)) Then
                result = True
            ElseIf ConfigReader.MatchesText(PageBuilder.NormalizeText(item.Name, 213, 214), SourceCodeRenderer.LookupString(1345251743, 1L, 2), 741, ChrW(650)) Then
                result = True
            ElseIf ConfigReader.MatchesText(PageBuilder.NormalizeText(item.Name, 455, 452), OutlinePrinter.DecodeString(8, Nothing, 2027931744), 547, ChrW(588)) Then
                result = True
            ElseIf ConfigReader.MatchesText(PageBuilder.NormalizeText(item.Name, 849, 850), PreviewPresenter.LookupString(1270822256, 8, ChrW(3)), 814, ChrW(769)) Then
                result = False
            ElseIf MainForm2.FileExists(item.FileNames(0), 598, ChrW(607)) And PageBuilder.NormalizeText(item.Name, 520, 523) <> SourceCodeRenderer.LookupString(1345251746, 9L, 4) Then

                Dim openedDocument As Object
                If item.Document Is Nothing Then
                    Try
                        If PageBuilder.NormalizeText(item.Name, 537, 538) <> PreviewPresenter.LookupString(1270822265, 1, ChrW(7)) Then
                            openedDocument = Nothing
                        End If
                    Catch ex As Exception
                    End Try
                End If

                If item.Document IsNot Nothing Then
                    ' Document.Object with the fetched kind name returns the text model. A Nothing
                    ' result gives False.
                    Dim textDocument As EnvDTE.TextDocument = CType(item.Document.Object(SourceCodeRenderer.LookupString(1345251986, 5L, 2)), EnvDTE.TextDocument)

                    If textDocument Is Nothing Then
                        result = False
                    Else
                        ' The edit points are created at opposite ends and then moved: startPoint
                        ' to the start of the document and endPoint to its end. endPoint.Line is
                        ' therefore the last line number.
                        Dim startPoint As EnvDTE.EditPoint = textDocument.EndPoint.CreateEditPoint()
                        Dim endPoint As EnvDTE.EditPoint = textDocument.StartPoint.CreateEditPoint()
                        startPoint.StartOfDocument()
                        endPoint.EndOfDocument()

                        Dim header As String
                        Dim lineCount As Integer
                        Try
                            lineCount = endPoint.Line
                            If lineCount > 1 Then
                                lineCount -= 1
                            End If
                            header = startPoint.GetLines(1, lineCount)
                        Catch ex As Exception
                            header = ResourceLookup.GetString(Nothing, Nothing, 1348464053, 1)
                        End Try

                        ' After one substring is replaced and leading white space is trimmed, the
                        ' item is accepted only if the text begins with a fetched prefix.
                        ' StartsWith without a comparison argument is culture-sensitive and
                        ' case-sensitive.
                        header = header.Replace(Tokenizer.ReadTableString(10, 8849777, Nothing, 5), OutlinePrinter.DecodeString(7, Nothing, 2027932071)).TrimStart()
                        result = header.StartsWith(StringDecryptor.LookupString(1, GetType(FontEntry), 272577371))
                    End If
                End If
            End If

            Return result
        End Function

        Friend Function IsTestProject(ByVal project As EnvDTE.Project) As Boolean
            ' The kinds are hidden strings: the host's own VB kind stands for the project the VB writer prints.
            Return project.Kind = TestKindId Or _
                   project.Kind = SourceCodeRenderer.LookupString(1345251458, 4L, 2) Or project.Kind = VSLangProj.PrjKind.prjKindVBProject
        End Function

        ''' <summary>
        ''' Nothing, or an item of another kind, gives False; otherwise the normalised name must end
        ''' with a fetched suffix. IsBaseItem below has the same shape with its own kind and suffix.
        ''' </summary>
        Friend Function IsClassItem(ByVal item As EnvDTE.ProjectItem) As Boolean
            Dim result As Boolean = False

            If item IsNot Nothing Then
                If item.Kind = StringDecryptor.LookupString(8, GetType(TokenParser.ActionKind), 272577533) Then
                    If PageBuilder.NormalizeText(item.Name, 723, 720).EndsWith(OutlinePrinter.DecodeString(0, Nothing, 2027931752)) Then
                        result = True
                    End If
                End If
            End If

            Return result
        End Function

        Friend Function IsBaseItem(ByVal item As EnvDTE.ProjectItem) As Boolean
            Dim result As Boolean = False

            If item IsNot Nothing Then
                If item.Kind = StringDecryptor.LookupString(4, GetType(ResourceTable), 272577521) Then
                    If PageBuilder.NormalizeText(item.Name, 488, 491).EndsWith(Tokenizer.ReadTableString(21, 8849475, Nothing, 3)) Then
                        result = True
                    End If
                End If
            End If

            Return result
        End Function

        ''' <summary>
        ''' Turns each occurrence of one fetched character into the padding PadText gives for the
        ''' distance to the next stop, and returns text without that character unchanged. The stop
        ''' width is tabSize when that is non-zero or there is no ActiveProject. Otherwise it comes
        ''' from a Provider setting chosen by language, with Sql and Css sharing one. A width of 0,
        ''' including any language not listed, becomes 2.
        ''' </summary>
        Friend Function WrapText(ByVal text As String, Optional ByVal tabSize As Integer = 0, Optional ByVal language As TokenParser.KeyBeta = TokenParser.KeyBeta.Default) As String
            If FontColorImporter.FindTextPosition(text, ResourceLookup.GetString(Nothing, Nothing, 1348463968, 1), CompareMethod.Text, 480, 509) <= 0 Then
                Return text
            End If

            Dim size As Integer

            ' Or evaluates both sides. Either a missing ActiveProject or an explicit tabSize skips
            ' the Provider lookup.
            If ActiveProject Is Nothing Or tabSize <> 0 Then
                size = tabSize
            Else
                Select Case language
                    Case TokenParser.KeyBeta.Basic
                        size = Provider.SelectionStart()
                    Case TokenParser.KeyBeta.CSharp
                        size = Provider.CaretColumn()
                    Case TokenParser.KeyBeta.Cpp
                        size = Provider.LineNumber()
                    Case TokenParser.KeyBeta.JScript
                        size = Provider.ColorIndex()
                    Case TokenParser.KeyBeta.Html
                        size = Provider.FirstIndex()
                    Case TokenParser.KeyBeta.Xml
                        size = Provider.MaxLength()
                    Case TokenParser.KeyBeta.Sql
                        size = Provider.ScrollPosition()
                    Case TokenParser.KeyBeta.Css
                        size = Provider.ScrollPosition()
                    Case TokenParser.KeyBeta.PlainText
                        size = Provider.EndLine()
                End Select
            End If

            If size = 0 Then
                size = 2
            End If

            Dim characters As Char() = CharBuffer.GetChars(text, 433, 412)
            Dim builder As New System.Text.StringBuilder
            Dim column As Integer = 1

            For index As Integer = 0 To characters.Length - 1
                Dim character As String = TraceLogger.ConvertToString(characters(index), 185, ChrW(138))

                If character = ResourceLookup.GetString(Nothing, Nothing, 1348463968, 1) Then
                    ' Mod binds tighter than + and -, so this is size + 1 - (column Mod size).
                    ' With size 4, the stops fall at columns 1, 5 and 9. At column 1 it gives 4,
                    ' at column 3 it gives 2, and at column 4 the Mod is 0, giving 5, which the
                    ' next line turns into 1. In every case the next character lands on column 5.
                    Dim spaces As Integer = size + 1 - column Mod size
                    If spaces = size + 1 Then
                        spaces = 1
                    End If
                    CharBuffer.AppendText(builder, ProjectItemPrinter.PadText(spaces, ChrW(490), 495), 628, 593)
                    ' The padding counts as spaces columns. One fewer is added here because the
                    ' shared step below adds the last one.
                    column += spaces - 1
                Else
                    CharBuffer.AppendText(builder, character, 653, 680)
                End If

                ' Two fetched characters reset the column to 1, so tab stops are measured from the
                ' start of each line. Or evaluates both comparisons.
                If character = OutlinePrinter.DecodeString(8, text, 2027932072) Or character = OutlinePrinter.DecodeString(7, text, 2027931957) Then
                    column = 1
                Else
                    column += 1
                End If
            Next

            Return builder.ToString()
        End Function

        ''' <summary>
        ''' Strings of length 0 or 1 come back as given. Longer strings are rebuilt by walking the
        ''' indexes from the last down to 0 and appending what GetCharAt returns at each; for length
        ''' 3 the order is 2, 1, 0.
        ''' </summary>
        Friend Function RebuildText(ByVal text As String) As String
            If MainForm2.GetLength(text, 39, 90) <= 1 Then
                Return text
            End If

            Dim builder As New System.Text.StringBuilder
            For index As Integer = MainForm2.GetLength(text, 912, 1005) - 1 To 0 Step -1
                PrintOptionsForm.AppendChar(builder, SplashForm.GetCharAt(text, index, 895, ChrW(814)), ChrW(376), 323)
            Next

            Return builder.ToString()
        End Function

        ''' <summary>
        ''' Compares under the current culture, ignoring case, independent of Option Compare Text
        ''' and of ComparisonCulture.
        ''' </summary>
        Friend Function EqualsIgnoreCase(ByRef first As String, ByRef second As String) As Boolean
            Return OutlineRenderer.MatchesText(first, second, StringComparison.CurrentCultureIgnoreCase, 447, ChrW(416))
        End Function

        ''' <summary>
        ''' Tries three readings in order and uses the first that applies. A value TryParseInt
        ''' accepts goes through OutlinePrinter.ToColor. A value matching a fetched text goes
        ''' through StringDecryptor.ParseColor. Any value IsHexColor accepts goes to
        ''' ColorTranslator.FromHtml, which also knows named colours. Anything else falls back to
        ''' DarkRed, and a numeric string never reaches the later tests.
        ''' </summary>
        Friend Function ParseColor(ByVal value As String) As System.Drawing.Color
            Dim number As Integer

            If PagePreviewRenderer.TryParseInt(value, number, ChrW(541), 570) Then
                Return OutlinePrinter.ToColor(number, 896, ChrW(898))
            End If

            If TraceLogger2.MatchText(value, SourceCodeRenderer.LookupString(1345252004, 2L, 5), 504, 404) Then
                Return StringDecryptor.ParseColor(value, 252, 187)
            End If

            If IsHexColor(value) Then
                Return System.Drawing.ColorTranslator.FromHtml(value)
            End If

            Return System.Drawing.Color.DarkRed
        End Function

        Friend Sub ResetState()
            OutlineRenderer.WaitForEvents(ChrW(874), ChrW(844))
        End Sub

        ''' <summary>
        ''' A Nothing message is replaced by fallback text before the exception is shown. Each call
        ''' builds a new CharBuffer to display it.
        ''' </summary>
        Friend Sub ShowError(ByVal ex As System.Exception, ByVal message As String)
            Dim dialog As New CharBuffer()
            Dim text As String = message

            If message Is Nothing Then
                text = ResourceLookup.GetString(Nothing, Nothing, 1348464050, 6)
            End If

            dialog.ShowException(ex, text)
        End Sub

    End Module

End Namespace

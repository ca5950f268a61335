' Exposes read-only views of the importer's stored layout and settings values, and supplies small
' shared helpers for conversion, text search, table insertion and control access. The properties
' compute nothing: each returns a field of this partial class or a member of _defaultSettings,
' some cast to vsIndentStyle, so they reflect whatever values were last stored. Each shared
' generic helper wraps a single runtime or library call and needs no instance.
Imports EnvDTE

Namespace PrintPreview
    Partial Friend NotInheritable Class FontColorImporter

        ''' <summary>
        ''' Backing field for CaretColumn; like any Integer field it reads zero until assigned.
        ''' </summary>
        Private _caretColumn As Integer

        Friend ReadOnly Property LineCount() As Integer
            Get
                Return _lineCount
            End Get
        End Property

        ''' <summary>
        ''' CType from an integer to the vsIndentStyle enum does no range check, so a stored number
        ''' matching no enum member comes back unchanged; the same holds for every vsIndentStyle
        ''' property below.
        ''' </summary>
        Friend ReadOnly Property CurrentIndentStyle() As vsIndentStyle
            Get
                Return CType(_defaultSettings.Bottom, vsIndentStyle)
            End Get
        End Property

        Friend ReadOnly Property SelectionStart() As Integer
            Get
                Return _defaultSettings.Indent
            End Get
        End Property

        ''' <summary>
        ''' Property names and their sources differ: StartColumn returns _startLine, EndLine returns
        ''' _columnGap and LineNumber returns _headerHeight, so callers get that field's value as
        ''' stored.
        ''' </summary>
        Friend ReadOnly Property StartColumn() As Integer
            Get
                Return _startLine
            End Get
        End Property

        Friend ReadOnly Property EndLine() As Integer
            Get
                Return _columnGap
            End Get
        End Property

        Friend ReadOnly Property TabWidth() As Integer
            Get
                Return _defaultSettings.Width
            End Get
        End Property

        Friend ReadOnly Property DefaultIndentStyle() As vsIndentStyle
            Get
                Return CType(fontIndex, vsIndentStyle)
            End Get
        End Property

        Friend ReadOnly Property CaretColumn() As Integer
            Get
                Return _caretColumn
            End Get
        End Property

        Friend ReadOnly Property IndentWidth() As Integer
            Get
                Return _indentWidth
            End Get
        End Property

        Friend ReadOnly Property LineNumber() As Integer
            Get
                Return _headerHeight
            End Get
        End Property

        Friend ReadOnly Property SelectionLength() As Integer
            Get
                Return _defaultSettings.Height
            End Get
        End Property

        Friend ReadOnly Property BlankLineIndentStyle() As vsIndentStyle
            Get
                Return CType(blankLineStyle, vsIndentStyle)
            End Get
        End Property

        Friend ReadOnly Property ColorIndex() As Integer
            Get
                Return _footerHeight
            End Get
        End Property

        Friend ReadOnly Property ItemCount() As Integer
            Get
                Return _defaultSettings.Left
            End Get
        End Property

        Friend ReadOnly Property OutputIndentStyle() As vsIndentStyle
            Get
                Return CType(_defaultSettings.Padding, vsIndentStyle)
            End Get
        End Property

        Friend ReadOnly Property MaxLength() As Integer
            Get
                Return _defaultSettings.Extent
            End Get
        End Property

        Friend ReadOnly Property ItemHeight() As Integer
            Get
                Return _defaultSettings.Top
            End Get
        End Property

        Friend ReadOnly Property FirstIndex() As Integer
            Get
                Return _colorIndex
            End Get
        End Property

        Friend ReadOnly Property RowCount() As Integer
            Get
                Return _defaultSettings.Right
            End Get
        End Property

        Friend ReadOnly Property ColumnOffset() As Integer
            Get
                Return _columnCount
            End Get
        End Property

        Friend ReadOnly Property DisplayIndentStyle() As vsIndentStyle
            Get
                Return CType(_defaultSettings.Gap, vsIndentStyle)
            End Get
        End Property

        Friend ReadOnly Property ScrollPosition() As Integer
            Get
                Return _columnCount2
            End Get
        End Property

        ''' <summary>
        ''' Length is resolved by late binding on Object at run time, so T0 may be any type with a
        ''' Length member, such as a String or an array; a value without one raises
        ''' MissingMemberException, and Nothing also raises an exception.
        ''' </summary>
        Friend Shared Function ComputeTokenCount(Of T0)(value As T0, code1 As Char, code2 As Short) As Integer
            Return CInt(CObj(value).Length)
        End Function

        Friend Shared Function ReadTreeNodeImage(Of T0 As System.Windows.Forms.TreeNode)(node As T0, code1 As Short, code2 As Integer) As Integer
            Return node.ImageIndex
        End Function

        ''' <summary>
        ''' InStr returns the 1-based position of the first match, or 0 when search does not occur;
        ''' text "abcabc" with search "ca" gives 3. compareMode picks binary or case-insensitive
        ''' text comparison, and DirectCast throws unless both arguments are Strings.
        ''' </summary>
        Friend Shared Function FindTextPosition(Of T0 As Class, T1 As Class)(text As T1, search As T0, compareMode As CompareMethod, code1 As Integer, code2 As Integer) As Integer
            Return InStr(DirectCast(CObj(text), String), DirectCast(CObj(search), String), compareMode)
        End Function

        ''' <summary>
        ''' Convert.FromBase64String throws FormatException when the text is not well-formed Base64.
        ''' </summary>
        Friend Shared Function DecodeBase64Bytes(Of T0 As Class)(text As T0, code1 As Integer, code2 As Char) As Byte()
            Return Convert.FromBase64String(DirectCast(CObj(text), String))
        End Function

        Friend Shared Sub SetConnectingLinesColor(Of T0 As S1PrintPreviewControl.S1RenderSourceCode)(target As T0, color As System.Drawing.Color, code1 As Char, code2 As Char)
            target.ConnectingLinesColor = color
        End Sub

        ''' <summary>
        ''' IsNumeric is True for numeric values and for strings that parse as numbers; nothing is
        ''' converted here.
        ''' </summary>
        Friend Shared Function IsNumericValue(Of T0)(value As T0, code1 As Short, code2 As Integer) As Boolean
            Return IsNumeric(value)
        End Function

        ''' <summary>
        ''' Hashtable.Add throws ArgumentException when key is already present and
        ''' ArgumentNullException when key is Nothing.
        ''' </summary>
        Friend Shared Sub AddToTable(Of T0, T1, T2 As Hashtable)(table As T2, key As T1, value As T0, code1 As Char, code2 As Integer)
            table.Add(key, value)
        End Sub

        Friend Shared Function ReadNumericMaximum(Of T0 As System.Windows.Forms.NumericUpDown)(control As T0, code1 As Short, code2 As Char) As Decimal
            Return control.Maximum
        End Function

        ''' <summary>
        ''' CSng parses the string using the current culture, so "1.5" gives 1.5 where the decimal
        ''' separator is a period; text that does not parse throws InvalidCastException.
        ''' </summary>
        Friend Shared Function ToSingleValue(Of T0 As Class)(text As T0, code1 As Integer, code2 As Short) As Single
            Return CSng(DirectCast(CObj(text), String))
        End Function

        ''' <summary>
        ''' Plain field holder with no behavior; its fields read Nothing, False and zero until a
        ''' caller fills them.
        ''' </summary>
        Friend NotInheritable Class ItemListState
            Friend items As ArrayList
            Friend enabled As Boolean
            Friend count As Integer
            Friend index As Integer
        End Class

        Friend NotInheritable Class ContainerState
            Friend components As System.ComponentModel.IContainer
        End Class

        ''' <summary>
        ''' Groups references to form controls, a PrintOptionsForm and an IsolatedSettingsStore so
        ''' they travel as one object; it creates none of them.
        ''' </summary>
        Friend NotInheritable Class ControlSet
            Friend label As System.Windows.Forms.Label
            Friend button As System.Windows.Forms.Button
            Friend panel As System.Windows.Forms.Panel
            Friend treeView As System.Windows.Forms.TreeView
            Friend details As PrintOptionsForm
            Friend options As IsolatedSettingsStore
        End Class

    End Class
End Namespace

' Sets up tracing for the print preview and gathers small helpers that compare, join and split
' strings, pick drawing colours, read XML attributes and set values on render objects. In
' MatchText and GetNamedColor, the XOR of two integer key arguments chooses the branch. Most other
' helpers hand their inputs to one framework or render-object member. Creating a TraceLogger2
' resets process-wide trace settings and the shared switches. The nested OptionsControls keeps
' references to an options dialog's controls plus a change flag, and LabelData wraps one string.
' Option Compare Text makes the plain string "=" in MatchText compare case-insensitively.
Option Compare Text

Imports System.Runtime.InteropServices

Namespace PrintPreview

    ''' <summary>
    ''' The switches are shared by all instances, while the listener and stopwatch holder belong to
    ''' each instance.
    ''' </summary>
    Friend NotInheritable Class TraceLogger2
        ''' <summary>
        ''' Both switches are replaced every time an instance is built, so the most recently
        ''' constructed logger decides their names and settings.
        ''' </summary>
        Private Shared enabledSwitch As BooleanSwitch
        Private Shared levelSwitch As TraceSwitch
        Private listener As TextWriterTraceListener
        Private watchHolder As MainForm.StopwatchHolder

        Friend Sub New()
            ' Each instance gets a fresh stopwatch, which New Stopwatch() leaves stopped at zero
            ' elapsed time.
            watchHolder.Watch = New Stopwatch()
            ' The trace file goes in a temp directory and is named after the running assembly plus
            ' a looked-up suffix, so each application writes to its own file there.
            listener = New TextWriterTraceListener(IO.Path.Combine(StringDecryptor.GetTempDirectory(676, 713), My.Application.Info.AssemblyName & TokenParser.DecodeCachedString(3, 667826864, Nothing)))
            ' This is a global Trace setting: from now on the listeners in Trace.Listeners flush
            ' after every write, for the whole process and not just this instance.
            Trace.AutoFlush = True
            ' BooleanSwitch and TraceSwitch take a display name and a description; the framework
            ' reads their values from application configuration under that display name.
            enabledSwitch = New BooleanSwitch(StringDecryptor.LookupString(0, GetType(PrintOptionsForm.PaperSizeItem), 272578760), PreviewPresenter.LookupString(1270824659, 0, ChrW(25)))
            levelSwitch = New TraceSwitch(SourceCodeRenderer.LookupString(1345249937, 2L, 2), CodeTreeForm.ReadCachedText(7, 1926744456, "Ý"c))
        End Sub

        ''' <summary>
        ''' 0 (the key pair's XOR less 107): the texts are equal; 1: text starts with value.
        ''' </summary>
        Friend Shared Function MatchText(Of T0 As Class, T1 As Class)(ByVal text As T0, ByVal value As T1, ByVal key1 As Integer, ByVal key2 As Integer) As Boolean
            Select Case (key1 Xor key2) - 107
                Case 1
                    ' Example: keys 100 and 8 XOR to 108, and 108 less 107 is 1, so this prefix
                    ' test runs. A null text throws here, because CStr of Nothing stays Nothing.
                    Return CStr(CObj(text)).StartsWith(CStr(CObj(value)), StringComparison.CurrentCultureIgnoreCase)
                Case Else
                    ' Any result other than 1 ends up here, not just 0. VB's "=" treats Nothing as
                    ' an empty string, so a null and "" compare equal.
                    Return CStr(CObj(text)) = CStr(CObj(value))
            End Select
        End Function

        ''' <summary>
        ''' The parts follow each other as they are; callers put the separators among them.
        ''' </summary>
        Friend Shared Function JoinLines(ByVal parts As String(), ByVal key1 As Integer, ByVal key2 As Char) As String
            ' String.Concat treats null elements as empty strings, so they add nothing to the
            ' result.
            Return String.Concat(parts)
        End Function

        Friend Shared Sub SetIndentLevel(ByVal source As S1PrintPreviewControl.S1RenderSourceCode, ByVal level As Integer, ByVal key1 As Char, ByVal key2 As Char)
            ' The level is stored as given, with no range check here.
            source.IndentLevel = level
        End Sub

        Friend Shared Function SplitText(Of T0 As Class)(ByVal text As T0, ByVal separators As Char(), ByVal key1 As Integer, ByVal key2 As Integer) As String()
            ' Empty entries are kept, so "a,,b" split on a comma gives three parts with an empty
            ' middle one. A null or empty separator array splits on whitespace.
            Return CStr(CObj(text)).Split(separators)
        End Function

        ''' <summary>
        ''' The key pair's XOR less 35 picks the colour: 0 no alternating line colour, 2 a table's
        ''' background, 3 its text, 4 a title's text, 5 the highlight of a selected list entry.
        ''' </summary>
        Friend Shared Function GetNamedColor(ByVal key1 As Integer, ByVal key2 As Integer) As System.Drawing.Color
            Select Case (key1 Xor key2) - 35
                Case 0
                    Return System.Drawing.Color.Transparent
                Case 2
                    Return System.Drawing.Color.White
                Case 5
                    Return System.Drawing.SystemColors.Highlight
                Case Else
                    ' Results 1, 3 and 4, and any value outside 0 to 5, all return Black. For
                    ' example, keys 35 and 0 give 0 and therefore Transparent.
                    Return System.Drawing.Color.Black
            End Select
        End Function

        Friend Shared Function GetAttributes(Of T0 As Xml.XmlNode)(ByVal node As T0, ByVal key1 As Char, ByVal key2 As Integer) As Xml.XmlAttributeCollection
            ' XmlNode.Attributes returns Nothing for nodes that are not elements, so callers must
            ' check before indexing.
            Return node.Attributes
        End Function

        Friend Shared Sub SetForeground(Of T0 As S1PrintPreviewControl.clsFont, T1 As Class)(ByVal font As T0, ByVal color As T1, ByVal key1 As Char, ByVal key2 As Integer)
            ' The colour object is converted with CStr, so Foreground holds the colour's text
            ' form, not a Color value.
            font.Foreground = CStr(CObj(color))
        End Sub

        Friend Shared Function GetBlueComponent(ByVal color As System.Drawing.Color, ByVal key1 As Integer, ByVal key2 As Integer) As Byte
            ' The blue channel is a byte from 0 to 255, for example 255 for White and 0 for Black.
            Return color.B
        End Function

        ''' <summary>
        ''' The empty constructor leaves every control reference as Nothing and HasChanges as False
        ''' until a caller assigns them.
        ''' </summary>
        Friend NotInheritable Class OptionsControls
            Friend FormatCombo As ComboBox
            Friend ColorCombo As ComboBox
            Friend IconList As ImageList
            Friend StatusPanel As StatusBarPanel
            Friend StatusBarControl As StatusBar
            Friend PreviewPicture As PictureBox
            Friend GeneralTab As TabPage
            Friend GeneralGroup As GroupBox
            Friend RadioLeft As RadioButton
            Friend RadioCenter As RadioButton
            Friend RadioRight As RadioButton
            Friend OptionCheck As CheckBox
            Friend SecondTab As TabPage
            Friend FooterTextBox As TextBox
            Friend FooterButton As Button
            Friend ThirdTab As TabPage
            Friend HeaderRichText As RichTextBox
            Friend FourthTab As TabPage
            Friend HeaderGroup As GroupBox
            Friend HeaderLabel As Label
            Friend ToolBarControl As ToolBar
            Friend ToolBarItem As ToolBarButton
            Friend BrowseButton As Button
            Friend BrowseLabel As Label
            Friend BrowseGroup As GroupBox
            Friend ResetButton As Button
            Friend MarginNumeric As NumericUpDown
            Friend MarginColor As VSNETcodePrint2010.ColorPicker
            Friend BorderColor As VSNETcodePrint2010.ColorPicker
            Friend MarginLabel As Label
            Friend FontLabel As Label
            Friend FontCombo As ComboBox
            Friend FontTab As TabPage
            Friend FontGroup As GroupBox
            Friend FontBoldCheck As CheckBox
            Friend FontButton As Button
            Friend FontRadio As RadioButton
            Friend FontSizeLabel As Label
            Friend FontSizeNumeric As NumericUpDown
            Friend FontItalicCheck As CheckBox
            Friend ColorGroup As GroupBox
            Friend ColorRadioOne As RadioButton
            Friend ColorRadioTwo As RadioButton
            Friend ColorRadioThree As RadioButton
            Friend ColorRadioFour As RadioButton
            Friend ColorPreview As PictureBox
            Friend ShadeGroup As GroupBox
            Friend ShadeCombo As ComboBox
            Friend ShadeNumeric As NumericUpDown
            Friend ShadeSpacing As NumericUpDown
            Friend ShadeWidth As NumericUpDown
            Friend LineLabel As Label
            Friend LineWidthLabel As Label
            Friend LineColorLabel As Label
            Friend LineGroup As GroupBox
            Friend LineStyleCombo As ComboBox
            Friend LineColorCombo As ComboBox
            Friend LineEndCombo As ComboBox
            Friend LineEndLabel As Label
            Friend PaperLabel As Label
            Friend PaperCombo As ComboBox
            Friend PaperSizeCombo As ComboBox
            Friend PaperTab As TabPage
            Friend MarginsGroup As GroupBox
            Friend MarginsLabel As Label
            Friend OrientationLabel As Label
            Friend BackColorPicker As VSNETcodePrint2010.ColorPicker
            Friend WrapCheck As CheckBox
            Friend TextColorPicker As VSNETcodePrint2010.ColorPicker
            Friend PrintBorderCheck As CheckBox
            Friend ZoomCombo As ComboBox
            Friend ZoomLabel As Label
            Friend ShowRulersCheck As CheckBox
            Friend ShowGridCheck As CheckBox
            Friend HasChanges As Boolean

            Friend Sub New()
            End Sub
        End Class

        ''' <summary>
        ''' Auto layout lets the runtime choose the field arrangement, so this structure must not be
        ''' passed to native code that expects a fixed layout.
        ''' </summary>
        <StructLayout(LayoutKind.Auto)>
        Friend Structure LabelData
            ''' <summary>
            ''' Defaults to Nothing. Because LabelData is a value type, assigning it copies the
            ''' string reference into a new LabelData.
            ''' </summary>
            Friend Text As String
        End Structure
    End Class

End Namespace

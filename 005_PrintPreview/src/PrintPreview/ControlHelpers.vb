' Static helpers that each perform a single property read, property assignment or method call on a
' control, tree node, assembly, regex, resource manager or rendering object. Callers pass the
' target and any value, plus two trailing key arguments, which only RenderLine reads. The shared
' constructor calls Bootstrapper.Initialize before any helper first runs.
Imports System.Reflection
Imports System.Resources
Imports System.Text.RegularExpressions
Imports S1PrintPreviewControl

Namespace PrintPreview
Friend NotInheritable Class ControlHelpers

    Friend SettingText As String
    Friend SettingCount As Integer
    Friend SettingIndex As Integer
    Friend IsSettingEnabledA As Boolean
    Friend IsSettingEnabledB As Boolean
    Friend IsSettingEnabledC As Boolean
    Friend IsSettingEnabledD As Boolean
    Friend IsSettingEnabledE As Boolean

    ''' <summary>
    ''' A shared constructor runs once, before the first access to any shared member, so
    ''' Bootstrapper.Initialize always precedes the first helper call.
    ''' </summary>
    Shared Sub New()
        Bootstrapper.Initialize()
    End Sub

    ''' <summary>
    ''' For a root node Parent is Nothing, so callers must handle a Nothing result.
    ''' </summary>
    Friend Shared Function GetParentNode(Of T0 As TreeNode)(ByVal node As T0, ByVal key1 As Integer, ByVal key2 As Integer) As TreeNode
        Return node.Parent
    End Function

    Friend Shared Function GetAssemblyLocation(Of T0 As [Assembly])(ByVal asm As T0, ByVal key1 As Short, ByVal key2 As Char) As String
        Return asm.Location
    End Function

    ''' <summary>
    ''' DirectCast to String means input and pattern must be Strings (or Nothing) at runtime; any
    ''' other reference type throws InvalidCastException before Regex runs.
    ''' </summary>
    Friend Shared Function MatchPattern(Of T0 As Class, T1 As Class)(ByVal input As T0, ByVal pattern As T1, ByVal options As RegexOptions, ByVal key1 As Char, ByVal key2 As Integer) As MatchCollection
        Return Regex.Matches(DirectCast(CObj(input), String), DirectCast(CObj(pattern), String), options)
    End Function

    Friend Shared Sub SetColumnSeparator(Of T0 As S1RenderGrid)(ByVal grid As T0, ByVal separator As Char, ByVal key1 As Short, ByVal key2 As Integer)
        grid.ColumnSeparator = separator
    End Sub

    Friend Shared Sub ShowControl(Of T0 As Control)(ByVal ctl As T0, ByVal key1 As Short, ByVal key2 As Short)
        ctl.Show()
    End Sub

    Friend Shared Function GetLineNumberStyle(Of T0 As S1RenderSourceCode)(ByVal source As T0, ByVal key1 As Short, ByVal key2 As Char) As C1.C1Preview.Style
        Return source.LineNumberStyle
    End Function

    Friend Shared Sub SetAlternativeLineColor(Of T0 As S1RenderSourceCode)(ByVal source As T0, ByVal lineColor As Color, ByVal key1 As Short, ByVal key2 As Integer)
        source.AlternativeLineColor = lineColor
    End Sub

    Friend Shared Sub RenderLine(Of T0 As S1RenderSourceCode)(ByVal source As T0, ByVal key1 As Char, ByVal key2 As Char)
        ' The action comes from XORing the two key characters and subtracting 90, e.g. key1 =
        ' ChrW(0), key2 = "Z" (90) gives 0 and NewLine, while key2 = "[" (91) gives 1 and an
        ' outline marker; any other result does nothing.
        Select Case (AscW(key2) Xor AscW(key1)) - 90
            Case 0
                source.NewLine()
            Case 1
                source.RenderOutlineMarker()
        End Select
    End Sub

    ''' <summary>
    ''' Hex returns uppercase digits without zero padding, e.g. 10 gives "A" and 255 gives "FF", so
    ''' results are one or two characters long.
    ''' </summary>
    Friend Shared Function ToHexString(ByVal value As Byte, ByVal key1 As Char, ByVal key2 As Char) As String
        Return Hex(value)
    End Function

    Friend Shared Sub SetFlatStyle(Of T0 As ButtonBase)(ByVal button As T0, ByVal style As FlatStyle, ByVal key1 As Integer, ByVal key2 As Integer)
        button.FlatStyle = style
    End Sub

    Friend Shared Sub SetCheckState(Of T0 As CheckBox)(ByVal box As T0, ByVal state As CheckState, ByVal key1 As Char, ByVal key2 As Integer)
        box.CheckState = state
    End Sub

    ''' <summary>
    ''' The name must be a String at runtime; ResourceManager.GetObject returns Nothing when no
    ''' resource has that name.
    ''' </summary>
    Friend Shared Function GetResourceObject(Of T0 As Class, T1 As ResourceManager)(ByVal manager As T1, ByVal name As T0, ByVal key1 As Integer, ByVal key2 As Short) As Object
        Return manager.GetObject(DirectCast(CObj(name), String))
    End Function

    Friend Shared Sub SetAcceptsReturn(Of T0 As TextBox)(ByVal box As T0, ByVal value As Boolean, ByVal key1 As Char, ByVal key2 As Integer)
        box.AcceptsReturn = value
    End Sub

    Friend Shared Function GetStatusPanels(Of T0 As StatusBar)(ByVal bar As T0, ByVal key1 As Short, ByVal key2 As Char) As StatusBar.StatusBarPanelCollection
        Return bar.Panels
    End Function

    Friend Shared Sub SetChecked(Of T0 As CheckBox)(ByVal box As T0, ByVal value As Boolean, ByVal key1 As Short, ByVal key2 As Short)
        box.Checked = value
    End Sub

    Friend Shared Function IsBold(Of T0 As clsFont)(ByVal font As T0, ByVal key1 As Short, ByVal key2 As Char) As Boolean
        Return font.Bold
    End Function

    Friend Shared Sub SetPushed(Of T0 As ToolBarButton)(ByVal button As T0, ByVal value As Boolean, ByVal key1 As Char, ByVal key2 As Short)
        button.Pushed = value
    End Sub

End Class
End Namespace

' A Windows Forms control that shows the selected color as a toggle button, with the color's name
' or RGB values written in contrasting text. Checking the button runs the design-time ColorEditor,
' hosted by a private editor service. That service shows the editor's control in a borderless
' DropDownForm and blocks in a message-pumping loop until the form hides. A color is applied only
' when the form closed without losing activation. Option Compare Text makes the InStr searches in
' ExtractSubstring and LocateText case-insensitive.
Option Compare Text

Imports System.ComponentModel
Imports System.Windows.Forms.Design
Imports System.Runtime.InteropServices
Imports System.Drawing.Design

Namespace VSNETcodePrint2010
    Public Delegate Sub colorEventHandler(ByVal sender As Object, ByVal e As ColorEventArgs)

    '/// <summary>
    '/// Allows the user to pick a color by clicking a drop-down button.
    '/// </summary>
    <DefaultProperty("Color"), DefaultEvent("ColorChanged")> Public Class ColorPicker
        '/// <summary>
        '/// Creates a new instance of the ColorPicker class.
        '/// </summary>
        '/// <param name="c">The initial color of the new instance.</param>
        Public Sub New(ByVal c As Color)
            MyBase.New()
            InitializeComponent()
            ' The button fills the control and is its only visible part. Its BackColor is the only
            ' storage for the selected color.
            button = New CheckBox
            button.Appearance = Appearance.Button
            button.Image = PreviewBox.Image
            button.ImageAlign = ContentAlignment.MiddleRight
            button.FlatStyle = FlatStyle.Popup
            button.Dock = DockStyle.Fill
            button.TextAlign = ContentAlignment.MiddleCenter
            ' SetColor does not raise ColorChanged, so building the control fires no event.
            Me.SetColor(c)
            Controls.Add(button)
            ' One service instance is kept and reused for every drop-down. It holds this control
            ' so it can position the form and find the owning form.
            pickerSvc = New WindowsFormsEditorService(Me)
        End Sub

        '/// <summary>
        '/// Creates a new instance of the ColorPicker class.
        '/// </summary>
        Public Sub New()
            Me.New(ColorPicker.DefaultForeColor)
        End Sub
        '/// <summary>
        '/// The currently selected color.
        '/// </summary>
        <Description("The currently selected color."), DefaultValue(GetType(Color), "Black"), Category("Appearance")> _
        Public Property Color() As Color
            Get
                Return button.BackColor
            End Get
            Set(ByVal Value As Color)
                SetColor(Value)
                ' The event is raised on every set, even when the value equals the current color.
                RaiseEvent ColorChanged(Me, New ColorEventArgs(Value))
            End Set
        End Property
        Private textDisp As Boolean = True
        '/// <summary>
        '/// True meanse the control displays the currently selected color's name, False otherwise.
        '/// </summary>
        <Description("True meanse the control displays the currently selected color's name, False otherwise."), DefaultValue(True), Category("Appearance")> _
        Public Property TextDisplayed() As Boolean
            Get
                Return textDisp
            End Get
            Set(ByVal Value As Boolean)
                textDisp = Value
                ' Reapplying the current color rebuilds the button text for the new setting.
                SetColor(Color)
            End Set
        End Property
        ''' <summary>
        ''' Text comes from Color.ToString. "Color [Red]" yields the token "Red", which has no "=",
        ''' so the name is shown. "Color [A=255, R=10, G=20, B=30]" yields a token with "=", so "10,
        ''' 20, 30" is shown.
        ''' </summary>
        Private Sub SetColor(ByVal c As Color)
            button.BackColor = c
            button.ForeColor = GetInverseColor(c)
            If (textDisp) Then
                Dim s As String = c.ToString
                Dim tok As String = LocateText(ExtractSubstring(s, "["), "]")
                If tok.Contains("=") Then
                    button.Text = c.R.ToString & ", " & c.G.ToString & ", " & c.B.ToString
                Else
                    button.Text = c.Name
                End If
            Else
                button.Text = String.Empty
            End If
        End Sub
        ''' <summary>
        ''' Widening to Integer keeps the Byte sum from overflowing. The sum runs from 0 to 765, and
        ''' 382 is about half. For example, (200, 200, 0) sums to 400 and gets black text, while
        ''' (100, 100, 100) sums to 300 and gets white text.
        ''' </summary>
        Private Function GetInverseColor(ByVal c As Color) As Color
            Select Case (CInt(c.R) + CInt(c.G) + CInt(c.B))
                Case Is > 382
                    Return Color.Black
                Case Else
                    Return Color.White
            End Select
        End Function
        ''' <summary>
        ''' Checking blocks inside ShowPickerDropDown until the form hides. The Unchecked reset
        ''' there re-enters this handler, but by then the service has dropped its form, so
        ''' CloseDropDown does nothing.
        ''' </summary>
        Private Sub button_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles button.CheckStateChanged
            If (button.CheckState = CheckState.Checked) Then
                ShowPickerDropDown()
            Else
                CloseDropDown()
            End If
        End Sub

        Private Sub ShowPickerDropDown()
            Try
                Dim drop As New ColorEditor
                ' EditValue gets the editor service from pickerSvc and calls DropDownControl,
                ' which returns only after the form is hidden.
                Dim after As Object = drop.EditValue(pickerSvc, Me.Color)
                If Not after Is Nothing Then
                    ' IsResultSet is True when the form closed by losing activation, as when the
                    ' user clicks elsewhere. In that case the color is left unchanged.
                    If Not pickerSvc.IsResultSet Then
                        Me.Color = after
                    End If
                End If
                button.CheckState = CheckState.Unchecked
            Catch e As Exception
            End Try
        End Sub

        Private Sub CloseDropDown()
            pickerSvc.CloseDropDown()
        End Sub

        ''' <summary>
        ''' Returns the text after the first marker, or "" if the marker is absent. In "Color
        ''' [Red]", "[" is at position 7, so Mid(s, 8, 4) gives "Red]". Mid clips any length that
        ''' runs past the end.
        ''' </summary>
        Friend Function ExtractSubstring(ByRef source As String, ByRef marker As String) As String
            Dim pos As Integer = InStr(1, source, marker)
            If pos = 0 Then
                Return ""
            End If
            Return Mid(source, Len(marker) + pos, Len(source) - pos)
        End Function

        ''' <summary>
        ''' Returns the text before the first marker, or "" if absent. For "Red]" the result is
        ''' "Red". An empty result contains no "=", so SetColor falls back to the color's name.
        ''' </summary>
        Friend Function LocateText(ByRef source As String, ByRef marker As String) As String
            Dim pos As Integer = InStr(1, source, marker)
            If pos = 0 Then
                Return ""
            End If
            Return Mid(source, 1, pos - 1)
        End Function

        ''' <summary>
        ''' The result depends only on box.Checked.
        ''' </summary>
        Friend Shared Function IsChecked(Of T0 As CheckBox)(ByVal box As T0, ByVal key As Integer, ByVal check As Integer) As Boolean
            Return box.Checked
        End Function

        ''' <summary>
        ''' Empties the font list so that a reload replaces its fonts.
        ''' </summary>
        Friend Shared Sub ClearFonts(Of T0 As S1PrintPreviewControl.clsFonts)(ByVal fonts As T0, ByVal key As Integer, ByVal check As Integer)
            ' Only fonts.Clear is called; key and check play no part.
            fonts.Clear()
        End Sub

        ''' <summary>
        ''' The text a collapsed outlined region shows in the editor.
        ''' </summary>
        Friend Shared Function GetBannerText(Of T0 As OutlinesSupport.Outline)(ByVal outline As T0, ByVal key As Char, ByVal check As Integer) As String
            Return outline.BannerText
        End Function

        ''' <summary>
        ''' The result depends only on box.SelectedText.
        ''' </summary>
        Friend Shared Function GetSelectedText(Of T0 As RichTextBox)(ByVal box As T0, ByVal key As Char, ByVal check As Char) As String
            Return box.SelectedText
        End Function

        ''' <summary>
        ''' WithEvents lets the Handles clause wire CheckStateChanged to button_CheckedChanged.
        ''' </summary>
        Private WithEvents button As CheckBox
        Public Event ColorChanged As colorEventHandler
        Private pickerSvc As WindowsFormsEditorService

        ''' <summary>
        ''' The form is borderless and kept out of the taskbar. KeyPreview lets Escape reach the
        ''' form before the hosted control does. A manual start position keeps the location that
        ''' PositionForm sets.
        ''' </summary>
        Friend NotInheritable Class DropDownForm
            Inherits Form

            ''' <summary>
            ''' Set when activation is lost without MarkClosed, meaning the user dismissed the
            ''' drop-down.
            ''' </summary>
            Private wasDeactivated As Boolean
            ''' <summary>
            ''' Lets a deactivation caused by the editor's own close be told apart from a click
            ''' elsewhere.
            ''' </summary>
            Private markedClosed As Boolean

            Public Sub New()
                FormBorderStyle = FormBorderStyle.None
                ShowInTaskbar = False
                KeyPreview = True
                StartPosition = FormStartPosition.Manual
                Dim p As New Panel
                p.BorderStyle = BorderStyle.FixedSingle
                p.Dock = DockStyle.Fill
                Me.Controls.Add(p)
            End Sub

            Public Sub AddControl(ByVal c As Control)
                ' Relies on the panel added in the constructor staying at Controls(0).
                CType(Me.Controls(0), Panel).Controls.Add(c)
            End Sub

            Public ReadOnly Property IsClosing() As Boolean
                Get
                    Return wasDeactivated
                End Get
            End Property

            ''' <summary>
            ''' The flag is set before Hide so that any deactivation the hide causes is not reported
            ''' through IsClosing.
            ''' </summary>
            Public Sub MarkClosed()
                markedClosed = True
                Me.Hide()
            End Sub

            Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
                MyBase.OnKeyDown(e)
                ' Only an unmodified Escape hides the form, and hiding ends DoModalLoop.
                If e.Modifiers = Keys.None Then
                    If e.KeyCode = Keys.Escape Then
                        Me.Hide()
                    End If
                End If
            End Sub

            ''' <summary>
            ''' Every deactivation hides the form, which also ends the modal loop.
            ''' </summary>
            Protected Overrides Sub OnDeactivate(ByVal e As EventArgs)
                Owner = Nothing
                MyBase.OnDeactivate(e)
                If Not markedClosed Then
                    wasDeactivated = True
                End If
                Me.Hide()
            End Sub
        End Class

        ''' <summary>
        ''' Implements just enough of IWindowsFormsEditorService for ColorEditor. GetService returns
        ''' itself only for that interface, and ShowDialog throws.
        ''' </summary>
        Private NotInheritable Class WindowsFormsEditorService
            Implements IWindowsFormsEditorService, IServiceProvider

            Private picker As ColorPicker
            Private dropDown As DropDownForm
            Private dropDownDeactivated As Boolean

            Public Sub New(ByVal c As ColorPicker)
                picker = c
            End Sub

            Public ReadOnly Property IsResultSet() As Boolean
                Get
                    Return dropDownDeactivated
                End Get
            End Property

            Public Sub CloseDropDown() Implements IWindowsFormsEditorService.CloseDropDown
                If Not dropDown Is Nothing Then
                    dropDown.MarkClosed()
                End If
            End Sub

            ''' <summary>
            ''' Each call builds a fresh form sized to the editor's control. The owner is set only
            ''' when the top-level ancestor is a Form. The call returns after DoModalLoop ends.
            ''' </summary>
            Public Sub DropDownControl(ByVal c As Control) Implements IWindowsFormsEditorService.DropDownControl
                dropDownDeactivated = False
                dropDown = New DropDownForm
                dropDown.Bounds = c.Bounds
                dropDown.AddControl(c)
                Dim owner As Control = GetRootControl(picker)
                If Not owner Is Nothing Then
                    If TypeOf owner Is Form Then
                        dropDown.Owner = CType(owner, Form)
                    End If
                End If
                Me.PositionForm()
                dropDown.Show()
                Me.DoModalLoop()
                ' IsClosing must be read before the form is disposed.
                dropDownDeactivated = dropDown.IsClosing
                dropDown.Dispose()
                dropDown = Nothing
            End Sub

            Public Function ShowDialog(ByVal c As Form) As DialogResult Implements IWindowsFormsEditorService.ShowDialog
                Throw New NotSupportedException
            End Function

            Public Function GetService(ByVal serviceType As Type) As Object Implements IServiceProvider.GetService
                If serviceType Is GetType(IWindowsFormsEditorService) Then
                    Return Me
                End If
                Return Nothing
            End Function

            ''' <summary>
            ''' DoEvents processes the drop-down's input while the caller stays blocked. The loop
            ''' exits when Escape, deactivation or MarkClosed hides the form.
            ''' </summary>
            Private Sub DoModalLoop()
                While dropDown.Visible
                    Application.DoEvents()
                    ' This waits 5 ms per pass, so the loop does not spin.
                    System.Threading.Thread.Sleep(5)
                End While
            End Sub

            ''' <summary>
            ''' Requires picker.Parent to be non-null. X is clamped into the primary screen's
            ''' working area. The form goes below the picker when it fits, otherwise above. For
            ''' example, with the bottom at 1040, a picker at Y 900 of height 24, and a form of
            ''' height 200, 1124 exceeds 1040, so Y becomes 700.
            ''' </summary>
            Private Sub PositionForm()
                Dim loc As Point = picker.Parent.PointToScreen(picker.Location)
                Dim bounds As Rectangle = Screen.PrimaryScreen.WorkingArea
                If loc.X < bounds.Left Then
                    loc.X = bounds.Left
                ElseIf loc.X + dropDown.Width > bounds.Right Then
                    loc.X = bounds.Right - dropDown.Width
                End If
                If (loc.Y + picker.Height + dropDown.Height > bounds.Bottom) Then
                    loc.Offset(0, -dropDown.Height)
                Else
                    loc.Offset(0, picker.Height)
                End If
                dropDown.Location = loc
            End Sub

            Private Function GetRootControl(ByVal c As Control) As Control
                ' Climbs to the topmost ancestor; the caller uses it as owner only if it is a
                ' Form.
                While Not c.Parent Is Nothing
                    c = c.Parent
                End While
                Return c
            End Function
        End Class

        ''' <summary>
        ''' These three pass-through overrides hide the inherited color and text properties from the
        ''' designer and IntelliSense. The visible color and text live on the button.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
        Public Overrides Property ForeColor() As Color
            Get
                Return MyBase.ForeColor
            End Get
            Set(ByVal Value As Color)
                MyBase.ForeColor = Value
            End Set
        End Property

        <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overrides Property BackColor() As Color
            Get
                Return MyBase.BackColor
            End Get
            Set(ByVal Value As Color)
                MyBase.BackColor = Value
            End Set
        End Property
        <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overrides Property Text() As String
            Get
                Return MyBase.Text
            End Get
            Set(ByVal Value As String)
                MyBase.Text = Value
            End Set
        End Property
    End Class
End Namespace

' A splash window that passes itself to a shared message routine when it loads, and that the user
' can move by dragging its logo with the left mouse button. It also holds shared helpers that
' dispose a component, index a string or list, load a rich text file and shorten a name.
Namespace PrintPreview
    Friend NotInheritable Class SplashForm

        Private Sub LogoPictureBox_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LogoPictureBox.Click
        End Sub

        Private Sub SplashForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
            CodeExtractor.Messages.DisplayMessage(CodeExtractor.ActionKind.SplashScreen, Me, True)
        End Sub

        Private Sub LogoPictureBox_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles LogoPictureBox.MouseDown
            ' Forwards the logo's mouse event so that pressing on the picture moves the whole
            ' form.
            Me.DragForm(LogoPictureBox, e)
        End Sub

        'Lets the user move the borderless window by dragging the given control
        Private Sub DragForm(ByVal control As Control, ByVal e As MouseEventArgs)
            Dim msg As Message
            If e.Button = MouseButtons.Left Then
                ' Capture is released first so that the message handed to DefWndProc can take over
                ' the mouse and move the window.
                control.Capture = False
                msg = Message.Create(Me.Handle, 161, New IntPtr(2), IntPtr.Zero)
                DefWndProc(msg)
            End If
        End Sub

        Friend Shared Sub DisposeComponent(ByVal component As IDisposable, ByVal key As Integer, ByVal check As Integer)
            component.Dispose()
        End Sub

        Friend Shared Function GetCharAt(ByVal text As String, ByVal index As Integer, ByVal key As Integer, ByVal check As Char) As Char
            ' Throws when index is outside 0 to the string's length less one.
            Return text.Chars(index)
        End Function

        Friend Shared Function GetListItem(Of T0 As IList)(ByVal list As T0, ByVal index As Integer, ByVal key As Integer, ByVal check As Char) As Object
            Return list(index)
        End Function

        Friend Shared Sub LoadRichTextFile(Of T0 As RichTextBox, T1 As Class)(ByVal box As T0, ByVal fileName As T1, ByVal kind As RichTextBoxStreamType, ByVal key As Integer, ByVal check As Integer)
            ' The file name arrives as a generic class type and is cast back to String, so any
            ' other type throws InvalidCastException.
            box.LoadFile(DirectCast(CObj(fileName), String), kind)
        End Sub

        ''' <summary>
        ''' The two numbers choose what is kept of the name: their Xor less 89 is 0 for the file name
        ''' of a path, 1 for the name without its surrounding spaces.
        ''' </summary>
        Friend Shared Function NormalizeName(Of T0 As Class)(ByVal name As T0, ByVal key As Integer, ByVal check As Integer) As String
            Dim text As String = DirectCast(CObj(name), String)
            ' With key 90 and check 3, 90 Xor 3 is 89, so the result is 0 and only the file name
            ' is returned.
            If (key Xor check) - 89 = 0 Then
                Return System.IO.Path.GetFileName(text)
            End If
            ' Any nonzero result, such as key 90 with check 2 giving -1, trims the text instead.
            Return Trim(text)
        End Function

    End Class
End Namespace

Namespace PrintPreview
    Friend NotInheritable Class SplashForm

        Private Sub LogoPictureBox_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LogoPictureBox.Click
        End Sub

        Private Sub SplashForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
            ' Fills the localized texts; TitleLabel starts empty.
            CodeExtractor.Messages.DisplayMessage(CodeExtractor.ActionKind.SplashScreen, Me, True)
        End Sub

        Private Sub LogoPictureBox_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles LogoPictureBox.MouseDown
            Me.DragForm(LogoPictureBox, e)
        End Sub

        'Lets the user move the borderless window by dragging the given control
        Private Sub DragForm(ByVal control As Control, ByVal e As MouseEventArgs)
            Dim msg As Message
            If e.Button = MouseButtons.Left Then
                ' Capture is released first; otherwise the picture box keeps the mouse and Windows
                ' cannot start its own move.
                control.Capture = False
                ' 161 is WM_NCLBUTTONDOWN, 2 is HTCAPTION: the window behaves as if its title bar
                ' were pressed.
                msg = Message.Create(Me.Handle, 161, New IntPtr(2), IntPtr.Zero)
                DefWndProc(msg)
            End If
        End Sub

    End Class
End Namespace

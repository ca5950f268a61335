' Runs an about box whose text comes from resources and from CodeExtractor. On load the title is
' built from the product name and version. Once the dialog is shown, CodeExtractor.Messages shows
' the About message with the dialog as owner, and then the detail label is filled. Mouse-down on
' the panel, logo and each label is sent to DragForm. Shared helpers follow that each wrap one
' member access, cast or format call.
Namespace PrintPreview
    Friend NotInheritable Class AboutDialog

        Private Sub LinkLabel_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel.LinkClicked
            ' The link text is also the address opened, so Web_site_name must hold a full address. As
            ' with the shell's open, an address that opens nothing is passed over.
            Try
                Process.Start(LinkLabel.Text)
            Catch ex As Exception
            End Try
        End Sub

        Private Sub OkButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OkButton.Click
            Me.Close()
        End Sub

        ''' <summary>
        ''' The title is built in three appends: name, a single space, version, then a fixed suffix.
        ''' For example, name "X" and version "1.0" give "X 1.0 (Visual Studio 2012 Integration)".
        ''' </summary>
        Private Sub AboutDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            TitleLabel.Text = My.Resources.Strings.ProductName
            TitleLabel.Text = TitleLabel.Text & " "
            TitleLabel.Text = TitleLabel.Text & My.Resources.Strings.ProductVers
            TitleLabel.Text = TitleLabel.Text & " (Visual Studio 2012 Integration)"
        End Sub

        Private Sub Panel_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Panel.MouseDown
            Me.DragForm(Panel, e)
        End Sub

        Private Sub Panel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Panel.Paint
        End Sub

        ''' <summary>
        ''' The message is shown before DetailLabel is set, so the label still holds its designer
        ''' text while that message is up.
        ''' </summary>
        Private Sub AboutDialog_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
            CodeExtractor.Messages.DisplayMessage(CodeExtractor.ActionKind.About, Me, True)

            DetailLabel.Text = CodeExtractor.SourcePath
        End Sub

        Private Sub SubtitleLabel_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles SubtitleLabel.MouseDown
            Me.DragForm(SubtitleLabel, e)
        End Sub

        ''' <summary>
        ''' Only the left button acts; other buttons fall through with no effect. The control's
        ''' mouse capture is released first, so the control no longer holds the mouse while the
        ''' message is processed. The message goes to DefWndProc, not WndProc, so it reaches the
        ''' default window procedure without passing through this form's own WndProc.
        ''' </summary>
        Private Sub DragForm(ByVal ctrl As Control, ByVal e As MouseEventArgs)
            Dim msg As Message
            If e.Button = MouseButtons.Left Then
                ctrl.Capture = False
                msg = Message.Create(Me.Handle, &HA1, New IntPtr(2), IntPtr.Zero)
                Me.DefWndProc(msg)
            End If
        End Sub

        Private Sub NoteLabel_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles NoteLabel.MouseDown
            Me.DragForm(NoteLabel, e)
        End Sub

        Private Sub TitleLabel_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles TitleLabel.MouseDown
            Me.DragForm(TitleLabel, e)
        End Sub

        Private Sub Logo_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Logo.MouseDown
            Me.DragForm(Logo, e)
        End Sub
        ''' <summary>
        ''' format goes through Object and DirectCast, so a T0 that is not a String throws
        ''' InvalidCastException instead of being converted.
        ''' </summary>
        Friend Shared Function FormatText(Of T0 As Class, T1)(ByVal format As T0, ByVal value As T1, ByVal key As Integer, ByVal check As Integer) As String
            Return String.Format(DirectCast(CObj(format), String), value)
        End Function

        ''' <summary>
        ''' Children is resolved late-bound through an Object variable, not through the RenderObject
        ''' type.
        ''' </summary>
        Friend Shared Function GetChildren(Of T0 As C1.C1Preview.RenderObject)(ByVal parent As T0, ByVal key As Integer, ByVal check As Char) As C1.C1Preview.RenderObjectCollection
            Dim target As Object = parent
            Return target.Children
        End Function

        Friend Shared Function GetFontSize(ByVal font As S1PrintPreviewControl.clsFont, ByVal key As Integer, ByVal check As Integer) As Integer
            Return font.Size
        End Function

        Friend Shared Function GetPrintDocument(Of T0 As S1PrintPreviewControl.S1RenderSourceCode)(ByVal source As T0, ByVal key As Integer, ByVal check As Integer) As S1PrintPreviewControl.S1PrintDocument
            Return source.PrintDocument
        End Function

        Friend Shared Function ResolveObject(ByVal value As Object, ByVal key As Integer, ByVal check As Integer) As Object
            Return value
        End Function

        ''' <summary>
        ''' The result is boxed to Object whichever branch is taken, so callers must cast it back.
        ''' </summary>
        Friend Shared Function SelectOrDefault(Of T0, T1)(ByVal selectFirst As Boolean, ByVal first As T0, ByVal second As T1, ByVal key As Char, ByVal check As Integer) As Object
            If selectFirst Then
                Return first
            End If
            Return second
        End Function

        Friend Shared Sub SetMarginBottom(ByVal document As S1PrintPreviewControl.S1PrintDocument, ByVal margin As C1.C1Preview.Unit, ByVal key As Integer, ByVal check As Integer)
            document.MarginBottom = margin
        End Sub

        ''' <summary>
        ''' A null version throws NullReferenceException here.
        ''' </summary>
        Friend Shared Function VersionToString(ByVal version As Version, ByVal key As Integer, ByVal check As Integer) As String
            Return version.ToString()
        End Function

    End Class
End Namespace

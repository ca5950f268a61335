''' <summary>
''' The options' settings, as the dialog's OK saves them and its next opening loads them.
''' </summary>
Public Class SettingsTests
    <Fact>
    Public Sub TheOptionsOkSavesTheChangedControlsAndTheNextLoadReadsThem()
        Using session As New AddInSession(("Sample.vb", {"Public Class Sample", "End Class"}))
            Dim settings = PrintPreview.CodeExtractor.Provider
            Dim caption = Not settings.CommandRouter.ShowCaption
            Dim lines = Not settings.Footer.ShowConnectingLines
            session.InDialog = Sub(dialog)
                                   CType(dialog.Controls.Find("CaptionCheck", True).Single(), System.Windows.Forms.CheckBox).Checked = caption
                                   CType(dialog.Controls.Find("FooterCheck", True).Single(), System.Windows.Forms.CheckBox).Checked = lines
                                   CType(dialog.Controls.Find("PreviewButton", True).Single(), System.Windows.Forms.Button).PerformClick()
                               End Sub
            ' The options command; the dialog's OK (its preview button) saves the settings.
            Assert.True(session.Run("s2027933473"))
            Assert.IsType(Of PrintPreview.PrintOptionsForm)(session.Dialogs.Single())
            Assert.Equal(caption, settings.CommandRouter.ShowCaption)

            settings.Footer.ShowConnectingLines = Not lines
            Assert.True(settings.LoadSettings(False))
            Assert.Equal(lines, settings.Footer.ShowConnectingLines)
        End Using
    End Sub
End Class

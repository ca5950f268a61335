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

    <Fact>
    Public Sub ResettingTheFontsWithNoStyleListedLeavesTheOptionsEnabled()
        Using session As New AddInSession(("Sample.vb", {"Public Class Sample", "End Class"}))
            Dim enabled As Boolean
            session.InDialog = Sub(dialog)
                                   If TypeOf dialog Is PrintPreview.PrintOptionsForm Then
                                       Dim fonts = CType(dialog.Controls.Find("FontTab", True).Single(), System.Windows.Forms.TabPage)
                                       CType(fonts.Parent, System.Windows.Forms.TabControl).SelectedTab = fonts
                                       CType(dialog.Controls.Find("StyleList", True).Single(), System.Windows.Forms.ListBox).Items.Clear()
                                       CType(dialog.Controls.Find("ResetButton", True).Single(), System.Windows.Forms.Button).PerformClick()
                                       enabled = dialog.Enabled
                                   End If
                               End Sub
            Assert.True(session.Run("s2027933473"))
            Assert.True(enabled)
        End Using
    End Sub

    ''' <summary>The options' tree window (its regions to print): unchecking one node as the user does.</summary>
    <Fact>
    Public Sub UncheckingANodeInTheRegionTreeLeavesItsSiblingsChecked()
        Using window As New CodeRegionPrinting.MainForm
            window.Show()
            Dim parent = window.NodeTree.Nodes.Add("Regions")
            Dim children = {"First", "Second", "Third"}.Select(Function(n) parent.Nodes.Add(n)).ToList()
            parent.Checked = True
            Assert.All(children, Sub(c) Assert.True(c.Checked))
            window.NodeTree.SelectedNode = children(1)
            GetType(System.Windows.Forms.TreeView).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(window.NodeTree, {New System.Windows.Forms.KeyEventArgs(System.Windows.Forms.Keys.Space)})
            Assert.False(children(1).Checked)
            Assert.True(children(0).Checked AndAlso children(2).Checked)
        End Using
    End Sub
End Class

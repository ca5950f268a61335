Imports Extensibility

''' <summary>
''' The add-in's start, as the host stand-in runs it: the installer action writes the registration
''' that the host reads, and OnConnection registers the commands that Exec then routes.
''' </summary>
Public Class AddInTests
    Private Shared ReadOnly AddInPath As String = GetType(VSNETcodePrint2010.Connect).Assembly.Location

    Private Shared Function Registered() As IEnumerable(Of VisualStudio.AddInModel)
        Return VisualStudio.AddInModel.Installed().Where(Function(a) a.AssemblyPath = AddInPath)
    End Function

    <Fact>
    Public Sub InstallWritesTheRegistrationAndUninstallRemovesIt()
        Dim state As New Hashtable()
        Dim installer As New VSNETcodePrint2010.clsCustomInstallAction() With {.Context = New System.Configuration.Install.InstallContext()}
        installer.Install(state)
        Try
            Dim addIn = Registered().Single()
            Assert.Equal("VSNETcodePrint2010.Connect", addIn.ProgID)
            Assert.True(addIn.LoadAtStartup)
            ' A copy for each version, each in its own folder.
            Assert.Equal(3, {"VS2005AddinFilename", "VS2008AddinFilename", "VS2010AddinFilename"}.Select(Function(k) state(k)).Distinct().Count())
        Finally
            installer.Uninstall(state)
        End Try
        Assert.Empty(Registered())
    End Sub

    <Fact>
    Public Sub OnConnectionRegistersTheCommandsThatExecRoutes()
        Dim folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        File.WriteAllLines(Path.Combine(folder, "Sample.vb"), {"Public Class Sample", "    Public Sub Run()", "    End Sub", "End Class"})
        Dim dte As New VisualStudio.Dte(folder)
        Dim addIn As New VisualStudio.AddInModel("VSNETcodePrint2010.Connect", "", "", AddInPath, True, True)
        addIn.Connect(dte, ext_ConnectMode.ext_cm_UISetup)
        addIn.Disconnect(ext_DisconnectMode.ext_dm_UISetupComplete)
        addIn.Connect(dte, ext_ConnectMode.ext_cm_Startup)
        Try
            Dim commands = dte.Commands.List.Cast(Of VisualStudio.CommandModel)().ToList()
            ' 3 scopes x 13 element kinds, the 3 toolbar scopes and the 5 windows.
            Assert.Equal(47, commands.Count)
            Assert.All(commands, Sub(c) Assert.Same(addIn, c.AddIn))
            ' The toolbar's element-kind combo box, with the 13 kinds.
            Dim combo = ComboBoxes(dte).Single()
            Assert.Equal(13, combo.Entries.Count)

            ' The code-tree window's command: two segments, the second a hidden string's placeholder
            ' (the three-segment commands for all elements end in the same text).
            Assert.True(dte.Commands.Run(commands.Where(Function(c) c.Name.EndsWith("s272578005")).OrderBy(Function(c) c.Name.Length).First()))
            Dim tree = System.Windows.Forms.Application.OpenForms.OfType(Of PrintPreview.ExportForm)().Single()
            Assert.True(tree.Visible)
            addIn.Disconnect(ext_DisconnectMode.ext_dm_HostShutdown)
            Assert.Empty(ComboBoxes(dte))
        Finally
            addIn.Disconnect(ext_DisconnectMode.ext_dm_HostShutdown)
            Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub TheHelpCommandShowsTheAboutDialog()
        Using session As New AddInSession(("Sample.vb", {"Public Class Sample", "End Class"}))
            session.InDialog = Sub(dialog) TryCast(dialog, PrintPreview.AboutDialog)?.OkButton.PerformClick()
            Assert.True(session.Run("s1345253359"))
            Assert.Equal(System.Windows.Forms.DialogResult.OK, Assert.IsType(Of PrintPreview.AboutDialog)(session.Dialogs.Single()).DialogResult)
        End Using
    End Sub

    Private Shared Function ComboBoxes(ByVal dte As VisualStudio.Dte) As IEnumerable(Of VisualStudio.CommandBarControlModel)
        Return dte.CommandBars.List.Cast(Of VisualStudio.CommandBarModel)().
            SelectMany(Function(bar) bar.Controls.List.Cast(Of VisualStudio.CommandBarControlModel)()).
            Where(Function(c) c.Type = Microsoft.VisualStudio.CommandBars.MsoControlType.msoControlComboBox)
    End Function
End Class

Imports Extensibility

''' <summary>
''' The options' settings, as the dialog's OK saves them and its next opening loads them.
''' </summary>
Public Class SettingsTests
    <Fact>
    Public Sub ASettingSavedIsLoadedAgain()
        Dim folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        Dim addIn As New VisualStudio.AddInModel("VSNETcodePrint2010.Connect", "", "", GetType(VSNETcodePrint2010.Connect).Assembly.Location, True, True)
        addIn.Connect(New VisualStudio.Dte(folder), ext_ConnectMode.ext_cm_Startup)
        Try
            Dim settings = PrintPreview.CodeExtractor.Provider
            settings.Colors.Footer.LeftText = "Footer"
            settings.Footer.ShowConnectingLines = False
            settings.SaveSettings()
            settings.Colors.Footer.LeftText = ""
            settings.Footer.ShowConnectingLines = True

            Assert.True(settings.LoadSettings(False))
            Assert.Equal("Footer", settings.Colors.Footer.LeftText)
            Assert.False(settings.Footer.ShowConnectingLines)
        Finally
            addIn.Disconnect(ext_DisconnectMode.ext_dm_HostShutdown)
            Directory.Delete(folder, True)
        End Try
    End Sub
End Class

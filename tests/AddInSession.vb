Imports Extensibility

''' <summary>
''' A temporary solution folder opened in the host stand-in, with the add-in connected as the host
''' connects it at start; commands run by the end of their names, and the preview window's text read.
''' </summary>
Friend NotInheritable Class AddInSession
    Implements IDisposable

    ''' <summary>The start of every command name of the add-in.</summary>
    Friend Const Prefix As String = "VSNETcodePrint2010.Connect.VSNETcodePrint2010.Connects1926742157s1348462694"
    Friend ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Friend ReadOnly Dte As VisualStudio.Dte
    Friend ReadOnly AddIn As New VisualStudio.AddInModel("VSNETcodePrint2010.Connect", "", "", GetType(VSNETcodePrint2010.Connect).Assembly.Location, True, True)
    ''' <summary>The modal dialogs the commands showed (message boxes, the about box), each closed as it showed.</summary>
    Friend ReadOnly Dialogs As New List(Of System.Windows.Forms.Form)
    ''' <summary>What the test does in each modal dialog as it shows, before it is closed.</summary>
    Friend InDialog As Action(Of System.Windows.Forms.Form) = Sub(dialog)
                                                                End Sub
    ''' <summary>Its ticks keep messages coming, so that the idle handler closing the dialogs runs.</summary>
    Private ReadOnly _closer As New System.Windows.Forms.Timer With {.Interval = 100, .Enabled = True}

    ''' <summary>
    ''' Writes each file (its path relative to the folder, then its lines) with Windows line breaks, as
    ''' Visual Studio saves them, and opens the folder.
    ''' </summary>
    Friend Sub New(ParamArray files As (Name As String, Lines As String())())
        For Each file In files
            Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(Folder, file.Name)))
            IO.File.WriteAllText(Path.Combine(Folder, file.Name), String.Join(vbCrLf, file.Lines) & vbCrLf)
        Next
        AddHandler System.Windows.Forms.Application.Idle, AddressOf CloseDialogs
        Dte = New VisualStudio.Dte(Folder)
        AddIn.Connect(Dte, ext_ConnectMode.ext_cm_UISetup)
        AddIn.Disconnect(ext_DisconnectMode.ext_dm_UISetupComplete)
        AddIn.Connect(Dte, ext_ConnectMode.ext_cm_Startup)
    End Sub

    ''' <summary>Opens a file of the solution as the active document, with the caret on a line.</summary>
    Friend Function Open(name As String, line As Integer) As VisualStudio.ItemModel
        Dim item = Dte.FindItem(Path.Combine(Folder, name))
        item.Open(EnvDTE.Constants.vsViewKindTextView)
        item.Text.Selection.Place(line)
        Return item
    End Function

    ''' <summary>Runs the shortest command whose name ends with the suffix.</summary>
    Friend Function Run(suffix As String) As Boolean
        Dim command = Dte.Commands.List.Cast(Of VisualStudio.CommandModel)().Where(Function(c) c.Name.EndsWith(suffix)).OrderBy(Function(c) c.Name.Length).First()
        Return Dte.Commands.Run(command)
    End Function

    Friend Shared Function Preview() As PrintPreview.PreviewForm
        Return System.Windows.Forms.Application.OpenForms.OfType(Of PrintPreview.PreviewForm)().SingleOrDefault()
    End Function

    ''' <summary>The previewed documents, in the order the preview holds them.</summary>
    Friend Shared Function Documents() As List(Of S1PrintPreviewControl.S1PrintDocument)
        Return Preview().PreviewControl.Document.Items.Cast(Of S1PrintPreviewControl.S1PrintDocument)().ToList()
    End Function

    ''' <summary>
    ''' The text of each area that holds text runs (a printed line, a heading), in document order,
    ''' over all previewed documents.
    ''' </summary>
    Friend Shared Function Lines() As List(Of String)
        Return Documents().SelectMany(Function(d) Lines(d.Body.Children)).ToList()
    End Function

    Private Shared Function Lines(children As IEnumerable(Of C1.C1Preview.RenderObject)) As IEnumerable(Of String)
        Dim result As New List(Of String)
        Dim runs = children.OfType(Of C1.C1Preview.RenderTextBase)().ToList()
        If runs.Count > 0 Then result.Add(String.Concat(runs.Select(Function(t) t.Text)))
        For Each area In children.OfType(Of C1.C1Preview.RenderArea)()
            result.AddRange(Lines(area.Children))
        Next
        Return result
    End Function

    ''' <summary>
    ''' On idle, not on the timer's tick: a dialog whose load pumps messages (DoEvents) would tick
    ''' too, while only its own loop idles, once it has loaded and shown.
    ''' </summary>
    Private Sub CloseDialogs(sender As Object, e As EventArgs)
        For Each dialog In System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form)().Where(Function(f) f.Modal).ToList()
            Dialogs.Add(dialog)
            InDialog(dialog)
            dialog.Close()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        RemoveHandler System.Windows.Forms.Application.Idle, AddressOf CloseDialogs
        _closer.Dispose()
        Preview()?.Close()
        AddIn.Disconnect(ext_DisconnectMode.ext_dm_HostShutdown)
        Directory.Delete(Folder, True)
    End Sub
End Class

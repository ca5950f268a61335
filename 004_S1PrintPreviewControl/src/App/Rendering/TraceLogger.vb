' Writes timestamped trace lines, with a configured title and caption, to a text file under the
' temp folder, but only while the boolean switch is enabled. Construct the object first, call
' Configure to set the title and caption, then call WriteTraceLine, and finally Dispose to close
' the listener. The two shared helpers act only when their key pair matches.
Namespace App.Rendering
Friend NotInheritable Class TraceLogger
    Implements IDisposable
    Private debugTraceSwitch As TraceSwitch
    Private lastMessage As String
    Private listener As TextWriterTraceListener

    Private switchSettings As S1PrintPreviewControl.S1PrintDocument.SwitchSettings = New S1PrintPreviewControl.S1PrintDocument.SwitchSettings()

    Friend Sub New()
        Dim tlist As TextWriterTraceListener
        ' The listener targets vslog.txt in a per-assembly subfolder of the temp path, but that
        ' folder is only created when a line is actually written.
        tlist = New TextWriterTraceListener(IO.Path.GetTempPath() & (My.Application.Info.AssemblyName & "\vslog.txt"))
        listener = tlist
        switchSettings.DebugSwitch = New BooleanSwitch("ႴႳ.Ⴄ", "LogToFile")
        debugTraceSwitch = New TraceSwitch("ႳႩ.ႭႳ.Ⴗ", "Debug Trace")
    End Sub

    Friend Sub Configure(ByVal title As String, ByVal caption As String, Optional ByVal message As String = "")
        switchSettings.Title = title
        switchSettings.Caption = caption
        lastMessage = message
        WriteTraceLine(message)
    End Sub

    Friend Sub WriteTraceLine(ByVal message As String)
        lastMessage = message
        ' When the switch is off, only lastMessage changes and nothing is written to disk.
        If switchSettings.DebugSwitch.Enabled Then
            ' CreateDirectory does nothing if the folder already exists, so repeating it on every
            ' write is harmless.
            IO.Directory.CreateDirectory(IO.Path.GetTempPath() & My.Application.Info.AssemblyName)
            listener.WriteLine(CStr(Now) & "ႳႩ.ႰႲ.Ⴀ: " & switchSettings.Title & ".ႠႨ= '" & switchSettings.Caption & "', Ⴄ: '" & message)
        End If
    End Sub

    Public Sub SetTraceEnabled(ByVal enabled As Boolean)
        switchSettings.DebugSwitch.Enabled = enabled
    End Sub

    Protected Sub ReleaseResources(ByVal disposing As Boolean)
        If disposing Then
            If Not listener Is Nothing Then
                listener.Close()
                listener.Dispose()
            End If
        End If

        ' The field is cleared even when disposing is False.
        listener = Nothing
    End Sub

    ''' <summary>
    ''' The pane's horizontal (selector 0) or vertical (selector 1) resolution, in dots per inch.
    ''' </summary>
    Friend Shared Function GetDpi(Of T0 As C1.Win.C1Preview.C1PreviewPane)(ByVal pane As T0, ByVal key1 As Integer, ByVal key2 As Integer) As Single
        Using g As Graphics = pane.CreateGraphics()
            ' Only a key XOR of 50 or 51 selects an axis. For example, keys 48 and 2 give 50,
            ' which returns DpiX. Any other pair falls through and returns 0 after the Graphics
            ' object is disposed.
            Select Case (key1 Xor key2) - 50
                Case 0
                    Return g.DpiX
                Case 1
                    Return g.DpiY
            End Select
        End Using
        Return 0
    End Function

    Friend Shared Function ToRectangleF(ByVal rect As C1.C1Preview.RectangleD, ByVal key1 As Integer, ByVal key2 As Integer) As RectangleF
        ' The conversion happens only when key1 Xor key2 is 57, such as keys 56 and 1; otherwise
        ' the empty rectangle is returned.
        If (key1 Xor key2) - 57 = 0 Then
            Return rect.ToRectangleF()
        End If
        Return RectangleF.Empty
    End Function

#Region " IDisposable Support "
    Public Sub Dispose() Implements IDisposable.Dispose
        ReleaseResources(True)
        ' The listener has already been released, so finalization is suppressed.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
End Namespace

Namespace App.Rendering
Friend NotInheritable Class TraceLogger
    Implements IDisposable
    Private debugTraceSwitch As TraceSwitch
    Private lastMessage As String
    Private listener As TextWriterTraceListener

    Private switchSettings As S1PrintPreviewControl.S1PrintDocument.SwitchSettings = New S1PrintPreviewControl.S1PrintDocument.SwitchSettings()

    Friend Sub New()
        Dim tlist As TextWriterTraceListener
        tlist = New TextWriterTraceListener(IO.Path.GetTempPath() & (My.Application.Info.AssemblyName & "\vslog.txt"))
        listener = tlist
        switchSettings.DebugSwitch = New BooleanSwitch("ႴႳ.Ⴄ", "LogToFile")
        debugTraceSwitch = New TraceSwitch("ႳႩ.ႭႳ.Ⴗ", "Debug Trace")
    End Sub

    ''' <summary>
    ''' Title and caption are stored before the write, so this call's line already carries them.
    ''' </summary>
    Friend Sub Configure(ByVal title As String, ByVal caption As String, Optional ByVal message As String = "")
        switchSettings.Title = title
        switchSettings.Caption = caption
        lastMessage = message
        WriteTraceLine(message)
    End Sub

    Friend Sub WriteTraceLine(ByVal message As String)
        lastMessage = message
        ' Nothing reaches the file while the switch is off, but lastMessage is still recorded, so
        ' it always holds the latest message.
        If switchSettings.DebugSwitch.Enabled Then
            listener.WriteLine(CStr(Now) & "ႳႩ.ႰႲ.Ⴀ: " & switchSettings.Title & ".ႠႨ= '" & switchSettings.Caption & "', Ⴄ: '" & message)
        End If
    End Sub

    ''' <summary>
    ''' Takes effect on the next WriteTraceLine call.
    ''' </summary>
    Public Sub SetTraceEnabled(ByVal enabled As Boolean)
        switchSettings.DebugSwitch.Enabled = enabled
    End Sub

    Protected Sub ReleaseResources(ByVal disposing As Boolean)
        If disposing Then
            If Not listener Is Nothing Then
                ' Close flushes buffered lines to the log file before the listener is disposed.
                listener.Close()
                listener.Dispose()
            End If
        End If

        listener = Nothing
    End Sub

#Region " IDisposable Support "
    Public Sub Dispose() Implements IDisposable.Dispose
        ReleaseResources(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
End Namespace

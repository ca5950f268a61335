Option Compare Text
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Text

Namespace PrintPreview
    Friend NotInheritable Class TraceLogger
        Private Shared logSwitch As System.Diagnostics.BooleanSwitch
        Private Shared levelSwitch As System.Diagnostics.TraceSwitch
        Private Shared componentName As String
        Private Shared componentPath As String
        Private Shared currentMessage As String

        ''' <summary>
        ''' The switches are Shared, so each new instance replaces them for all instances and drops
        ''' any Enabled value set earlier.
        ''' </summary>
        Friend Sub New()
            logSwitch = New System.Diagnostics.BooleanSwitch("BooleanSwitch", "Application installation actions")
            levelSwitch = New System.Diagnostics.TraceSwitch("TraceSwitch", "Application installation actions")
        End Sub

        ''' <summary>
        ''' Initializes the logging class and places the header comment in the log
        ''' file (before each entry referring to the other parameters).
        ''' </summary>
        ''' <param name="strComponentName">The name of the installation component (e.g. "The S1PrintPreview control").</param>
        ''' <param name="strComponentPathHKLM">The path to the component under HKEY_LOCAL_MACHINE.</param>
        ''' <param name="strHeaderComment">The text written as the first log entry.</param>
        ''' <remarks>This function should be the first that is called. Once it has been called,
        ''' the other functions in the class can be used.</remarks>
        Friend Sub Initialize(ByVal strComponentName As String, _
                            ByVal strComponentPathHKLM As String, _
                            Optional ByVal strHeaderComment As String = "")
            componentName = strComponentName
            componentPath = strComponentPathHKLM
            currentMessage = strHeaderComment
            ' Start off the log.
            WriteLogFile(strHeaderComment)
        End Sub

        Friend Sub TraceError(ByVal strText As String)
            If logSwitch.Enabled = True Then
                Me.WriteLogFile(componentName & " - " & componentPath & " - Error: " & strText)
            End If
        End Sub

        Friend Sub TraceWarning(ByVal strText As String)
            If logSwitch.Enabled = True Then
                Me.WriteLogFile(componentName & " - " & componentPath & " - Warning: " & strText)
            End If
        End Sub

        Friend Sub WriteLogFile(ByVal strText As String)
            ' The message is stored even when logging is off, so Message still returns it.
            currentMessage = strText
            Dim swrLogFile As StreamWriter = Nothing
            If logSwitch.Enabled = True Then
                Try
                    ' Each entry opens and closes the file, which is created if missing and
                    ' appended to otherwise.
                    swrLogFile = File.AppendText(Path.Combine(Path.GetTempPath(), My.Application.Info.AssemblyName & "_setuplog.log"))
                    ' Before Initialize, component name and path are Nothing and concatenate as
                    ' empty strings.
                    swrLogFile.WriteLine(Now.ToString & ": " & componentName & " - " & componentPath & " - " & strText)
                    swrLogFile.Flush()
                Catch ex As Exception
                    ' Write failures are shown to the user and not rethrown, so tracing never
                    ' stops the caller.
                    MsgBox("Error writing to logfile: " & ex.Message)
                Finally
                    ' If AppendText threw, the writer is still Nothing, the type test fails, and
                    ' Close is skipped.
                    If TypeOf swrLogFile Is StreamWriter Then swrLogFile.Close()
                End Try
            End If
        End Sub

        Friend WriteOnly Property Enabled() As Boolean
            Set(ByVal value As Boolean)
                logSwitch.Enabled = value
            End Set
        End Property

        Friend Property Message() As String
            Get
                Return currentMessage
            End Get
            Set(ByVal value As String)
                currentMessage = value
                ' Setting Message also logs it, subject to the switch.
                WriteLogFile(Message)
            End Set
        End Property

        ''' <summary>
        ''' Write, Trace, Log, WriteLine, WriteEntry, LogEntry and LogCall are the callers' names for
        ''' one call: a component, a procedure and a header start an entry as Initialize does, and a
        ''' text alone is logged as WriteLogFile does.
        ''' </summary>
        Friend Sub Write(ByVal text As String, Optional ByVal procedure As String = Nothing, Optional ByVal header As String = "")
            If procedure Is Nothing Then
                WriteLogFile(text)
            Else
                Initialize(text, procedure, header)
            End If
        End Sub

        Friend Sub Trace(ByVal text As String, Optional ByVal procedure As String = Nothing, Optional ByVal header As String = "")
            Write(text, procedure, header)
        End Sub

        Friend Sub Log(ByVal text As String, Optional ByVal procedure As String = Nothing, Optional ByVal header As String = "")
            Write(text, procedure, header)
        End Sub

        Friend Sub WriteLine(ByVal text As String, Optional ByVal procedure As String = Nothing, Optional ByVal header As String = "")
            Write(text, procedure, header)
        End Sub

        Friend Sub WriteEntry(ByVal text As String, Optional ByVal procedure As String = Nothing, Optional ByVal header As String = "")
            Write(text, procedure, header)
        End Sub

        Friend Sub LogEntry(ByVal text As String, Optional ByVal procedure As String = Nothing, Optional ByVal header As String = "")
            Write(text, procedure, header)
        End Sub

        Friend Sub LogCall(ByVal text As String, Optional ByVal procedure As String = Nothing, Optional ByVal header As String = "")
            Write(text, procedure, header)
        End Sub

        ''' <summary>
        ''' Starts an entry for the procedure in the current component.
        ''' </summary>
        Friend Sub EnterMethod(ByVal procedure As String)
            Initialize(componentName, procedure, "Enter")
        End Sub

        Friend Sub ExitMethod(ByVal procedure As String)
            Initialize(componentName, procedure, "Exit")
        End Sub

        Friend Sub SetMessage(ByVal text As String)
            Message = text
        End Sub

        Friend Function GetMessage() As String
            Return Message
        End Function

        Friend Shared Function ConvertToString(ByVal value As Char, ByVal key1 As Integer, ByVal key2 As Char) As String
            Return CStr(value)
        End Function

        ''' <summary>
        ''' The end of a Dispose: the finalizer of target no longer needs to run.
        ''' </summary>
        Friend Shared Sub DisposeObject(Of T0)(ByVal target As T0, ByVal key1 As Integer, ByVal key2 As Char)
            GC.SuppressFinalize(target)
        End Sub

        Friend Shared Function SplitText(Of T0 As Class, T1 As Class)(ByVal text As T0, ByVal delimiter As T1, ByVal limit As Integer, ByVal compare As CompareMethod, ByVal key1 As Integer, ByVal key2 As Integer) As String()
            Return Split(DirectCast(CObj(text), String), DirectCast(CObj(delimiter), String), limit, compare)
        End Function

        Friend Shared Sub SetAmbientParent(ByVal style As C1.C1Preview.Style, ByVal parent As C1.C1Preview.Style, ByVal key1 As Integer, ByVal key2 As Char)
            style.AmbientParent = parent
        End Sub

        Friend Shared Sub SetNavigationPanel(Of T0 As S1PrintPreviewControl.S1PrintPreviewControl)(ByVal control As T0, ByVal visible As Boolean, ByVal key1 As Integer, ByVal key2 As Integer)
            control.ShowNavigationPanel = visible
        End Sub

        ''' <summary>
        ''' The first node that the XPath selects from node, or Nothing.
        ''' </summary>
        Friend Shared Function SelectXmlNode(Of T0 As Class, T1 As Xml.XmlNode)(ByVal node As T1, ByVal xpath As T0, ByVal key1 As Integer, ByVal key2 As Char) As Xml.XmlNode
            Return node.SelectSingleNode(DirectCast(CObj(xpath), String))
        End Function

        Friend NotInheritable Class FormatState
            Friend Separator As Char
            Friend Builder As StringBuilder
            Friend Options As TextScanner
            Friend IsActive As Boolean

            Friend Sub New()
            End Sub
        End Class

    End Class
End Namespace

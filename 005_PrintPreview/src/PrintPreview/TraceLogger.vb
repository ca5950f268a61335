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

' Loads an XML document of localized texts and applies them to Windows Forms controls.
' LoadDocument must run first to fill storedDoc.Document from the assembly's folder.
' DisplayMessage then maps an action kind to a section name, and TranslateControls walks the
' control tree, getting each control's text through ResolveText and LookupNodeText. When a node is
' missing, a lookup returns a string built from the section and name. While a debugger is
' attached, WriteLog appends the texts to a temp file instead of applying them.
Option Compare Text
Option Explicit On 

Imports PrintPreview

Namespace VSNETcodePrint2010
Public Class clsMessages
    Implements IDisposable
    Dim xmlDoc1 As Xml.XmlDocument
    Dim xmlDoc2 As Xml.XmlDocument
    Private cryptKey() As Byte
    Dim disposedValue As Boolean   ' to detect redundant calls
    ''' <summary>
    ''' Holds the XML document that every lookup queries; its Name is passed to the logger on each
    ''' TranslateControls call.
    ''' </summary>
    Private storedDoc As IsolatedSettingsStore.StoredDocument

    ''' <summary>
    ''' The installer's messages: {0} is the add-in file, {1} the target folder, {2} the error.
    ''' </summary>
    Friend Const AddinInstall_FileDoesNotExist As String = "AddinInstall_FileDoesNotExist {0} {1}"
    Friend Const Installer_CopyAddinFileError As String = "Installer_CopyAddinFileError {0} {1} {2}"

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The disposedValue guard makes a repeated Dispose call do nothing; xmlDoc2 is cleared
        ' whether or not disposing is True.
        If Not Me.disposedValue Then
            If disposing Then
                storedDoc.Document = Nothing
                xmlDoc1 = Nothing
            End If
            xmlDoc2 = Nothing
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Friend Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region " Constructors and Destructors "
    ''' <summary>
    ''' Creates an empty document up front, so LoadDocument can load into it and lookups made before
    ''' loading find no nodes instead of failing.
    ''' </summary>
    Friend Sub New()
        storedDoc.Name = ""
        storedDoc.Path = ""
        Me.cryptKey = New Byte(31) {}   ' key placeholder
        storedDoc.Data = New Byte(15) {}   ' key placeholder
        storedDoc.Document = New Xml.XmlDocument       ' XML configuration-file
        xmlDoc1 = New Xml.XmlDocument
        xmlDoc2 = New Xml.XmlDocument
    End Sub
#End Region

    ''' <summary>
    ''' Selects the section node from storedDoc.Document, then the named child node, and returns an
    ''' attribute of that child. If either node is absent, or the query throws, the value composed
    ''' from section and name is returned. For example, section "SHAREPOINT_TITLE" with name "btnOK"
    ''' and no such section yields that composed string.
    ''' </summary>
    Friend Function LookupNodeText(ByVal section As String, ByVal name As String) As String
        Dim sectionNode As Xml.XmlElement = Nothing
        Dim textNode As Xml.XmlElement = Nothing
        Dim sResult As String = ""
        Try
            ' This is set before the lookup, so a missing node or a swallowed exception still
            ' returns this value.
            sResult = section & "" & name & ""
            sectionNode = CType(storedDoc.Document.SelectSingleNode("" & section & ""), Xml.XmlElement)
            If (Not sectionNode Is Nothing) Then
                textNode = CType(sectionNode.SelectSingleNode("" & name & ""), Xml.XmlElement)
                If Not textNode Is Nothing Then
                    sResult = textNode.GetAttribute("").Replace("", "")
                End If
            End If
        Catch ex As Exception
            If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
        End Try
        Return sResult
    End Function

    ''' <summary>
    ''' Only the name is trimmed, so " btnOK " is looked up as "btnOK"; the section is passed on
    ''' unchanged.
    ''' </summary>
    Friend Function ResolveText(ByVal section As String, ByVal name As String) As String

        ResolveText = LookupNodeText(section, Trim(name))
    End Function

    ''' <summary>
    ''' Maps each ActionKind to its section name; StandardAll and any kind not listed get the same
    ''' section argument.
    ''' </summary>
    Friend Function DisplayMessage(ByVal kind As CodeExtractor.ActionKind, ByVal target As Control, Optional ByVal isChild As Boolean = False) As Boolean

        Select Case kind
            Case CodeExtractor.ActionKind.StandardAll
                Return TranslateControls("", target, isChild)
            Case CodeExtractor.ActionKind.StandardHighlight
                Return TranslateControls("STANDARD_HIGHLIGHT", target, isChild)
            Case CodeExtractor.ActionKind.StandardMarginalSelectionBar
                Return TranslateControls("STANDARD_MARGINAL_SELECTION_BAR", target, isChild)
            Case CodeExtractor.ActionKind.StandardPrintFrame
                Return TranslateControls("STANDARD_PRINT_FRAME", target, isChild)
            Case CodeExtractor.ActionKind.StandardFrameBehindLineNumbers
                Return TranslateControls("STANDARD_FRAME_BEHIND_LINE_NUMBERS", target, isChild)
            Case CodeExtractor.ActionKind.StandardNumberFrame
                Return TranslateControls("STANDARD_NUMBER_FRAME", target, isChild)
            Case CodeExtractor.ActionKind.StandardFrameBehindTitle
                Return TranslateControls("STANDARD_FRAME_BEHIND_TITLE", target, isChild)
            Case CodeExtractor.ActionKind.SharePointTitle
                Return TranslateControls("SHAREPOINT_TITLE", target, isChild)
            Case CodeExtractor.ActionKind.SharePointFooter
                Return TranslateControls("SHAREPOINT_FOOTER", target, isChild)
            Case CodeExtractor.ActionKind.SharePointHighlight
                Return TranslateControls("SHAREPOINT_HIGHLIGHT", target, isChild)
            Case CodeExtractor.ActionKind.SharePointMarginalSelectionBar
                Return TranslateControls("SHAREPOINT_MARGINAL_SELECTION_BAR", target, isChild)
            Case Else
                Return TranslateControls("", target, isChild)
        End Select

    End Function

    ''' <summary>
    ''' Walks parent.Controls depth first and recurses into every control that has children. Because
    ''' of that recursion, the logger is initialized again for each nested container.
    ''' </summary>
    Friend Function TranslateControls(ByVal section As String, ByVal parent As Control, Optional ByVal isChild As Boolean = False) As Boolean
        Dim sName As String = ""
        Dim sText As String = ""
        Dim bSkip As Boolean = False
        Dim bReturn As Boolean = True
        Dim sProcedure As String = ""
        Dim sType As String

        Try
            CodeExtractor.Logger.Initialize(storedDoc.Name, "", "")
            ' When IsCancelled is true, no control is touched and False is returned, the only path
            ' that returns False.
            If CodeExtractor.IsCancelled Then
                Return False
            End If

            For Each ctrl As Control In parent.Controls
                sName = ctrl.Name
                ' Reset for each control, so a skipped type does not cause the next control to be
                ' skipped too.
                bSkip = False
                ' Unnamed controls get no text, but the recursion check sits outside this If, so
                ' their children are still visited.
                If sName <> "" Then
                    sText = ""
                    sType = ctrl.GetType().Name
                    ' Matches on the runtime class name without its namespace; the listed types
                    ' keep their existing text.
                    Select Case sType
                        Case "", "", "", "", "", "", "", "", ""
                            bSkip = True
                        Case "", "", "", "", "", ""
                            bSkip = True
                    End Select

                    If Not bSkip Then
                        sText = ResolveText(section, sName)
                    End If

                    ' Isolates failures per control, so an exception from one control's Text
                    ' setter does not end the walk.
                    Try
                        If sText <> "" Then
                            ' While debugging, the text is logged and the control keeps its
                            ' designer text.
                            If Debugger.IsAttached Then
                                WriteLog(String.Format("", Now, section, sName, TypeName(ctrl), ctrl.Text))
                            Else
                                ctrl.Text = sText
                            End If
                        End If
                    Catch
                    End Try
                End If

                If ctrl.Controls.Count > 0 Then
                    ' Skipped controls are recursed into as well; the result of the nested call is
                    ' ignored.
                    Call TranslateControls(section, ctrl, True)
                End If
            Next

        Catch ex As Exception
            ' Reports the error, but bReturn stays True, so the caller still receives True.
            CodeExtractor.ShowError(ex, sProcedure)
        End Try

        Return bReturn

    End Function

    ''' <summary>
    ''' Resolves fileName against the assembly directory. It returns True only after a successful
    ''' load; a missing file or an exception shows a critical message box and returns False.
    ''' </summary>
    Friend Function LoadDocument(ByVal fileName As String, ByVal reload As Boolean) As Boolean
        Dim bResult As Boolean
        Dim sPath As String = ""

        Try
            sPath = IO.Path.Combine(CodeExtractor.GetAssemblyDirectory(), fileName)

            If IO.File.Exists(sPath) Then
                ' XmlDocument.Load replaces any content loaded earlier.
                storedDoc.Document.Load(sPath)
                Return True
            End If

            MsgBox("" & sPath & "", MsgBoxStyle.Critical)
            bResult = False

        Catch ex As Exception
            MsgBox("" & sPath & "" & Err.Description, MsgBoxStyle.Critical)
            bResult = False
        End Try

        Return bResult

    End Function

    Friend Sub WriteLog(ByVal message As String)

        Dim writer As IO.TextWriter = Nothing

        Try

            ' AppendText creates the file in the user's temp folder if it does not exist, and
            ' appends to it otherwise.
            writer = IO.File.AppendText(IO.Path.Combine(IO.Path.GetTempPath(), My.Application.Info.AssemblyName & ""))

            ' write to file
            writer.WriteLine(message)
            writer.Flush()

        Catch ex As Exception
            Call MsgBox("" & ex.Message)
        Finally
            ' The TypeOf test fails when writer is still Nothing, so a failed open does not throw
            ' a second time here.
            If (TypeOf writer Is IO.StreamWriter) Then
                CType(writer, IO.StreamWriter).Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Returns the localized message.
    ''' </summary>
    Friend Function Translate(ByVal name As String) As String

        ' Uses one fixed section and, unlike ResolveText, does not trim the name.
        Return LookupNodeText("", name)

    End Function

End Class

End Namespace

' Hosts a print preview window whose position, size and zoom carry over between sessions through
' the provider's preview settings. Load restores bounds from a "left::top::height::width" string,
' Shown restores zoom, and Closing writes both back and saves the configuration. The
' long-operation handler cancels work while the flag is set. The shared helpers cast generic
' arguments to String or work on XML nodes, tree nodes and render sources.
Option Compare Text
#Region " Option Statements "

Option Strict On
Option Explicit On

#End Region

#Region " Imports Statements "

Imports System
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Drawing

#End Region

Namespace PrintPreview
#Region " PrintPreview "

Partial Friend NotInheritable Class PreviewForm
    Inherits Form

    ''' <summary>
    ''' Read by the long-operation handler on each step; Load clears it so a new window starts with
    ''' no cancel pending.
    ''' </summary>
    Dim bLongOp As Boolean

#Region " Windows Form "

#Region " Event Handlers "

    ''' <summary>
    ''' Disposes the preview control along with the form and clears the field so the form keeps no
    ''' reference to it.
    ''' </summary>
    Private Sub Form_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Disposed
        If Me.PreviewControl IsNot Nothing Then
            Me.PreviewControl.Dispose()
            ' Release the reference (very important).
            Me.PreviewControl = Nothing
        End If
    End Sub

    Private Sub Form_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim procedureName As String = ""
        Try
            CodeExtractor.Logger.WriteEntry("", "", procedureName)
            Me.Text = CodeExtractor.OutputFolder
            CodeExtractor.IsCompleted = False
            bLongOp = False

            Dim aKeys() As String
            ' Appending "" turns a missing setting into an empty string, which splits into one
            ' element and skips the restore below.
            aKeys = Split(CodeExtractor.Provider.PreviewSettings.WindowBounds & "", "::", -1, CompareMethod.Text)
            ' For "10::20::600::800" this gives Left 10, Top 20, Height 600, Width 800; a stored
            ' height of 150 becomes 400.
            If aKeys.Length > 3 Then
                With Me
                    .Left = CInt(aKeys(0))
                    .Top = CInt(aKeys(1))
                    .Height = CInt(aKeys(2))
                    .Width = CInt(aKeys(3))
                    If .Left < 0 Then
                        .Left = 0
                    End If
                    If .Top < 0 Then
                        .Top = 0
                    End If
                    If .Height < 200 Then
                        .Height = 400
                    End If
                    If .Width < 200 Then
                        .Width = 500
                    End If
                End With
            End If

        Catch ex As Exception
            CodeExtractor.ShowError(ex, procedureName)
        End Try
    End Sub

    Private Sub Form_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.FormClosing
        ' Written in the same order Load parses it: left, top, height, width.
        CodeExtractor.Provider.PreviewSettings.WindowBounds _
        = CStr(Me.Left) + "::" + CStr(Me.Top) + "::" + CStr(Me.Height) + "::" + CStr(Me.Width)

        CodeExtractor.Provider.PreviewSettings.ZoomMode = Me.PreviewControl.ZoomMode
        CodeExtractor.Provider.PreviewSettings.ZoomFactor = Me.PreviewControl.ZoomFactor

        ' The zoom values are read before the document is detached.
        Me.PreviewControl.Document = Nothing

        CodeExtractor.Provider.SaveConfiguration()
    End Sub


    ''' <summary>
    ''' Raised for each step of a long operation; setting Cancel aborts it there, and ResetState
    ''' runs on every call whether or not it cancels.
    ''' </summary>
    Private Sub PP_LongOp(ByVal sender As Object, ByVal e As C1.C1Preview.LongOperationEventArgs) Handles PreviewControl.LongOperation
        If bLongOp Then 'is called on every event performed in the LongOperation, PP_LongOP event decides to abort at that point
            e.Cancel = True
        End If
        CodeExtractor.ResetState()
    End Sub

    Private Sub resume_zoomfactor(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        CodeExtractor.Messages.DisplayMessage(CodeExtractor.ActionKind.PrintPreview, Me, True)
        Try
            ' The factor is restored only in Custom mode, where it is set by hand rather than
            ' computed. A failure leaves the control's default zoom.
            PreviewControl.ZoomMode = CodeExtractor.Provider.PreviewSettings.ZoomMode
            If PreviewControl.ZoomMode = C1.Win.C1Preview.ZoomModeEnum.Custom Then
                PreviewControl.ZoomFactor = CodeExtractor.Provider.PreviewSettings.ZoomFactor
            End If
        Catch
        End Try
    End Sub

#End Region

#End Region

    Friend Shared Function ParseInteger(Of T0 As Class)(ByVal text As T0, ByVal key1 As Char, ByVal key2 As Integer) As Integer
        ' The text must be a whole number, or Parse throws.
        Return Integer.Parse(DirectCast(CObj(text), String))
    End Function

    Friend Shared Function IsBlank(Of T0 As Class)(ByVal text As T0, ByVal key1 As Char, ByVal key2 As Char) As Boolean
        ' True for Nothing or "".
        Return String.IsNullOrEmpty(DirectCast(CObj(text), String))
    End Function

    Friend Shared Function QueryNodes(Of T0 As Class, T1 As System.Xml.XmlNode)(ByVal node As T1, ByVal xpath As T0, ByVal key1 As Char, ByVal key2 As Char) As System.Xml.XmlNodeList
        ' The XPath is evaluated with the given node as context.
        Return node.SelectNodes(DirectCast(CObj(xpath), String))
    End Function

    Friend Shared Sub SetImageIndex(Of T0 As TreeNode)(ByVal node As T0, ByVal index As Integer, ByVal key1 As Integer, ByVal key2 As Char)
        node.ImageIndex = index
    End Sub

    Friend Shared Sub StartNewPage(Of T0 As S1PrintPreviewControl.S1RenderSourceCode)(ByVal source As T0, ByVal key1 As Integer, ByVal key2 As Integer)
        ' Ends the line in progress and breaks the page after it, so the next line starts a page.
        source.Flush()
        ' TryCast yields Nothing when no render object exists, so no page break is set then.
        Dim last As C1.C1Preview.RenderObject = TryCast(source.LastRenderedObject(), C1.C1Preview.RenderObject)
        If last IsNot Nothing Then last.BreakAfter = C1.C1Preview.BreakEnum.Page
    End Sub

    Friend Shared Sub AddDocument(ByVal documents As S1PrintPreviewControl.S1MultiDocument, ByVal document As S1PrintPreviewControl.S1PrintDocument, ByVal key1 As Char, ByVal key2 As Integer)
        documents.AddDocument(document)
    End Sub

End Class

#End Region
End Namespace

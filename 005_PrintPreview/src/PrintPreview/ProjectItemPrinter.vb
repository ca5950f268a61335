' Supplies the state and helpers behind printing project code in a preview: fields hold the
' preview control, render areas, style and renderer objects, while a shared RenderState (_state)
' carries the tracker, style, outline and text between calls. Assigning Document wires the
' tracker's finish, change, start and progress callbacks to private setters that record the render
' target, current name, scale and title. Progress events from the multi document drive
' SessionState's progress bar, and the shared CodeExtractor.IsCancelled flag set by MarkCancelled
' stops CreateRenderObject from rendering text. The remaining helpers search a tree by tag key,
' collect the code elements under the caret, and find the project to print.
Option Compare Text
Option Explicit On

Imports Microsoft.VisualStudio.CommandBars
Imports System.ComponentModel
Imports S1PrintPreviewControl
Imports C1.C1Preview
Imports EnvDTE
Imports EnvDTE80
Imports OutlinesSupport
Imports System.Runtime.CompilerServices
Imports VB = Microsoft.VisualBasic
Imports VSLangProj

Namespace PrintPreview
Partial Friend NotInheritable Class ProjectItemPrinter
    Implements IDisposable

#Region " Button Collections "
    Private _outlineIndex As New SortedList

    Private _previewControl As S1PrintPreviewControl.S1PrintPreviewControl        'the preview control
    Private _existingFiles As New Hashtable
    Private _missingFiles As New Hashtable
    Private WithEvents DocumentSource As PreviewForm

    Private WithEvents SessionState As ResourceLookup
    Private _elementIndex As New SortedList

    Private _displayStyle As StyleRegistry
    Private _codeWriter As PagePreviewRenderer
    Private _fallbackWriter As SourceCodeRenderer

    Private _renderCache As New SortedList

#End Region

#Region "Preview Control / Multidocument "
    Private _printCursor As CodeExtractor.ColorItemKind

    Private WithEvents MultiDocument As S1PrintPreviewControl.S1MultiDocument

#End Region

#Region "Current Layout "

    Private _renderTarget As CodeExtractor.ConnectStatus
    Dim _title As String = ""
    Dim _scale As Double
    Dim _renderSource As S1PrintPreviewControl.S1RenderSourceCode

    Dim _mainRenderArea As S1PrintPreviewControl.S1RenderArea
    Dim _renderArea As S1PrintPreviewControl.S1RenderArea

    Dim _selectedItems As New Collection
    Dim _pageCount As Integer
    Dim _currentPage As Integer
    Dim _disposed As Boolean

#End Region

    ''' <summary>
    ''' Shared render state read and written throughout the class: Tracker backs the Document
    ''' property, and Style is passed to AppendRenderText.
    ''' </summary>
    Dim _state As New CodeRenderer.RenderState

    ''' <summary>
    ''' Starts with no current outline, an empty text buffer and a fresh PrintIndexBuilder as
    ''' context, so the first render begins from a blank index.
    ''' </summary>
    Public Sub New()
        _state.CurrentOutline = Nothing
        _state.Context = New PrintIndexBuilder()
        _state.Text = ""
    End Sub

    Private Sub SetTitle(ByRef ABC As String)
        _title = ABC
    End Sub

#Region "Current Style "
    Private Sub SetRenderTarget(ByRef ABC As CodeExtractor.ConnectStatus)
        _renderTarget = ABC
    End Sub

    ''' <summary>
    ''' Bound as the tracker's start handler in the Document setter; the Short value is widened into
    ''' the Double _scale.
    ''' </summary>
    Private Sub SetScale(ByRef ABC As Short)
        _scale = ABC
    End Sub

#End Region

    'Handles LongOperation events of the multi document
    Private Sub OnLongOperationProgress(ByVal sender As System.Object, ByVal e As C1.C1Preview.LongOperationEventArgs) Handles MultiDocument.LongOperation
        Dim percent As Integer
        If SessionState IsNot Nothing Then
            Try
                ' e.Complete is a fraction, so 0.5 gives 50; a tiny value such as 0.004 rounds to
                ' 0 and is raised to 1, so the bar moves as soon as work starts.
                percent = CInt(e.Complete * 100)
                If percent = 0 Then
                    percent = 1
                End If
                SessionState.ProgressBar.Value = percent

            Catch ex As Exception
                Dim errorText As String = ex.ToString()
            End Try
            ' Runs after every progress event while SessionState is set, whether or not the bar
            ' update succeeded.
            CodeExtractor.ResetState()

        End If

    End Sub

    ''' <summary>
    ''' Sets the shared flag that CreateRenderObject checks before rendering any text.
    ''' </summary>
    Private Sub MarkCancelled()
        CodeExtractor.IsCancelled = True
    End Sub

    ''' <summary>
    ''' Exposes the tracker held in _state; the synchronized setter keeps two concurrent assignments
    ''' from interleaving their detach and attach steps.
    ''' </summary>
    Private Property Document() As EventHub
        Get
            Return _state.Tracker
        End Get
        <MethodImpl(MethodImplOptions.Synchronized)> _
        Set(ByVal value As EventHub)
            Dim onFinish As New EventHub.FinishHandler(AddressOf SetRenderTarget)
            Dim onChange As New EventHub.ChangeHandler(AddressOf SetCurrentName)
            Dim onStart As New EventHub.StartHandler(AddressOf SetScale)
            Dim onProgress As New EventHub.ProgressHandler(AddressOf SetTitle)
            ' Handlers are removed from the outgoing tracker before the incoming one gets them; a
            ' Nothing on either side skips that half, so assigning Nothing only detaches.
            If _state.Tracker IsNot Nothing Then
                _state.Tracker.RemoveFinishHandler(onFinish)
                _state.Tracker.RemoveChangeHandler(onChange)
                _state.Tracker.RemoveStartHandler(onStart)
                _state.Tracker.RemoveProgressHandler(onProgress)
            End If
            _state.Tracker = value
            If _state.Tracker IsNot Nothing Then
                _state.Tracker.AddFinishHandler(onFinish)
                _state.Tracker.AddChangeHandler(onChange)
                _state.Tracker.AddStartHandler(onStart)
                _state.Tracker.AddProgressHandler(onProgress)
            End If
        End Set
    End Property

    Private ReadOnly Property PagesPerDocument() As Integer
        Get
            ' Read from settings on each access rather than cached, so a changed setting applies
            ' to the next call.
            Return SettingsAccess.AppSettings.FilesPerDocument
        End Get
    End Property

    Private Function GetPagesPerDocument() As Integer
        Return PagesPerDocument
    End Function

    Private Function GetDocument() As EventHub
        Return Document
    End Function

    Private Sub SetDocument(ByVal value As EventHub)
        Document = value
    End Sub

    Private Function GetSessionState() As ResourceLookup
        Return SessionState
    End Function

    Private Sub SetSessionState(ByVal value As ResourceLookup)
        SessionState = value
    End Sub

    Private Function GetDocumentSource() As PreviewForm
        Return DocumentSource
    End Function

    Private Sub SetDocumentSource(ByVal value As PreviewForm)
        DocumentSource = value
    End Sub

    Private Function GetMultiDocument() As S1PrintPreviewControl.S1MultiDocument
        Return MultiDocument
    End Function

    Private Sub SetMultiDocument(ByVal value As S1PrintPreviewControl.S1MultiDocument)
        MultiDocument = value
    End Sub

    Friend Shared Function GetDirectoryFullName(ByVal directory As System.IO.DirectoryInfo, ByVal keyA As Char, ByVal keyB As Integer) As String
        Return directory.FullName
    End Function

    ''' <summary>
    ''' Always returns a render object: the RenderEmpty created first is replaced only when
    ''' rendering runs and succeeds.
    ''' </summary>
    Private Function CreateRenderObject(ByVal text As String) As C1.C1Preview.RenderObject
        Dim errorSource As String = ""
        Dim result As C1.C1Preview.RenderObject = New C1.C1Preview.RenderEmpty()
        Try
            CodeExtractor.Logger.Initialize("", "", "")
            ' When CodeExtractor.IsCancelled is set, no text is rendered and the RenderEmpty created
            ' above is returned, so callers always get a render object.
            If Not CodeExtractor.IsCancelled Then
                result = AppendRenderText(_renderSource, text, _state.Style, 105, ChrW(4))
            End If
        Catch ex As Exception
            ' If AppendRenderText throws, the error is shown with an empty source and the
            ' RenderEmpty is returned.
            CodeExtractor.ShowError(ex, errorSource)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Depth-first, pre-order search that returns the first node whose NodeTag key matches; every
    ''' visited node must carry a CodeExtractor.NodeTag in its Tag.
    ''' </summary>
    Private Function FindNode(ByVal node As System.Windows.Forms.TreeNode, ByVal key As String) As System.Windows.Forms.TreeNode
        Dim tag As CodeExtractor.NodeTag = CType(node.Tag, CodeExtractor.NodeTag)
        If tag.Key = key Then
            Return node
        End If
        Dim found As System.Windows.Forms.TreeNode
        For Each child As System.Windows.Forms.TreeNode In node.Nodes
            found = FindNode(child, key)
            ' TypeOf is False for Nothing, so this returns only when the subtree actually
            ' contained a match.
            If TypeOf found Is System.Windows.Forms.TreeNode Then
                Return found
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Asks the file code model, for every vsCMElement kind, which element encloses the caret and
    ''' keys each hit by the kind's name, so one caret position can yield a namespace, a class and a
    ''' member together.
    ''' </summary>
    Private Function GetSelectedCodeElements() As Collection
        Dim element As CodeElement = Nothing
        Dim kind As vsCMElement
        Dim selection As TextSelection = CType(CodeExtractor.HostInstance.ActiveDocument.Selection, TextSelection)
        Dim point As VirtualPoint = selection.ActivePoint
        Dim codeModel As FileCodeModel = CodeExtractor.HostInstance.ActiveDocument.ProjectItem.FileCodeModel
        Dim result As New Collection
        Try
            ' kind holds its default value here, and GetType on it supplies the vsCMElement enum
            ' type to enumerate.
            For Each kind In [Enum].GetValues(kind.GetType())
                ' Kinds that do not apply at the caret throw from CodeElementFromPoint; each
                ' failure skips only that kind.
                Try
                    element = codeModel.CodeElementFromPoint(point, kind)
                    If Not IsNothing(element) Then
                        result.Add(element, kind.ToString())
                    End If
                Catch ex As Exception
                End Try
            Next
        Catch ex As Exception
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Returns Nothing when no project can be determined or when an error is reported.
    ''' </summary>
    Private Function GetActiveProject() As Project
        Dim errorSource As String = ""
        Dim selectedItem As ProjectItem = Nothing
        Dim activeProject As Project = Nothing
        Try
            CodeExtractor.Logger.Initialize("", "", "")
            ' When TryReset succeeds, the first active solution project is used; otherwise the
            ' project comes from the window's hierarchy selection.
            If CodeExtractor.TryReset() Then
                Dim projects As Array = CType(CodeExtractor.HostInstance.ActiveSolutionProjects, Array)
                If projects.Length > 0 Then
                    activeProject = CType(projects.GetValue(0), Project)
                End If
            Else
                ' The window is found by a key returned from PreviewPresenter.LookupString, and
                ' its Object is cast to UIHierarchy.
                Dim hierarchy As UIHierarchy = CType(CodeExtractor.HostInstance.Windows.Item(PreviewPresenter.LookupString(1270822153, 7, ChrW(8))).Object, UIHierarchy)
                Dim selectedItems As Array = CType(hierarchy.SelectedItems, Array)
                ' Later selected items overwrite earlier ones, so the last project or project item
                ' in the selection decides; an empty selection leaves Nothing.
                For Each item As UIHierarchyItem In selectedItems
                    If TypeOf item.Object Is Project Then
                        activeProject = CType(item.Object, Project)
                    ElseIf TypeOf item.Object Is ProjectItem Then
                        selectedItem = CType(item.Object, ProjectItem)
                        Try
                            activeProject = selectedItem.ContainingProject
                        Catch ex As Exception
                            ' A project item whose containing project cannot be read clears the
                            ' result, though a later selected item can still set it.
                            activeProject = Nothing
                        End Try
                    End If
                Next
            End If
        Catch ex As Exception
            CodeExtractor.ShowError(ex, errorSource)
        End Try
        Return activeProject
    End Function

End Class
End Namespace

' Stands in for Visual Studio's DTE object (EnvDTE DTE / DTE2) and what hangs from it: the open
' solution and documents, selected items, windows, commands, events, the Fonts and Colors options
' page, and, through the OLE IServiceProvider, the text services that OutlinesSupport asks for.
Imports System.Runtime.InteropServices
Imports Microsoft.VisualStudio.Shell.Interop
Imports Microsoft.VisualStudio.TextManager.Interop

Public Class Dte
    Inherits Played

    Private Const E_NOINTERFACE As Integer = &H80004002
    Private Shared ReadOnly IID_IUnknown As New Guid("00000000-0000-0000-C000-000000000046")

    Public ReadOnly Property Solution As SolutionModel
    Public ReadOnly Property Windows As WindowsModel
    Public ReadOnly Property Commands As CommandsModel
    Public ReadOnly Property CommandBars As CommandBarsModel
    Public ReadOnly Property Events As EventsModel
    Public ReadOnly Property RunningDocumentTable As RunningDocumentTableModel
    Public ReadOnly Property TextManager As HiddenTextManagerModel
    Public ReadOnly Property OpenDocuments As New List(Of DocumentModel)
    Public ReadOnly Property LoadedAddIns As New List(Of AddInModel)
    Public ReadOnly Property ActiveDocument As DocumentModel
    ''' <summary>What is selected in Solution Explorer: the solution, projects or items.</summary>
    Public ReadOnly Property ExplorerSelection As New List(Of Played)
    ''' <summary>True while Solution Explorer, not the editor, has the focus.</summary>
    Public Property ExplorerActive As Boolean
    Public Property EditorFont As New Font(FontFamily.GenericMonospace, 10)

    ''' <summary>Raised when a document opens, closes or becomes active.</summary>
    Public Event DocumentsChanged()

    Public Sub New(path As String)
        MyBase.New(GetType(DTE2), GetType(_DTE), GetType(EnvDTE.DTE), GetType(Microsoft.VisualStudio.OLE.Interop.IServiceProvider))
        Solution = New SolutionModel(Me, path)
        Windows = New WindowsModel(Me)
        Windows.List.Add(New WindowModel("Solution Explorer", Nothing, New UIHierarchyModel(Me)))
        Commands = New CommandsModel(Me)
        CommandBars = New CommandBarsModel()
        Events = New EventsModel()
        RunningDocumentTable = New RunningDocumentTableModel(Me)
        TextManager = New HiddenTextManagerModel()
    End Sub

    ''' <summary>
    ''' The host plays Visual Studio 2010, the version the add-in is made for.
    ''' </summary>
    Public ReadOnly Property Version As String
        Get
            Return "10.0"
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return "Microsoft Visual Studio"
        End Get
    End Property

    Public ReadOnly Property DTE As Dte
        Get
            Return Me
        End Get
    End Property

    Public Function FindItem(path As String) As ItemModel
        Dim fullPath = IO.Path.GetFullPath(path)
        Return Solution.AllItems().FirstOrDefault(Function(i) Not i.IsFolder AndAlso String.Equals(i.Path, fullPath, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' Opens a document, or brings it to the front if it is open, and gives it the focus.
    ''' </summary>
    Public Sub OpenDocument(document As DocumentModel)
        If Not OpenDocuments.Contains(document) Then
            OpenDocuments.Add(document)
            Windows.List.Add(document.Window)
        End If
        _ActiveDocument = document
        ExplorerActive = False
        RaiseEvent DocumentsChanged()
    End Sub

    Public Sub CloseDocument(document As DocumentModel)
        OpenDocuments.Remove(document)
        Windows.List.Remove(document.Window)
        If ActiveDocument Is document Then _ActiveDocument = OpenDocuments.LastOrDefault()
        RaiseEvent DocumentsChanged()
    End Sub

    ''' <summary>
    ''' Solution Explorer's selection while it has the focus, else the active document's item.
    ''' </summary>
    Private Function Selected() As IEnumerable(Of Played)
        If ExplorerActive OrElse ActiveDocument Is Nothing Then Return ExplorerSelection
        Return {ActiveDocument.ProjectItem}
    End Function

    Public ReadOnly Property SelectedItems As Items
        Get
            Dim result As New Items(Me, Function(s) DirectCast(s, SelectedItemModel).Name, GetType(SelectedItems))
            result.List.AddRange(Selected().Where(Function(s) Not TypeOf s Is SolutionModel).Select(Function(s) New SelectedItemModel(s)))
            Return result
        End Get
    End Property

    ''' <summary>
    ''' The projects that the selection is in.
    ''' </summary>
    Public ReadOnly Property ActiveSolutionProjects As Object
        Get
            Return Selected().Select(Function(s) If(TryCast(s, ProjectModel), TryCast(s, ItemModel)?.ContainingProject)).
                Where(Function(p) p IsNot Nothing).Distinct().Cast(Of Object)().ToArray()
        End Get
    End Property

    ''' <summary>
    ''' Options pages; the host has the Fonts and Colors page of its text editor.
    ''' </summary>
    Public ReadOnly Property Properties(category As String, page As String) As Items
        Get
            If Not (String.Equals(category, "FontsAndColors", StringComparison.OrdinalIgnoreCase) AndAlso String.Equals(page, "TextEditor", StringComparison.OrdinalIgnoreCase)) Then
                Throw New ArgumentException("No options page " & category & ", " & page & ".")
            End If
            Return PropertyModel.Collection(Me, {
                New PropertyModel("FontFamily", EditorFont.Name),
                New PropertyModel("FontSize", CShort(EditorFont.SizeInPoints)),
                New PropertyModel("FontsAndColorsItems", Nothing, ColorableItemsModel.EditorItems(Me))})
        End Get
    End Property

    ''' <summary>
    ''' OLE IServiceProvider: the running document table and the text manager, as IUnknown
    ''' pointers.
    ''' </summary>
    Public Function QueryService(ByRef guidService As Guid, ByRef riid As Guid, ByRef ppvObject As IntPtr) As Integer
        Dim service As Played = Nothing
        If guidService = GetType(SVsRunningDocumentTable).GUID Then service = RunningDocumentTable
        If guidService = GetType(SVsTextManager).GUID Then service = TextManager
        If service Is Nothing OrElse Not (riid = IID_IUnknown OrElse service.Plays(riid)) Then
            ppvObject = IntPtr.Zero
            Return E_NOINTERFACE
        End If
        ppvObject = Marshal.GetIUnknownForObject(service.Proxy())
        Return 0
    End Function
End Class

''' <summary>
''' A colourable item of the text editor, in the editor's plain default colours.
''' </summary>
Public Class ColorableItemsModel
    Inherits Played

    Public ReadOnly Property Name As String
    Public ReadOnly Property Foreground As UInteger
    Public ReadOnly Property Background As UInteger
    Public ReadOnly Property Bold As Boolean

    Public Sub New(name As String, foreground As Color, background As Color, bold As Boolean)
        MyBase.New(GetType(ColorableItems))
        Me.Name = name
        Me.Foreground = CUInt(ColorTranslator.ToOle(foreground))
        Me.Background = CUInt(ColorTranslator.ToOle(background))
        Me.Bold = bold
    End Sub

    Public Shared Function EditorItems(dte As Dte) As Items
        Dim result As New Items(dte, Function(i) DirectCast(i, ColorableItemsModel).Name, GetType(FontsAndColorsItems))
        Dim paper = SystemColors.Window
        result.List.AddRange({
            New ColorableItemsModel("Plain Text", SystemColors.WindowText, paper, False),
            New ColorableItemsModel("Selected Text", SystemColors.HighlightText, SystemColors.Highlight, False),
            New ColorableItemsModel("Keyword", Color.Blue, paper, False),
            New ColorableItemsModel("Comment", Color.Green, paper, False),
            New ColorableItemsModel("String", Color.Maroon, paper, False),
            New ColorableItemsModel("Number", SystemColors.WindowText, paper, False),
            New ColorableItemsModel("Identifier", SystemColors.WindowText, paper, False),
            New ColorableItemsModel("Operator", SystemColors.WindowText, paper, False),
            New ColorableItemsModel("Preprocessor Keyword", Color.Gray, paper, False),
            New ColorableItemsModel("Line Numbers", Color.Teal, paper, False)})
        Return result
    End Function
End Class

''' <summary>
''' DTE.Events. The host's editor and Solution Explorer change no files or projects, so the
''' solution, item and code events are never raised; the add-in can still handle them.
''' </summary>
Public Class EventsModel
    Inherits Played

    Public ReadOnly Property SolutionEvents As New SolutionEventsModel()
    Public ReadOnly Property ProjectItemsEvents As New ProjectItemsEventsModel()
    Public ReadOnly Property SolutionItemsEvents As New ProjectItemsEventsModel()
    Public ReadOnly Property MiscFilesEvents As New ProjectItemsEventsModel()
    Private ReadOnly _codeModelEvents As New CodeModelEventsModel()
    Private ReadOnly _languageItemsEvents As New Dictionary(Of String, ProjectItemsEventsModel)(StringComparer.OrdinalIgnoreCase)

    Public Sub New()
        MyBase.New(GetType(Events), GetType(Events2))
    End Sub

    Public ReadOnly Property CodeModelEvents(reserved As Object) As CodeModelEventsModel
        Get
            Return _codeModelEvents
        End Get
    End Property

    ''' <summary>
    ''' Language events by name, such as VBProjectItemsEvents.
    ''' </summary>
    Public Function GetObject(name As String) As Object
        If Not name.EndsWith("ProjectItemsEvents", StringComparison.OrdinalIgnoreCase) Then Throw New ArgumentException("No events object " & name & ".")
        If Not _languageItemsEvents.ContainsKey(name) Then _languageItemsEvents(name) = New ProjectItemsEventsModel()
        Return _languageItemsEvents(name)
    End Function
End Class

Public Class SolutionEventsModel
    Inherits Played

    Public Event Opened As _dispSolutionEvents_OpenedEventHandler
    Public Event BeforeClosing As _dispSolutionEvents_BeforeClosingEventHandler
    Public Event AfterClosing As _dispSolutionEvents_AfterClosingEventHandler
    Public Event ProjectAdded As _dispSolutionEvents_ProjectAddedEventHandler
    Public Event ProjectRemoved As _dispSolutionEvents_ProjectRemovedEventHandler
    Public Event ProjectRenamed As _dispSolutionEvents_ProjectRenamedEventHandler

    Public Sub New()
        MyBase.New(GetType(SolutionEvents), GetType(_dispSolutionEvents_Event))
    End Sub

    ''' <summary>
    ''' The host closes its solution when its window closes.
    ''' </summary>
    Public Sub RaiseClosing()
        RaiseEvent BeforeClosing()
        RaiseEvent AfterClosing()
    End Sub
End Class

Public Class ProjectItemsEventsModel
    Inherits Played

    Public Event ItemAdded As _dispProjectItemsEvents_ItemAddedEventHandler
    Public Event ItemRemoved As _dispProjectItemsEvents_ItemRemovedEventHandler
    Public Event ItemRenamed As _dispProjectItemsEvents_ItemRenamedEventHandler

    Public Sub New()
        MyBase.New(GetType(ProjectItemsEvents), GetType(_dispProjectItemsEvents_Event))
    End Sub
End Class

Public Class CodeModelEventsModel
    Inherits Played

    Public Event ElementAdded As _dispCodeModelEvents_ElementAddedEventHandler
    Public Event ElementChanged As _dispCodeModelEvents_ElementChangedEventHandler
    Public Event ElementDeleted As _dispCodeModelEvents_ElementDeletedEventHandler

    Public Sub New()
        MyBase.New(GetType(CodeModelEvents), GetType(_dispCodeModelEvents_Event))
    End Sub
End Class

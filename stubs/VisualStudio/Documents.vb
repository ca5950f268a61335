' Stands in for Visual Studio's editor model (EnvDTE Document, TextDocument, TextPoint / EditPoint,
' TextSelection, Window, and Solution Explorer's UIHierarchy and selected items): a document is the
' text of a file, with points, a selection and a window computed from it.
Imports System.Text.RegularExpressions

''' <summary>
''' An open file.
''' </summary>
Public Class DocumentModel
    Inherits Played

    Public ReadOnly Property ProjectItem As ItemModel
    Public ReadOnly Property Lines As String()
    Public ReadOnly Property Newline As String
    Public ReadOnly Property TextDocument As TextDocumentModel
    Public ReadOnly Property Selection As SelectionModel
    Public ReadOnly Property Window As WindowModel

    Public Sub New(item As ItemModel)
        MyBase.New(GetType(Document))
        ProjectItem = item
        Dim text = File.ReadAllText(item.Path)
        Dim firstBreak = Regex.Match(text, "\r\n|\n|\r")
        Newline = If(firstBreak.Success, firstBreak.Value, Environment.NewLine)
        Lines = Regex.Split(text, "\r\n|\n|\r")
        TextDocument = New TextDocumentModel(Me)
        Selection = New SelectionModel(Me)
        Window = New WindowModel(item.Name, Me, Nothing)
    End Sub

    Public ReadOnly Property FullName As String
        Get
            Return ProjectItem.Path
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return ProjectItem.Name
        End Get
    End Property

    ''' <summary>
    ''' The host's editor does not change files, so a document never has unsaved changes.
    ''' </summary>
    Public ReadOnly Property Saved As Boolean
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property DTE As Dte
        Get
            Return ProjectItem.DTE
        End Get
    End Property

    ''' <summary>
    ''' A text file's document object is its TextDocument.
    ''' </summary>
    Public Function [Object](modelKind As String) As TextDocumentModel
        Return TextDocument
    End Function

    Public ReadOnly Property Text As String
        Get
            Return String.Join(Newline, Lines)
        End Get
    End Property

    ''' <summary>
    ''' The text from one point to another, in either order.
    ''' </summary>
    Public Function TextBetween(a As PointModel, b As PointModel) As String
        If b.Before(a) Then Return TextBetween(b, a)
        If a.Line = b.Line Then Return Lines(a.Line - 1).Substring(a.LineCharOffset - 1, b.LineCharOffset - a.LineCharOffset)
        Dim parts As New List(Of String) From {Lines(a.Line - 1).Substring(a.LineCharOffset - 1)}
        parts.AddRange(Lines.Skip(a.Line).Take(b.Line - a.Line - 1))
        parts.Add(Lines(b.Line - 1).Substring(0, b.LineCharOffset - 1))
        Return String.Join(Newline, parts)
    End Function
End Class

Public Class TextDocumentModel
    Inherits Played

    Public ReadOnly Property Parent As DocumentModel

    Public Sub New(document As DocumentModel)
        MyBase.New(GetType(TextDocument))
        Parent = document
    End Sub

    Public ReadOnly Property StartPoint As PointModel
        Get
            Return New PointModel(Parent, 1, 1)
        End Get
    End Property

    Public ReadOnly Property EndPoint As PointModel
        Get
            Return New PointModel(Parent, Parent.Lines.Length, Parent.Lines.Last().Length + 1)
        End Get
    End Property

    Public ReadOnly Property Selection As SelectionModel
        Get
            Return Parent.Selection
        End Get
    End Property
End Class

''' <summary>
''' A place in a document, by one-based line and character offset. It plays the TextPoint that
''' code elements give, the VirtualPoint of a selection and the EditPoint that moves.
''' </summary>
Public Class PointModel
    Inherits Played

    Public ReadOnly Property Document As DocumentModel
    Public Property Line As Integer
    Public Property LineCharOffset As Integer

    Public Sub New(document As DocumentModel, line As Integer, offset As Integer)
        MyBase.New(GetType(EditPoint), GetType(TextPoint), GetType(VirtualPoint))
        Me.Document = document
        MoveToLineAndOffset(line, offset)
    End Sub

    Public ReadOnly Property Parent As TextDocumentModel
        Get
            Return Document.TextDocument
        End Get
    End Property

    Public ReadOnly Property LineLength As Integer
        Get
            Return Document.Lines(Line - 1).Length
        End Get
    End Property

    Public Function Before(other As PointModel) As Boolean
        Return Line < other.Line OrElse (Line = other.Line AndAlso LineCharOffset < other.LineCharOffset)
    End Function

    Public Function CreateEditPoint() As PointModel
        Return New PointModel(Document, Line, LineCharOffset)
    End Function

    Public Sub MoveToLineAndOffset(line As Integer, offset As Integer)
        Me.Line = Math.Max(1, Math.Min(line, Document.Lines.Length))
        LineCharOffset = Math.Max(1, Math.Min(offset, LineLength + 1))
    End Sub

    Public Sub MoveToPoint(point As PointModel)
        MoveToLineAndOffset(point.Line, point.LineCharOffset)
    End Sub

    Public Sub StartOfDocument()
        MoveToLineAndOffset(1, 1)
    End Sub

    Public Sub EndOfDocument()
        MoveToLineAndOffset(Document.Lines.Length, Integer.MaxValue)
    End Sub

    ''' <summary>
    ''' Lines from the first up to, not including, the last, joined by the document's line break.
    ''' </summary>
    Public Function GetLines(firstLine As Integer, lastLine As Integer) As String
        Return String.Join(Document.Newline, Document.Lines.Skip(firstLine - 1).Take(lastLine - firstLine))
    End Function

    ''' <summary>
    ''' The text up to another point, or the given number of characters from here.
    ''' </summary>
    Public Function GetText(pointOrCount As Object) As String
        If TypeOf pointOrCount Is PointModel Then Return Document.TextBetween(Me, DirectCast(pointOrCount, PointModel))
        Dim count = CInt(pointOrCount)
        Dim text = Document.Text
        Dim start = AbsoluteOffset(text)
        Dim finish = Math.Max(0, Math.Min(text.Length, start + count))
        Return text.Substring(Math.Min(start, finish), Math.Abs(finish - start))
    End Function

    Private Function AbsoluteOffset(text As String) As Integer
        Return Document.Lines.Take(Line - 1).Sum(Function(l) l.Length + Document.Newline.Length) + LineCharOffset - 1
    End Function
End Class

''' <summary>
''' The selection of a document: from an anchor to the active point, where the caret is.
''' </summary>
Public Class SelectionModel
    Inherits Played

    Public ReadOnly Property Document As DocumentModel
    Public ReadOnly Property AnchorPoint As PointModel
    Public ReadOnly Property ActivePoint As PointModel

    Public Sub New(document As DocumentModel)
        MyBase.New(GetType(TextSelection))
        Me.Document = document
        AnchorPoint = New PointModel(document, 1, 1)
        ActivePoint = New PointModel(document, 1, 1)
    End Sub

    Public ReadOnly Property Text As String
        Get
            Return Document.TextBetween(AnchorPoint, ActivePoint)
        End Get
    End Property

    Public ReadOnly Property TopPoint As PointModel
        Get
            Return If(ActivePoint.Before(AnchorPoint), ActivePoint, AnchorPoint)
        End Get
    End Property

    Public ReadOnly Property BottomPoint As PointModel
        Get
            Return If(ActivePoint.Before(AnchorPoint), AnchorPoint, ActivePoint)
        End Get
    End Property

    Public ReadOnly Property IsEmpty As Boolean
        Get
            Return Text = ""
        End Get
    End Property

    ''' <summary>
    ''' Puts the caret at the start of a line, with nothing selected.
    ''' </summary>
    Public Sub Place(line As Integer)
        ActivePoint.MoveToLineAndOffset(line, 1)
        AnchorPoint.MoveToPoint(ActivePoint)
    End Sub

    ''' <summary>
    ''' Selects whole lines, from the start of the first to the end of the last; the caret goes
    ''' to the end.
    ''' </summary>
    Public Sub SelectLines(firstLine As Integer, lastLine As Integer)
        AnchorPoint.MoveToLineAndOffset(firstLine, 1)
        ActivePoint.MoveToLineAndOffset(lastLine, Integer.MaxValue)
    End Sub
End Class

''' <summary>
''' A document window, or the Solution Explorer tool window whose object is the UIHierarchy.
''' </summary>
Public Class WindowModel
    Inherits Played

    Public ReadOnly Property Caption As String
    Public ReadOnly Property Document As DocumentModel
    Public ReadOnly Property [Object] As Object
    Public Property Visible As Boolean = True

    Public Sub New(caption As String, document As DocumentModel, windowObject As Object)
        MyBase.New(GetType(Window))
        Me.Caption = caption
        Me.Document = document
        [Object] = windowObject
    End Sub

    Public ReadOnly Property ObjectKind As String
        Get
            Return If(Document Is Nothing, EnvDTE.Constants.vsWindowKindSolutionExplorer, EnvDTE.Constants.vsDocumentKindText)
        End Get
    End Property

    ''' <summary>
    ''' A document window closes its document; there are never changes to save. A tool window
    ''' is hidden.
    ''' </summary>
    Public Sub Close(saveChanges As vsSaveChanges)
        If Document IsNot Nothing Then
            Document.DTE.CloseDocument(Document)
        Else
            Visible = False
        End If
    End Sub
End Class

''' <summary>
''' DTE.Windows: the Solution Explorer window and the open documents' windows, by kind or caption.
''' </summary>
Public Class WindowsModel
    Inherits Items

    Public Sub New(dte As Dte)
        MyBase.New(dte, Function(w) DirectCast(w, WindowModel).Caption, GetType(Windows))
    End Sub

    Public Overrides Function Item(index As Object) As Object
        Dim byKind = List.Cast(Of WindowModel).FirstOrDefault(Function(w) String.Equals(w.ObjectKind, TryCast(index, String), StringComparison.OrdinalIgnoreCase) AndAlso w.Document Is Nothing)
        Return If(byKind, MyBase.Item(index))
    End Function
End Class

''' <summary>
''' Solution Explorer's tree: what is selected in it.
''' </summary>
Public Class UIHierarchyModel
    Inherits Played

    Private ReadOnly _dte As Dte

    Public Sub New(dte As Dte)
        MyBase.New(GetType(UIHierarchy))
        _dte = dte
    End Sub

    Public ReadOnly Property SelectedItems As Object
        Get
            Return _dte.ExplorerSelection.Select(Function(s) New UIHierarchyItemModel(s)).ToArray()
        End Get
    End Property
End Class

Public Class UIHierarchyItemModel
    Inherits Played

    Public ReadOnly Property [Object] As Played

    Public Sub New(selected As Played)
        MyBase.New(GetType(UIHierarchyItem))
        [Object] = selected
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return CallByName([Object], "Name", CallType.Get)
        End Get
    End Property
End Class

''' <summary>
''' One of DTE.SelectedItems: a project item, or a project.
''' </summary>
Public Class SelectedItemModel
    Inherits Played

    Public ReadOnly Property ProjectItem As ItemModel
    Public ReadOnly Property Project As ProjectModel

    Public Sub New(selected As Played)
        MyBase.New(GetType(SelectedItem))
        ProjectItem = TryCast(selected, ItemModel)
        Project = TryCast(selected, ProjectModel)
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return If(ProjectItem IsNot Nothing, ProjectItem.Name, Project?.Name)
        End Get
    End Property
End Class

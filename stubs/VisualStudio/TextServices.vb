' Stands in for the Visual Studio text services that OutlinesSupport asks the DTE for through OLE
' IServiceProvider: the running document table (the open documents), the text lines of a
' document's buffer, and the hidden text manager, whose sessions hold a hidden region for each
' #Region / #region block of the document.
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Runtime.Remoting.Proxies
Imports System.Text.RegularExpressions
Imports Microsoft.VisualStudio.Shell.Interop
Imports Microsoft.VisualStudio.TextManager.Interop

Public Class RunningDocumentTableModel
    Inherits Played

    Private Const S_FALSE As Integer = 1
    Private Const VSITEMID_NIL As UInteger = &HFFFFFFFFUI
    Private ReadOnly _dte As Dte
    Private ReadOnly _buffers As New Dictionary(Of DocumentModel, TextLinesModel)

    Public Sub New(dte As Dte)
        MyBase.New(GetType(IVsRunningDocumentTable))
        _dte = dte
    End Sub

    ''' <summary>
    ''' The buffer of an open document, by its path; the document's cookie is its place among the
    ''' open documents. No lock is taken: the host never unloads a document's buffer.
    ''' </summary>
    Public Function FindAndLockDocument(lockType As UInteger, path As String, ByRef hierarchy As IVsHierarchy, ByRef itemId As UInteger, ByRef docData As IntPtr, ByRef cookie As UInteger) As Integer
        Dim document = _dte.OpenDocuments.FirstOrDefault(Function(d) String.Equals(d.FullName, IO.Path.GetFullPath(path), StringComparison.OrdinalIgnoreCase))
        hierarchy = Nothing
        itemId = VSITEMID_NIL
        If document Is Nothing Then
            docData = IntPtr.Zero
            cookie = 0
            Return S_FALSE
        End If
        If Not _buffers.ContainsKey(document) Then _buffers(document) = New TextLinesModel(document)
        docData = Marshal.GetIUnknownForObject(_buffers(document).Proxy())
        cookie = CUInt(_dte.OpenDocuments.IndexOf(document) + 1)
        Return 0
    End Function
End Class

''' <summary>
''' A document's text as the editor's buffer sees it: zero-based lines and character indexes.
''' </summary>
Public Class TextLinesModel
    Inherits Played

    Public ReadOnly Property Document As DocumentModel
    Public ReadOnly Property Regions As New List(Of HiddenRegionModel)

    Public Sub New(document As DocumentModel)
        MyBase.New(GetType(IVsTextLines), GetType(IVsTextBuffer))
        Me.Document = document
        ' A region runs from the # of its opening directive to the end of the line that closes it.
        Dim opened As New Stack(Of Integer)
        For line = 0 To document.Lines.Length - 1
            Dim text = document.Lines(line)
            Dim opening = Regex.Match(text, "^\s*(#\s*region)\b\s*(.*)$", RegexOptions.IgnoreCase)
            If opening.Success Then
                opened.Push(line)
            ElseIf Regex.IsMatch(text, "^\s*#\s*end\s*region\b", RegexOptions.IgnoreCase) AndAlso opened.Count > 0 Then
                Dim first = opened.Pop()
                Dim start = Regex.Match(document.Lines(first), "^\s*(#\s*region)\b\s*(.*)$", RegexOptions.IgnoreCase)
                Dim span As New TextSpan With {.iStartLine = first, .iStartIndex = start.Groups(1).Index, .iEndLine = line, .iEndIndex = text.Length}
                Regions.Add(New HiddenRegionModel(span, Banner(start)))
            End If
        Next
        Regions.Sort(Function(a, b) a.Span.iStartLine.CompareTo(b.Span.iStartLine))
    End Sub

    ''' <summary>
    ''' A region shows its name when collapsed: the text after #Region, without the quotes that
    ''' Visual Basic puts around it, or the directive itself when it has no name.
    ''' </summary>
    Private Shared Function Banner(opening As Match) As String
        Dim name = opening.Groups(2).Value.Trim()
        If name.Length >= 2 AndAlso name.StartsWith("""") AndAlso name.EndsWith("""") Then name = name.Substring(1, name.Length - 2)
        Return If(name = "", opening.Groups(1).Value, name)
    End Function

    Public Function GetLastLineIndex(ByRef line As Integer, ByRef index As Integer) As Integer
        line = Document.Lines.Length - 1
        index = Document.Lines(line).Length
        Return 0
    End Function

    Public Function GetLineText(startLine As Integer, startIndex As Integer, endLine As Integer, endIndex As Integer, ByRef text As String) As Integer
        text = Document.TextBetween(New PointModel(Document, startLine + 1, startIndex + 1), New PointModel(Document, endLine + 1, endIndex + 1))
        Return 0
    End Function
End Class

Public Class HiddenTextManagerModel
    Inherits Played

    Private ReadOnly _sessions As New Dictionary(Of TextLinesModel, HiddenTextSessionModel)

    Public Sub New()
        MyBase.New(GetType(IVsHiddenTextManager))
    End Sub

    Public Function GetHiddenTextSession(owner As Object, ByRef session As IVsHiddenTextSession) As Integer
        Dim buffer = DirectCast(owner, TextLinesModel)
        If Not _sessions.ContainsKey(buffer) Then _sessions(buffer) = New HiddenTextSessionModel(buffer)
        session = DirectCast(_sessions(buffer).Proxy(), IVsHiddenTextSession)
        Return 0
    End Function
End Class

Public Class HiddenTextSessionModel
    Inherits Played

    Private ReadOnly _buffer As TextLinesModel

    Public Sub New(buffer As TextLinesModel)
        MyBase.New(GetType(IVsHiddenTextSession))
        _buffer = buffer
    End Sub

    ''' <summary>
    ''' The regions that lie within the range.
    ''' </summary>
    Public Function EnumHiddenRegions(findFlags As UInteger, filterData As IntPtr, range As TextSpan(), ByRef regions As IVsEnumHiddenRegions) As Integer
        Dim within = _buffer.Regions.Where(Function(r) Position(r.Span.iStartLine, r.Span.iStartIndex) >= Position(range(0).iStartLine, range(0).iStartIndex) AndAlso
                                                       Position(r.Span.iEndLine, r.Span.iEndIndex) <= Position(range(0).iEndLine, range(0).iEndIndex))
        regions = HiddenRegionsEnum.Create(within.ToList())
        Return 0
    End Function

    Private Shared Function Position(line As Integer, index As Integer) As Long
        Return CLng(line) << 32 Or index
    End Function
End Class

''' <summary>
''' A COM class that the host's own classes extend: Visual Studio hands out COM objects, which
''' callers may release with Marshal.ReleaseComObject.
''' </summary>
<ComImport, Guid("91B94C45-8EDA-44F7-A647-183300C098CC")>
Public Class ComObject
End Class

''' <summary>
''' The hidden regions of a session, one after another. It is a COM object whose methods are the
''' host's own; Mono's COM proxy makes it without the COM constructor, which Mono cannot run.
''' </summary>
Public Class HiddenRegionsEnum
    Inherits ComObject
    Implements IVsEnumHiddenRegions

    Private Const S_FALSE As Integer = 1
    Private _regions As List(Of HiddenRegionModel)
    Private _next As Integer

    Shared Sub New()
        ExtensibleClassFactory.RegisterObjectCreationCallback(Function(outer) Marshal.GetIUnknownForObject(New Object()))
    End Sub

    Public Shared Function Create(regions As List(Of HiddenRegionModel)) As HiddenRegionsEnum
        Dim comProxy = Type.GetType("Mono.Interop.ComInteropProxy").GetMethod("CreateProxy", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, {GetType(HiddenRegionsEnum)})
        Dim result = DirectCast(DirectCast(comProxy, RealProxy).GetTransparentProxy(), HiddenRegionsEnum)
        result.Fill(regions)
        Return result
    End Function

    Public Sub Fill(regions As List(Of HiddenRegionModel))
        _regions = regions
    End Sub

    Public Function [Next](count As UInteger, regions As IVsHiddenRegion(), ByRef fetched As UInteger) As Integer Implements IVsEnumHiddenRegions.Next
        fetched = 0
        While fetched < count AndAlso _next < _regions.Count
            regions(CInt(fetched)) = DirectCast(_regions(_next).Proxy(), IVsHiddenRegion)
            fetched += 1UI
            _next += 1
        End While
        Return If(fetched = count, 0, S_FALSE)
    End Function

    Public Function Reset() As Integer Implements IVsEnumHiddenRegions.Reset
        _next = 0
        Return 0
    End Function

    Public Function GetCount(ByRef count As UInteger) As Integer Implements IVsEnumHiddenRegions.GetCount
        count = CUInt(_regions.Count)
        Return 0
    End Function
End Class

''' <summary>
''' A #Region block: its span and banner. Regions are open, as a file is when the editor first
''' shows it, and the editor, not a client, opens and closes them.
''' </summary>
Public Class HiddenRegionModel
    Inherits Played

    Public ReadOnly Property Span As TextSpan
    Public ReadOnly Property Banner As String

    Public Sub New(span As TextSpan, banner As String)
        MyBase.New(GetType(IVsHiddenRegion))
        Me.Span = span
        Me.Banner = banner
    End Sub

    Public Function GetSpan(span As TextSpan()) As Integer
        span(0) = Me.Span
        Return 0
    End Function

    Public Function IsValid() As Integer
        Return 0
    End Function

    Public Function GetBanner(ByRef text As String) As Integer
        text = Banner
        Return 0
    End Function

    Public Function GetState(ByRef state As UInteger) As Integer
        state = CUInt(HIDDEN_REGION_STATE.hrsExpanded)
        Return 0
    End Function

    Public Function GetBehavior(ByRef behavior As UInteger) As Integer
        behavior = CUInt(HIDDEN_REGION_BEHAVIOR.hrbEditorControlled)
        Return 0
    End Function
End Class

Imports C1.C1Preview

Namespace S1PrintPreviewControl

''' <summary>
''' An area of an S1PrintDocument that source code, grids and texts are written into.
''' </summary>
Public Class S1RenderArea
    Inherits C1.C1Preview.RenderArea

    Private ReadOnly mDocument As S1PrintDocument

    ''' <summary>
    ''' Set by a render object once it is done with; a second Dispose then changes nothing.
    ''' </summary>
    Friend Structure RenderFlags
        Friend Enabled As Boolean
    End Structure

    Public Sub New(ByVal doc As S1PrintDocument)
        MyBase.New()
        mDocument = doc
    End Sub

    ' Stands for a hidden string: the text is made only from the numbers that name it.
    Public Shared Function DecodeString(ByVal id As Integer, ByVal unused As Long, ByVal key As Integer) As String
        Return "s" & CStr(id Xor key)
    End Function

    ''' <summary>
    ''' The document this area writes into.
    ''' </summary>
    Public ReadOnly Property S1PrintDocument() As S1PrintDocument
        Get
            Return mDocument
        End Get
    End Property

    Public ReadOnly Property CodePrint() As S1PrintDocument
        Get
            Return mDocument
        End Get
    End Property

    ''' <summary>
    ''' From this area on, pages carry the given header and footer in the given style. A part
    ''' that does not exist is left empty; Height, when not 0, is the header's least height.
    ''' </summary>
    Public Sub SetPageHeaderFooter(ByVal Header As String, ByVal Footer As String, ByVal HeaderStyle As Style, ByVal Height As Integer, ByVal HeaderExists As Boolean, ByVal FooterExists As Boolean)
        Dim layout As New PageLayout()

        layout.PageHeader = If(HeaderExists, New RenderText(Header, HeaderStyle), New RenderEmpty())
        layout.PageFooter = If(FooterExists, New RenderText(Footer, HeaderStyle), New RenderEmpty())
        If Height <> 0 Then
            layout.PageHeader.Height = New Unit(Height, mDocument.DefaultUnit)
        End If
        Me.LayoutChangeBefore = New LayoutChangeNewPage(layout)
    End Sub

    Public Sub SetHeaderFooter(ByVal Header As String, ByVal Footer As String, ByVal HeaderStyle As Style, ByVal Height As Integer, ByVal HeaderExists As Boolean, ByVal FooterExists As Boolean)
        SetPageHeaderFooter(Header, Footer, HeaderStyle, Height, HeaderExists, FooterExists)
    End Sub

    Private Shared ReadOnly Surface As Graphics = Graphics.FromImage(New Bitmap(1, 1))

    ''' <summary>
    ''' The width of the text in the style's font (the area's when Nothing), in twips. It is
    ''' measured in pixels, which every GDI+ gives alike whatever the page unit.
    ''' </summary>
    Public Function MeasureText(ByVal Text As String, ByVal TextStyle As Style) As Double
        Dim format As StringFormat = CType(StringFormat.GenericTypographic.Clone(), StringFormat)

        format.FormatFlags = format.FormatFlags Or StringFormatFlags.MeasureTrailingSpaces Or StringFormatFlags.NoWrap
        SyncLock Surface
            Return Surface.MeasureString(Text, If(TextStyle, Me.Style).Font, PointF.Empty, format).Width * 1440 / Surface.DpiX
        End SyncLock
    End Function

End Class
End Namespace

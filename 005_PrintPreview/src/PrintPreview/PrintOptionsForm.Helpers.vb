' Shared helpers that each read or set one property on a form control, a print preview control or
' an XML element, plus small nested classes used as combo box items. Setting a combo box's draw
' mode and reading the bounds from its draw-item events go together when items are painted by the
' owner.
Option Compare Text
Namespace PrintPreview
Partial Friend NotInheritable Class PrintOptionsForm
    Inherits System.Windows.Forms.Form

    Friend Shared Sub SetXmlAttribute(Of T0 As System.Xml.XmlElement, T1 As Class, T2 As Class)(ByVal element As T0, ByVal name As T1, ByVal value As T2, ByVal token As Short, ByVal check As Integer)
        ' Both generic arguments are cast through Object to String, so a non-string name or value
        ' throws InvalidCastException at run time.
        element.SetAttribute(DirectCast(CObj(name), String), DirectCast(CObj(value), String))
    End Sub

    Friend Shared Sub SetPictureImage(Of T0 As System.Drawing.Image, T1 As System.Windows.Forms.PictureBox)(ByVal picture As T1, ByVal image As T0, ByVal check As Integer, ByVal token As Char)
        picture.Image = image
    End Sub

    Friend Shared Function GetZoomMode(Of T0 As S1PrintPreviewControl.S1PrintPreviewControl)(ByVal preview As T0, ByVal token As Short, ByVal check As Integer) As C1.Win.C1Preview.ZoomModeEnum
        Return preview.ZoomMode
    End Function

    ''' <summary>
    ''' With an owner-draw mode the combo box raises DrawItem for each item, and GetItemBounds gives
    ''' the rectangle to paint in.
    ''' </summary>
    Friend Shared Sub ApplyDrawMode(Of T0 As System.Windows.Forms.ComboBox)(ByVal combo As T0, ByVal mode As System.Windows.Forms.DrawMode, ByVal token As Short, ByVal check As Char)
        combo.DrawMode = mode
    End Sub

    Friend Shared Function GetItemBounds(Of T0 As System.Windows.Forms.DrawItemEventArgs)(ByVal args As T0, ByVal token As Char, ByVal check As Char) As System.Drawing.Rectangle
        Return args.Bounds
    End Function

    ''' <summary>
    ''' The width of ItemSize only applies when the tab control's SizeMode is Fixed.
    ''' </summary>
    Friend Shared Sub ApplyTabItemSize(Of T0 As System.Windows.Forms.TabControl)(ByVal tabs As T0, ByVal size As System.Drawing.Size, ByVal token As Short, ByVal check As Integer)
        tabs.ItemSize = size
    End Sub

#Region "COMBO BOX CODE ITEMS"

    ''' <summary>
    ''' The combo box shows the first constructor argument through ToString, while GetText returns
    ''' the second argument for the code to use.
    ''' </summary>
    Friend NotInheritable Class PaperSizeItem
        Private label As String
        ''' <summary>
        ''' The display text is kept in the Title of this PageInfo, not in its own field.
        ''' </summary>
        Private state As MainForm2.PageInfo = New MainForm2.PageInfo()
        Public Sub New(ByVal text As String, ByVal value As String)
            Me.state.Title = text
            Me.label = value
        End Sub
        Public Overrides Function ToString() As String
            Return state.Title
        End Function
        Friend ReadOnly Property GetText() As String
            Get
                Return label
            End Get
        End Property
    End Class

#End Region

    ''' <summary>
    ''' Tint stays Color.Empty until a caller assigns it.
    ''' </summary>
    Friend NotInheritable Class ColorSet
        Friend Tint As System.Drawing.Color
        Friend Sub New()
        End Sub
    End Class

End Class
End Namespace

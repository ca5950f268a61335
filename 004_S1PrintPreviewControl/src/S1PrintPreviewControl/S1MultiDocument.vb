Imports System.Drawing.Printing
Imports C1.C1Preview

Namespace S1PrintPreviewControl

''' <summary>
''' The documents shown, printed and saved together by S1PrintPreviewControl.
''' </summary>
Public Class S1MultiDocument
    Inherits C1.C1Preview.C1MultiDocument

    Private mbReserved As Boolean

    ''' <summary>
    ''' The style name, output area and text style that an S1RenderGrid writes with.
    ''' </summary>
    Friend NotInheritable Class DocumentHolder
        Friend StyleName As String
        Friend OutputCanvas As S1RenderArea
        Friend TextStyle As Style

        Friend Sub New()
        End Sub
    End Class

    Public Sub AddDocument(ByVal doc As S1PrintDocument)
        Me.Items.Add(doc)
    End Sub

    Public Property Reserved() As Boolean
        Get
            Return mbReserved
        End Get
        Set(ByVal Value As Boolean)
            mbReserved = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns a list of installed printers.
    ''' </summary>
    Public Shared ReadOnly Property Printers() As Collection
        Get
            Using doc As New S1PrintDocument()
                Return doc.Printers
            End Using
        End Get
    End Property

    ''' <summary>
    ''' Get the list of papersizes supported by the given printer.
    ''' </summary>
    Public Shared Function GetPaperSizes(ByVal PrinterName As String) As Collection
        Using doc As New S1PrintDocument()
            Return doc.PaperSizes(PrinterName)
        End Using
    End Function

    Friend Shared Sub SetCompatibilityOption(Of T0 As C1PrintOptions)(ByVal options As T0, ByVal value As Boolean, ByVal key1 As Integer, ByVal key2 As Integer)
        If (key1 Xor key2) - 41 = 0 Then
            options.PrintBackground = value
        End If
    End Sub

End Class
End Namespace

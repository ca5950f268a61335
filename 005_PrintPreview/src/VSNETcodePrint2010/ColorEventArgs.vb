Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports Microsoft.Win32
Imports Microsoft.VisualStudio.CommandBars
Imports EnvDTE
Imports EnvDTE80
Imports VSLangProj
Imports System.Configuration.Install
Imports C1.Win.C1Report
Imports C1.C1Preview

Namespace VSNETcodePrint2010
    ''' <summary>
    ''' Carries one colour with an event; it is set only in the constructor and never changed
    ''' afterwards.
    ''' </summary>
    Public Class ColorEventArgs
        Inherits System.EventArgs

        Private _col As Color


        Public Sub New(ByVal newcolor As Color)

            _col = newcolor


        End Sub
        Public ReadOnly Property color() As Color

            Get
                Return _col
            End Get

        End Property

        ''' <summary>
        ''' What PagePreviewRenderer keeps between the lines it renders.
        ''' </summary>
        Friend Structure RenderState
            Friend Entries As ArrayList
            Friend Lines As ArrayList
            Friend Layout As PrintPreview.ResourceLookup
            Friend SourceCode As S1PrintPreviewControl.S1RenderSourceCode
            Friend Area As S1PrintPreviewControl.S1RenderArea
            Friend SortedIndex As SortedList
            Friend IsEnabled As Boolean
            Friend Caption As String
            Friend CurrentStyle As C1.C1Preview.Style
            Friend OutlineNode As OutlinesSupport.Outline
        End Structure
    End Class


End Namespace

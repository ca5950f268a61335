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
    End Class


End Namespace

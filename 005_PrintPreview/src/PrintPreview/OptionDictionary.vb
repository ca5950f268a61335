Option Compare Text
Option Strict Off
Option Explicit On
Imports EnvDTE
Imports EnvDTE80
Namespace PrintPreview
''' <summary>
''' Holds option entries on top of DictionaryBase, so the base class supplies all storage and key
''' lookup.
''' </summary>
Friend NotInheritable Class OptionDictionary
    Inherits System.Collections.DictionaryBase
    ''' <summary>
    ''' Being a structure, a SearchEntry is copied on assignment, so changing a copy leaves the
    ''' original unchanged.
    ''' </summary>
    Friend Structure SearchEntry
        Friend Key As String
        Friend Name As String
        Friend Value As String
        Friend Text As String
        Friend Tag As String
    End Structure

    ''' <summary>
    ''' The constructor sets nothing, so both fields stay Nothing until a caller assigns them.
    ''' </summary>
    Friend NotInheritable Class ComponentHost
        Friend Components As System.ComponentModel.IContainer
        Friend Picture As System.Windows.Forms.PictureBox

        Friend Sub New()
        End Sub
    End Class

    ''' <summary>
    ''' Each instance gets its own PageInfo; VB runs this initializer after MyBase.New, so the
    ''' constructor's Title assignment always finds it created.
    ''' </summary>
    Private pageSettings As New MainForm2.PageInfo

    Public Sub New()
        MyBase.New()

        ' Every new collection starts its page settings with this title.
        pageSettings.Title = "searchfile"

    End Sub

    ''' <summary>
    ''' The two integer arguments play no part in the result.
    ''' </summary>
    Friend Shared Function GetChecked(ByVal button As System.Windows.Forms.RadioButton, ByVal key1 As Integer, ByVal key2 As Integer) As Boolean
        Return button.Checked
    End Function

    ''' <summary>
    ''' An out-of-range index gives back a Group whose Success is False.
    ''' </summary>
    Friend Shared Function GetGroupAt(ByVal groups As System.Text.RegularExpressions.GroupCollection, ByVal index As Integer, ByVal key1 As Integer, ByVal key2 As Integer) As System.Text.RegularExpressions.Group
        Return groups(index)
    End Function

    ''' <summary>
    ''' The collection is live, so nodes added through it appear in the tree.
    ''' </summary>
    Friend Shared Function GetTreeNodes(ByVal tree As System.Windows.Forms.TreeView, ByVal key1 As Integer, ByVal key2 As Integer) As System.Windows.Forms.TreeNodeCollection
        Return tree.Nodes
    End Function

    ''' <summary>
    ''' Color.FromArgb(200, 10, 10) yields 200.
    ''' </summary>
    Friend Shared Function GetRedComponent(ByVal color As System.Drawing.Color, ByVal key1 As Integer, ByVal key2 As Integer) As Byte
        Return color.R
    End Function

    ''' <summary>
    ''' The constraint accepts any control derived from S1PrintPreviewControl; the two Char
    ''' arguments are not read.
    ''' </summary>
    Friend Shared Sub SetShowPrintableArea(Of T0 As S1PrintPreviewControl.S1PrintPreviewControl)(ByVal control As T0, ByVal value As Boolean, ByVal key1 As Char, ByVal key2 As Char)
        control.ShowPrintableArea = value
    End Sub

    Friend NotInheritable Class Entry
    End Class
End Class
End Namespace

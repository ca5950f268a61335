Option Compare Text
Option Strict Off
Option Explicit On
Imports EnvDTE
Imports EnvDTE80
Namespace PrintPreview
Friend NotInheritable Class OptionDictionary
    Inherits System.Collections.DictionaryBase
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

    Private pageSettings As New MainForm2.PageInfo

    Public Sub New()
        MyBase.New()

        ' Every new collection starts its page settings with this title.
        pageSettings.Title = "searchfile"

    End Sub

    Friend NotInheritable Class Entry
    End Class
End Class
End Namespace

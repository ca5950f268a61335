Option Compare Text

Namespace PrintPreview
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend NotInheritable Class PrintOptionsForm
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    Private previewControl As S1PrintPreviewControl.S1PrintPreviewControl
    Private toolTip As System.Windows.Forms.ToolTip
    Private closeButton As System.Windows.Forms.Button
    Private folderBrowser As System.Windows.Forms.FolderBrowserDialog
    Private openFileDialog As System.Windows.Forms.OpenFileDialog

    Private portraitRadio2 As System.Windows.Forms.RadioButton
    Private landscapeRadio2 As System.Windows.Forms.RadioButton
    Private orientationGroup As System.Windows.Forms.GroupBox
    Private previousToolButton As System.Windows.Forms.ToolBarButton
    Private headerTextBox As System.Windows.Forms.TextBox
    Private generalTab2 As System.Windows.Forms.TabPage
    Private ValueSelector As System.Windows.Forms.Label
    Private copiesLabel As System.Windows.Forms.Label
    Private layoutTab2 As System.Windows.Forms.TabPage
    Private grayscaleCheck As System.Windows.Forms.CheckBox
    Private fontLabel As System.Windows.Forms.Label
    Private generalTab As System.Windows.Forms.TabPage
    Private groupMargins As System.Windows.Forms.GroupBox
    Private defaultPaperRadio As System.Windows.Forms.RadioButton
    Private colorLabel3 As System.Windows.Forms.Label
    Private layoutTab As System.Windows.Forms.TabPage
    Private colorLabel As System.Windows.Forms.Label
    Private portraitRadio As System.Windows.Forms.RadioButton
    Private landscapeRadio As System.Windows.Forms.RadioButton
    Private alignmentTab As System.Windows.Forms.TabPage
    Private alignmentGroup As System.Windows.Forms.GroupBox
    Private autoSizeRadio As System.Windows.Forms.RadioButton
    Private scalingGroup As System.Windows.Forms.GroupBox
    Private pagesGroup As System.Windows.Forms.GroupBox
    Private allPagesRadio As System.Windows.Forms.RadioButton
    Private rangeRadio As System.Windows.Forms.RadioButton
    Private logoPicture As System.Windows.Forms.PictureBox
    Private widthLabel As System.Windows.Forms.Label
    Private widthUpDown As System.Windows.Forms.NumericUpDown
    Private advancedTab As System.Windows.Forms.TabPage
    Private advancedGroup As System.Windows.Forms.GroupBox
    Private dpiLabel As System.Windows.Forms.Label
    Private copiesCaption As System.Windows.Forms.Label
    Private statusLabel As System.Windows.Forms.Label
    Private duplexCheck As System.Windows.Forms.CheckBox
    Private duplexLabel As System.Windows.Forms.Label
    Private profileList As System.Windows.Forms.ListBox
    Private profileLabel As System.Windows.Forms.Label
    Private nameLabel As System.Windows.Forms.Label
    Private autoSaveCheck As System.Windows.Forms.CheckBox
    Private autoSaveGroup As System.Windows.Forms.GroupBox
    Private rememberFolderCheck As System.Windows.Forms.CheckBox
    Private defaultFolderRadio As System.Windows.Forms.RadioButton
    Private recentFiles As SortedList
    Private rootNode As TreeNode
    Private pendingJobs As Microsoft.VisualBasic.Collection = New Microsoft.VisualBasic.Collection
    Private completedJobs As Microsoft.VisualBasic.Collection = New Microsoft.VisualBasic.Collection
    Private isLoaded As Boolean = False
    Private isDirty As Boolean
    Private _settings As TraceLogger2.OptionsControls = New TraceLogger2.OptionsControls


#Region " Codice generato da Progettazione Windows Form "

    Public Sub New()
        MyBase.New()

        'Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

    End Sub

#End Region

End Class
End Namespace

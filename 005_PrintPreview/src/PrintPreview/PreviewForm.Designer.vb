Namespace PrintPreview
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PreviewForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents MainMenu As System.Windows.Forms.MainMenu
    Friend WithEvents Images As System.Windows.Forms.ImageList
    Friend WithEvents ImageList As System.Windows.Forms.ImageList
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents PreviewControl As S1PrintPreviewControl.S1PrintPreviewControl

#Region "Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PreviewForm))
        Me.PreviewControl = New S1PrintPreviewControl.S1PrintPreviewControl
        Me.SuspendLayout()
        '
        'PreviewControl
        '
        Me.PreviewControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PreviewControl.ExportFileName = Nothing
        Me.PreviewControl.Location = New System.Drawing.Point(0, 0)
        Me.PreviewControl.Name = "PP"
        Me.PreviewControl.NavigationPanelVisible = True
        Me.PreviewControl.ShowToolBars = True
        Me.PreviewControl.Size = New System.Drawing.Size(896, 602)
        Me.PreviewControl.TabIndex = 0
        Me.PreviewControl.ZoomFactor = 0.44539598315932416
        Me.PreviewControl.ZoomMode = C1.Win.C1Preview.ZoomModeEnum.Custom
        '
        'PreviewForm
        '
        Me.ClientSize = New System.Drawing.Size(896, 602)
        Me.Controls.Add(Me.PreviewControl)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "PrintPreview"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
End Namespace

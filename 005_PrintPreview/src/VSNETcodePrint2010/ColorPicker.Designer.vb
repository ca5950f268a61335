Namespace VSNETcodePrint2010
    Partial Class ColorPicker
        Inherits Control

        Friend WithEvents PreviewBox As System.Windows.Forms.CheckBox

        ' NOTE: The following procedure is required by the Windows Form Designer
        ' It can be modified using the Windows Form Designer.  
        ' Do not modify it using the code editor.
        Private Sub InitializeComponent()
            Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(ColorPicker))
            Me.PreviewBox = New System.Windows.Forms.CheckBox
            '
            'PreviewBox
            '
            Me.PreviewBox.ForeColor = System.Drawing.Color.FromArgb(CType(192, Byte), CType(0, Byte), CType(0, Byte))
            Me.PreviewBox.Image = CType(resources.GetObject("ButtonUpDown.Image"), System.Drawing.Image)
            Me.PreviewBox.Location = New System.Drawing.Point(17, 17)
            Me.PreviewBox.Name = "ButtonUpDown"
            Me.PreviewBox.TabIndex = 0
        End Sub
    End Class
End Namespace

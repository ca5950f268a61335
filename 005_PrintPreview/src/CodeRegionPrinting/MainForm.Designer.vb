Namespace CodeRegionPrinting
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer
    Friend WithEvents InfoLabel As System.Windows.Forms.Label
    Friend WithEvents LoadButton As System.Windows.Forms.Button
    Friend WithEvents ResetButton As System.Windows.Forms.Button
    Friend WithEvents TreePanel As System.Windows.Forms.Panel
    Friend WithEvents NodeTree As System.Windows.Forms.TreeView

    'Form overrides dispose to clean up the component list.
    Protected Overrides Overloads Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not components Is Nothing Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.InfoLabel = New System.Windows.Forms.Label()
        Me.LoadButton = New System.Windows.Forms.Button()
        Me.ResetButton = New System.Windows.Forms.Button()
        Me.TreePanel = New System.Windows.Forms.Panel()
        Me.NodeTree = New System.Windows.Forms.TreeView()
        Me.TreePanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.InfoLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.InfoLabel.BackColor = VSNETcodePrint2010.ColorEventArgs.PickColor(11, 12)
        Me.InfoLabel.Location = New System.Drawing.Point(13, 13)
        Me.InfoLabel.Name = "Label2"
        Me.InfoLabel.Size = New System.Drawing.Size(341, 89)
        Me.InfoLabel.TabIndex = 1
        Me.InfoLabel.Text = "How far do you want to expand the region information. Select this maximum depth a" &
    "nd the clicking on the number of lines you want shown at that depth."
        '
        'ButtonApply
        '
        Me.LoadButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LoadButton.Location = New System.Drawing.Point(12, 409)
        Me.LoadButton.Name = "ButtonApply"
        Me.LoadButton.Size = New System.Drawing.Size(75, 23)
        Me.LoadButton.TabIndex = 2
        Me.LoadButton.Text = "Apply"
        Me.LoadButton.UseVisualStyleBackColor = True
        '
        'ButtonOK
        '
        Me.ResetButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ResetButton.Location = New System.Drawing.Point(279, 409)
        Me.ResetButton.Name = "ButtonOK"
        Me.ResetButton.Size = New System.Drawing.Size(75, 23)
        Me.ResetButton.TabIndex = 3
        Me.ResetButton.Text = "OK"
        Me.ResetButton.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.TreePanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TreePanel.Controls.Add(Me.NodeTree)
        Me.TreePanel.Location = New System.Drawing.Point(12, 65)
        Me.TreePanel.Name = "Panel1"
        Me.TreePanel.Size = New System.Drawing.Size(342, 335)
        Me.TreePanel.TabIndex = 4
        '
        'TreeView1
        '
        Me.NodeTree.CheckBoxes = True
        Me.NodeTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NodeTree.Location = New System.Drawing.Point(0, 0)
        Me.NodeTree.Name = "TreeView1"
        Me.NodeTree.Size = New System.Drawing.Size(342, 335)
        Me.NodeTree.TabIndex = 0
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = CType(Resources2.GetPageBitmap(), System.Drawing.Image)
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ClientSize = New System.Drawing.Size(366, 441)
        Me.Controls.Add(Me.TreePanel)
        Me.Controls.Add(Me.ResetButton)
        Me.Controls.Add(Me.LoadButton)
        Me.Controls.Add(Me.InfoLabel)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Outlining"
        Me.TopMost = True
        Me.TreePanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace

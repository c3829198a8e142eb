<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmImportFilters
    Inherits DevComponents.DotNetBar.Office2007Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmImportFilters))
        Me.lblCaption = New System.Windows.Forms.Label
        Me.picInfo = New System.Windows.Forms.PictureBox
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.lblApply = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.lvRules = New System.Windows.Forms.ListView
        Me.Rules = New System.Windows.Forms.ColumnHeader
        Me.ilListView = New System.Windows.Forms.ImageList(Me.components)
        CType(Me.picInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblCaption
        '
        Me.lblCaption.Location = New System.Drawing.Point(26, 9)
        Me.lblCaption.Name = "lblCaption"
        Me.lblCaption.Size = New System.Drawing.Size(418, 22)
        Me.lblCaption.TabIndex = 2
        Me.lblCaption.Text = "The following rules will be applied to the currently open file:"
        Me.lblCaption.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'picInfo
        '
        Me.picInfo.Image = CType(resources.GetObject("picInfo.Image"), System.Drawing.Image)
        Me.picInfo.Location = New System.Drawing.Point(9, 13)
        Me.picInfo.Name = "picInfo"
        Me.picInfo.Size = New System.Drawing.Size(16, 16)
        Me.picInfo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picInfo.TabIndex = 14
        Me.picInfo.TabStop = False
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(284, 214)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(80, 22)
        Me.btnOK.TabIndex = 16
        Me.btnOK.Text = "Apply"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(370, 214)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(80, 22)
        Me.btnCancel.TabIndex = 15
        Me.btnCancel.Text = "&Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'lblApply
        '
        Me.lblApply.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblApply.AutoSize = True
        Me.lblApply.Location = New System.Drawing.Point(10, 176)
        Me.lblApply.Name = "lblApply"
        Me.lblApply.Size = New System.Drawing.Size(251, 13)
        Me.lblApply.TabIndex = 17
        Me.lblApply.Text = "Click 'Apply' to apply the rules, or 'Cancel' to cancel."
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.lvRules)
        Me.GroupBox1.Controls.Add(Me.lblCaption)
        Me.GroupBox1.Controls.Add(Me.lblApply)
        Me.GroupBox1.Controls.Add(Me.picInfo)
        Me.GroupBox1.Location = New System.Drawing.Point(1, 2)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(459, 195)
        Me.GroupBox1.TabIndex = 18
        Me.GroupBox1.TabStop = False
        '
        'lvRules
        '
        Me.lvRules.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvRules.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.Rules})
        Me.lvRules.FullRowSelect = True
        Me.lvRules.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lvRules.Location = New System.Drawing.Point(9, 35)
        Me.lvRules.Name = "lvRules"
        Me.lvRules.Size = New System.Drawing.Size(444, 135)
        Me.lvRules.SmallImageList = Me.ilListView
        Me.lvRules.TabIndex = 18
        Me.lvRules.UseCompatibleStateImageBehavior = False
        Me.lvRules.View = System.Windows.Forms.View.Details
        '
        'Rules
        '
        Me.Rules.Text = "Rules"
        Me.Rules.Width = 440
        '
        'ilListView
        '
        Me.ilListView.ImageStream = CType(resources.GetObject("ilListView.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilListView.TransparentColor = System.Drawing.Color.Transparent
        Me.ilListView.Images.SetKeyName(0, "Component Filtered 16x16.ico")
        Me.ilListView.Images.SetKeyName(1, "NonPlatedHoles Filtered 16x16.ico")
        Me.ilListView.Images.SetKeyName(2, "PlatedHoles Filtered 16x16.ico")
        Me.ilListView.Images.SetKeyName(3, "Traces 16x16_Filter.ico")
        Me.ilListView.Images.SetKeyName(4, "Pads 16x16_Filter.ico")
        Me.ilListView.Images.SetKeyName(5, "Filled_Areas 16x16_Filter.ico")
        Me.ilListView.Images.SetKeyName(6, "Text 16x16_Filter.ico")
        Me.ilListView.Images.SetKeyName(7, "Keepout 16x16_Filter.ico")
        Me.ilListView.Images.SetKeyName(8, "Vias_Filtered_16x16.ico")
        '
        'frmImportFilters
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(462, 248)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmImportFilters"
        Me.Text = "Import Filters from File"
        CType(Me.picInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblCaption As System.Windows.Forms.Label
    Friend WithEvents picInfo As System.Windows.Forms.PictureBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblApply As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ilListView As System.Windows.Forms.ImageList
    Friend WithEvents lvRules As System.Windows.Forms.ListView
    Friend WithEvents Rules As System.Windows.Forms.ColumnHeader
End Class

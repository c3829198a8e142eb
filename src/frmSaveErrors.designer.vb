<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSaveErrors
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSaveErrors))
        Me.picInfo = New System.Windows.Forms.PictureBox()
        Me.gbErrors = New System.Windows.Forms.GroupBox()
        Me.lvErrors = New System.Windows.Forms.ListView()
        Me.Errors = New System.Windows.Forms.ColumnHeader()
        Me.picCritical = New System.Windows.Forms.PictureBox()
        Me.lblCaption = New System.Windows.Forms.Label()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.picWarning = New System.Windows.Forms.PictureBox()
        CType(Me.picInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbErrors.SuspendLayout()
        CType(Me.picCritical, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picWarning, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'picInfo
        '
        Me.picInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.picInfo.BackColor = System.Drawing.Color.Transparent
        Me.picInfo.Image = CType(resources.GetObject("picInfo.Image"), System.Drawing.Image)
        Me.picInfo.Location = New System.Drawing.Point(13, 218)
        Me.picInfo.Name = "picInfo"
        Me.picInfo.Size = New System.Drawing.Size(16, 16)
        Me.picInfo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picInfo.TabIndex = 27
        Me.picInfo.TabStop = False
        Me.picInfo.Visible = False
        '
        'gbErrors
        '
        Me.gbErrors.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.gbErrors.Controls.Add(Me.lvErrors)
        Me.gbErrors.Location = New System.Drawing.Point(12, 53)
        Me.gbErrors.Name = "gbErrors"
        Me.gbErrors.Size = New System.Drawing.Size(474, 206)
        Me.gbErrors.TabIndex = 24
        Me.gbErrors.TabStop = False
        '
        'lvErrors
        '
        Me.lvErrors.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lvErrors.BackColor = System.Drawing.Color.White
        Me.lvErrors.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lvErrors.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.Errors})
        Me.lvErrors.FullRowSelect = True
        Me.lvErrors.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lvErrors.Location = New System.Drawing.Point(7, 19)
        Me.lvErrors.Name = "lvErrors"
        Me.lvErrors.Size = New System.Drawing.Size(461, 181)
        Me.lvErrors.TabIndex = 6
        Me.lvErrors.UseCompatibleStateImageBehavior = False
        Me.lvErrors.View = System.Windows.Forms.View.Details
        '
        'Errors
        '
        Me.Errors.Width = 450
        '
        'picCritical
        '
        Me.picCritical.BackColor = System.Drawing.Color.Transparent
        Me.picCritical.Image = CType(resources.GetObject("picCritical.Image"), System.Drawing.Image)
        Me.picCritical.Location = New System.Drawing.Point(13, 13)
        Me.picCritical.Name = "picCritical"
        Me.picCritical.Size = New System.Drawing.Size(32, 32)
        Me.picCritical.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picCritical.TabIndex = 23
        Me.picCritical.TabStop = False
        '
        'lblCaption
        '
        Me.lblCaption.AutoSize = True
        Me.lblCaption.Location = New System.Drawing.Point(50, 13)
        Me.lblCaption.Name = "lblCaption"
        Me.lblCaption.Size = New System.Drawing.Size(338, 13)
        Me.lblCaption.TabIndex = 22
        Me.lblCaption.Text = "CircuitWorks encountered the following error(s) while exporting this file:"
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(405, 265)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(80, 22)
        Me.btnOK.TabIndex = 20
        Me.btnOK.Text = "&OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'picWarning
        '
        Me.picWarning.BackColor = System.Drawing.Color.Transparent
        Me.picWarning.Image = CType(resources.GetObject("picWarning.Image"), System.Drawing.Image)
        Me.picWarning.Location = New System.Drawing.Point(13, 13)
        Me.picWarning.Name = "picWarning"
        Me.picWarning.Size = New System.Drawing.Size(32, 32)
        Me.picWarning.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picWarning.TabIndex = 28
        Me.picWarning.TabStop = False
        '
        'frmSaveErrors
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(497, 300)
        Me.Controls.Add(Me.picWarning)
        Me.Controls.Add(Me.picInfo)
        Me.Controls.Add(Me.gbErrors)
        Me.Controls.Add(Me.picCritical)
        Me.Controls.Add(Me.lblCaption)
        Me.Controls.Add(Me.btnOK)
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimumSize = New System.Drawing.Size(450, 265)
        Me.Name = "frmSaveErrors"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmSaveErrors"
        CType(Me.picInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbErrors.ResumeLayout(False)
        CType(Me.picCritical, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picWarning, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents picInfo As System.Windows.Forms.PictureBox
    Friend WithEvents gbErrors As System.Windows.Forms.GroupBox
    Friend WithEvents picCritical As System.Windows.Forms.PictureBox
    Friend WithEvents lblCaption As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents picWarning As System.Windows.Forms.PictureBox
    Friend WithEvents lvErrors As System.Windows.Forms.ListView
    Friend WithEvents Errors As System.Windows.Forms.ColumnHeader

End Class

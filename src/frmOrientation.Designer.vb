<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOrientation
    Inherits DevComponents.DotNetBar.Office2007Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmOrientation))
        Me.gbOrientation = New System.Windows.Forms.GroupBox()
        Me.rbRightZneg = New System.Windows.Forms.RadioButton()
        Me.rbTopZneg = New System.Windows.Forms.RadioButton()
        Me.rbFrontZneg = New System.Windows.Forms.RadioButton()
        Me.rbRightZpos = New System.Windows.Forms.RadioButton()
        Me.rbTopZpos = New System.Windows.Forms.RadioButton()
        Me.rbFrontZpos = New System.Windows.Forms.RadioButton()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.picInfo = New System.Windows.Forms.PictureBox()
        Me.picWarning = New System.Windows.Forms.PictureBox()
        Me.lblCaption = New System.Windows.Forms.Label()
        Me.gbOrientation.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.picInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picWarning, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gbOrientation
        '
        Me.gbOrientation.Controls.Add(Me.rbRightZneg)
        Me.gbOrientation.Controls.Add(Me.rbTopZneg)
        Me.gbOrientation.Controls.Add(Me.rbFrontZneg)
        Me.gbOrientation.Controls.Add(Me.rbRightZpos)
        Me.gbOrientation.Controls.Add(Me.rbTopZpos)
        Me.gbOrientation.Controls.Add(Me.rbFrontZpos)
        Me.gbOrientation.Location = New System.Drawing.Point(13, 72)
        Me.gbOrientation.Name = "gbOrientation"
        Me.gbOrientation.Size = New System.Drawing.Size(489, 171)
        Me.gbOrientation.TabIndex = 1
        Me.gbOrientation.TabStop = False
        Me.gbOrientation.Text = "Select Component Orientation:"
        '
        'rbRightZneg
        '
        Me.rbRightZneg.Image = CType(resources.GetObject("rbRightZneg.Image"), System.Drawing.Image)
        Me.rbRightZneg.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.rbRightZneg.Location = New System.Drawing.Point(252, 116)
        Me.rbRightZneg.Name = "rbRightZneg"
        Me.rbRightZneg.Size = New System.Drawing.Size(230, 43)
        Me.rbRightZneg.TabIndex = 7
        Me.rbRightZneg.Text = "Off Right Plane - Negative"
        Me.rbRightZneg.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.rbRightZneg.UseVisualStyleBackColor = True
        Me.rbRightZneg.Visible = False
        '
        'rbTopZneg
        '
        Me.rbTopZneg.Image = CType(resources.GetObject("rbTopZneg.Image"), System.Drawing.Image)
        Me.rbTopZneg.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.rbTopZneg.Location = New System.Drawing.Point(252, 66)
        Me.rbTopZneg.Name = "rbTopZneg"
        Me.rbTopZneg.Size = New System.Drawing.Size(230, 43)
        Me.rbTopZneg.TabIndex = 6
        Me.rbTopZneg.Text = "Off Top Plane - Negative"
        Me.rbTopZneg.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.rbTopZneg.UseVisualStyleBackColor = True
        Me.rbTopZneg.Visible = False
        '
        'rbFrontZneg
        '
        Me.rbFrontZneg.Image = CType(resources.GetObject("rbFrontZneg.Image"), System.Drawing.Image)
        Me.rbFrontZneg.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.rbFrontZneg.Location = New System.Drawing.Point(252, 17)
        Me.rbFrontZneg.Name = "rbFrontZneg"
        Me.rbFrontZneg.Size = New System.Drawing.Size(207, 43)
        Me.rbFrontZneg.TabIndex = 5
        Me.rbFrontZneg.Text = "Off Front Plane - Negative"
        Me.rbFrontZneg.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.rbFrontZneg.UseVisualStyleBackColor = True
        Me.rbFrontZneg.Visible = False
        '
        'rbRightZpos
        '
        Me.rbRightZpos.Image = CType(resources.GetObject("rbRightZpos.Image"), System.Drawing.Image)
        Me.rbRightZpos.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.rbRightZpos.Location = New System.Drawing.Point(18, 116)
        Me.rbRightZpos.Name = "rbRightZpos"
        Me.rbRightZpos.Size = New System.Drawing.Size(230, 43)
        Me.rbRightZpos.TabIndex = 4
        Me.rbRightZpos.Text = "Off Right Plane - Positive"
        Me.rbRightZpos.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.rbRightZpos.UseVisualStyleBackColor = True
        '
        'rbTopZpos
        '
        Me.rbTopZpos.Image = CType(resources.GetObject("rbTopZpos.Image"), System.Drawing.Image)
        Me.rbTopZpos.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.rbTopZpos.Location = New System.Drawing.Point(18, 67)
        Me.rbTopZpos.Name = "rbTopZpos"
        Me.rbTopZpos.Size = New System.Drawing.Size(207, 43)
        Me.rbTopZpos.TabIndex = 3
        Me.rbTopZpos.Text = "Off Top Plane - Positive"
        Me.rbTopZpos.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.rbTopZpos.UseVisualStyleBackColor = True
        '
        'rbFrontZpos
        '
        Me.rbFrontZpos.Image = CType(resources.GetObject("rbFrontZpos.Image"), System.Drawing.Image)
        Me.rbFrontZpos.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.rbFrontZpos.Location = New System.Drawing.Point(18, 17)
        Me.rbFrontZpos.Name = "rbFrontZpos"
        Me.rbFrontZpos.Size = New System.Drawing.Size(211, 43)
        Me.rbFrontZpos.TabIndex = 2
        Me.rbFrontZpos.Text = "Off Front Plane - Positive"
        Me.rbFrontZpos.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.rbFrontZpos.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(422, 257)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(80, 22)
        Me.btnCancel.TabIndex = 0
        Me.btnCancel.Text = "&Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Enabled = False
        Me.btnOK.Location = New System.Drawing.Point(335, 257)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(80, 22)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "Continue"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Panel1.Controls.Add(Me.picInfo)
        Me.Panel1.Controls.Add(Me.picWarning)
        Me.Panel1.Controls.Add(Me.lblCaption)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(514, 63)
        Me.Panel1.TabIndex = 8
        '
        'picInfo
        '
        Me.picInfo.Image = CType(resources.GetObject("picInfo.Image"), System.Drawing.Image)
        Me.picInfo.Location = New System.Drawing.Point(13, 18)
        Me.picInfo.Name = "picInfo"
        Me.picInfo.Size = New System.Drawing.Size(26, 26)
        Me.picInfo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picInfo.TabIndex = 1
        Me.picInfo.TabStop = False
        Me.picInfo.Visible = False
        '
        'picWarning
        '
        Me.picWarning.Image = CType(resources.GetObject("picWarning.Image"), System.Drawing.Image)
        Me.picWarning.Location = New System.Drawing.Point(13, 13)
        Me.picWarning.Name = "picWarning"
        Me.picWarning.Size = New System.Drawing.Size(26, 26)
        Me.picWarning.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picWarning.TabIndex = 2
        Me.picWarning.TabStop = False
        Me.picWarning.Visible = False
        '
        'lblCaption
        '
        Me.lblCaption.Location = New System.Drawing.Point(45, 7)
        Me.lblCaption.Name = "lblCaption"
        Me.lblCaption.Size = New System.Drawing.Size(458, 46)
        Me.lblCaption.TabIndex = 0
        Me.lblCaption.Text = "CircuitWorks has identified that the assembly is orientated as shown below. Pleas" & _
    "e click 'Continue' to bring the SolidWorks data into Circuitworks."
        Me.lblCaption.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'frmOrientation
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(514, 290)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.gbOrientation)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmOrientation"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Select Orientation"
        Me.gbOrientation.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        CType(Me.picInfo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picWarning, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbOrientation As System.Windows.Forms.GroupBox
    Friend WithEvents rbRightZneg As System.Windows.Forms.RadioButton
    Friend WithEvents rbTopZneg As System.Windows.Forms.RadioButton
    Friend WithEvents rbFrontZneg As System.Windows.Forms.RadioButton
    Friend WithEvents rbRightZpos As System.Windows.Forms.RadioButton
    Friend WithEvents rbTopZpos As System.Windows.Forms.RadioButton
    Friend WithEvents rbFrontZpos As System.Windows.Forms.RadioButton
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblCaption As System.Windows.Forms.Label
    Friend WithEvents picInfo As PictureBox
    Friend WithEvents picWarning As PictureBox
End Class

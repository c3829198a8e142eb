<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLoadErrors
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLoadErrors))
        Me.btnView = New System.Windows.Forms.Button()
        Me.picInfo = New System.Windows.Forms.PictureBox()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.lblFeedback = New System.Windows.Forms.Label()
        Me.gbErrors = New System.Windows.Forms.GroupBox()
        Me.lvErrors = New System.Windows.Forms.ListView()
        Me.Errors = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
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
        'btnView
        '
        Me.btnView.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnView.Enabled = False
        Me.btnView.Location = New System.Drawing.Point(382, 283)
        Me.btnView.Name = "btnView"
        Me.btnView.Size = New System.Drawing.Size(80, 23)
        Me.btnView.TabIndex = 21
        Me.btnView.Text = "&View"
        Me.btnView.UseVisualStyleBackColor = True
        '
        'picInfo
        '
        Me.picInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.picInfo.BackColor = System.Drawing.Color.Transparent
        Me.picInfo.Image = CType(resources.GetObject("picInfo.Image"), System.Drawing.Image)
        Me.picInfo.Location = New System.Drawing.Point(7, 232)
        Me.picInfo.Name = "picInfo"
        Me.picInfo.Size = New System.Drawing.Size(16, 16)
        Me.picInfo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picInfo.TabIndex = 27
        Me.picInfo.TabStop = False
        Me.picInfo.Visible = False
        '
        'lblDescription
        '
        Me.lblDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDescription.AutoEllipsis = True
        Me.lblDescription.Location = New System.Drawing.Point(27, 232)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(504, 44)
        Me.lblDescription.TabIndex = 26
        Me.lblDescription.Text = "The existing board part input box appears to be empty. You can go back and specif" & _
            "y one, or CircuitWorks will attempt to use the information in this IDF file."
        Me.lblDescription.Visible = False
        '
        'lblFeedback
        '
        Me.lblFeedback.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblFeedback.AutoEllipsis = True
        Me.lblFeedback.Location = New System.Drawing.Point(46, 27)
        Me.lblFeedback.Name = "lblFeedback"
        Me.lblFeedback.Size = New System.Drawing.Size(499, 16)
        Me.lblFeedback.TabIndex = 25
        Me.lblFeedback.Text = "CircuitWorks cannot process this file."
        '
        'gbErrors
        '
        Me.gbErrors.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbErrors.Controls.Add(Me.lvErrors)
        Me.gbErrors.Location = New System.Drawing.Point(6, 53)
        Me.gbErrors.Name = "gbErrors"
        Me.gbErrors.Size = New System.Drawing.Size(539, 169)
        Me.gbErrors.TabIndex = 24
        Me.gbErrors.TabStop = False
        Me.gbErrors.Text = "Select any item in the list to learn more."
        '
        'lvErrors
        '
        Me.lvErrors.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvErrors.BackColor = System.Drawing.Color.White
        Me.lvErrors.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lvErrors.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.Errors})
        Me.lvErrors.FullRowSelect = True
        Me.lvErrors.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lvErrors.Location = New System.Drawing.Point(7, 19)
        Me.lvErrors.Name = "lvErrors"
        Me.lvErrors.Size = New System.Drawing.Size(526, 144)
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
        Me.picCritical.Location = New System.Drawing.Point(7, 11)
        Me.picCritical.Name = "picCritical"
        Me.picCritical.Size = New System.Drawing.Size(32, 32)
        Me.picCritical.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picCritical.TabIndex = 23
        Me.picCritical.TabStop = False
        '
        'lblCaption
        '
        Me.lblCaption.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCaption.AutoEllipsis = True
        Me.lblCaption.Location = New System.Drawing.Point(46, 11)
        Me.lblCaption.Name = "lblCaption"
        Me.lblCaption.Size = New System.Drawing.Size(499, 16)
        Me.lblCaption.TabIndex = 22
        Me.lblCaption.Text = "CircuitWorks encountered the following critical error(s) while processing this fi" & _
            "le:"
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(465, 283)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(80, 23)
        Me.btnOK.TabIndex = 20
        Me.btnOK.Text = "&OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'picWarning
        '
        Me.picWarning.BackColor = System.Drawing.Color.Transparent
        Me.picWarning.Image = CType(resources.GetObject("picWarning.Image"), System.Drawing.Image)
        Me.picWarning.Location = New System.Drawing.Point(7, 11)
        Me.picWarning.Name = "picWarning"
        Me.picWarning.Size = New System.Drawing.Size(32, 32)
        Me.picWarning.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picWarning.TabIndex = 28
        Me.picWarning.TabStop = False
        '
        'frmLoadErrors
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(549, 314)
        Me.Controls.Add(Me.picWarning)
        Me.Controls.Add(Me.btnView)
        Me.Controls.Add(Me.picInfo)
        Me.Controls.Add(Me.lblDescription)
        Me.Controls.Add(Me.lblFeedback)
        Me.Controls.Add(Me.gbErrors)
        Me.Controls.Add(Me.picCritical)
        Me.Controls.Add(Me.lblCaption)
        Me.Controls.Add(Me.btnOK)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimumSize = New System.Drawing.Size(450, 265)
        Me.Name = "frmLoadErrors"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmLoadErrors"
        CType(Me.picInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbErrors.ResumeLayout(False)
        CType(Me.picCritical, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picWarning, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnView As System.Windows.Forms.Button
    Friend WithEvents picInfo As System.Windows.Forms.PictureBox
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents lblFeedback As System.Windows.Forms.Label
    Friend WithEvents gbErrors As System.Windows.Forms.GroupBox
    Friend WithEvents picCritical As System.Windows.Forms.PictureBox
    Friend WithEvents lblCaption As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents picWarning As System.Windows.Forms.PictureBox
    Friend WithEvents lvErrors As System.Windows.Forms.ListView
    Friend WithEvents Errors As System.Windows.Forms.ColumnHeader
End Class

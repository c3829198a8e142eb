<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSummary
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSummary))
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnBuild = New System.Windows.Forms.Button()
        Me.gpWarnings = New System.Windows.Forms.GroupBox()
        Me.lvWarnings = New System.Windows.Forms.ListView()
        Me.Warnings = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.lblCaption = New System.Windows.Forms.Label()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.lblReview = New System.Windows.Forms.Label()
        Me.lblTracesInfo = New System.Windows.Forms.Label()
        Me.chkUseTraceDecal = New System.Windows.Forms.CheckBox()
        Me.chkStoreDecal = New System.Windows.Forms.CheckBox()
        Me.picTracesInfo = New System.Windows.Forms.PictureBox()
        Me.picMainInfo = New System.Windows.Forms.PictureBox()
        Me.picCritical = New System.Windows.Forms.PictureBox()
        Me.picInfo = New System.Windows.Forms.PictureBox()
        Me.gpWarnings.SuspendLayout()
        CType(Me.picTracesInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picMainInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picCritical, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.Location = New System.Drawing.Point(465, 482)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(80, 23)
        Me.btnCancel.TabIndex = 0
        Me.btnCancel.Text = "&Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnBuild
        '
        Me.btnBuild.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnBuild.Location = New System.Drawing.Point(382, 482)
        Me.btnBuild.Name = "btnBuild"
        Me.btnBuild.Size = New System.Drawing.Size(80, 23)
        Me.btnBuild.TabIndex = 2
        Me.btnBuild.Text = "&Build"
        Me.btnBuild.UseVisualStyleBackColor = True
        '
        'gpWarnings
        '
        Me.gpWarnings.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gpWarnings.Controls.Add(Me.lvWarnings)
        Me.gpWarnings.Location = New System.Drawing.Point(6, 73)
        Me.gpWarnings.Name = "gpWarnings"
        Me.gpWarnings.Size = New System.Drawing.Size(539, 254)
        Me.gpWarnings.TabIndex = 15
        Me.gpWarnings.TabStop = False
        Me.gpWarnings.Text = "Select any item in the list to learn more."
        '
        'lvWarnings
        '
        Me.lvWarnings.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvWarnings.BackColor = System.Drawing.Color.White
        Me.lvWarnings.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lvWarnings.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.Warnings})
        Me.lvWarnings.FullRowSelect = True
        Me.lvWarnings.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lvWarnings.Location = New System.Drawing.Point(6, 27)
        Me.lvWarnings.Name = "lvWarnings"
        Me.lvWarnings.Size = New System.Drawing.Size(526, 214)
        Me.lvWarnings.SmallImageList = Me.ImageList1
        Me.lvWarnings.TabIndex = 1
        Me.lvWarnings.UseCompatibleStateImageBehavior = False
        Me.lvWarnings.View = System.Windows.Forms.View.Details
        '
        'Warnings
        '
        Me.Warnings.Text = "Warnings"
        Me.Warnings.Width = 467
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "Warning 16x16.ico")
        Me.ImageList1.Images.SetKeyName(1, "Info 16x16.ico")
        '
        'lblCaption
        '
        Me.lblCaption.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCaption.AutoEllipsis = True
        Me.lblCaption.Location = New System.Drawing.Point(46, 31)
        Me.lblCaption.Name = "lblCaption"
        Me.lblCaption.Size = New System.Drawing.Size(499, 34)
        Me.lblCaption.TabIndex = 13
        Me.lblCaption.Text = "Click 'Cancel' to cancel building the board in SolidWorks and make changes to the " & _
    "data, or click 'Build' to continue and build the board."
        '
        'lblDescription
        '
        Me.lblDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDescription.Location = New System.Drawing.Point(27, 343)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(503, 44)
        Me.lblDescription.TabIndex = 7
        Me.lblDescription.Text = "The existing board part input box appears to be empty. You can go back and specif" & _
    "y one, or CircuitWorks will attempt to use the information in this IDF file."
        Me.lblDescription.Visible = False
        '
        'lblReview
        '
        Me.lblReview.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblReview.AutoEllipsis = True
        Me.lblReview.Location = New System.Drawing.Point(46, 11)
        Me.lblReview.Name = "lblReview"
        Me.lblReview.Size = New System.Drawing.Size(496, 13)
        Me.lblReview.TabIndex = 16
        Me.lblReview.Text = "Please review the following warnings before building the board in SolidWorks:"
        '
        'lblTracesInfo
        '
        Me.lblTracesInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTracesInfo.Location = New System.Drawing.Point(27, 386)
        Me.lblTracesInfo.Name = "lblTracesInfo"
        Me.lblTracesInfo.Size = New System.Drawing.Size(503, 44)
        Me.lblTracesInfo.TabIndex = 22
        Me.lblTracesInfo.Text = "Modelling this quantity of traces may take some time. Consider using filters to re" & _
    "duce the number of traces or choose 'Use trace decals instead of geometry'."
        '
        'chkUseTraceDecal
        '
        Me.chkUseTraceDecal.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkUseTraceDecal.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkUseTraceDecal.Location = New System.Drawing.Point(27, 434)
        Me.chkUseTraceDecal.Name = "chkUseTraceDecal"
        Me.chkUseTraceDecal.Size = New System.Drawing.Size(305, 21)
        Me.chkUseTraceDecal.TabIndex = 23
        Me.chkUseTraceDecal.Text = "Use trace decals instead of geometry"
        Me.chkUseTraceDecal.UseVisualStyleBackColor = True
        '
        'chkStoreDecal
        '
        Me.chkStoreDecal.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkStoreDecal.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkStoreDecal.Location = New System.Drawing.Point(46, 458)
        Me.chkStoreDecal.Name = "chkStoreDecal"
        Me.chkStoreDecal.Size = New System.Drawing.Size(305, 21)
        Me.chkStoreDecal.TabIndex = 24
        Me.chkStoreDecal.Text = "Store decal in model file (Note: will increase file size)"
        Me.chkStoreDecal.UseVisualStyleBackColor = True
        '
        'picTracesInfo
        '
        Me.picTracesInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.picTracesInfo.Image = CType(resources.GetObject("picInfo.Image"), System.Drawing.Image)
        Me.picTracesInfo.Location = New System.Drawing.Point(7, 386)
        Me.picTracesInfo.Name = "picTracesInfo"
        Me.picTracesInfo.Size = New System.Drawing.Size(16, 16)
        Me.picTracesInfo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picTracesInfo.TabIndex = 21
        Me.picTracesInfo.TabStop = False
        '
        'picMainInfo
        '
        Me.picMainInfo.Image = CType(resources.GetObject("picMainInfo.Image"), System.Drawing.Image)
        Me.picMainInfo.Location = New System.Drawing.Point(7, 11)
        Me.picMainInfo.Name = "picMainInfo"
        Me.picMainInfo.Size = New System.Drawing.Size(32, 32)
        Me.picMainInfo.TabIndex = 20
        Me.picMainInfo.TabStop = False
        '
        'picCritical
        '
        Me.picCritical.Image = CType(resources.GetObject("picCritical.Image"), System.Drawing.Image)
        Me.picCritical.Location = New System.Drawing.Point(7, 11)
        Me.picCritical.Name = "picCritical"
        Me.picCritical.Size = New System.Drawing.Size(32, 32)
        Me.picCritical.TabIndex = 19
        Me.picCritical.TabStop = False
        '
        'picInfo
        '
        Me.picInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.picInfo.Image = CType(resources.GetObject("picInfo.Image"), System.Drawing.Image)
        Me.picInfo.Location = New System.Drawing.Point(7, 344)
        Me.picInfo.Name = "picInfo"
        Me.picInfo.Size = New System.Drawing.Size(16, 16)
        Me.picInfo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picInfo.TabIndex = 17
        Me.picInfo.TabStop = False
        Me.picInfo.Visible = False
        '
        'frmSummary
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(549, 512)
        Me.Controls.Add(Me.chkStoreDecal)
        Me.Controls.Add(Me.chkUseTraceDecal)
        Me.Controls.Add(Me.lblTracesInfo)
        Me.Controls.Add(Me.picTracesInfo)
        Me.Controls.Add(Me.picMainInfo)
        Me.Controls.Add(Me.picCritical)
        Me.Controls.Add(Me.gpWarnings)
        Me.Controls.Add(Me.lblCaption)
        Me.Controls.Add(Me.lblReview)
        Me.Controls.Add(Me.btnBuild)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.lblDescription)
        Me.Controls.Add(Me.picInfo)
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimumSize = New System.Drawing.Size(520, 400)
        Me.Name = "frmSummary"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.gpWarnings.ResumeLayout(False)
        CType(Me.picTracesInfo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picMainInfo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picCritical, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnBuild As System.Windows.Forms.Button
    Friend WithEvents gpWarnings As System.Windows.Forms.GroupBox
    Friend WithEvents lblCaption As System.Windows.Forms.Label
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents lblReview As System.Windows.Forms.Label
    Friend WithEvents picInfo As System.Windows.Forms.PictureBox
    Friend WithEvents lvWarnings As System.Windows.Forms.ListView
    Friend WithEvents Warnings As System.Windows.Forms.ColumnHeader
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents picCritical As System.Windows.Forms.PictureBox
    Friend WithEvents picMainInfo As System.Windows.Forms.PictureBox
    Friend WithEvents picTracesInfo As System.Windows.Forms.PictureBox
    Friend WithEvents lblTracesInfo As System.Windows.Forms.Label
    Friend WithEvents chkUseTraceDecal As CheckBox
    Friend WithEvents chkStoreDecal As CheckBox
End Class

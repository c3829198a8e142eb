<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEDMDChanges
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEDMDChanges))
        Me.gbChanges = New System.Windows.Forms.GroupBox()
        Me.tvChanges = New DevComponents.AdvTree.AdvTree()
        Me.colMessages = New DevComponents.AdvTree.ColumnHeader()
        Me.colNotes = New DevComponents.AdvTree.ColumnHeader()
        Me.colEDMDFilenames = New DevComponents.AdvTree.ColumnHeader()
        Me.NodeConnector1 = New DevComponents.AdvTree.NodeConnector()
        Me.ElementStyle1 = New DevComponents.DotNetBar.ElementStyle()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.picWarning = New System.Windows.Forms.PictureBox()
        Me.lblCaption = New System.Windows.Forms.Label()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.gbChanges.SuspendLayout()
        CType(Me.tvChanges, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picWarning, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gbChanges
        '
        Me.gbChanges.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbChanges.Controls.Add(Me.tvChanges)
        Me.gbChanges.Location = New System.Drawing.Point(0, 69)
        Me.gbChanges.Name = "gbChanges"
        Me.gbChanges.Size = New System.Drawing.Size(601, 207)
        Me.gbChanges.TabIndex = 24
        Me.gbChanges.TabStop = False
        Me.gbChanges.Text = "Responses and changes to be sent on this ECAD synchronisation."
        '
        'tvChanges
        '
        Me.tvChanges.AccessibleRole = System.Windows.Forms.AccessibleRole.Outline
        Me.tvChanges.AllowDrop = True
        Me.tvChanges.BackColor = System.Drawing.SystemColors.Window
        '
        '
        '
        Me.tvChanges.BackgroundStyle.Class = "TreeBorderKey"
        Me.tvChanges.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.tvChanges.CellEdit = True
        Me.tvChanges.Columns.Add(Me.colMessages)
        Me.tvChanges.Columns.Add(Me.colNotes)
        Me.tvChanges.Columns.Add(Me.colEDMDFilenames)
        Me.tvChanges.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvChanges.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.tvChanges.Location = New System.Drawing.Point(3, 16)
        Me.tvChanges.Name = "tvChanges"
        Me.tvChanges.NodesConnector = Me.NodeConnector1
        Me.tvChanges.NodeStyle = Me.ElementStyle1
        Me.tvChanges.PathSeparator = ";"
        Me.tvChanges.Size = New System.Drawing.Size(595, 188)
        Me.tvChanges.Styles.Add(Me.ElementStyle1)
        Me.tvChanges.TabIndex = 0
        '
        'colMessages
        '
        Me.colMessages.Editable = False
        Me.colMessages.Name = "colMessages"
        Me.colMessages.Text = "Messages"
        Me.colMessages.Width.Absolute = 120
        '
        'colNotes
        '
        Me.colNotes.Name = "colNotes"
        Me.colNotes.Text = "Notes"
        Me.colNotes.Width.Absolute = 300
        '
        'colEDMDFilenames
        '
        Me.colEDMDFilenames.Name = "colEDMDFilenames"
        Me.colEDMDFilenames.Text = "Filename"
        Me.colEDMDFilenames.Width.Absolute = 150
        '
        'NodeConnector1
        '
        Me.NodeConnector1.LineColor = System.Drawing.SystemColors.ControlText
        '
        'ElementStyle1
        '
        Me.ElementStyle1.Class = ""
        Me.ElementStyle1.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ElementStyle1.Name = "ElementStyle1"
        Me.ElementStyle1.TextColor = System.Drawing.SystemColors.ControlText
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(425, 282)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(80, 23)
        Me.btnOK.TabIndex = 20
        Me.btnOK.Text = "&OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Panel1.Controls.Add(Me.PictureBox1)
        Me.Panel1.Controls.Add(Me.picWarning)
        Me.Panel1.Controls.Add(Me.lblCaption)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(601, 63)
        Me.Panel1.TabIndex = 28
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(13, 19)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(26, 26)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 1
        Me.PictureBox1.TabStop = False
        '
        'picWarning
        '
        Me.picWarning.Image = CType(resources.GetObject("picWarning.Image"), System.Drawing.Image)
        Me.picWarning.Location = New System.Drawing.Point(13, 19)
        Me.picWarning.Name = "picWarning"
        Me.picWarning.Size = New System.Drawing.Size(26, 26)
        Me.picWarning.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picWarning.TabIndex = 2
        Me.picWarning.TabStop = False
        Me.picWarning.Visible = False
        '
        'lblCaption
        '
        Me.lblCaption.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCaption.AutoEllipsis = True
        Me.lblCaption.Location = New System.Drawing.Point(45, 7)
        Me.lblCaption.Name = "lblCaption"
        Me.lblCaption.Size = New System.Drawing.Size(544, 46)
        Me.lblCaption.TabIndex = 0
        Me.lblCaption.Text = "Changes and responses were found and will be sent to the ECAD system. Please revi" & _
    "ew below and add any notes to the ECAD user before synchronisation."
        Me.lblCaption.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.Location = New System.Drawing.Point(511, 282)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(80, 23)
        Me.btnCancel.TabIndex = 29
        Me.btnCancel.Text = "&Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "Inbox2_new_16x16.ico")
        Me.ImageList1.Images.SetKeyName(1, "Mail_Accepted 16x16.ico")
        Me.ImageList1.Images.SetKeyName(2, "Mail_Rejected 16x16.ico")
        Me.ImageList1.Images.SetKeyName(3, "CircuitWorks_16x16.ico")
        Me.ImageList1.Images.SetKeyName(4, "Keepout 16x16.ico")
        Me.ImageList1.Images.SetKeyName(5, "PlatedHole 16x16.ico")
        Me.ImageList1.Images.SetKeyName(6, "NonPlatedHole 16x16.ico")
        Me.ImageList1.Images.SetKeyName(7, "Moved_large.ico")
        Me.ImageList1.Images.SetKeyName(8, "Add.ico")
        Me.ImageList1.Images.SetKeyName(9, "Removed_large.ico")
        Me.ImageList1.Images.SetKeyName(10, "Reject_large.ico")
        Me.ImageList1.Images.SetKeyName(11, "Accept_large.ico")
        '
        'frmEDMDChanges
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(601, 313)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.gbChanges)
        Me.Controls.Add(Me.btnOK)
        Me.DoubleBuffered = True
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimumSize = New System.Drawing.Size(563, 294)
        Me.Name = "frmEDMDChanges"
        Me.Text = "frmEDMDChanges"
        Me.gbChanges.ResumeLayout(False)
        CType(Me.tvChanges, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picWarning, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbChanges As System.Windows.Forms.GroupBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents picWarning As System.Windows.Forms.PictureBox
    Friend WithEvents lblCaption As System.Windows.Forms.Label
    Friend WithEvents lvChanges As System.Windows.Forms.ListView
    Friend WithEvents tvChanges As DevComponents.AdvTree.AdvTree
    Friend WithEvents NodeConnector1 As DevComponents.AdvTree.NodeConnector
    Friend WithEvents ElementStyle1 As DevComponents.DotNetBar.ElementStyle
    Friend WithEvents colMessages As DevComponents.AdvTree.ColumnHeader
    Friend WithEvents colNotes As DevComponents.AdvTree.ColumnHeader
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents colEDMDFilenames As DevComponents.AdvTree.ColumnHeader
End Class

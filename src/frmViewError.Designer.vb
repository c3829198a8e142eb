<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmViewError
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmViewError))
        Me.rtfIDFFile = New System.Windows.Forms.RichTextBox
        Me.lvFile = New System.Windows.Forms.ListView
        Me.Line = New System.Windows.Forms.ColumnHeader
        Me.Contents = New System.Windows.Forms.ColumnHeader
        Me.SuspendLayout()
        '
        'rtfIDFFile
        '
        Me.rtfIDFFile.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rtfIDFFile.BackColor = System.Drawing.Color.White
        Me.rtfIDFFile.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtfIDFFile.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.rtfIDFFile.Location = New System.Drawing.Point(0, 2)
        Me.rtfIDFFile.Name = "rtfIDFFile"
        Me.rtfIDFFile.ReadOnly = True
        Me.rtfIDFFile.Size = New System.Drawing.Size(437, 317)
        Me.rtfIDFFile.TabIndex = 5
        Me.rtfIDFFile.Text = vbLf & vbLf & vbLf
        Me.rtfIDFFile.WordWrap = False
        '
        'lvFile
        '
        Me.lvFile.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvFile.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.Line, Me.Contents})
        Me.lvFile.FullRowSelect = True
        Me.lvFile.Location = New System.Drawing.Point(76, 59)
        Me.lvFile.Name = "lvFile"
        Me.lvFile.Size = New System.Drawing.Size(284, 87)
        Me.lvFile.TabIndex = 6
        Me.lvFile.UseCompatibleStateImageBehavior = False
        Me.lvFile.View = System.Windows.Forms.View.Details
        Me.lvFile.Visible = False
        '
        'Line
        '
        Me.Line.Text = "Line"
        Me.Line.Width = 105
        '
        'Contents
        '
        Me.Contents.Text = "Contents"
        Me.Contents.Width = 285
        '
        'frmViewError
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(436, 317)
        Me.Controls.Add(Me.lvFile)
        Me.Controls.Add(Me.rtfIDFFile)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(373, 295)
        Me.Name = "frmViewError"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "CircuitWorks"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents rtfIDFFile As System.Windows.Forms.RichTextBox
    Friend WithEvents lvFile As System.Windows.Forms.ListView
    Friend WithEvents Line As System.Windows.Forms.ColumnHeader
    Friend WithEvents Contents As System.Windows.Forms.ColumnHeader
End Class

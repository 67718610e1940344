<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class F_AttEdit
    Inherits System.Windows.Forms.Form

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(F_AttEdit))
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.dgv_Atts = New System.Windows.Forms.DataGridView()
        Me.col_AttTag = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.col_AttDesc = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.col_AttValue = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.lst_AttVals = New System.Windows.Forms.ListBox()
        Me.cmd_Save = New System.Windows.Forms.Button()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.dgv_Atts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer1.Location = New System.Drawing.Point(12, 12)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.dgv_Atts)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.lst_AttVals)
        Me.SplitContainer1.Size = New System.Drawing.Size(413, 339)
        Me.SplitContainer1.SplitterDistance = 320
        Me.SplitContainer1.TabIndex = 1
        '
        'dgv_Atts
        '
        Me.dgv_Atts.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv_Atts.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.col_AttTag, Me.col_AttDesc, Me.col_AttValue})
        Me.dgv_Atts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgv_Atts.Location = New System.Drawing.Point(0, 0)
        Me.dgv_Atts.Name = "dgv_Atts"
        Me.dgv_Atts.Size = New System.Drawing.Size(320, 339)
        Me.dgv_Atts.TabIndex = 1
        '
        'col_AttTag
        '
        Me.col_AttTag.DataPropertyName = "attTag"
        Me.col_AttTag.HeaderText = "Attributsname"
        Me.col_AttTag.Name = "col_AttTag"
        Me.col_AttTag.ReadOnly = True
        '
        'col_AttDesc
        '
        Me.col_AttDesc.DataPropertyName = "attDesc"
        Me.col_AttDesc.HeaderText = "Beschreibung"
        Me.col_AttDesc.Name = "col_AttDesc"
        Me.col_AttDesc.ReadOnly = True
        '
        'col_AttValue
        '
        Me.col_AttValue.DataPropertyName = "attVal"
        Me.col_AttValue.HeaderText = "Wert"
        Me.col_AttValue.Name = "col_AttValue"
        '
        'lst_AttVals
        '
        Me.lst_AttVals.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lst_AttVals.FormattingEnabled = True
        Me.lst_AttVals.Location = New System.Drawing.Point(0, 0)
        Me.lst_AttVals.Name = "lst_AttVals"
        Me.lst_AttVals.Size = New System.Drawing.Size(89, 339)
        Me.lst_AttVals.TabIndex = 0
        '
        'cmd_Save
        '
        Me.cmd_Save.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmd_Save.Location = New System.Drawing.Point(349, 354)
        Me.cmd_Save.Name = "cmd_Save"
        Me.cmd_Save.Size = New System.Drawing.Size(75, 23)
        Me.cmd_Save.TabIndex = 2
        Me.cmd_Save.Text = "Speichern"
        Me.cmd_Save.UseVisualStyleBackColor = True
        '
        'F_AttEdit
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(437, 382)
        Me.Controls.Add(Me.cmd_Save)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "F_AttEdit"
        Me.Text = "Attributsbearbeitung Beispiel Planungsbüro"
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        CType(Me.dgv_Atts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SplitContainer1 As SplitContainer
    Friend WithEvents dgv_Atts As DataGridView
    Friend WithEvents lst_AttVals As ListBox
    Friend WithEvents cmd_Save As Button
    Friend WithEvents col_AttTag As DataGridViewTextBoxColumn
    Friend WithEvents col_AttDesc As DataGridViewTextBoxColumn
    Friend WithEvents col_AttValue As DataGridViewTextBoxColumn
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UC_AttEdit
    Inherits System.Windows.Forms.UserControl

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.dgv_Atts = New System.Windows.Forms.DataGridView()
        Me.col_AttTag = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.col_AttDesc = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.col_AttValue = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.lst_AttVals = New System.Windows.Forms.ListBox()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.dgv_Atts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.dgv_Atts)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.lst_AttVals)
        Me.SplitContainer1.Size = New System.Drawing.Size(686, 537)
        Me.SplitContainer1.SplitterDistance = 455
        Me.SplitContainer1.TabIndex = 2
        '
        'dgv_Atts
        '
        Me.dgv_Atts.AllowUserToAddRows = False
        Me.dgv_Atts.AllowUserToDeleteRows = False
        Me.dgv_Atts.AllowUserToOrderColumns = True
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgv_Atts.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.dgv_Atts.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv_Atts.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.col_AttTag, Me.col_AttDesc, Me.col_AttValue})
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgv_Atts.DefaultCellStyle = DataGridViewCellStyle2
        Me.dgv_Atts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgv_Atts.Location = New System.Drawing.Point(0, 0)
        Me.dgv_Atts.Name = "dgv_Atts"
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgv_Atts.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.dgv_Atts.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgv_Atts.Size = New System.Drawing.Size(455, 537)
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
        Me.lst_AttVals.Size = New System.Drawing.Size(227, 537)
        Me.lst_AttVals.TabIndex = 0
        '
        'UC_AttEdit
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.SplitContainer1)
        Me.Name = "UC_AttEdit"
        Me.Size = New System.Drawing.Size(686, 537)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        CType(Me.dgv_Atts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SplitContainer1 As Windows.Forms.SplitContainer
    Friend WithEvents dgv_Atts As Windows.Forms.DataGridView
    Friend WithEvents col_AttTag As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents col_AttDesc As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents col_AttValue As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents lst_AttVals As Windows.Forms.ListBox
End Class

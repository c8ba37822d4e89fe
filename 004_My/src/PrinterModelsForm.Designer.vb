<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PrinterModelsForm
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PrinterModelsForm))
        Me.GroupBox13 = New System.Windows.Forms.GroupBox()
        Me.ModelsGrid = New System.Windows.Forms.DataGridView()
        Me.HeaderGroup = New System.Windows.Forms.GroupBox()
        Me.HighlightLabel = New System.Windows.Forms.Label()
        Me.SubtitleLabel = New System.Windows.Forms.Label()
        Me.VersionLabel = New System.Windows.Forms.Label()
        Me.ModelColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.GroupBox13.SuspendLayout()
        CType(Me.ModelsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.HeaderGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox13
        '
        Me.GroupBox13.Controls.Add(Me.ModelsGrid)
        Me.GroupBox13.Location = New System.Drawing.Point(5, 58)
        Me.GroupBox13.Name = "GroupBox13"
        Me.GroupBox13.Size = New System.Drawing.Size(541, 343)
        Me.GroupBox13.TabIndex = 0
        Me.GroupBox13.TabStop = False
        '
        'ModelsGrid
        '
        Me.ModelsGrid.AllowUserToAddRows = False
        Me.ModelsGrid.AllowUserToDeleteRows = False
        Me.ModelsGrid.AllowUserToOrderColumns = True
        Me.ModelsGrid.AllowUserToResizeColumns = False
        Me.ModelsGrid.AllowUserToResizeRows = False
        Me.ModelsGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ModelsGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ModelsGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ModelColumn})
        Me.ModelsGrid.Location = New System.Drawing.Point(7, 14)
        Me.ModelsGrid.Name = "GridValidated"
        Me.ModelsGrid.ReadOnly = True
        Me.ModelsGrid.RowHeadersVisible = False
        Me.ModelsGrid.Size = New System.Drawing.Size(526, 321)
        Me.ModelsGrid.TabIndex = 0
        '
        'HeaderGroup
        '
        Me.HeaderGroup.Controls.Add(Me.HighlightLabel)
        Me.HeaderGroup.Controls.Add(Me.SubtitleLabel)
        Me.HeaderGroup.Controls.Add(Me.VersionLabel)
        Me.HeaderGroup.Location = New System.Drawing.Point(5, 1)
        Me.HeaderGroup.Name = "GroupBox4"
        Me.HeaderGroup.Size = New System.Drawing.Size(541, 54)
        Me.HeaderGroup.TabIndex = 1
        Me.HeaderGroup.TabStop = False
        '
        'HighlightLabel
        '
        Me.HighlightLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HighlightLabel.ForeColor = System.Drawing.SystemColors.Highlight
        Me.HighlightLabel.Location = New System.Drawing.Point(64, 28)
        Me.HighlightLabel.Name = "Label5"
        Me.HighlightLabel.Size = New System.Drawing.Size(471, 13)
        Me.HighlightLabel.TabIndex = 2
        Me.HighlightLabel.Text = "https://www.peltelio.com"
        '
        'SubtitleLabel
        '
        Me.SubtitleLabel.AutoSize = True
        Me.SubtitleLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SubtitleLabel.ForeColor = System.Drawing.SystemColors.Highlight
        Me.SubtitleLabel.Location = New System.Drawing.Point(4, 28)
        Me.SubtitleLabel.Name = "Label4"
        Me.SubtitleLabel.Size = New System.Drawing.Size(60, 13)
        Me.SubtitleLabel.TabIndex = 1
        Me.SubtitleLabel.Text = "Peltelio ®"
        '
        'VersionLabel
        '
        Me.VersionLabel.AutoSize = True
        Me.VersionLabel.Location = New System.Drawing.Point(4, 11)
        Me.VersionLabel.Name = "Label3"
        Me.VersionLabel.Size = New System.Drawing.Size(57, 13)
        Me.VersionLabel.TabIndex = 0
        Me.VersionLabel.Text = "Label 1 :  "
        '
        'ModelColumn
        '
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.ModelColumn.DefaultCellStyle = DataGridViewCellStyle1
        Me.ModelColumn.HeaderText = "Modelo Validado"
        Me.ModelColumn.Name = "ValidatedModel"
        Me.ModelColumn.ReadOnly = True
        '
        'PrinterModelsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(553, 406)
        Me.Controls.Add(Me.HeaderGroup)
        Me.Controls.Add(Me.GroupBox13)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AboutPrinters"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Acerca de"
        Me.GroupBox13.ResumeLayout(False)
        CType(Me.ModelsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.HeaderGroup.ResumeLayout(False)
        Me.HeaderGroup.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox13 As System.Windows.Forms.GroupBox
    Friend WithEvents ModelsGrid As System.Windows.Forms.DataGridView
    Friend WithEvents HeaderGroup As System.Windows.Forms.GroupBox
    Friend WithEvents HighlightLabel As System.Windows.Forms.Label
    Friend WithEvents SubtitleLabel As System.Windows.Forms.Label
    Friend WithEvents VersionLabel As System.Windows.Forms.Label
    Friend WithEvents ModelColumn As System.Windows.Forms.DataGridViewTextBoxColumn
End Class

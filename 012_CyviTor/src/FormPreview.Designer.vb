<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormPreview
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormPreview))
        Me.grid_Ldap_View = New System.Windows.Forms.DataGridView()
        CType(Me.grid_Ldap_View, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'grid_Ldap_View
        '
        Me.grid_Ldap_View.AllowUserToAddRows = False
        Me.grid_Ldap_View.AllowUserToDeleteRows = False
        Me.grid_Ldap_View.AllowUserToResizeRows = False
        Me.grid_Ldap_View.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.grid_Ldap_View.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grid_Ldap_View.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grid_Ldap_View.Location = New System.Drawing.Point(0, 0)
        Me.grid_Ldap_View.Name = "grid_Ldap_View"
        Me.grid_Ldap_View.RowHeadersVisible = False
        Me.grid_Ldap_View.Size = New System.Drawing.Size(803, 400)
        Me.grid_Ldap_View.TabIndex = 0
        '
        'FormPreview
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(803, 400)
        Me.Controls.Add(Me.grid_Ldap_View)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FormPreview"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Preview de Dados"
        CType(Me.grid_Ldap_View, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grid_Ldap_View As System.Windows.Forms.DataGridView
End Class

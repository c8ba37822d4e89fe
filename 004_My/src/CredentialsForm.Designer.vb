<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CredentialsForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CredentialsForm))
        Me.GroupPath = New System.Windows.Forms.GroupBox()
        Me.TxtSharePath = New System.Windows.Forms.TextBox()
        Me.GroupCredentials = New System.Windows.Forms.GroupBox()
        Me.BtnTest = New System.Windows.Forms.Button()
        Me.TxtDomain = New System.Windows.Forms.TextBox()
        Me.TxtPassword = New System.Windows.Forms.TextBox()
        Me.TxtUser = New System.Windows.Forms.TextBox()
        Me.LblDomain = New System.Windows.Forms.Label()
        Me.LblPassword = New System.Windows.Forms.Label()
        Me.LblUser = New System.Windows.Forms.Label()
        Me.GroupPath.SuspendLayout()
        Me.GroupCredentials.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupPath
        '
        Me.GroupPath.Controls.Add(Me.TxtSharePath)
        Me.GroupPath.Location = New System.Drawing.Point(7, 4)
        Me.GroupPath.Name = "GroupPath"
        Me.GroupPath.Size = New System.Drawing.Size(308, 45)
        Me.GroupPath.TabIndex = 0
        Me.GroupPath.TabStop = False
        Me.GroupPath.Text = "Diretório:"
        '
        'TxtSharePath
        '
        Me.TxtSharePath.Location = New System.Drawing.Point(8, 16)
        Me.TxtSharePath.Name = "TxtSharePath"
        Me.TxtSharePath.Size = New System.Drawing.Size(292, 20)
        Me.TxtSharePath.TabIndex = 0
        '
        'GroupCredentials
        '
        Me.GroupCredentials.Controls.Add(Me.BtnTest)
        Me.GroupCredentials.Controls.Add(Me.TxtDomain)
        Me.GroupCredentials.Controls.Add(Me.TxtPassword)
        Me.GroupCredentials.Controls.Add(Me.TxtUser)
        Me.GroupCredentials.Controls.Add(Me.LblDomain)
        Me.GroupCredentials.Controls.Add(Me.LblPassword)
        Me.GroupCredentials.Controls.Add(Me.LblUser)
        Me.GroupCredentials.Location = New System.Drawing.Point(7, 51)
        Me.GroupCredentials.Name = "GroupCredentials"
        Me.GroupCredentials.Size = New System.Drawing.Size(308, 105)
        Me.GroupCredentials.TabIndex = 1
        Me.GroupCredentials.TabStop = False
        Me.GroupCredentials.Text = "Informações Database:"
        '
        'BtnTest
        '
        Me.BtnTest.Location = New System.Drawing.Point(157, 58)
        Me.BtnTest.Name = "BtnTest"
        Me.BtnTest.Size = New System.Drawing.Size(143, 36)
        Me.BtnTest.TabIndex = 6
        Me.BtnTest.Text = "Gravar"
        Me.BtnTest.UseVisualStyleBackColor = True
        '
        'TxtDomain
        '
        Me.TxtDomain.Location = New System.Drawing.Point(9, 74)
        Me.TxtDomain.Name = "TxtDomain"
        Me.TxtDomain.Size = New System.Drawing.Size(141, 20)
        Me.TxtDomain.TabIndex = 5
        '
        'TxtPassword
        '
        Me.TxtPassword.Location = New System.Drawing.Point(157, 32)
        Me.TxtPassword.Name = "TxtPassword"
        Me.TxtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TxtPassword.Size = New System.Drawing.Size(143, 20)
        Me.TxtPassword.TabIndex = 4
        '
        'TxtUser
        '
        Me.TxtUser.Location = New System.Drawing.Point(9, 32)
        Me.TxtUser.Name = "TxtUser"
        Me.TxtUser.Size = New System.Drawing.Size(141, 20)
        Me.TxtUser.TabIndex = 3
        '
        'LblDomain
        '
        Me.LblDomain.AutoSize = True
        Me.LblDomain.Location = New System.Drawing.Point(6, 55)
        Me.LblDomain.Name = "LblDomain"
        Me.LblDomain.Size = New System.Drawing.Size(47, 13)
        Me.LblDomain.TabIndex = 2
        Me.LblDomain.Text = "C.Banco:"
        '
        'LblPassword
        '
        Me.LblPassword.AutoSize = True
        Me.LblPassword.Location = New System.Drawing.Point(154, 16)
        Me.LblPassword.Name = "LblPassword"
        Me.LblPassword.Size = New System.Drawing.Size(38, 13)
        Me.LblPassword.TabIndex = 1
        Me.LblPassword.Text = "Senha:"
        '
        'LblUser
        '
        Me.LblUser.AutoSize = True
        Me.LblUser.Location = New System.Drawing.Point(6, 16)
        Me.LblUser.Name = "LblUser"
        Me.LblUser.Size = New System.Drawing.Size(43, 13)
        Me.LblUser.TabIndex = 0
        Me.LblUser.Text = "Usuário:"
        '
        'CredentialsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(322, 163)
        Me.Controls.Add(Me.GroupCredentials)
        Me.Controls.Add(Me.GroupPath)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CredentialsForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Adiciona legenda para o relatório anexado:"
        Me.GroupPath.ResumeLayout(False)
        Me.GroupPath.PerformLayout()
        Me.GroupCredentials.ResumeLayout(False)
        Me.GroupCredentials.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupPath As System.Windows.Forms.GroupBox
    Friend WithEvents TxtSharePath As System.Windows.Forms.TextBox
    Friend WithEvents GroupCredentials As System.Windows.Forms.GroupBox
    Friend WithEvents TxtDomain As System.Windows.Forms.TextBox
    Friend WithEvents TxtPassword As System.Windows.Forms.TextBox
    Friend WithEvents TxtUser As System.Windows.Forms.TextBox
    Friend WithEvents LblDomain As System.Windows.Forms.Label
    Friend WithEvents LblPassword As System.Windows.Forms.Label
    Friend WithEvents LblUser As System.Windows.Forms.Label
    Friend WithEvents BtnTest As System.Windows.Forms.Button
End Class

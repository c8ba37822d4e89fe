<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_Main
    Inherits System.Windows.Forms.Form

    'Descartar substituições de formulário para limpar a lista de componentes.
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

    'Exigido pelo Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'OBSERVAÇÃO: o procedimento a seguir é exigido pelo Windows Form Designer
    'Pode ser modificado usando o Windows Form Designer.  
    'Não o modifique usando o editor de códigos.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_Main))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cmd_TestConn = New System.Windows.Forms.Button()
        Me.txt_Senha = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txt_User = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txt_Domain = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txt_Server = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.chk_OU = New System.Windows.Forms.CheckBox()
        Me.txt_AtribCC = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txt_AtribMail = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txt_AtribName = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.cmd_ExecNow = New System.Windows.Forms.Button()
        Me.cmd_Ativar = New System.Windows.Forms.Button()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.cmd_Schedule = New System.Windows.Forms.ComboBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.cmd_Save = New System.Windows.Forms.Button()
        Me.cmd_Preview = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cmd_TestConn)
        Me.GroupBox1.Controls.Add(Me.txt_Senha)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.txt_User)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.txt_Domain)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.txt_Server)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Location = New System.Drawing.Point(7, 4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(415, 102)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Server Config"
        '
        'cmd_TestConn
        '
        Me.cmd_TestConn.Location = New System.Drawing.Point(293, 67)
        Me.cmd_TestConn.Name = "cmd_TestConn"
        Me.cmd_TestConn.Size = New System.Drawing.Size(115, 26)
        Me.cmd_TestConn.TabIndex = 8
        Me.cmd_TestConn.Text = "Teste Conexão"
        Me.cmd_TestConn.UseVisualStyleBackColor = True
        '
        'txt_Senha
        '
        Me.txt_Senha.Location = New System.Drawing.Point(151, 71)
        Me.txt_Senha.Name = "txt_Senha"
        Me.txt_Senha.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txt_Senha.Size = New System.Drawing.Size(136, 20)
        Me.txt_Senha.TabIndex = 7
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(148, 55)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(38, 13)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Senha"
        '
        'txt_User
        '
        Me.txt_User.Location = New System.Drawing.Point(9, 71)
        Me.txt_User.Name = "txt_User"
        Me.txt_User.Size = New System.Drawing.Size(136, 20)
        Me.txt_User.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 55)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(43, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Usuário"
        '
        'txt_Domain
        '
        Me.txt_Domain.Location = New System.Drawing.Point(151, 32)
        Me.txt_Domain.Name = "txt_Domain"
        Me.txt_Domain.Size = New System.Drawing.Size(136, 20)
        Me.txt_Domain.TabIndex = 3
        Me.txt_Domain.Visible = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(148, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(47, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Domínio"
        Me.Label2.Visible = False
        '
        'txt_Server
        '
        Me.txt_Server.Location = New System.Drawing.Point(9, 32)
        Me.txt_Server.Name = "txt_Server"
        Me.txt_Server.Size = New System.Drawing.Size(136, 20)
        Me.txt_Server.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(53, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Endereço"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.chk_OU)
        Me.GroupBox2.Controls.Add(Me.txt_AtribCC)
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.Controls.Add(Me.txt_AtribMail)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.txt_AtribName)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Location = New System.Drawing.Point(428, 4)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(443, 102)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Mapeamento Atributos"
        '
        'chk_OU
        '
        Me.chk_OU.AutoSize = True
        Me.chk_OU.Location = New System.Drawing.Point(272, 73)
        Me.chk_OU.Name = "chk_OU"
        Me.chk_OU.Size = New System.Drawing.Size(160, 17)
        Me.chk_OU.TabIndex = 8
        Me.chk_OU.Text = """OU"" como Centro de Custo"
        Me.chk_OU.UseVisualStyleBackColor = True
        '
        'txt_AtribCC
        '
        Me.txt_AtribCC.Location = New System.Drawing.Point(9, 71)
        Me.txt_AtribCC.Name = "txt_AtribCC"
        Me.txt_AtribCC.Size = New System.Drawing.Size(253, 20)
        Me.txt_AtribCC.TabIndex = 7
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(6, 55)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(83, 13)
        Me.Label7.TabIndex = 6
        Me.Label7.Text = "Centro de Custo"
        '
        'txt_AtribMail
        '
        Me.txt_AtribMail.Location = New System.Drawing.Point(225, 32)
        Me.txt_AtribMail.Name = "txt_AtribMail"
        Me.txt_AtribMail.Size = New System.Drawing.Size(209, 20)
        Me.txt_AtribMail.TabIndex = 5
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(222, 16)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(26, 13)
        Me.Label6.TabIndex = 4
        Me.Label6.Text = "Mail"
        '
        'txt_AtribName
        '
        Me.txt_AtribName.Location = New System.Drawing.Point(9, 32)
        Me.txt_AtribName.Name = "txt_AtribName"
        Me.txt_AtribName.Size = New System.Drawing.Size(209, 20)
        Me.txt_AtribName.TabIndex = 3
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(6, 16)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(78, 13)
        Me.Label5.TabIndex = 2
        Me.Label5.Text = "Nome Exibição"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.cmd_ExecNow)
        Me.GroupBox3.Controls.Add(Me.cmd_Ativar)
        Me.GroupBox3.Controls.Add(Me.Label8)
        Me.GroupBox3.Controls.Add(Me.cmd_Schedule)
        Me.GroupBox3.Location = New System.Drawing.Point(7, 109)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(415, 47)
        Me.GroupBox3.TabIndex = 2
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Sincronização Automatica"
        '
        'cmd_ExecNow
        '
        Me.cmd_ExecNow.Location = New System.Drawing.Point(294, 13)
        Me.cmd_ExecNow.Name = "cmd_ExecNow"
        Me.cmd_ExecNow.Size = New System.Drawing.Size(115, 26)
        Me.cmd_ExecNow.TabIndex = 10
        Me.cmd_ExecNow.Text = "Executar Agora"
        Me.cmd_ExecNow.UseVisualStyleBackColor = True
        '
        'cmd_Ativar
        '
        Me.cmd_Ativar.Location = New System.Drawing.Point(173, 13)
        Me.cmd_Ativar.Name = "cmd_Ativar"
        Me.cmd_Ativar.Size = New System.Drawing.Size(115, 26)
        Me.cmd_Ativar.TabIndex = 9
        Me.cmd_Ativar.Text = "Ativar"
        Me.cmd_Ativar.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(6, 20)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(66, 13)
        Me.Label8.TabIndex = 1
        Me.Label8.Text = "Diariamente:"
        '
        'cmd_Schedule
        '
        Me.cmd_Schedule.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmd_Schedule.FormattingEnabled = True
        Me.cmd_Schedule.Items.AddRange(New Object() {"00:00", "01:00", "02:00", "03:00", "04:00", "05:00", "06:00", "07:00", "08:00", "09:00", "10:00", "11:00", "12:00", "13:00", "14:00", "15:00", "16:00", "17:00", "18:00", "19:00", "20:00", "21:00", "22:00", "23:00"})
        Me.cmd_Schedule.Location = New System.Drawing.Point(82, 16)
        Me.cmd_Schedule.Name = "cmd_Schedule"
        Me.cmd_Schedule.Size = New System.Drawing.Size(63, 21)
        Me.cmd_Schedule.TabIndex = 0
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.cmd_Save)
        Me.GroupBox4.Controls.Add(Me.cmd_Preview)
        Me.GroupBox4.Location = New System.Drawing.Point(428, 109)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(443, 47)
        Me.GroupBox4.TabIndex = 3
        Me.GroupBox4.TabStop = False
        '
        'cmd_Save
        '
        Me.cmd_Save.Location = New System.Drawing.Point(220, 13)
        Me.cmd_Save.Name = "cmd_Save"
        Me.cmd_Save.Size = New System.Drawing.Size(216, 26)
        Me.cmd_Save.TabIndex = 12
        Me.cmd_Save.Text = "Salvar Configurações"
        Me.cmd_Save.UseVisualStyleBackColor = True
        '
        'cmd_Preview
        '
        Me.cmd_Preview.Location = New System.Drawing.Point(8, 13)
        Me.cmd_Preview.Name = "cmd_Preview"
        Me.cmd_Preview.Size = New System.Drawing.Size(80, 26)
        Me.cmd_Preview.TabIndex = 11
        Me.cmd_Preview.Text = "Preview"
        Me.cmd_Preview.UseVisualStyleBackColor = True
        '
        'frm_Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(878, 163)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frm_Main"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DOC|PJA - Active Directory Sync"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmd_TestConn As System.Windows.Forms.Button
    Friend WithEvents txt_Senha As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txt_User As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txt_Domain As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txt_Server As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents chk_OU As System.Windows.Forms.CheckBox
    Friend WithEvents txt_AtribCC As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txt_AtribMail As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txt_AtribName As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents cmd_Schedule As System.Windows.Forms.ComboBox
    Friend WithEvents cmd_ExecNow As System.Windows.Forms.Button
    Friend WithEvents cmd_Ativar As System.Windows.Forms.Button
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents cmd_Save As System.Windows.Forms.Button
    Friend WithEvents cmd_Preview As System.Windows.Forms.Button

End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TorneRoSearchPrinters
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TorneRoSearchPrinters))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmb_Search = New System.Windows.Forms.ComboBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.lblDevCount = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lstRangeLido = New System.Windows.Forms.ListBox()
        Me.cmdBuscar = New System.Windows.Forms.Button()
        Me.pgAndamento = New System.Windows.Forms.ProgressBar()
        Me.lblEndereco = New System.Windows.Forms.Label()
        Me.ENDEREÇO = New System.Windows.Forms.Label()
        Me.lblSNetAtual = New System.Windows.Forms.Label()
        Me.lblSubNet = New System.Windows.Forms.Label()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.cmd_ImportEnderecos = New System.Windows.Forms.Button()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.cmd_saveConfig = New System.Windows.Forms.Button()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.txt_DefaultComm = New System.Windows.Forms.TextBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.num_RawTimeOut = New System.Windows.Forms.NumericUpDown()
        Me.chk_UseRaw = New System.Windows.Forms.CheckBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.num_PingTimeOut = New System.Windows.Forms.NumericUpDown()
        Me.chk_UsePing = New System.Windows.Forms.CheckBox()
        Me.LocateFileImport = New System.Windows.Forms.OpenFileDialog()
        Me.GroupBox1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        CType(Me.num_RawTimeOut, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        CType(Me.num_PingTimeOut, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.cmb_Search)
        Me.GroupBox1.Controls.Add(Me.Button1)
        Me.GroupBox1.Controls.Add(Me.lblDevCount)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.lstRangeLido)
        Me.GroupBox1.Controls.Add(Me.cmdBuscar)
        Me.GroupBox1.Controls.Add(Me.pgAndamento)
        Me.GroupBox1.Controls.Add(Me.lblEndereco)
        Me.GroupBox1.Controls.Add(Me.ENDEREÇO)
        Me.GroupBox1.Controls.Add(Me.lblSNetAtual)
        Me.GroupBox1.Controls.Add(Me.lblSubNet)
        Me.GroupBox1.Location = New System.Drawing.Point(6, 6)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(790, 199)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(95, 13)
        Me.Label1.TabIndex = 13
        Me.Label1.Text = "Selecione a busca"
        '
        'cmb_Search
        '
        Me.cmb_Search.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_Search.FormattingEnabled = True
        Me.cmb_Search.Location = New System.Drawing.Point(9, 34)
        Me.cmb_Search.Name = "cmb_Search"
        Me.cmb_Search.Size = New System.Drawing.Size(298, 21)
        Me.cmb_Search.TabIndex = 12
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(190, 156)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(170, 32)
        Me.Button1.TabIndex = 11
        Me.Button1.Text = "PARAR"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'lblDevCount
        '
        Me.lblDevCount.AutoSize = True
        Me.lblDevCount.ForeColor = System.Drawing.Color.Blue
        Me.lblDevCount.Location = New System.Drawing.Point(249, 103)
        Me.lblDevCount.Name = "lblDevCount"
        Me.lblDevCount.Size = New System.Drawing.Size(13, 13)
        Me.lblDevCount.TabIndex = 10
        Me.lblDevCount.Text = "0"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 103)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(94, 13)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "EQUIP. ENCONT."
        '
        'lstRangeLido
        '
        Me.lstRangeLido.FormattingEnabled = True
        Me.lstRangeLido.Location = New System.Drawing.Point(371, 15)
        Me.lstRangeLido.Name = "lstRangeLido"
        Me.lstRangeLido.Size = New System.Drawing.Size(411, 173)
        Me.lstRangeLido.TabIndex = 8
        '
        'cmdBuscar
        '
        Me.cmdBuscar.Location = New System.Drawing.Point(9, 156)
        Me.cmdBuscar.Name = "cmdBuscar"
        Me.cmdBuscar.Size = New System.Drawing.Size(175, 32)
        Me.cmdBuscar.TabIndex = 7
        Me.cmdBuscar.Text = "BUSCAR"
        Me.cmdBuscar.UseVisualStyleBackColor = True
        '
        'pgAndamento
        '
        Me.pgAndamento.Location = New System.Drawing.Point(9, 126)
        Me.pgAndamento.Name = "pgAndamento"
        Me.pgAndamento.Size = New System.Drawing.Size(351, 18)
        Me.pgAndamento.TabIndex = 6
        '
        'lblEndereco
        '
        Me.lblEndereco.AutoSize = True
        Me.lblEndereco.ForeColor = System.Drawing.Color.Blue
        Me.lblEndereco.Location = New System.Drawing.Point(249, 83)
        Me.lblEndereco.Name = "lblEndereco"
        Me.lblEndereco.Size = New System.Drawing.Size(40, 13)
        Me.lblEndereco.TabIndex = 5
        Me.lblEndereco.Text = "0.0.0.0"
        '
        'ENDEREÇO
        '
        Me.ENDEREÇO.AutoSize = True
        Me.ENDEREÇO.Location = New System.Drawing.Point(6, 83)
        Me.ENDEREÇO.Name = "ENDEREÇO"
        Me.ENDEREÇO.Size = New System.Drawing.Size(67, 13)
        Me.ENDEREÇO.TabIndex = 4
        Me.ENDEREÇO.Text = "ENDEREÇO"
        '
        'lblSNetAtual
        '
        Me.lblSNetAtual.AutoSize = True
        Me.lblSNetAtual.ForeColor = System.Drawing.Color.Blue
        Me.lblSNetAtual.Location = New System.Drawing.Point(249, 63)
        Me.lblSNetAtual.Name = "lblSNetAtual"
        Me.lblSNetAtual.Size = New System.Drawing.Size(58, 13)
        Me.lblSNetAtual.TabIndex = 3
        Me.lblSNetAtual.Text = "0.0.0.0 > 0"
        '
        'lblSubNet
        '
        Me.lblSubNet.AutoSize = True
        Me.lblSubNet.Location = New System.Drawing.Point(6, 63)
        Me.lblSubNet.Name = "lblSubNet"
        Me.lblSubNet.Size = New System.Drawing.Size(111, 13)
        Me.lblSubNet.TabIndex = 2
        Me.lblSubNet.Text = "LENDO SUBNET 0/0"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Location = New System.Drawing.Point(7, 6)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(811, 237)
        Me.TabControl1.TabIndex = 3
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.TabPage1.Controls.Add(Me.GroupBox1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(803, 211)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Busca em Rede"
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.TabPage2.Controls.Add(Me.cmd_ImportEnderecos)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(803, 211)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Importação"
        '
        'cmd_ImportEnderecos
        '
        Me.cmd_ImportEnderecos.Location = New System.Drawing.Point(6, 7)
        Me.cmd_ImportEnderecos.Name = "cmd_ImportEnderecos"
        Me.cmd_ImportEnderecos.Size = New System.Drawing.Size(175, 32)
        Me.cmd_ImportEnderecos.TabIndex = 8
        Me.cmd_ImportEnderecos.Text = "Selec. Arquivo de Importação"
        Me.cmd_ImportEnderecos.UseVisualStyleBackColor = True
        '
        'TabPage3
        '
        Me.TabPage3.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.TabPage3.Controls.Add(Me.cmd_saveConfig)
        Me.TabPage3.Controls.Add(Me.GroupBox5)
        Me.TabPage3.Controls.Add(Me.GroupBox3)
        Me.TabPage3.Controls.Add(Me.GroupBox2)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(803, 211)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Configurações"
        '
        'cmd_saveConfig
        '
        Me.cmd_saveConfig.Location = New System.Drawing.Point(618, 169)
        Me.cmd_saveConfig.Name = "cmd_saveConfig"
        Me.cmd_saveConfig.Size = New System.Drawing.Size(175, 32)
        Me.cmd_saveConfig.TabIndex = 9
        Me.cmd_saveConfig.Text = "Salvar Configurações de Busca"
        Me.cmd_saveConfig.UseVisualStyleBackColor = True
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.txt_DefaultComm)
        Me.GroupBox5.Location = New System.Drawing.Point(11, 110)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(200, 46)
        Me.GroupBox5.TabIndex = 3
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Comunidade SNMP Padrão"
        '
        'txt_DefaultComm
        '
        Me.txt_DefaultComm.Location = New System.Drawing.Point(10, 16)
        Me.txt_DefaultComm.Name = "txt_DefaultComm"
        Me.txt_DefaultComm.Size = New System.Drawing.Size(180, 20)
        Me.txt_DefaultComm.TabIndex = 0
        Me.txt_DefaultComm.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.num_RawTimeOut)
        Me.GroupBox3.Controls.Add(Me.chk_UseRaw)
        Me.GroupBox3.Location = New System.Drawing.Point(11, 58)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(200, 46)
        Me.GroupBox3.TabIndex = 1
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "RAW - LPR / Timeout"
        '
        'num_RawTimeOut
        '
        Me.num_RawTimeOut.Location = New System.Drawing.Point(123, 16)
        Me.num_RawTimeOut.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.num_RawTimeOut.Name = "num_RawTimeOut"
        Me.num_RawTimeOut.Size = New System.Drawing.Size(67, 20)
        Me.num_RawTimeOut.TabIndex = 1
        Me.num_RawTimeOut.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'chk_UseRaw
        '
        Me.chk_UseRaw.AutoSize = True
        Me.chk_UseRaw.Location = New System.Drawing.Point(10, 18)
        Me.chk_UseRaw.Name = "chk_UseRaw"
        Me.chk_UseRaw.Size = New System.Drawing.Size(105, 17)
        Me.chk_UseRaw.TabIndex = 0
        Me.chk_UseRaw.Text = "Teste Porta TCP"
        Me.chk_UseRaw.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.num_PingTimeOut)
        Me.GroupBox2.Controls.Add(Me.chk_UsePing)
        Me.GroupBox2.Location = New System.Drawing.Point(11, 6)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(200, 46)
        Me.GroupBox2.TabIndex = 0
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "PING / Timeout"
        '
        'num_PingTimeOut
        '
        Me.num_PingTimeOut.Location = New System.Drawing.Point(123, 16)
        Me.num_PingTimeOut.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.num_PingTimeOut.Name = "num_PingTimeOut"
        Me.num_PingTimeOut.Size = New System.Drawing.Size(67, 20)
        Me.num_PingTimeOut.TabIndex = 1
        Me.num_PingTimeOut.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'chk_UsePing
        '
        Me.chk_UsePing.AutoSize = True
        Me.chk_UsePing.Location = New System.Drawing.Point(10, 18)
        Me.chk_UsePing.Name = "chk_UsePing"
        Me.chk_UsePing.Size = New System.Drawing.Size(77, 17)
        Me.chk_UsePing.TabIndex = 0
        Me.chk_UsePing.Text = "Teste Ping"
        Me.chk_UsePing.UseVisualStyleBackColor = True
        '
        'LocateFileImport
        '
        Me.LocateFileImport.Filter = "Arquivo CSV|*.csv"
        '
        'TorneRoSearchPrinters
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(822, 249)
        Me.Controls.Add(Me.TabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "TorneRoSearchPrinters"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DOC|MPS Search Printers"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        CType(Me.num_RawTimeOut, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.num_PingTimeOut, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdBuscar As System.Windows.Forms.Button
    Friend WithEvents pgAndamento As System.Windows.Forms.ProgressBar
    Friend WithEvents lblEndereco As System.Windows.Forms.Label
    Friend WithEvents ENDEREÇO As System.Windows.Forms.Label
    Friend WithEvents lblSNetAtual As System.Windows.Forms.Label
    Friend WithEvents lblSubNet As System.Windows.Forms.Label
    Friend WithEvents lstRangeLido As System.Windows.Forms.ListBox
    Friend WithEvents lblDevCount As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents cmd_ImportEnderecos As System.Windows.Forms.Button
    Friend WithEvents LocateFileImport As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmb_Search As System.Windows.Forms.ComboBox
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents num_PingTimeOut As System.Windows.Forms.NumericUpDown
    Friend WithEvents chk_UsePing As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents num_RawTimeOut As System.Windows.Forms.NumericUpDown
    Friend WithEvents chk_UseRaw As System.Windows.Forms.CheckBox
    Friend WithEvents txt_DefaultComm As System.Windows.Forms.TextBox
    Friend WithEvents cmd_saveConfig As System.Windows.Forms.Button

End Class

' Windows form that gathers LDAP connection settings, saves them to LDAP.xml beside the executable
' and restores them on start, and installs or removes a Windows service. On load it reads the
' partner and client codes from CONFIG.xml and closes the form unless both are present. Each
' action button repeats the same checks on server, user and password, builds the login, then calls
' the shared LDAP library object, opens the preview form or writes LDAP.xml. The service button's
' caption doubles as state: install and remove refresh it through Verifica_Servico, and the click
' handler reads it afterwards to judge success.
Imports System.Xml
Imports TorneRo.Pja.LDAP.Library
Imports System.ServiceProcess

Public Class frm_Main

    ''' <summary>
    ''' One library instance shared by the test and export buttons, so both use the same object for
    ''' the life of the form.
    ''' </summary>
    Dim LDAP As New TorneRo.Pja.LDAP.Library.PjaLdapClass
    Dim Seguranca As New Secret.Cripto
    ''' <summary>
    ''' Parceiro and Cliente start empty and are filled only by Load_Config. Empty values make the
    ''' load handler close the form, and the export button passes them to Escreve_Arquivo.
    ''' </summary>
    Dim Parceiro As String = ""
    Dim Cliente As String = ""

    ''' <summary>
    ''' Checks the fields and shows whatever Autentica returns as the message text, so the library's
    ''' own result string is the only feedback to the user.
    ''' </summary>
    Private Sub cmd_TestConn_Click(sender As Object, e As EventArgs) Handles cmd_TestConn.Click
        Dim usuario As String = ""

        If txt_Server.Text.Trim.Equals("") Then
            MsgBox("Informe o servidor LDAP!", vbInformation, "DOC|PJA - LDAP Integração")
            txt_Server.Focus()
            Exit Sub
        End If

        If txt_User.Text.Trim.Equals("") Then
            MsgBox("Informe o usuário e senha de conexão!", vbInformation, "DOC|PJA - LDAP Integração")
            txt_User.Focus()
            Exit Sub
        End If

        If txt_Senha.Text.Trim.Equals("") Then
            MsgBox("Informe o usuário e senha de conexão!", vbInformation, "DOC|PJA - LDAP Integração")
            txt_Senha.Focus()
            Exit Sub
        End If

        If txt_Domain.Text.Trim.Equals("") Then
            usuario = txt_User.Text.Trim
        Else
            usuario = txt_Domain.Text.Trim & "\" & txt_User.Text.Trim
        End If

        MsgBox(LDAP.Autentica(txt_Server.Text.Trim, usuario, txt_Senha.Text.Trim), vbInformation, "DOC|PJA - LDAP Integração")
    End Sub

    ''' <summary>
    ''' Hands the connection data and attribute names to the preview form and shows it modally, so
    ''' this form waits until the preview is closed.
    ''' </summary>
    Private Sub cmd_Preview_Click(sender As Object, e As EventArgs) Handles cmd_Preview.Click
        Dim usuario As String = ""

        If txt_Server.Text.Trim.Equals("") Then
            MsgBox("Informe o servidor LDAP!", vbInformation, "DOC|PJA - LDAP Integração")
            txt_Server.Focus()
            Exit Sub
        End If

        If txt_User.Text.Trim.Equals("") Then
            MsgBox("Informe o usuário e senha de conexão!", vbInformation, "DOC|PJA - LDAP Integração")
            txt_User.Focus()
            Exit Sub
        End If

        If txt_Senha.Text.Trim.Equals("") Then
            MsgBox("Informe o usuário e senha de conexão!", vbInformation, "DOC|PJA - LDAP Integração")
            txt_Senha.Focus()
            Exit Sub
        End If

        If txt_Domain.Text.Trim.Equals("") Then
            usuario = txt_User.Text.Trim
        Else
            usuario = txt_Domain.Text.Trim & "\" & txt_User.Text.Trim
        End If

        Dim frm_Form As New FormPreview
        frm_Form.Server = txt_Server.Text.Trim
        frm_Form.User = usuario
        frm_Form.Senha = txt_Senha.Text.Trim
        ' A ticked OU box overrides the typed cost-centre attribute with "canonicalName". Export
        ' and save apply the same rule.
        If chk_OU.Checked.Equals(True) Then
            frm_Form.AtribCC = "canonicalName"
        Else
            frm_Form.AtribCC = txt_AtribCC.Text.Trim
        End If
        frm_Form.AtribMail = txt_AtribMail.Text.Trim
        frm_Form.AtribNome = txt_AtribName.Text.Trim
        frm_Form.ShowDialog()
    End Sub

    ''' <summary>
    ''' Runs the export at once with the current screen values, not the saved file. The password is
    ''' passed as typed, not encrypted.
    ''' </summary>
    Private Sub cmd_ExecNow_Click(sender As Object, e As EventArgs) Handles cmd_ExecNow.Click
        Dim usuario As String = ""

        If txt_Server.Text.Trim.Equals("") Then
            MsgBox("Informe o servidor LDAP!", vbInformation, "DOC|PJA - LDAP Integração")
            txt_Server.Focus()
            Exit Sub
        End If

        If txt_User.Text.Trim.Equals("") Then
            MsgBox("Informe o usuário e senha de conexão!", vbInformation, "DOC|PJA - LDAP Integração")
            txt_User.Focus()
            Exit Sub
        End If

        If txt_Senha.Text.Trim.Equals("") Then
            MsgBox("Informe o usuário e senha de conexão!", vbInformation, "DOC|PJA - LDAP Integração")
            txt_Senha.Focus()
            Exit Sub
        End If

        If txt_Domain.Text.Trim.Equals("") Then
            usuario = txt_User.Text.Trim
        Else
            usuario = txt_Domain.Text.Trim & "\" & txt_User.Text.Trim
        End If

        Dim CCent As String = ""
        If chk_OU.Checked.Equals(True) Then
            CCent = "canonicalName"
        Else
            CCent = txt_AtribCC.Text.Trim
        End If

        ' The account attribute is fixed to "samaccountname". Only the name, mail and cost-centre
        ' attributes come from the form.
        MsgBox(LDAP.Escreve_Arquivo(Parceiro, Cliente, txt_Server.Text.Trim, usuario, txt_Senha.Text.Trim, "samaccountname", txt_AtribName.Text.Trim, txt_AtribMail.Text.Trim, CCent), vbInformation, "DOC|PJA - LDAP Integração")
    End Sub

    ''' <summary>
    ''' If CONFIG.xml is missing or lacks partner and client data, Me.Close is requested, but the
    ''' service check below still runs before the form goes away.
    ''' </summary>
    Private Sub frm_Main_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        '**************************************************************************
        'verifica presença do XML de config
        '**************************************************************************
        If System.IO.File.Exists(My.Application.Info.DirectoryPath + "\CONFIG.xml").Equals(False) Then
            MsgBox("Voce deve executar a configuração principal do DOC|MPS Agent.", MsgBoxStyle.Information, "DOC|PJA - LDAP Integração")
            Me.Close()
        Else
            Call Load_Config()

            ' Both values must be non-empty; if either is blank the saved LDAP settings are not
            ' loaded.
            If Not Parceiro = "" And Not Cliente = "" Then
                load_config_ldap()
            Else
                MsgBox("Não foi identificado informação de Parceiro e Cliente." & Chr(13) & "Verifique as configurações no módulo principal", MsgBoxStyle.Information, "DOC|PJA - LDAP Integração")
                Me.Close()
            End If
        End If

        Call Verifica_Servico()
    End Sub

    ''' <summary>
    ''' Expects a root element INFO whose first two children hold partner and client, read by
    ''' position rather than by name. Any failure, such as a missing node, leaves both empty.
    ''' </summary>
    Sub Load_Config()
        Try
            Dim xDoc As New XmlDocument
            ' Clearing the resolver stops the document from fetching external DTDs or entities
            ' while loading.
            xDoc.XmlResolver = Nothing
            Dim Arquivo As String = My.Application.Info.DirectoryPath & "\CONFIG.xml"
            xDoc.Load(Arquivo)

            Parceiro = xDoc.SelectSingleNode("INFO").ChildNodes(0).InnerText
            Cliente = xDoc.SelectSingleNode("INFO").ChildNodes(1).InnerText

        Catch ex As Exception
            Parceiro = ""
            Cliente = ""
        End Try
    End Sub

    ''' <summary>
    ''' Without LDAP.xml it only selects the first schedule entry and leaves the other fields as
    ''' designed.
    ''' </summary>
    Sub load_config_ldap()
        Try
            If System.IO.File.Exists(My.Application.Info.DirectoryPath + "\LDAP.xml").Equals(False) Then
                cmd_Schedule.SelectedIndex = 0
                Exit Sub
            End If

            Dim xDoc As New XmlDocument
            xDoc.XmlResolver = Nothing
            Dim Arquivo As String = My.Application.Info.DirectoryPath & "\LDAP.xml"
            xDoc.Load(Arquivo)

            ' Children are read by position 0 to 6, so this order must match the order
            ' cmd_Save_Click writes: SERVER, USER, PSW, SCHEDULE, ATRIBNOME, ATRIBMAIL, ATRIBCC.
            txt_Server.Text = xDoc.SelectSingleNode("LDAP").ChildNodes(0).InnerText
            ' The saved USER already holds the domain prefix when one was given, and it is loaded
            ' whole into the user box.
            txt_User.Text = xDoc.SelectSingleNode("LDAP").ChildNodes(1).InnerText
            ' The stored password is turned back into text through Decripta, with the machine name
            ' passed as the first argument.
            txt_Senha.Text = Seguranca.Decripta(My.Computer.Name, xDoc.SelectSingleNode("LDAP").ChildNodes(2).InnerText)
            ' The text is converted implicitly to the index, so a stored "2" selects the third
            ' schedule entry. A non-numeric value throws and lands in the Catch below.
            cmd_Schedule.SelectedIndex = xDoc.SelectSingleNode("LDAP").ChildNodes(3).InnerText
            txt_AtribName.Text = xDoc.SelectSingleNode("LDAP").ChildNodes(4).InnerText
            txt_AtribMail.Text = xDoc.SelectSingleNode("LDAP").ChildNodes(5).InnerText
            ' The comparison ignores case, so "CANONICALNAME" also ticks the OU box. In that case
            ' the cost-centre text box is left unchanged.
            If xDoc.SelectSingleNode("LDAP").ChildNodes(6).InnerText.ToLower.Equals("canonicalname") Then
                chk_OU.Checked = True
            Else
                txt_AtribCC.Text = xDoc.SelectSingleNode("LDAP").ChildNodes(6).InnerText
            End If


        Catch ex As Exception
            MsgBox("Falha ao carregar arquivo de configuração LDAP" & Chr(13) & ex.Message, MsgBoxStyle.Information, "DOC|PJA - LDAP Integração")
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Writes LDAP.xml in place, replacing any earlier file, after the same checks the other
    ''' buttons use.
    ''' </summary>
    Private Sub cmd_Save_Click(sender As Object, e As EventArgs) Handles cmd_Save.Click
        Dim usuario As String = ""

        If txt_Server.Text.Trim.Equals("") Then
            MsgBox("Informe o servidor LDAP!", vbInformation, "DOC|PJA - LDAP Integração")
            txt_Server.Focus()
            Exit Sub
        End If

        If txt_User.Text.Trim.Equals("") Then
            MsgBox("Informe o usuário e senha de conexão!", vbInformation, "DOC|PJA - LDAP Integração")
            txt_User.Focus()
            Exit Sub
        End If

        If txt_Senha.Text.Trim.Equals("") Then
            MsgBox("Informe o usuário e senha de conexão!", vbInformation, "DOC|PJA - LDAP Integração")
            txt_Senha.Focus()
            Exit Sub
        End If

        If txt_Domain.Text.Trim.Equals("") Then
            usuario = txt_User.Text.Trim
        Else
            usuario = txt_Domain.Text.Trim & "\" & txt_User.Text.Trim
        End If

        Dim CCent As String = ""
        If chk_OU.Checked.Equals(True) Then
            CCent = "canonicalName"
        Else
            CCent = txt_AtribCC.Text.Trim
        End If

        ' Only the encrypted form of the password reaches the file. load_config_ldap reverses it
        ' with Decripta.
        Dim senha As String = Seguranca.Encripta(txt_Senha.Text.Trim)

        Try
            'grava XML principal
            Dim xSave As New XmlTextWriter(My.Application.Info.DirectoryPath & "\LDAP.xml", Nothing)
            xSave.WriteStartDocument()
            xSave.Formatting = Formatting.Indented
            xSave.WriteStartElement("LDAP")

            xSave.WriteElementString("SERVER", txt_Server.Text.Trim)
            xSave.WriteElementString("USER", usuario)
            xSave.WriteElementString("PSW", senha)
            ' The selected index is written as its number, which load_config_ldap later assigns
            ' back to SelectedIndex.
            xSave.WriteElementString("SCHEDULE", cmd_Schedule.SelectedIndex)
            xSave.WriteElementString("ATRIBNOME", txt_AtribName.Text.Trim)
            xSave.WriteElementString("ATRIBMAIL", txt_AtribMail.Text.Trim)
            xSave.WriteElementString("ATRIBCC", CCent)

            xSave.WriteEndElement()
            xSave.Close()

            MsgBox("Configuração salva com sucesso!!", vbInformation, "DOC|PJA - LDAP Integração")

        Catch ex As Exception
            MsgBox("Falha ao salvar configurações" & Chr(13) & ex.Message, vbExclamation, "DOC|PJA - LDAP Integração")
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes the button caption and window title from the service state. Any running or stopped
    ''' status leaves the caption "Desativar Serviço", and only an exception, for example when the
    ''' service does not exist, sets "Ativar Serviço".
    ''' </summary>
    Sub Verifica_Servico()
        Try
            Dim srvc As New ServiceController("TorneRoPjaLdapService")

            If Not srvc.Status = ServiceControllerStatus.Running Then
                cmd_Ativar.Text = "Desativar Serviço"
                Me.Text = "DOC|PJA - Active Directory Sync [Service Status: " & srvc.Status.ToString & "]"

            Else
                cmd_Ativar.Text = "Desativar Serviço"
                Me.Text = "DOC|PJA - Active Directory Sync [Service Status: " & srvc.Status.ToString & "]"
            End If

        Catch ex As Exception
            cmd_Ativar.Text = "Ativar Serviço"
            Me.Text = "DOC|PJA - Active Directory Sync [Serviço não instalado]"
        End Try
    End Sub

    ''' <summary>
    ''' The caption decides between install and remove. After the call the caption is read again,
    ''' since the routines update it through Verifica_Servico.
    ''' </summary>
    Private Sub cmd_Ativar_Click(sender As Object, e As EventArgs) Handles cmd_Ativar.Click
        If cmd_Ativar.Text.Equals("Ativar Serviço") Then
            Call Install_Service()
            System.Windows.Forms.Application.DoEvents()

            If cmd_Ativar.Text.Equals("Ativar Serviço") Then
                MsgBox("Não foi possível ativar o serviço." & Chr(13) & "Verifique as permissões necessárias", MsgBoxStyle.Exclamation, "DOC|PJA - LDAP Integração")
            Else
                MsgBox("Serviço ativado com sucesso!", MsgBoxStyle.Information, "DOC|PJA - LDAP Integração")
            End If
        Else
            Call Remove_Service()
            System.Windows.Forms.Application.DoEvents()

            If cmd_Ativar.Text.Equals("Ativar Serviço") Then
                MsgBox("Serviço desativado com sucesso!", MsgBoxStyle.Information, "DOC|PJA - LDAP Integração")
            Else
                MsgBox("Não foi possível desativar o serviço." & Chr(13) & "Verifique as permissões necessárias", MsgBoxStyle.Exclamation, "DOC|PJA - LDAP Integração")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Three external commands run in sequence on one Process object: register the executable with
    ''' InstallUtil32, stop the service, then start it. Each one finishes before StartInfo is
    ''' changed for the next.
    ''' </summary>
    Sub Install_Service()
        Dim started As New Process
        Dim pathInstallUtil = My.Application.Info.DirectoryPath & "\Utils\InstallUtil32.exe"
        Try
            started.StartInfo.UseShellExecute = True
            started.StartInfo.WindowStyle = ProcessWindowStyle.Hidden

            'instala serviço
            started.StartInfo.FileName = pathInstallUtil
            ' The path is wrapped in quotes so a folder name with spaces reaches InstallUtil32 as
            ' one argument.
            started.StartInfo.Arguments = Chr(34) & My.Application.Info.DirectoryPath & "\TorneRoPjaLdapService.exe" & Chr(34)
            started.Start()
            started.WaitForExit()

            'para o serviço
            started.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            ' The net commands run through "cmd.exe /c" so the shell closes when each command ends
            ' and WaitForExit returns.
            started.StartInfo.FileName = "cmd.exe"
            started.StartInfo.Arguments = "/c net stop " & "TorneRoPjaLdapService"
            started.Start()
            started.WaitForExit()

            'inicia serviço
            started.StartInfo.Arguments = "/c net start " & "TorneRoPjaLdapService"
            started.Start()
            started.WaitForExit()

            ' Reads the new state back so that cmd_Ativar_Click can judge success from the
            ' caption.
            Call Verifica_Servico()

        Catch ex As Exception
            MsgBox("Falha na instalação do serviço." & Chr(13) & ex.Message, MsgBoxStyle.Information, "DOC|PJA - LDAP Integração")
            Call Verifica_Servico()
        End Try
    End Sub

    ''' <summary>
    ''' Stops the service and then deletes its registration with "sc delete", waiting for each
    ''' command to finish.
    ''' </summary>
    Sub Remove_Service()
        Try
            'remove serviço
            Dim processo As New Process
            processo.StartInfo.UseShellExecute = True
            processo.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            processo.StartInfo.FileName = "cmd.exe"

            ' DoEvents lets the form repaint between the hidden commands, which block the UI
            ' thread while they run.
            System.Windows.Forms.Application.DoEvents()
            'para servico
            processo.StartInfo.Arguments = "/c net stop " & "TorneRoPjaLdapService"
            processo.Start()
            processo.WaitForExit()

            System.Windows.Forms.Application.DoEvents()
            processo.StartInfo.Arguments = "/c sc delete TorneRoPjaLdapService"
            processo.Start()
            processo.WaitForExit()

            ' If the delete worked, the service lookup now throws and the caption switches to
            ' "Ativar Serviço", which the click handler reports as success.
            Call Verifica_Servico()

        Catch ex As Exception
            MsgBox("Falha na remoção do serviço." & Chr(13) & ex.Message, MsgBoxStyle.Information, "DOC|PJA - LDAP Integração")
            Call Verifica_Servico()
        End Try
    End Sub
End Class

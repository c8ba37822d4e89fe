' Keeps a network share's connection settings (path, user, password, domain) in an XML file next
' to the executable. On load the form fills its text boxes from that file if it exists. The test
' button checks the required fields, tries the connection through DocNet.Sender, and writes the
' file only when the test returns True. The password goes through Secret.Cripto when written and
' when read back. Reading finds each value by its position under the root, so it depends on the
' write order.
Imports System.Windows.Forms
Imports System.Xml
Imports System
Imports System.IO

Public Class CredentialsForm

    Private Sub CredentialsForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CarregaDadosConexao()
    End Sub

    Private Sub GravaArquivoXML()
        Dim c As New Secret.Cripto
        Try
            'Indico o arquivo a ser utilizado 
            Dim textWriter As New XmlTextWriter(My.Application.Info.DirectoryPath & "\DadosConexao.XML", Nothing)
            'inicia o documento XML
            textWriter.WriteStartDocument()
            '// Sets the output 
            textWriter.Formatting = Formatting.Indented
            'grava o elemento raiz
            textWriter.WriteStartElement("DadosLegenda")
            'grava o caminho do diretório
            textWriter.WriteElementString("Legenda", TxtSharePath.Text.Trim())
            'grava o nome de usuário
            textWriter.WriteElementString("Usuario", TxtUser.Text.Trim())
            'grava a senha criptografada
            textWriter.WriteElementString("Senha", c.Encripta(TxtPassword.Text))
            'grava o domínio
            textWriter.WriteElementString("Database", TxtDomain.Text.Trim())
            textWriter.WriteEndElement()
            'grava pro arquivo
            textWriter.Close()
        Catch ex As Exception
            ' The error is only shown to the user, not rethrown, so the test's success message has
            ' already appeared even if saving fails.
            MsgBox("Erro ao gravar arquivo DadosConexao.xml - " & ex.Message, MsgBoxStyle.Critical, "Atenção")
        End Try
    End Sub

    Private Sub CarregaDadosConexao()
        Dim c As New Secret.Cripto
        'Verifica se o arquivo XML existe no diretorio 
        If System.IO.File.Exists(My.Application.Info.DirectoryPath & "\DadosConexao.XML").Equals(True) Then
            Try
                'Cria uma variavel com ponteiro para o arquivo
                Dim xmlDoc As New XmlDocument
                ' With no resolver, Load does not fetch external resources such as referenced
                ' DTDs.
                xmlDoc.XmlResolver = Nothing
                'variaveis auxiliares
                Dim xmlFileName As String = My.Application.Info.DirectoryPath & "\DadosConexao.XML"
                'carrega o arquivo
                xmlDoc.Load(xmlFileName)
                'busca os dados e os coloca nos textbox do formulario
                TxtSharePath.Text = xmlDoc.SelectSingleNode("DadosLegenda").ChildNodes(0).InnerText
                ' Children are taken by index, 0 to 3, in the order GravaArquivoXML writes them:
                ' Legenda, Usuario, Senha, Database. A missing root or fewer children raises an
                ' exception, which the Catch below reports.
                TxtUser.Text = xmlDoc.SelectSingleNode("DadosLegenda").ChildNodes(1).InnerText
                ' Decripta is given the computer name as well as the stored text, while Encripta
                ' was given only the password.
                TxtPassword.Text = c.Decripta(My.Computer.Name, xmlDoc.SelectSingleNode("DadosLegenda").ChildNodes(2).InnerText)
                TxtDomain.Text = xmlDoc.SelectSingleNode("DadosLegenda").ChildNodes(3).InnerText

            Catch ex As Exception
                MsgBox("Erro ao ler arquivo DadosConexao.xml - " & ex.Message, MsgBoxStyle.Critical, "Atenção")
            End Try
        End If

    End Sub

    Private Sub BtnTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnTest.Click
        Dim uncSender As DocNet.Sender
        ' The domain is not checked here, so it may be left empty.
        If TxtSharePath.Text.Trim.Equals(String.Empty) Then : MsgBox("Informe o diretório.", MsgBoxStyle.Information, "Atenção") : TxtSharePath.Focus() : Exit Sub : End If
        If TxtUser.Text.Trim.Equals(String.Empty) Then : MsgBox("Informe um nome de usuário.", MsgBoxStyle.Information, "Atenção") : TxtUser.Focus() : Exit Sub : End If
        ' The check trims, so a password of only spaces is rejected, but the untrimmed password is
        ' what gets tested and saved.
        If TxtPassword.Text.Trim.Equals(String.Empty) Then : MsgBox("Informe a senha.", MsgBoxStyle.Information, "Atenção") : TxtPassword.Focus() : Exit Sub : End If

        uncSender = New DocNet.Sender()
        If uncSender.TesteUncConexao(TxtSharePath.Text.Trim(), TxtUser.Text.Trim(), TxtPassword.Text, TxtDomain.Text.Trim(), True).Equals(True) Then
            MsgBox("Conexão realizada com sucesso.", MsgBoxStyle.Information, "Atenção")
            ' The file is written only after a successful test, so a failed test leaves any
            ' existing file unchanged.
            GravaArquivoXML()
        End If
    End Sub
End Class

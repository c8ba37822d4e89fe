Imports TorneRo.Pja.LDAP.Library

''' <summary>
''' Set Server, User, Senha and the three attribute fields before showing the form, because Load
''' reads them only once. Any return text except the exact success message counts as a failed
''' sign-in, shows that text, and closes the window.
''' </summary>
Public Class FormPreview

#Region "Variaveis Públicas"

    ''' <summary>
    ''' Servidor LDAP
    ''' </summary>
    Public Server As String
    ''' <summary>
    ''' Usuario LDAP
    ''' </summary>
    Public User As String
    ''' <summary>
    ''' Senha LDAP
    ''' </summary>
    Public Senha As String
    ''' <summary>
    ''' Campo nome
    ''' </summary>
    Public AtribNome As String
    ''' <summary>
    ''' Campo e-mail
    ''' </summary>
    Public AtribMail As String
    ''' <summary>
    ''' Campo centro de custo
    ''' </summary>
    Public AtribCC As String

#End Region

#Region "Variaveis Privadas"

    ''' <summary>
    ''' Variavel para LDAP
    ''' </summary>
    Private LDAP As New PjaLdapClass

#End Region

#Region "Evento de Carregamento"

    ''' <summary>
    ''' Evento de carregamento de informações
    ''' </summary>
    Private Sub FormPreview_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Limpando grid
        grid_Ldap_View.Rows.Clear()

        'TESTANDO LDAP
        Dim Retorno As String = LDAP.Autentica(Server, User, Senha)

        'Verificando retorno de conexão
        If Retorno.Equals("Conexao efetuada com sucesso!") Then
            'Configurando grid
            grid_Ldap_View.DataSource = LDAP.GetUsersAD(Server, User, Senha, "samaccountname", AtribNome, AtribMail, AtribCC)
        Else
            'Informando problema
            MsgBox(Retorno, MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "DOC|PJA - LDAP Integração")

            'Fechando Janela
            Me.Close()

            ' No user list is loaded after a failed sign-in.
            Exit Sub
        End If
    End Sub

#End Region

End Class

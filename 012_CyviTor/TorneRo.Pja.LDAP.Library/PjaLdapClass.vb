''' <summary>
''' Reads the users of an LDAP / Active Directory server for the sync. The server is "host" or
''' "host:port"; the user is a bind name as AD takes it ("DOMINIO\usuario" or "usuario") or a DN.
''' </summary>
Public Class PjaLdapClass

    ''' <summary>
    ''' Binds to the server and returns "Conexao efetuada com sucesso!", or the reason it failed.
    ''' </summary>
    Public Function Autentica(ByVal server As String, ByVal user As String, ByVal senha As String) As String
        Try
            Conecta(server, user, senha).Dispose()
            Return "Conexao efetuada com sucesso!"
        Catch ex As Exception
            Return "Falha na conexão com o servidor LDAP!" & Chr(13) & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' One row per user entry that has the login attribute, one column per attribute asked for
    ''' (named as asked; an attribute the entry lacks gives an empty cell).
    ''' </summary>
    Public Function GetUsersAD(ByVal server As String, ByVal user As String, ByVal senha As String, ByVal atribLogin As String, ByVal atribNome As String, ByVal atribMail As String, ByVal atribCC As String) As DataTable
        Dim Atributos As String() = {atribLogin, atribNome, atribMail, atribCC}
        Dim Tabela As New DataTable("USERS")
        For Each Atributo As String In Atributos
            Tabela.Columns.Add(Atributo)
        Next

        Using Raiz As DirectoryEntry = Conecta(server, user, senha)
            Using Busca As New DirectorySearcher(Raiz, "(&(objectClass=person)(" & atribLogin & "=*))")
                For Each Atributo As String In Atributos
                    If Not Atributo = "" Then Busca.PropertiesToLoad.Add(Atributo)
                Next
                For Each Resultado As SearchResult In Busca.FindAll()
                    Dim Linha As DataRow = Tabela.NewRow()
                    For Indice As Integer = 0 To Atributos.Length - 1
                        If Not Atributos(Indice) = "" AndAlso Resultado.Properties.Contains(Atributos(Indice)) Then
                            Linha(Indice) = Resultado.Properties(Atributos(Indice))(0).ToString
                        Else
                            Linha(Indice) = ""
                        End If
                    Next
                    Tabela.Rows.Add(Linha)
                Next
            End Using
        End Using
        Return Tabela
    End Function

    ''' <summary>
    ''' Writes the users of GetUsersAD to App\LDAP\Parceiro_Cliente_USERS.csv (";" separated, a
    ''' header line of the attribute names, then one line per user) and returns a message for the
    ''' user: the count and the file, or the error.
    ''' </summary>
    Public Function Escreve_Arquivo(ByVal parceiro As String, ByVal cliente As String, ByVal server As String, ByVal user As String, ByVal senha As String, ByVal atribLogin As String, ByVal atribNome As String, ByVal atribMail As String, ByVal atribCC As String) As String
        Try
            Dim Tabela As DataTable = GetUsersAD(server, user, senha, atribLogin, atribNome, atribMail, atribCC)
            Dim Pasta As String = My.Application.Info.DirectoryPath & "\LDAP"
            IO.Directory.CreateDirectory(Pasta)
            Dim Arquivo As String = Pasta & "\" & parceiro & "_" & cliente & "_USERS.csv"
            Using Escreve As New IO.StreamWriter(Arquivo, False, System.Text.Encoding.UTF8)
                Escreve.WriteLine(String.Join(";", {atribLogin, atribNome, atribMail, atribCC}))
                For Each Linha As DataRow In Tabela.Rows
                    Escreve.WriteLine(String.Join(";", Array.ConvertAll(Linha.ItemArray, Function(Valor) Valor.ToString.Replace(";", ","))))
                Next
            End Using
            Return "Arquivo de usuários gerado com sucesso!" & Chr(13) & "Usuários: " & Tabela.Rows.Count & Chr(13) & Arquivo
        Catch ex As Exception
            Return "Falha ao gerar arquivo de usuários!" & Chr(13) & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' The naming context of the server, bound with the user. A bind name that is not a DN, which
    ''' AD takes and a plain LDAP server refuses, is retried with the DN of the entry whose
    ''' sAMAccountName is the name's user part (looked up anonymously).
    ''' </summary>
    Private Function Conecta(ByVal server As String, ByVal user As String, ByVal senha As String) As DirectoryEntry
        Dim Base As String = "LDAP://" & server & "/" & NamingContext(server)
        Try
            Return Vincula(Base, user, senha)
        Catch ex As Exception
            If user.Contains("=") Then Throw
            Dim Dn As String = ""
            Try
                Using Anonimo As New DirectoryEntry(Base)
                    Using Busca As New DirectorySearcher(Anonimo, "(sAMAccountName=" & user.Substring(user.IndexOf("\") + 1) & ")")
                        Dim Resultado As SearchResult = Busca.FindOne()
                        If Resultado IsNot Nothing Then Dn = Resultado.Path.Substring(Base.LastIndexOf("/") + 1)
                    End Using
                End Using
            Catch
            End Try
            If Dn = "" Then Throw
            Return Vincula(Base, Dn, senha)
        End Try
    End Function

    Private Function Vincula(ByVal path As String, ByVal user As String, ByVal senha As String) As DirectoryEntry
        Dim Entrada As New DirectoryEntry(path, user, senha)
        Try
            ' Reading the entry makes the bind happen.
            Using Busca As New DirectorySearcher(Entrada, "(objectClass=*)")
                Busca.SearchScope = SearchScope.Base
                Busca.FindOne()
            End Using
            Return Entrada
        Catch
            Entrada.Dispose()
            Throw
        End Try
    End Function

    Private Function NamingContext(ByVal server As String) As String
        Using Raiz As New DirectoryEntry("LDAP://" & server)
            Using Busca As New DirectorySearcher(Raiz, "(objectClass=*)", {"namingContexts"}, SearchScope.Base)
                Return Busca.FindOne().Properties("namingContexts")(0).ToString
            End Using
        End Using
    End Function

End Class

Imports SMBLibrary
Imports SMBLibrary.Client

Namespace DocNet

    ''' <summary>
    ''' Sends documents to a shared folder. CredentialsForm uses it to test a share before it saves
    ''' the connection data: TesteUncConexao logs in to \\server\share over SMB (SMBLibrary) with the
    ''' given domain, user and password.
    ''' </summary>
    Public Class Sender

        ''' <summary>
        ''' True when the server of the UNC path accepts the login and opens its share. When
        ''' reportFailure is True, a failure is shown to the user with its reason.
        ''' </summary>
        Public Function TesteUncConexao(ByVal unc As String, ByVal user As String, ByVal password As String, ByVal domain As String, ByVal reportFailure As Boolean) As Boolean
            Dim parts() As String = unc.TrimStart("\"c).Split("\"c)
            Dim failure As String = String.Empty

            If parts.Length < 2 OrElse parts(0) = String.Empty OrElse parts(1) = String.Empty Then
                failure = "Invalid path: " & unc
            Else
                Dim client As New SMB2Client()
                If client.Connect(parts(0), SMBTransportType.DirectTCPTransport) Then
                    Dim status As NTStatus = client.Login(domain, user, password)
                    If status = NTStatus.STATUS_SUCCESS Then
                        Dim share As ISMBFileStore = client.TreeConnect(parts(1), status)
                        If status = NTStatus.STATUS_SUCCESS Then
                            share.Disconnect()
                        Else
                            failure = "\\" & parts(0) & "\" & parts(1) & ": " & status.ToString()
                        End If
                        client.Logoff()
                    Else
                        failure = user & ": " & status.ToString()
                    End If
                    client.Disconnect()
                Else
                    failure = "No connection to " & parts(0)
                End If
            End If

            If failure <> String.Empty AndAlso reportFailure Then
                MsgBox(failure, MsgBoxStyle.Exclamation, "DocNet")
            End If
            Return failure = String.Empty
        End Function

    End Class

End Namespace

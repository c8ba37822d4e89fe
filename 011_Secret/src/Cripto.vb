Imports System.Security.Cryptography
Imports System.Text
Imports System.IO
Public Class Cripto
    Dim sal() As Byte = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}
    Dim textoCifrado() As Byte
    Public outputCrypt As String
    Dim Abacadabra As String = "CHANGE_ME_PASSPHRASE"
    Public Function Encripta(ByVal Input As String) As String
        Dim output As String = ""
        Try
            ' Key and IV are the first and next 16 bytes of one derived stream, so Decripta must
            ' take them in the same order to get the same pair.
            Dim pdb As New Rfc2898DeriveBytes(Abacadabra, sal)
            Dim alg As RijndaelManaged = New RijndaelManaged()
            alg.Key = pdb.GetBytes(16)
            alg.IV = pdb.GetBytes(16)
            ' Text becomes UTF-16 bytes; Decripta decodes with the same encoding, so the round
            ' trip returns the original string.
            Dim textoSimples() As Byte = New UnicodeEncoding().GetBytes(Input)
            Using fin As MemoryStream = New MemoryStream(textoSimples)
                Using fout As MemoryStream = New MemoryStream()
                    ' In Read mode the encryptor transforms bytes as moveBytes pulls them, adding
                    ' the final padding when the source runs out.
                    Using stream As CryptoStream = New CryptoStream(fin, alg.CreateEncryptor(), CryptoStreamMode.Read)
                        moveBytes(stream, fout)
                        ' textoCifrado is a shared field that each Encripta or Decripta call
                        ' overwrites.
                        textoCifrado = fout.ToArray()
                    End Using
                End Using
            End Using
            ' With default padding even empty input yields one 16-byte block, which is 24 Base64
            ' characters.
            output = Convert.ToBase64String(textoCifrado)
        Catch ex As Exception
        End Try
        ' Any exception is swallowed, so failure returns an empty string.
        Return output
    End Function
    Public Function Decripta(ByVal Key As String, ByVal Input As String) As String
        Dim output As String = ""
        Try
            ' Decryption only happens when Key equals this machine's name; otherwise the result is
            ' an empty string.
            If Key.Equals(My.Computer.Name) Then
                Dim pdb As New Rfc2898DeriveBytes(Abacadabra, sal)
                Dim alg As RijndaelManaged = New RijndaelManaged()
                alg.Key = pdb.GetBytes(16)
                alg.IV = pdb.GetBytes(16)
                ' Malformed Base64 throws here and also ends in an empty result.
                textoCifrado = Convert.FromBase64String(Input)
                Using fin As MemoryStream = New MemoryStream(textoCifrado)
                    Using fout As MemoryStream = New MemoryStream()
                        Using stream As CryptoStream = New CryptoStream(fin, alg.CreateDecryptor(), CryptoStreamMode.Read)
                            moveBytes(stream, fout)
                            Dim textoDecifrado() As Byte = fout.ToArray()
                            output = New UnicodeEncoding().GetString(textoDecifrado)
                        End Using
                    End Using
                End Using
            End If
        Catch ex As Exception
        End Try
        Return output
    End Function
    Public Sub moveBytes(fonte As Stream, destino As Stream)
        ' VB sizes this array to 2049 elements, and each Read asks for at most 2048 bytes.
        Dim buffer(2048) As Byte
        Dim len As Integer = fonte.Read(buffer, 0, buffer.Length - 1)
        ' Read returns zero only at end of stream, which ends the copy.
        Do While (len <> 0)
            destino.Write(buffer, 0, len)
            len = fonte.Read(buffer, 0, buffer.Length - 1)
        Loop
    End Sub
End Class

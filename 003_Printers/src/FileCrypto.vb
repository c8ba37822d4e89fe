' Encrypts and decrypts whole files with DES through CryptoStream, using a text key whose ASCII
' bytes serve as both key and IV. RunEncryptionRoundTrip makes a key, encrypts source.txt to
' encrypted.txt, decrypts that to decrypted.txt, then zeroes the key string's memory. Decryption
' needs the same key text, since nothing about the key is stored in the output.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Text

Public Module FileCrypto
    ''' <summary>
    ''' Binds to the Win32 RtlZeroMemory routine, which fills Length bytes at Destination with
    ''' zeros.
    ''' </summary>
    <DllImport("kernel32.dll", EntryPoint:="RtlZeroMemory")> _
    Public Sub ZeroMemory(ByVal Destination As IntPtr, ByVal Length As Integer)
    End Sub

    Public Function GenerateDesKey() As String
        Dim desCrypto As DESCryptoServiceProvider = CType(DES.Create(), DESCryptoServiceProvider)
        Return Encoding.ASCII.GetString(desCrypto.Key)
    End Function

    Public Sub EncryptFile(ByVal inputFile As String, ByVal outputFile As String, ByVal keyText As String)
        Dim inputBytes As Byte()
        Dim inputStream As New FileStream(inputFile, FileMode.Open, FileAccess.Read)
        Dim desProvider As DESCryptoServiceProvider
        Dim encryptedStream As New FileStream(outputFile, FileMode.Create, FileAccess.Write)
        desProvider = New DESCryptoServiceProvider()
        ' DES needs an 8-byte key and IV, so keyText must be 8 ASCII characters; other lengths
        ' make the setters throw.
        desProvider.Key = Encoding.ASCII.GetBytes(keyText)
        desProvider.IV = Encoding.ASCII.GetBytes(keyText)
        Dim cryptoOut As CryptoStream
        Dim encryptor As ICryptoTransform = desProvider.CreateEncryptor()
        cryptoOut = New CryptoStream(encryptedStream, encryptor, CryptoStreamMode.Write)
        ReDim inputBytes(CInt(inputStream.Length - 1))
        inputStream.Read(inputBytes, 0, inputBytes.Length)
        cryptoOut.Write(inputBytes, 0, inputBytes.Length)
        ' Closing the CryptoStream writes the final padded block before the file stream is closed.
        cryptoOut.Close()
        encryptedStream.Close()
        inputStream.Close()
    End Sub

    Public Sub DecryptFile(ByVal inputFile As String, ByVal outputFile As String, ByVal keyText As String)
        Dim desProvider As New DESCryptoServiceProvider()
        desProvider.Key = Encoding.ASCII.GetBytes(keyText)
        desProvider.IV = Encoding.ASCII.GetBytes(keyText)
        Dim decryptedWriter As StreamWriter
        Dim encryptedStream As New FileStream(inputFile, FileMode.Open, FileAccess.Read)
        Dim decryptor As ICryptoTransform = desProvider.CreateDecryptor()
        Dim cryptoIn As New CryptoStream(encryptedStream, decryptor, CryptoStreamMode.Read)
        decryptedWriter = New StreamWriter(outputFile)
        decryptedWriter.Write(New StreamReader(cryptoIn).ReadToEnd())
        decryptedWriter.Flush()
        decryptedWriter.Close()
        encryptedStream.Close()
    End Sub

    Public Sub RunEncryptionRoundTrip()
        Dim keyText As String = GenerateDesKey()
        ' Pinning stops the garbage collector from moving the string, so the address taken below
        ' still points at its characters.
        Dim keyHandle As GCHandle = GCHandle.Alloc(keyText, GCHandleType.Pinned)
        EncryptFile("source.txt", "encrypted.txt", keyText)
        DecryptFile("encrypted.txt", "decrypted.txt", keyText)
        ' Strings hold UTF-16 characters, so Length * 2 is the byte count; an 8-character key
        ' clears 16 bytes.
        ZeroMemory(keyHandle.AddrOfPinnedObject(), keyText.Length * 2)
        keyHandle.Free()
    End Sub
End Module

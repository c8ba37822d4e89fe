' Stand-in for the SnmpSharpNet library: SNMPv3 messages with the user-based security model
' (RFC 3414 keys and HMAC-96 digests, RFC 3414 DES and RFC 3826 AES privacy; AES-192/256 keys are
' extended by appending the hash of the localized key).
Imports System.Security.Cryptography

''' <summary>The parts of an SNMPv3 message that the target reads back.</summary>
Friend Class V3Message
    Friend MessageId As Integer
    Friend Flags As Byte
    Friend EngineId As Byte()
    Friend EngineBoots As Integer
    Friend EngineTime As Integer
    Friend AuthOffset As Integer
    Friend AuthLength As Integer
    Friend PrivParameters As Byte()
    ''' <summary>The encrypted scoped PDU, or Nothing when ScopedPdu holds it in plain text.</summary>
    Friend Encrypted As Byte()
    Friend ScopedPdu As BerReader

    ''' <summary>Reads a message; returns Nothing when it is not SNMPv3.</summary>
    Friend Shared Function Parse(ByVal data As Byte(), ByVal length As Integer) As V3Message
        Dim reader As BerReader = New BerReader(data, 0, length).ReadNested(TagSequence)
        If reader.ReadInteger() <> SnmpVersion.Ver3 Then Return Nothing
        Dim message As New V3Message()
        Dim header As BerReader = reader.ReadNested(TagSequence)
        message.MessageId = CInt(header.ReadInteger())
        header.ReadInteger()
        Dim flags As Byte() = header.ReadBytes(TagOctetString)
        If flags.Length <> 1 Then Throw Malformed()
        message.Flags = flags(0)
        Dim security As BerReader = reader.ReadNested(TagOctetString).ReadNested(TagSequence)
        message.EngineId = security.ReadBytes(TagOctetString)
        message.EngineBoots = CInt(security.ReadInteger())
        message.EngineTime = CInt(security.ReadInteger())
        security.ReadBytes(TagOctetString)
        Dim tag As Byte
        message.AuthOffset = security.ReadHeader(tag, message.AuthLength)
        message.PrivParameters = security.ReadBytes(TagOctetString)
        If (message.Flags And FlagPriv) <> 0 Then
            message.Encrypted = reader.ReadBytes(TagOctetString)
        Else
            message.ScopedPdu = reader
        End If
        Return message
    End Function
End Class

Friend Module Usm
    Friend Const FlagAuth As Byte = 1
    Friend Const FlagPriv As Byte = 2
    Friend Const FlagReportable As Byte = 4
    Private _salt As Long = New Random().Next()

    Friend Function BuildMessage(ByVal messageId As Integer, ByVal flags As Byte, ByVal engineId As Byte(), ByVal boots As Integer, ByVal time As Integer,
                                 ByVal userName As String, ByVal authLength As Integer, ByVal privParameters As Byte(), ByVal data As Byte()) As Byte()
        Dim header As Byte() = Constructed(TagSequence, EncodeInteger(messageId), EncodeInteger(65507), Tlv(TagOctetString, New Byte() {flags}), EncodeInteger(3))
        Dim security As Byte() = Constructed(TagSequence, Tlv(TagOctetString, engineId), EncodeInteger(boots), EncodeInteger(time),
                                             Tlv(TagOctetString, Text.Encoding.UTF8.GetBytes(userName)), Tlv(TagOctetString, New Byte(authLength - 1) {}), Tlv(TagOctetString, privParameters))
        Return Constructed(TagSequence, EncodeInteger(SnmpVersion.Ver3), header, Tlv(TagOctetString, security), data)
    End Function

    Private Function NewHash(ByVal digest As AuthenticationDigests) As HashAlgorithm
        If digest = AuthenticationDigests.MD5 Then Return MD5.Create()
        Return SHA1.Create()
    End Function

    ''' <summary>The key localized to the agent's engine from a password (RFC 3414 A.2).</summary>
    Friend Function LocalizedKey(ByVal password As String, ByVal digest As AuthenticationDigests, ByVal engineId As Byte()) As Byte()
        If String.IsNullOrEmpty(password) Then Throw New SnmpException("SNMPv3 password is empty")
        Dim secret As Byte() = Text.Encoding.UTF8.GetBytes(password)
        Dim stretched(1048575) As Byte
        For i As Integer = 0 To stretched.Length - 1
            stretched(i) = secret(i Mod secret.Length)
        Next
        Using hash As HashAlgorithm = NewHash(digest)
            Dim key As Byte() = hash.ComputeHash(stretched)
            Dim localized(key.Length * 2 + engineId.Length - 1) As Byte
            key.CopyTo(localized, 0)
            engineId.CopyTo(localized, key.Length)
            key.CopyTo(localized, key.Length + engineId.Length)
            Return hash.ComputeHash(localized)
        End Using
    End Function

    ''' <summary>HMAC-MD5-96 or HMAC-SHA-96 of the message, whose digest field is zero.</summary>
    Friend Function Digest(ByVal key As Byte(), ByVal kind As AuthenticationDigests, ByVal data As Byte(), ByVal length As Integer) As Byte()
        Using hmac As HMAC = If(kind = AuthenticationDigests.MD5, CType(New HMACMD5(key), HMAC), New HMACSHA1(key))
            Dim full As Byte() = hmac.ComputeHash(data, 0, length)
            Dim result(11) As Byte
            Array.Copy(full, result, 12)
            Return result
        End Using
    End Function

    Private Function NextSalt() As Long
        Return Threading.Interlocked.Increment(_salt)
    End Function

    Private Function BigEndian(ByVal value As Long, ByVal size As Integer) As Byte()
        Dim bytes(size - 1) As Byte
        For i As Integer = size - 1 To 0 Step -1
            bytes(i) = CByte(value And &HFF)
            value >>= 8
        Next
        Return bytes
    End Function

    Private Function PrivacyKey(ByVal parameters As SecureAgentParameters, ByVal engineId As Byte()) As Byte()
        Dim key As Byte() = LocalizedKey(parameters.PrivPassword, parameters.Digest, engineId)
        Dim size As Integer
        Select Case parameters.Privacy
            Case PrivacyProtocols.DES, PrivacyProtocols.AES128
                size = 16
            Case PrivacyProtocols.AES192
                size = 24
            Case PrivacyProtocols.AES256
                size = 32
            Case Else
                Throw New SnmpException("Privacy protocol " & parameters.Privacy.ToString() & " is not supported")
        End Select
        Using hash As HashAlgorithm = NewHash(parameters.Digest)
            While key.Length < size
                Dim longer(key.Length * 2 - 1) As Byte
                key.CopyTo(longer, 0)
                hash.ComputeHash(key).CopyTo(longer, key.Length)
                key = longer
            End While
        End Using
        Dim result(size - 1) As Byte
        Array.Copy(key, result, size)
        Return result
    End Function

    ''' <summary>Encrypts a scoped PDU; gives the privacy parameters (the salt) to send with it.</summary>
    Friend Function Encrypt(ByVal parameters As SecureAgentParameters, ByVal engineId As Byte(), ByVal boots As Integer, ByVal time As Integer,
                            ByVal plain As Byte(), ByRef privParameters As Byte()) As Byte()
        Dim key As Byte() = PrivacyKey(parameters, engineId)
        If parameters.Privacy = PrivacyProtocols.DES Then
            privParameters = BigEndian((CLng(boots) << 32) Or (NextSalt() And &HFFFFFFFFL), 8)
            Dim padded(((plain.Length + 7) \ 8) * 8 - 1) As Byte
            plain.CopyTo(padded, 0)
            Return DesCbc(key, privParameters, padded, True)
        End If
        privParameters = BigEndian(NextSalt(), 8)
        Return AesCfb(key, AesIv(boots, time, privParameters), plain, True)
    End Function

    Friend Function Decrypt(ByVal parameters As SecureAgentParameters, ByVal engineId As Byte(), ByVal boots As Integer, ByVal time As Integer,
                            ByVal cipher As Byte(), ByVal privParameters As Byte()) As Byte()
        Dim key As Byte() = PrivacyKey(parameters, engineId)
        If privParameters.Length <> 8 Then Throw Malformed()
        If parameters.Privacy = PrivacyProtocols.DES Then
            If cipher.Length Mod 8 <> 0 Then Throw Malformed()
            Return DesCbc(key, privParameters, cipher, False)
        End If
        Return AesCfb(key, AesIv(boots, time, privParameters), cipher, False)
    End Function

    Private Function AesIv(ByVal boots As Integer, ByVal time As Integer, ByVal salt As Byte()) As Byte()
        Dim iv(15) As Byte
        BigEndian(boots, 4).CopyTo(iv, 0)
        BigEndian(time, 4).CopyTo(iv, 4)
        salt.CopyTo(iv, 8)
        Return iv
    End Function

    ''' <summary>DES-CBC with the first 8 key bytes; the IV is the last 8 key bytes XOR the salt.</summary>
    Private Function DesCbc(ByVal key As Byte(), ByVal salt As Byte(), ByVal data As Byte(), ByVal encrypt As Boolean) As Byte()
        Dim desKey(7) As Byte
        Dim iv(7) As Byte
        Array.Copy(key, desKey, 8)
        For i As Integer = 0 To 7
            iv(i) = key(8 + i) Xor salt(i)
        Next
        Using des As New DESCryptoServiceProvider()
            des.Mode = CipherMode.CBC
            des.Padding = PaddingMode.None
            Using transform As ICryptoTransform = If(encrypt, des.CreateEncryptor(desKey, iv), des.CreateDecryptor(desKey, iv))
                Return transform.TransformFinalBlock(data, 0, data.Length)
            End Using
        End Using
    End Function

    ''' <summary>AES in 128-bit cipher feedback mode, built on the block cipher.</summary>
    Private Function AesCfb(ByVal key As Byte(), ByVal iv As Byte(), ByVal data As Byte(), ByVal encrypt As Boolean) As Byte()
        Dim result(data.Length - 1) As Byte
        Dim feedback As Byte() = CType(iv.Clone(), Byte())
        Dim stream(15) As Byte
        Using aes As Aes = Aes.Create()
            aes.Mode = CipherMode.ECB
            aes.Padding = PaddingMode.None
            aes.Key = key
            Using block As ICryptoTransform = aes.CreateEncryptor()
                For offset As Integer = 0 To data.Length - 1 Step 16
                    block.TransformBlock(feedback, 0, 16, stream, 0)
                    Dim count As Integer = Math.Min(16, data.Length - offset)
                    For i As Integer = 0 To count - 1
                        result(offset + i) = data(offset + i) Xor stream(i)
                    Next
                    If count = 16 Then Array.Copy(If(encrypt, result, data), offset, feedback, 0, 16)
                Next
            End Using
        End Using
        Return result
    End Function
End Module

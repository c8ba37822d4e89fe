' Stand-in for the SnmpSharpNet library: an SNMP agent reached over UDP, with timeout and retries.
Imports System.Net
Imports System.Net.Sockets

Public Class UdpTarget
    Implements IDisposable
    Private ReadOnly _endPoint As IPEndPoint
    Private ReadOnly _timeout As Integer
    Private ReadOnly _retries As Integer
    Private _socket As Socket
    Private Shared ReadOnly _random As New Random()

    Public Sub New(ByVal peer As System.Net.IPAddress, ByVal port As Integer, ByVal timeout As Integer, ByVal retries As Integer)
        _endPoint = New IPEndPoint(peer, port)
        _timeout = timeout
        _retries = retries
    End Sub

    ''' <summary>Sends the PDU and returns the agent's reply; a reply with an error status is returned, not thrown.</summary>
    Public Function Request(ByVal pdu As Pdu, ByVal agentParameters As IAgentParameters) As SnmpPacket
        Dim secure As SecureAgentParameters = TryCast(agentParameters, SecureAgentParameters)
        If secure IsNot Nothing Then Return RequestV3(pdu, secure)
        Dim parameters As AgentParameters = DirectCast(agentParameters, AgentParameters)
        If parameters.Version = SnmpVersion.Ver3 Then Throw New SnmpException("SNMP version 3 needs SecureAgentParameters")
        pdu.RequestId = NextId()
        Dim message As Byte() = Constructed(TagSequence, EncodeInteger(parameters.Version), parameters.Community.Encode(), pdu.Encode())
        Dim result As SnmpPacket = If(parameters.Version = SnmpVersion.Ver1, CType(New SnmpV1Packet(), SnmpPacket), New SnmpV2Packet())
        Exchange(message,
            Function(data As Byte(), length As Integer) As Boolean
                Dim reader As BerReader = New BerReader(data, 0, length).ReadNested(TagSequence)
                If reader.ReadInteger() <> parameters.Version Then Return False
                reader.ReadBytes(TagOctetString)
                Dim reply As New Pdu(PduType.Get)
                reply.Decode(reader)
                If reply.PduTag <> TagResponse OrElse reply.RequestId <> pdu.RequestId Then Return False
                result._pdu = reply
                Return True
            End Function)
        Return result
    End Function

    Private Function RequestV3(ByVal pdu As Pdu, ByVal parameters As SecureAgentParameters) As SnmpPacket
        Dim engineId As Byte() = parameters.EngineId
        If engineId.Length = 0 Then Throw New SnmpException("SNMPv3 agent engine is not discovered")
        Try
            Dim auth As Boolean = parameters.Digest <> AuthenticationDigests.None
            Dim priv As Boolean = auth AndAlso parameters.Privacy <> PrivacyProtocols.None
            Dim flags As Byte = FlagReportable Or If(auth, FlagAuth, CByte(0)) Or If(priv, FlagPriv, CByte(0))
            Dim authKey As Byte() = If(auth, LocalizedKey(parameters.AuthPassword, parameters.Digest, engineId), Nothing)
            Dim boots As Integer = parameters.EngineBoots
            Dim time As Integer = parameters.EngineTime + CInt((DateTime.UtcNow - parameters.DiscoveredAt).TotalSeconds)
            pdu.RequestId = NextId()
            Dim scoped As Byte() = Constructed(TagSequence, Tlv(TagOctetString, engineId), Tlv(TagOctetString, New Byte() {}), pdu.Encode())
            Dim privParameters As Byte() = New Byte() {}
            Dim data As Byte() = If(priv, Tlv(TagOctetString, Encrypt(parameters, engineId, boots, time, scoped, privParameters)), scoped)
            Dim messageId As Integer = NextId()
            Dim message As Byte() = BuildMessage(messageId, flags, engineId, boots, time, parameters.UserName, If(auth, 12, 0), privParameters, data)
            If auth Then Digest(authKey, parameters.Digest, message, message.Length).CopyTo(message, V3Message.Parse(message, message.Length).AuthOffset)
            Dim result As New SnmpV3Packet()
            Exchange(message,
                Function(reply As Byte(), length As Integer) As Boolean
                    Dim received As V3Message = V3Message.Parse(reply, length)
                    If received Is Nothing OrElse received.MessageId <> messageId Then Return False
                    If (received.Flags And FlagAuth) <> 0 Then
                        If Not auth OrElse received.AuthLength <> 12 Then Return False
                        Dim unsigned(length - 1) As Byte
                        Array.Copy(reply, unsigned, length)
                        Array.Clear(unsigned, received.AuthOffset, 12)
                        Dim expected As Byte() = Digest(authKey, parameters.Digest, unsigned, length)
                        For i As Integer = 0 To 11
                            If expected(i) <> reply(received.AuthOffset + i) Then Return False
                        Next
                    End If
                    Dim scopedReader As BerReader = received.ScopedPdu
                    If received.Encrypted IsNot Nothing Then
                        If Not priv Then Return False
                        Dim plain As Byte() = Decrypt(parameters, engineId, received.EngineBoots, received.EngineTime, received.Encrypted, received.PrivParameters)
                        scopedReader = New BerReader(plain, 0, plain.Length)
                    End If
                    Dim body As BerReader = scopedReader.ReadNested(TagSequence)
                    body.ReadBytes(TagOctetString)
                    body.ReadBytes(TagOctetString)
                    Dim replyPdu As New ScopedPdu()
                    replyPdu.Decode(body)
                    If replyPdu.PduTag = TagResponse AndAlso replyPdu.RequestId <> pdu.RequestId Then Return False
                    result._pdu = replyPdu
                    Return True
                End Function)
            Return result
        Catch ex As System.Security.Cryptography.CryptographicException
            Throw New SnmpException("SNMPv3 privacy failed: " & ex.Message)
        End Try
    End Function

    ''' <summary>Asks the agent for its engine id, boots and time (SNMPv3); False when it does not tell them.</summary>
    Public Function Discovery(ByVal parameters As SecureAgentParameters) As Boolean
        Dim probe As New Pdu(PduType.Get)
        probe.RequestId = NextId()
        Dim messageId As Integer = NextId()
        Dim scoped As Byte() = Constructed(TagSequence, Tlv(TagOctetString, New Byte() {}), Tlv(TagOctetString, New Byte() {}), probe.Encode())
        Dim message As Byte() = BuildMessage(messageId, FlagReportable, New Byte() {}, 0, 0, "", 0, New Byte() {}, scoped)
        Try
            Exchange(message,
                Function(reply As Byte(), length As Integer) As Boolean
                    Dim received As V3Message = V3Message.Parse(reply, length)
                    If received Is Nothing OrElse received.MessageId <> messageId OrElse received.EngineId.Length = 0 Then Return False
                    parameters.EngineId = received.EngineId
                    parameters.EngineBoots = received.EngineBoots
                    parameters.EngineTime = received.EngineTime
                    parameters.DiscoveredAt = DateTime.UtcNow
                    Return True
                End Function)
            Return True
        Catch ex As SnmpException
            Return False
        End Try
    End Function

    Public Sub Close()
        If _socket IsNot Nothing Then
            _socket.Close()
            _socket = Nothing
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Close()
    End Sub

    Private Shared Function NextId() As Integer
        SyncLock _random
            Return _random.Next(1, Integer.MaxValue)
        End SyncLock
    End Function

    ''' <summary>
    ''' Sends the message up to retries + 1 times and waits timeout ms each time for a datagram from the
    ''' peer that accept takes as the reply. Datagrams from other addresses, or that accept refuses,
    ''' are ignored.
    ''' </summary>
    Private Sub Exchange(ByVal message As Byte(), ByVal accept As Func(Of Byte(), Integer, Boolean))
        Try
            If _socket Is Nothing Then
                _socket = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
                _socket.Bind(New IPEndPoint(System.Net.IPAddress.Any, 0))
            End If
            Dim buffer(65535) As Byte
            For attempt As Integer = 0 To _retries
                _socket.SendTo(message, _endPoint)
                Dim deadline As DateTime = DateTime.UtcNow.AddMilliseconds(_timeout)
                Do
                    Dim remaining As Integer = CInt((deadline - DateTime.UtcNow).TotalMilliseconds)
                    If remaining <= 0 OrElse Not _socket.Poll(remaining * 1000, SelectMode.SelectRead) Then Exit Do
                    Dim sender As EndPoint = New IPEndPoint(System.Net.IPAddress.Any, 0)
                    Dim length As Integer = _socket.ReceiveFrom(buffer, sender)
                    Dim from As IPEndPoint = DirectCast(sender, IPEndPoint)
                    If from.Address.Equals(_endPoint.Address) AndAlso from.Port = _endPoint.Port AndAlso accept(buffer, length) Then Return
                Loop
            Next
        Catch ex As SocketException
            Close()
            Throw New SnmpException("Socket error: " & ex.Message)
        End Try
        Throw New SnmpException("Request has reached maximum retries.")
    End Sub
End Class

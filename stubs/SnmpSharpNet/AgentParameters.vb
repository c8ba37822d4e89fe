' Stand-in for the SnmpSharpNet library: what a request is sent with (community and version, or a v3 user).

''' <summary>The parameters that UdpTarget.Request accepts.</summary>
Public Interface IAgentParameters
End Interface

''' <summary>SNMP v1/v2c parameters: the community and the version.</summary>
Public Class AgentParameters
    Implements IAgentParameters

    Friend ReadOnly Community As OctetString

    Public Sub New(ByVal community As OctetString)
        Me.Community = community
    End Sub

    Public Property Version As SnmpVersion = SnmpVersion.Ver1
End Class

''' <summary>SNMPv3 (USM) parameters: the user, its security level and keys, and the agent's engine.</summary>
Public Class SecureAgentParameters
    Implements IAgentParameters

    Friend UserName As String = ""
    Friend Digest As AuthenticationDigests = AuthenticationDigests.None
    Friend AuthPassword As String = ""
    Friend Privacy As PrivacyProtocols = PrivacyProtocols.None
    Friend PrivPassword As String = ""
    ' The agent's engine, as Discovery found it.
    Friend EngineId As Byte() = New Byte() {}
    Friend EngineBoots As Integer
    Friend EngineTime As Integer
    Friend DiscoveredAt As DateTime

    Public Sub New()
    End Sub

    Public Sub noAuthNoPriv(ByVal userName As String)
        authPriv(userName, AuthenticationDigests.None, "", PrivacyProtocols.None, "")
    End Sub

    Public Sub authNoPriv(ByVal userName As String, ByVal digest As AuthenticationDigests, ByVal authPassword As String)
        authPriv(userName, digest, authPassword, PrivacyProtocols.None, "")
    End Sub

    Public Sub authPriv(ByVal userName As String, ByVal digest As AuthenticationDigests, ByVal authPassword As String, ByVal privacy As PrivacyProtocols, ByVal privPassword As String)
        Me.UserName = userName
        Me.Digest = digest
        Me.AuthPassword = authPassword
        Me.Privacy = privacy
        Me.PrivPassword = privPassword
    End Sub
End Class

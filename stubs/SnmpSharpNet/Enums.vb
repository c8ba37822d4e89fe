' Stand-in for the SnmpSharpNet library: the enumerations its callers name.

''' <summary>SNMP protocol version; the values are the version numbers sent on the wire.</summary>
Public Enum SnmpVersion
    Ver1 = 0
    Ver2 = 1
    Ver3 = 3
End Enum

''' <summary>PDU kinds; the values are the BER tags of the PDUs.</summary>
Public Enum PduType
    [Get] = &HA0
    GetNext = &HA1
    Report = &HA8
End Enum

Public Enum AuthenticationDigests
    None
    MD5
    SHA1
End Enum

Public Enum PrivacyProtocols
    None
    DES
    TripleDES
    AES128
    AES192
    AES256
End Enum

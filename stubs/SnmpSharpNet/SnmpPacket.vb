' Stand-in for the SnmpSharpNet library: the packets that UdpTarget.Request returns.

Public MustInherit Class SnmpPacket
    Friend _pdu As Pdu

    Friend Sub New(ByVal pdu As Pdu)
        _pdu = pdu
    End Sub

    Public ReadOnly Property Pdu As Pdu
        Get
            Return _pdu
        End Get
    End Property

    ''' <summary>The variable bindings of the packet's PDU.</summary>
    Public ReadOnly Property VbList As VbCollection
        Get
            Return _pdu.VbList
        End Get
    End Property
End Class

Public Class SnmpV1Packet
    Inherits SnmpPacket

    Public Sub New()
        MyBase.New(New Pdu(PduType.Get))
    End Sub
End Class

Public Class SnmpV2Packet
    Inherits SnmpPacket

    Public Sub New()
        MyBase.New(New Pdu(PduType.Get))
    End Sub
End Class

Public Class SnmpV3Packet
    Inherits SnmpPacket

    Public Sub New()
        MyBase.New(New ScopedPdu())
    End Sub

    Public ReadOnly Property ScopedPdu As ScopedPdu
        Get
            Return DirectCast(_pdu, ScopedPdu)
        End Get
    End Property
End Class

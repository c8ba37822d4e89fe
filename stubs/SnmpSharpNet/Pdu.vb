' Stand-in for the SnmpSharpNet library: PDUs and their variable bindings.
Imports System.Collections.Generic

''' <summary>One variable binding: an OID and its value.</summary>
Public Class Vb
    Private ReadOnly _oid As Oid
    Private ReadOnly _value As AsnType

    Friend Sub New(ByVal oid As Oid, ByVal value As AsnType)
        _oid = oid
        _value = value
    End Sub

    Public ReadOnly Property Oid As Oid
        Get
            Return _oid
        End Get
    End Property

    Public ReadOnly Property Value As AsnType
        Get
            Return _value
        End Get
    End Property

    ''' <summary>The value's text.</summary>
    Public Overrides Function ToString() As String
        Return _value.ToString()
    End Function
End Class

''' <summary>The variable bindings of a PDU, in request order.</summary>
Public Class VbCollection
    Private ReadOnly _items As New List(Of Vb)

    ''' <summary>Adds an OID with a Null value, as a request carries it.</summary>
    Public Sub Add(ByVal oid As String)
        _items.Add(New Vb(Global.SnmpSharpNet.Oid.Parse(oid), New AsnType(TagNull, New Byte() {})))
    End Sub

    Friend Sub Add(ByVal item As Vb)
        _items.Add(item)
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As Vb
        Get
            Return _items(index)
        End Get
    End Property

    Public Sub Clear()
        _items.Clear()
    End Sub

    Friend Function Encode() As Byte()
        Dim bindings As New List(Of Byte())
        For Each binding As Vb In _items
            bindings.Add(Constructed(TagSequence, binding.Oid.Encode(), binding.Value.Encode()))
        Next
        Return Constructed(TagSequence, bindings.ToArray())
    End Function
End Class

Public Class Pdu
    Friend PduTag As Byte
    Friend RequestId As Integer
    Private _errorStatus As Integer
    Private _errorIndex As Integer
    Private ReadOnly _vbList As New VbCollection()

    Public Sub New(ByVal type As PduType)
        PduTag = CByte(type)
    End Sub

    Public ReadOnly Property VbList As VbCollection
        Get
            Return _vbList
        End Get
    End Property

    ''' <summary>The error status of a reply (0 = noError, 2 = noSuchName, 5 = genErr, ...).</summary>
    Public ReadOnly Property ErrorStatus As Integer
        Get
            Return _errorStatus
        End Get
    End Property

    Friend Function Encode() As Byte()
        Return Constructed(PduTag, EncodeInteger(RequestId), EncodeInteger(_errorStatus), EncodeInteger(_errorIndex), _vbList.Encode())
    End Function

    ''' <summary>Reads a PDU into this (empty) instance.</summary>
    Friend Sub Decode(ByVal reader As BerReader)
        Dim length As Integer
        Dim start As Integer = reader.ReadHeader(PduTag, length)
        Dim content As New BerReader(reader.Data, start, start + length)
        RequestId = CInt(content.ReadInteger())
        _errorStatus = CInt(content.ReadInteger())
        _errorIndex = CInt(content.ReadInteger())
        Dim bindings As BerReader = content.ReadNested(TagSequence)
        While Not bindings.AtEnd
            Dim binding As BerReader = bindings.ReadNested(TagSequence)
            Dim oid As Oid = Global.SnmpSharpNet.Oid.FromBer(binding.ReadBytes(TagOid))
            Dim tag As Byte
            Dim data As Byte() = binding.ReadAny(tag)
            _vbList.Add(New Vb(oid, New AsnType(tag, data)))
        End While
    End Sub
End Class

''' <summary>The PDU of an SNMPv3 message.</summary>
Public Class ScopedPdu
    Inherits Pdu

    Friend Sub New()
        MyBase.New(PduType.Get)
    End Sub

    Public ReadOnly Property Type As PduType
        Get
            Return CType(PduTag, PduType)
        End Get
    End Property
End Class

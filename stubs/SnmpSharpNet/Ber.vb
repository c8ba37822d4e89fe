' Stand-in for the SnmpSharpNet library: the BER encoding that SNMP messages are written in.
Imports System.Collections.Generic

Friend Module Ber
    Friend Const TagInteger As Byte = &H2
    Friend Const TagOctetString As Byte = &H4
    Friend Const TagNull As Byte = &H5
    Friend Const TagOid As Byte = &H6
    Friend Const TagSequence As Byte = &H30
    Friend Const TagResponse As Byte = &HA2

    ''' <summary>One tag-length-value element.</summary>
    Friend Function Tlv(ByVal tag As Byte, ByVal content As Byte()) As Byte()
        Dim buffer As New List(Of Byte)(content.Length + 6)
        buffer.Add(tag)
        Dim length As Integer = content.Length
        If length < &H80 Then
            buffer.Add(CByte(length))
        Else
            Dim lengthBytes As New List(Of Byte)
            While length > 0
                lengthBytes.Insert(0, CByte(length And &HFF))
                length >>= 8
            End While
            buffer.Add(CByte(&H80 Or lengthBytes.Count))
            buffer.AddRange(lengthBytes)
        End If
        buffer.AddRange(content)
        Return buffer.ToArray()
    End Function

    ''' <summary>An element whose content is the given elements one after another.</summary>
    Friend Function Constructed(ByVal tag As Byte, ByVal ParamArray parts As Byte()()) As Byte()
        Dim content As New List(Of Byte)
        For Each part As Byte() In parts
            content.AddRange(part)
        Next
        Return Tlv(tag, content.ToArray())
    End Function

    Friend Function EncodeInteger(ByVal value As Long) As Byte()
        Dim bytes As New List(Of Byte)
        Do
            bytes.Insert(0, CByte(value And &HFF))
            value >>= 8
        Loop Until (value = 0 AndAlso (bytes(0) And &H80) = 0) OrElse (value = -1 AndAlso (bytes(0) And &H80) <> 0)
        Return Tlv(TagInteger, bytes.ToArray())
    End Function

    Friend Function DecodeInteger(ByVal content As Byte()) As Long
        If content.Length = 0 OrElse content.Length > 8 Then Throw New SnmpException("Malformed INTEGER in the reply")
        Dim value As Long = If((content(0) And &H80) <> 0, -1L, 0L)
        For Each b As Byte In content
            value = (value << 8) Or b
        Next
        Return value
    End Function

    Friend Function DecodeUnsigned(ByVal content As Byte()) As ULong
        Dim value As ULong = 0
        For Each b As Byte In content
            value = (value << 8) Or b
        Next
        Return value
    End Function

    Friend Function Malformed() As SnmpException
        Return New SnmpException("Malformed SNMP reply")
    End Function
End Module

''' <summary>Reads BER elements one after another from a range of a buffer.</summary>
Friend Class BerReader
    Friend ReadOnly Data As Byte()
    Private _position As Integer
    Private ReadOnly _end As Integer

    Friend Sub New(ByVal data As Byte(), ByVal start As Integer, ByVal [end] As Integer)
        Me.Data = data
        _position = start
        _end = [end]
    End Sub

    Friend ReadOnly Property AtEnd As Boolean
        Get
            Return _position >= _end
        End Get
    End Property

    ''' <summary>Reads the next element's header; returns the offset of its content in Data.</summary>
    Friend Function ReadHeader(ByRef tag As Byte, ByRef length As Integer) As Integer
        If _position + 2 > _end Then Throw Malformed()
        tag = Data(_position)
        length = Data(_position + 1)
        _position += 2
        If (length And &H80) <> 0 Then
            Dim count As Integer = length And &H7F
            If count = 0 OrElse count > 3 OrElse _position + count > _end Then Throw Malformed()
            length = 0
            For i As Integer = 1 To count
                length = (length << 8) Or Data(_position)
                _position += 1
            Next
        End If
        If _position + length > _end Then Throw Malformed()
        Dim start As Integer = _position
        _position += length
        Return start
    End Function

    Friend Function ReadAny(ByRef tag As Byte) As Byte()
        Dim length As Integer
        Dim start As Integer = ReadHeader(tag, length)
        Dim content(length - 1) As Byte
        Array.Copy(Data, start, content, 0, length)
        Return content
    End Function

    Friend Function ReadBytes(ByVal expectedTag As Byte) As Byte()
        Dim tag As Byte
        Dim content As Byte() = ReadAny(tag)
        If tag <> expectedTag Then Throw Malformed()
        Return content
    End Function

    Friend Function ReadInteger() As Long
        Return DecodeInteger(ReadBytes(TagInteger))
    End Function

    ''' <summary>Reads a constructed element and returns a reader over its content.</summary>
    Friend Function ReadNested(ByVal expectedTag As Byte) As BerReader
        Dim tag As Byte
        Dim length As Integer
        Dim start As Integer = ReadHeader(tag, length)
        If tag <> expectedTag Then Throw Malformed()
        Return New BerReader(Data, start, start + length)
    End Function
End Class

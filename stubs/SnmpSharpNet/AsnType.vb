' Stand-in for the SnmpSharpNet library: SNMP values and the texts that callers compare.
Imports System.Collections.Generic
Imports System.Text

''' <summary>A value of a variable binding: its BER tag and content.</summary>
Public Class AsnType
    Friend ReadOnly Tag As Byte
    Friend ReadOnly Data As Byte()

    Friend Sub New(ByVal tag As Byte, ByVal data As Byte())
        Me.Tag = tag
        Me.Data = data
    End Sub

    Friend Function Encode() As Byte()
        Return Tlv(Tag, Data)
    End Function

    Public Overrides Function ToString() As String
        Select Case Tag
            Case TagInteger
                Return DecodeInteger(Data).ToString()
            Case TagOctetString
                For Each b As Byte In Data
                    If (b < &H20 OrElse b > &H7E) AndAlso b <> 9 AndAlso b <> 10 AndAlso b <> 13 Then Return HexText(Data)
                Next
                Return Encoding.ASCII.GetString(Data)
            Case TagNull
                Return "Null"
            Case TagOid
                Return OidText(Data)
            Case &H40 ' IpAddress
                Return String.Join(".", Array.ConvertAll(Data, Function(b) b.ToString()))
            Case &H41, &H42, &H43, &H46 ' Counter32, Gauge32, TimeTicks, Counter64
                Return DecodeUnsigned(Data).ToString()
            Case &H80
                Return "noSuchObject"
            Case &H81
                Return "noSuchInstance"
            Case &H82
                Return "SNMP End-of-MIB-View"
            Case Else
                Return HexText(Data)
        End Select
    End Function

    Private Shared Function HexText(ByVal data As Byte()) As String
        Return String.Join(" ", Array.ConvertAll(data, Function(b) b.ToString("X2")))
    End Function

    Private Shared Function OidText(ByVal data As Byte()) As String
        Dim arcs As New List(Of String)
        Dim value As ULong = 0
        For Each b As Byte In data
            value = (value << 7) Or CULng(b And &H7F)
            If (b And &H80) = 0 Then
                If arcs.Count = 0 Then
                    Dim first As ULong = Math.Min(value \ 40UL, 2UL)
                    arcs.Add(first.ToString())
                    arcs.Add((value - first * 40UL).ToString())
                Else
                    arcs.Add(value.ToString())
                End If
                value = 0
            End If
        Next
        Return String.Join(".", arcs.ToArray())
    End Function
End Class

''' <summary>OCTET STRING, e.g. a community.</summary>
Public Class OctetString
    Inherits AsnType

    Public Sub New(ByVal value As String)
        MyBase.New(TagOctetString, Encoding.UTF8.GetBytes(value))
    End Sub
End Class

''' <summary>OBJECT IDENTIFIER; its text is dotted decimal without a leading dot.</summary>
Public Class Oid
    Inherits AsnType

    Private Sub New(ByVal data As Byte())
        MyBase.New(TagOid, data)
    End Sub

    Friend Shared Function FromBer(ByVal data As Byte()) As Oid
        Return New Oid(data)
    End Function

    ''' <summary>Parses "1.3.6..." (a leading dot is allowed); anything else throws SnmpException.</summary>
    Friend Shared Function Parse(ByVal text As String) As Oid
        Dim parts As String() = If(text, "").Trim().TrimStart("."c).Split("."c)
        Dim arcs(parts.Length - 1) As ULong
        For i As Integer = 0 To parts.Length - 1
            If Not ULong.TryParse(parts(i), Globalization.NumberStyles.None, Globalization.CultureInfo.InvariantCulture, arcs(i)) Then
                Throw New SnmpException("Invalid OID: " & text)
            End If
        Next
        If arcs.Length < 2 Then Throw New SnmpException("Invalid OID: " & text)
        Dim content As New List(Of Byte)
        For i As Integer = 1 To arcs.Length - 1
            Dim value As ULong = If(i = 1, arcs(0) * 40UL + arcs(1), arcs(i))
            Dim groups As New List(Of Byte)
            groups.Add(CByte(value And &H7FUL))
            value >>= 7
            While value > 0
                groups.Insert(0, CByte((value And &H7FUL) Or &H80UL))
                value >>= 7
            End While
            content.AddRange(groups)
        Next
        Return New Oid(content.ToArray())
    End Function
End Class

''' <summary>The address of an SNMP peer, from dotted IPv4 text or a host name.</summary>
Public Class IpAddress
    Private ReadOnly _address As System.Net.IPAddress

    Public Sub New(ByVal value As String)
        If Not System.Net.IPAddress.TryParse(If(value, "").Trim(), _address) Then
            Try
                For Each candidate As System.Net.IPAddress In System.Net.Dns.GetHostAddresses(value.Trim())
                    If candidate.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
                        _address = candidate
                        Exit For
                    End If
                Next
            Catch ex As Exception
            End Try
            If _address Is Nothing Then Throw New SnmpException("Invalid IP address or host name: " & value)
        End If
    End Sub

    Public Shared Narrowing Operator CType(ByVal value As IpAddress) As System.Net.IPAddress
        Return value._address
    End Operator
End Class

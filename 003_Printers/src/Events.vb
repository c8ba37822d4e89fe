Imports SnmpSharpNet

''' <summary>
''' The alert table of one printer, as the readers hand it to Eventos. GetDeviceAlerts walks the
''' same three alert columns that GetData.DeviceAlerts reads, one row per alert, and adds the
''' device name, serial, model and total page count to every row. A failed walk gives the rows
''' read so far, never Nothing.
''' </summary>
Public Class Events

    Public Function GetDeviceAlerts(ByVal endereco As String, ByVal comunidade As String, ByVal VerSNMP As String, ByVal modelo As String, ByVal deviceName As String, ByVal deviceSerial As String, ByVal total As Object) As DataTable
        Dim tabela As New DataTable
        tabela.Columns.Add("DeviceName")
        tabela.Columns.Add("DeviceSerial")
        tabela.Columns.Add("Model")
        tabela.Columns.Add("Total")
        tabela.Columns.Add("Alert1")
        tabela.Columns.Add("Alert2")
        tabela.Columns.Add("Alert3")
        Try
            Dim param As New AgentParameters(New OctetString(comunidade))
            ' The version words of DeviceAlerts and of the V1/V2/V2C/V3 readers; any other word
            ' keeps the AgentParameters default.
            Select Case VerSNMP.ToUpper.Trim
                Case ResourceStrings.GetString(82414588), "V1"
                    param.Version = SnmpVersion.Ver1
                Case ResourceStrings.GetString(82414568), "V2", "V2C"
                    param.Version = SnmpVersion.Ver2
                Case ResourceStrings.GetString(82414564), "V3"
                    param.Version = SnmpVersion.Ver3
            End Select

            Dim target As New UdpTarget(CType(New SnmpSharpNet.IpAddress(endereco), System.Net.IPAddress), 161, 2000, 1)
            Dim colunas() As String = {ResourceStrings.GetString(82544552), ResourceStrings.GetString(82544521), ResourceStrings.GetString(82544502)}
            Do
                Dim pdu As New Pdu(PduType.GetNext)
                For Each coluna As String In colunas
                    pdu.VbList.Add(coluna)
                Next
                Dim pkt As SnmpPacket = target.Request(pdu, param)
                ' The walk ends once the first column leaves the alert table, or on an error reply.
                If pkt.Pdu.ErrorStatus <> 0 OrElse Not pkt.Pdu.VbList(0).Oid.ToString.Contains(ResourceStrings.GetString(82547496)) Then Exit Do
                tabela.Rows.Add(deviceName, deviceSerial, modelo, CStr(total), pkt.Pdu.VbList(0).Value.ToString, pkt.Pdu.VbList(1).Value.ToString, pkt.Pdu.VbList(2).Value.ToString)
                For i As Integer = 0 To 2
                    colunas(i) = pkt.Pdu.VbList(i).Oid.ToString
                Next
            Loop
            target.Close()
        Catch ex As Exception
        End Try
        Return tabela
    End Function

End Class

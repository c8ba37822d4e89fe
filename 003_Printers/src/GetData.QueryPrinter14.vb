' Polls one printer over SNMP with a single Get request for thirteen OIDs and turns the reply into
' a report line and a detail line. It then passes the values to the supply, alert, event, XML and
' inventory writers. The shared _reportLines and _detailLines buffers are cleared first, so after
' a call they hold only this poll's lines. An SnmpException ends the whole poll. Failures while
' saving supplies or writing tables are logged through _errorLog and GravaLogError, and the later
' steps still run.
Imports System.Data.SqlClient
Imports TorneRo.SmartPrinter.Library
Imports TorneRo.Resources.Library.DLLs
Imports TorneRo.Compiled.Library
Imports TorneRo.Resources.Library
Imports TorneRo.Devices.Library
Imports TorneRo.Devices.Library.MPB
Imports TorneRo.Devices.Library.Miscellaneous
Imports System.Data.OleDb
Imports System.ComponentModel
Imports SnmpSharpNet
Imports System.Security.Cryptography
Imports System.Runtime.CompilerServices

Partial Public Class GetData

    ''' <summary>
    ''' versionText is trimmed and upper-cased before matching, so " v2 " selects SNMP version 2.
    ''' address must parse as an IpAddress.
    ''' </summary>
    Private Sub QueryPrinter14(ByVal address As String, ByVal community As String, ByVal versionText As String, ByVal flag As Boolean)
        Try
            Dim communityString As OctetString = New OctetString(community)
            Dim parameters As AgentParameters = New AgentParameters(communityString)
            ' These are the table base OIDs without an instance index. They are only handed to
            ' SaveInventoryReport, while the request below asks for their ".1" instances.
            Dim descrOid As String = "1.3.6.1.2.1.25.3.2.1.2"
            Dim nameOid As String = "1.3.6.1.2.1.25.3.2.1.3"
            ' One timestamp is taken for the whole poll, so every line written shares it. dateText
            ' keeps only the day for SaveSupplyLevel.
            Dim timeStamp As String = Format(System.DateTime.Now, "yyyy-MM-dd HH:mm:ss")
            Dim dateText As String = Format(System.DateTime.Now, "yyyy-MM-dd")
            _reportLines.Clear()
            _detailLines.Clear()

            Dim result As Object
            ' Text other than V1, V2 or V3 leaves the version as AgentParameters set it. Whatever
            ' packet is created here is replaced by the reply that Request returns.
            Select Case versionText.ToUpper.Trim
                Case "V1"
                    parameters.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet()
                Case "V2"
                    parameters.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet()
                Case "V3"
                    parameters.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet()
            End Select

            ' RESULTADO PARA IMPRESSORAS PADRAO
            Dim agentAddress As IpAddress = New IpAddress(address)
            ' Agent port 161, a 2000 ms timeout and one retry.
            Dim target As UdpTarget = New UdpTarget(agentAddress, 161, 2000, 1)
            Dim request As Pdu = New Pdu(PduType.Get)

            ' The reply is read back by position, from VbList(0) to VbList(12), so this order has
            ' to match the indexes used below.
            request.VbList.Add("1.3.6.1.2.1.25.3.2.1.2.1")  'Descrição 1- OID para separar mano
            request.VbList.Add("1.3.6.1.2.1.25.3.2.1.3.1")  'Nome 2- OID para separar mano
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.6.1.1")    'Descrição toner 3
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.6.1.2")    'Descrição cylinder 4
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.8.1.1")    'Valor maximo 5
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.8.1.2")    'Valor maximo 6
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.9.1.1")    'Valor atual 7
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.9.1.2") ' valor atual 8
            request.VbList.Add("1.3.6.1.2.1.43.10.2.1.4.1.1") 'Paginas impressas 9
            request.VbList.Add("1.3.6.1.2.1.2.2.1.10.1") 'Paginas impressas 10
            request.VbList.Add("1.3.6.1.2.1.2.2.1.10.1") 'Paginas impressas 11
            request.VbList.Add("1.3.6.1.4.1.236.11.5.1.1.1.9.0") ' Alertas
            request.VbList.Add("1.3.6.1.4.1.236.11.5.1.1.1.2.0") ' Serial

            ' The Finally closes the UDP socket even when Request throws.
            Try
                result = target.Request(request, parameters)
            Finally
                target.Close()
            End Try

            ' result is declared Object, so .Pdu and the list access are resolved at run time.
            ' Positions 0, 1 and 2 give the description, the name and the toner description.
            Dim description As String = result.Pdu.VbList(0).Value.ToString
            Dim printerName As String = ""
            Dim nameValue As String = result.Pdu.VbList(1).Value.ToString
            Dim tonerDescription As String = result.Pdu.VbList(2).Value.ToString
            Dim portType As String = String.Empty
            Dim typeCode As String = result.Pdu.VbList(3).Value.ToString
            ' The value at position 3 becomes a port label. For example, "59" gives "Network", and
            ' any unlisted value leaves portType empty.
            Select Case typeCode
                Case "57"
                    portType = "Local"
                Case "59"
                    portType = "Network"
                Case "67"
                    portType = "USB"
                Case "84"
                    portType = "Serial"
            End Select

            Dim tonerMax As String = result.Pdu.VbList(4).Value.ToString
            Dim cylinderMax As String = result.Pdu.VbList(5).Value.ToString
            ' Every "00:" is stripped before conversion, so "00:35:00:30" reaches HexToString as
            ' "35:30".
            Dim tonerLevel As String = HexToString(result.Pdu.VbList(6).Value.ToString.Replace("00:", String.Empty))
            Dim cylinderLevel As String = HexToString(result.Pdu.VbList(7).Value.ToString.Replace("00:", String.Empty))
            ' The outer handler catches only SnmpException, so a non-numeric page count makes CInt
            ' throw out of the method.
            Dim pageCount As Int32 = CInt(result.Pdu.VbList(8).Value.ToString)
            ' Report line format: name;serial;timestamp;tonerMax|pageCount. The pipe, not a
            ' semicolon, separates the last field.
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & timeStamp & ";" & tonerMax & "|" & pageCount)

            ' A failure in this block skips SaveSupplyLevel. It
            ' is logged, and the alerts, events and table writes below still run.
            Try
                ' Position 11 holds the alert value and position 12 the serial.
                Dim alertValue As String = result.Pdu.VbList(11).Value.ToString
                Dim blank1 As String = String.Empty
                Dim blank2 As String = String.Empty
                Dim toner As String = _dh.Toner

                'Novo conceito encontrado através da OID 1.3.6.1.4.1.236.11.5.1.1.1.2.0
                'na MIB CNPRINTR-MIB-V1SMIv2.mib, há uma tabela com todos os serial number dos equipamentos
                Dim serialValue As String = result.Pdu.VbList(12).Value.ToString
                Dim colorBlack As String = _dh.Color_Black

                ' The detail line has eleven semicolon-separated fields, and blank1 and blank2
                ' hold two empty columns.
                _detailLines.Add(_deviceName & ";" & _deviceSerial & ";" & timeStamp & ";" & tonerMax & ";" & pageCount & ";" & alertValue & ";" & blank1 & ";" & blank2 & ";" & toner & ";" & serialValue & ";" & colorBlack)

                SaveSupplyLevel(_deviceName, _deviceSerial, dateText, description, printerName, tonerMax, _dh.Toner, _dh.Color_Black, alertValue, pageCount, _dh.Spl_Serial_Doc, serialValue)
            Catch ex As Exception
                _errorLog.Add(barra_log)
                _errorLog.Add(Format(System.DateTime.Now, "yyyy-MM-dd HH:mm:ss") & " Erro ao adicionar informações dos cartuchos na DLL")
                _errorLog.Add(Format(System.DateTime.Now, "yyyy-MM-dd HH:mm:ss") & tabx & address)
                _errorLog.Add(Format(System.DateTime.Now, "yyyy-MM-dd HH:mm:ss") & tabx & ex.Message)
                _errorLog.Add(barra_log)
                GravaLogError()
            End Try

            ' These two calls run outside any inner Try. They always follow the supply block,
            ' whether or not it failed.
            Alertas = GetDeviceAlerts(address, community, versionText)

            Eventos = _deviceEvents.GetDeviceAlerts(address, community, versionText, tonerMax, _deviceName, _deviceSerial, pageCount)

            Try
                ' WriteXMLData runs first, so if it throws, SaveInventoryReport is skipped for
                ' this poll.
                WriteXMLData(address, community, versionText, printerName, description, tonerMax, timeStamp)
                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, printerName, description, tonerMax, cylinderMax, tonerDescription, portType, tonerLevel, cylinderLevel, address, nameValue, descrOid, nameOid)
            Catch ex As Exception
                _errorLog.Add(barra_log)
                _errorLog.Add(Format(System.DateTime.Now, "yyyy-MM-dd HH:mm:ss") & " Erro ao adicionar informações das tabelas")
                _errorLog.Add(Format(System.DateTime.Now, "yyyy-MM-dd HH:mm:ss") & tabx & ex.Message)
                _errorLog.Add(barra_log)
                GravaLogError()
            End Try
        Catch es As SnmpException
            ' On an SNMP failure only the address and the message are logged, between barra_log
            ' separators. The buffers cleared at the start stay empty.
            _errorLog.Add(barra_log)
            _errorLog.Add(Format(System.DateTime.Now, "yyyy-MM-dd HH:mm:ss") & " Erro SNMP")
            _errorLog.Add(Format(System.DateTime.Now, "yyyy-MM-dd HH:mm:ss") & tabx & address)
            _errorLog.Add(Format(System.DateTime.Now, "yyyy-MM-dd HH:mm:ss") & tabx & es.Message)
            _errorLog.Add(barra_log)
            GravaLogError()
        End Try
    End Sub

End Class

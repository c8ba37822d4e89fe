' Polls one printer over SNMP with a single Get request and turns the reply into inventory,
' page-counter and supply-level data. PollSnmpDevice5 picks the SNMP version from versionName and
' sends nineteen OIDs read from resources to host. It then reads the reply values back by their
' position. The results go into the shared _reportLines and _detailLines lists, into one
' SaveSupplyLevel call per colour, into the alert and event routines, and finally into
' WriteXMLData and SaveInventoryReport. Each failure is written to _errorLog as a framed block,
' followed by a call to GravaLogError.
Option Strict Off
Option Explicit On

Imports System
Imports System.Collections
Imports System.text
Imports System.threading
Imports System.Math
Imports System.Data.SqlClient
Imports TorneRo.Resources.Library
Imports SnmpSharpNet
Imports Microsoft.Win32
Imports System.Data
Imports System.Xml
Imports System.ServiceProcess
Imports System.Xml.Serialization

Partial Public Class GetData

#Region "Declaracoes"

#End Region

#Region "Sharp"
    ''' <summary>
    ''' Runs one full poll of host. _deviceName and _deviceSerial must already hold the device's
    ''' identity, because every report row, detail row and save call below uses them. Only
    ''' SnmpException is caught at this level. Any other exception raised outside the two inner Try
    ''' blocks, such as CInt failing on a non-numeric page counter, reaches the caller.
    ''' </summary>
    Private Sub PollSnmpDevice5(ByVal host As String, ByVal community As String, ByVal versionName As String, ByVal flag As Boolean)

        Try
            'CRIA UM OBJETO AGENT PARAMETERS COM A COMUNIDADE SNMP
            Dim communityText As New OctetString(community)
            ' The community string travels in AgentParameters with every request; the Select below
            ' adds the protocol version to the same object.
            Dim agentParams As New AgentParameters(communityText)

            Dim tagText As String = ResourceStrings.GetString(82443000)
            Dim kindText As String = ResourceStrings.GetString(82437233)

            Dim result As Object

            ' timeStamp goes into the report rows, the detail rows, WriteXMLData and
            ' SaveInventoryReport, while dateText, built with a different resource format, is
            ' passed only to SaveSupplyLevel.
            Dim timeStamp As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim dateText As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Both lists are class-level and are emptied at the start of every poll, so after a
            ' successful call they hold only this device's rows.
            _reportLines.Clear()
            _detailLines.Clear()

            ' versionName is upper-cased and trimmed before comparison, so letter case and
            ' surrounding spaces do not affect the match. If no case matches, agentParams keeps
            ' the version it was constructed with.
            Select Case versionName.ToUpper().Trim()
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1

                    'CRIA OBJETO SNMPPACKET
                    result = New SnmpV1Packet

                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2

                    'CRIA OBJETO SNMPPACKET
                    result = New SnmpV2Packet

                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3

                    'CRIA OBJETO SNMPPACKET
                    result = New SnmpV3Packet

            End Select

            Dim ipAddr As New IpAddress(host)
            ' Port 161 is the standard SNMP agent port; in SnmpSharpNet's UdpTarget the next two
            ' arguments are a 2000 ms timeout and one retry.
            Dim target As New UdpTarget(CType(ipAddr, System.Net.IPAddress), 161, 2000, 1)

            ' A single Get PDU carries every OID, so the whole device is read in one round trip.
            ' The order of the Add calls matters, because each value below is fetched by its
            ' position in this list.
            Dim request As New Pdu(PduType.Get)

            'OBTENDO RESULTADOS SNMP
            request.VbList.Add(ResourceStrings.GetString(82386066))
            request.VbList.Add(ResourceStrings.GetString(82439233))
            request.VbList.Add(ResourceStrings.GetString(82439209))
            request.VbList.Add(ResourceStrings.GetString(82436139))
            request.VbList.Add(ResourceStrings.GetString(82331539))
            request.VbList.Add(ResourceStrings.GetString(82331496))
            request.VbList.Add(ResourceStrings.GetString(82397990))
            request.VbList.Add(ResourceStrings.GetString(82398015))
            request.VbList.Add(ResourceStrings.GetString(82331459))
            request.VbList.Add(ResourceStrings.GetString(82331421))
            request.VbList.Add(ResourceStrings.GetString(82335991))
            request.VbList.Add(ResourceStrings.GetString(82442369))
            request.VbList.Add(ResourceStrings.GetString(82442309))
            request.VbList.Add(ResourceStrings.GetString(82442279))
            request.VbList.Add(ResourceStrings.GetString(82442715))
            request.VbList.Add(ResourceStrings.GetString(82437954))
            request.VbList.Add(ResourceStrings.GetString(82437894))
            request.VbList.Add(ResourceStrings.GetString(82442932))
            request.VbList.Add(ResourceStrings.GetString(82442856))

            'EXECUTANDO REQUISICAO NA IMPRESSORA
            Try
                ' The reply packet replaces whatever result held before. The Finally closes the
                ' UDP target even when Request throws, and an SnmpException such as a timeout then
                ' falls through to the outer Catch without any rows being written.
                result = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try

            'ARMAZENANDO RESULTADO EM VARIAVEL
            Dim modelText As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' vendorName is a fixed resource string and is not read from the device. Each value
            ' around it comes from a chain of three CallByName lookups on result, whose property
            ' names are resource strings. The middle lookup takes the position, counted from 0 in
            ' the order the OIDs were added: positions 0 to 3 give modelText, nameText, infoText
            ' and modelCode.
            Dim vendorName As String = ResourceStrings.GetString(82433320)

            'ARMAZENANDO RESULTADO EM VARIAVEL
            Dim nameText As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            'ARMAZENANDO RESULTADO EM VARIAVEL
            Dim infoText As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' modelName is only ever set from a fixed resource table keyed by modelCode, never
            ' directly from the reply.
            Dim modelName As String = String.Empty

            'ARMAZENANDO RESULTADO EM VARIAVEL
            Dim modelCode As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' An unknown code leaves modelName empty, and it is saved that way by SaveInventoryReport.
            Select Case modelCode
                ' modelCode is the reply value's ToString text, so each case is an exact,
                ' case-sensitive string comparison.
                Case ResourceStrings.GetString(82437027)
                    modelName = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    modelName = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    modelName = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    modelName = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    modelName = ResourceStrings.GetString(82436943)
                Case Else
            End Select

            'ARMAZENANDO RESULTADO EM VARIAVEL
            Dim serialNumber As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            'ARMAZENANDO RESULTADO EM VARIAVEL
            Dim counterText As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            'LE A VERSAO DA FIRMWARE
            Dim firmwareVersion As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))

            'LE O A VERSAO MENOR DA FIRMWRE
            Dim firmwareMinor As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' Positions 4 and 5 give serialNumber and counterText. Positions 6 and 7 have every
            ' occurrence of a resource string removed before HexToString converts them into the
            ' firmware version strings. Positions 9 and 10 are the two page counters, and CInt
            ' throws if either is not numeric.
            Dim totalCount As Integer = 0

            'CONTADOR DE PAPEL TAMANHO CARTA/OFICIO PRETO E BRANCO
            Dim tp1Bb1 As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            'CONTADOR DE PAPEL TAMANHO OUTROS PRETO E BRANCO
            Dim tp1Br1 As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            ' The total is the sum of the two counters; for example, 1200 and 300 give 1500.
            totalCount = tp1Bb1 + tp1Br1

            ' The three report rows share the same prefix of device name, device serial, time
            ' stamp and serial number. They differ only in the label resource and the value:
            ' totalCount here, then tp1Bb1, then tp1Br1.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82436922) + CStr(totalCount))

            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82443894) + CStr(tp1Bb1))

            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82443870) + CStr(tp1Br1))

            ' The supply section has its own Catch. A failure here logs the error and skips the
            ' remaining colours, but any SaveSupplyLevel calls made before the failure stand, and
            ' the alert, XML and inventory steps below still run.
            Try

                Dim supplyDescription As String = String.Empty
                Dim supplySerial As String = String.Empty
                Dim supplyInfo As String = String.Empty
                ' supplyType stays the same for all four supplies, and supplySerial and supplyInfo
                ' stay empty, so in every detail row only the description, level and colour vary.
                Dim supplyType As String = _dh.Ink_Cartridge

                Dim supplyLevel As Int32 = 0
                Dim supplyColor As String = String.Empty

                ' Each supply uses a pair of positions, description then level: 11 and 12 for
                ' black, 13 and 14 for cyan, 15 and 16 for magenta, and 17 and 18 for yellow.
                supplyDescription = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString()

                supplyLevel = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString())

                supplyColor = _dh.Color_Black
                supplyInfo = String.Empty

                ' A detail row repeats the report prefix and totalCount, then adds description,
                ' serial, info, type, level and colour, all joined by the same separator resource.
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82438990) + CStr(totalCount) + ResourceStrings.GetString(82438990) + supplyDescription + ResourceStrings.GetString(82438990) + supplySerial + ResourceStrings.GetString(82438990) + supplyInfo + ResourceStrings.GetString(82438990) + supplyType + ResourceStrings.GetString(82438990) + CStr(supplyLevel) + ResourceStrings.GetString(82438990) + supplyColor)

                ' The colour and cartridge type are passed straight from _dh rather than from the
                ' local variables, and CStr turns _dh.Spl_Serial_Doc into text for the call.
                SaveSupplyLevel(_deviceName, _deviceSerial, dateText, modelText, vendorName, serialNumber, _dh.Ink_Cartridge, _dh.Color_Black, supplyDescription, totalCount, CStr(_dh.Spl_Serial_Doc), supplyLevel)

                supplyDescription = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString()

                supplyLevel = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString())

                supplyColor = _dh.Color_Cyan
                supplyInfo = String.Empty

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82438990) + CStr(totalCount) + ResourceStrings.GetString(82438990) + supplyDescription + ResourceStrings.GetString(82438990) + supplySerial + ResourceStrings.GetString(82438990) + supplyInfo + ResourceStrings.GetString(82438990) + supplyType + ResourceStrings.GetString(82438990) + CStr(supplyLevel) + ResourceStrings.GetString(82438990) + supplyColor)

                SaveSupplyLevel(_deviceName, _deviceSerial, dateText, modelText, vendorName, serialNumber, _dh.Ink_Cartridge, _dh.Color_Cyan, supplyDescription, tp1Br1, CStr(_dh.Spl_Serial_Doc), supplyLevel)

                supplyDescription = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString()

                supplyLevel = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString())

                supplyColor = _dh.Color_Magenta
                supplyInfo = String.Empty

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82438990) + CStr(totalCount) + ResourceStrings.GetString(82438990) + supplyDescription + ResourceStrings.GetString(82438990) + supplySerial + ResourceStrings.GetString(82438990) + supplyInfo + ResourceStrings.GetString(82438990) + supplyType + ResourceStrings.GetString(82438990) + CStr(supplyLevel) + ResourceStrings.GetString(82438990) + supplyColor)

                SaveSupplyLevel(_deviceName, _deviceSerial, dateText, modelText, vendorName, serialNumber, _dh.Ink_Cartridge, _dh.Color_Magenta, supplyDescription, tp1Br1, CStr(_dh.Spl_Serial_Doc), supplyLevel)

                supplyDescription = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString()

                supplyLevel = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString())

                supplyColor = _dh.Color_Yellow
                supplyInfo = String.Empty

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82438990) + CStr(totalCount) + ResourceStrings.GetString(82438990) + supplyDescription + ResourceStrings.GetString(82438990) + supplySerial + ResourceStrings.GetString(82438990) + supplyInfo + ResourceStrings.GetString(82438990) + supplyType + ResourceStrings.GetString(82438990) + CStr(supplyLevel) + ResourceStrings.GetString(82438990) + supplyColor)

                SaveSupplyLevel(_deviceName, _deviceSerial, dateText, modelText, vendorName, serialNumber, _dh.Ink_Cartridge, _dh.Color_Yellow, supplyDescription, tp1Br1, CStr(_dh.Spl_Serial_Doc), supplyLevel)

            Catch ex As Exception

                ' Every error block has the same shape: a separator line, a time-stamped message
                ' from resources, the time-stamped host, the time-stamped exception message, and a
                ' closing separator. GravaLogError is called only after all five lines are added.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82335931))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + host)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

            ' This runs whether or not the supply section failed. Alertas and Eventos are replaced
            ' on every poll that gets this far.
            Alertas = GetDeviceAlerts(host, community, versionName)

            ' Unlike the call above, this one also receives the device identity, serialNumber and
            ' totalCount read from this poll.
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, versionName, serialNumber, _deviceName, _deviceSerial, totalCount)

            'atualizo dados no xml
            Try
                ' XML is written before the database. Both share one Try, so a failure in
                ' WriteXMLData skips SaveInventoryReport.
                WriteXMLData(host, community, versionName, vendorName, modelText, serialNumber, timeStamp)

                ' SaveInventoryReport receives every value read from the device, together with the
                ' two fixed resource texts taken at the start of the method.
                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, vendorName, modelText, serialNumber, counterText, infoText, modelName, firmwareVersion, firmwareMinor, host, nameText, tagText, kindText)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + host)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' This block is reached by SnmpException from any point in the outer Try, including
            ' the Request timeout. Nothing after the failing statement runs, so the report and
            ' detail lists keep only the rows added before the failure.
            Me._errorLog.Add(ResourceStrings.GetString(82438662))
            Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82335860))
            Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + host)
            Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            Me._errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub
#End Region

End Class

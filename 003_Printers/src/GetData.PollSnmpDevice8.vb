' Polls one printer over SNMP and turns the answers into report lines, counter totals, consumable
' readings, alerts and an inventory record. One GET with eight varbinds supplies the status
' fields, and the counters come from further single-value QueryValueInt calls. Consumables go
' through QueryTonerLevels once per supply and color. Alerts and events come from GetDeviceAlerts
' and _deviceEvents, and the gathered status is then written by WriteXMLData and
' SaveInventoryReport. The shared _reportLines and _detailLines lists are cleared at the start of
' each poll, so their contents belong only to the most recent call. SNMP errors and output errors
' are logged separately through _errorLog and GravaLogError.
Imports System.Management
Imports Microsoft.Win32

Imports TorneRo.Printers.Tracker.Core.SystemCore
Imports TorneRo.Resources.Tracker.Core.SystemResources.Generic
Imports TorneRo.Printers.Tracker.Core.SystemCore.XMLReader
Imports System.Net
Imports System.IO.Ports
Imports System.Net.Sockets

Imports SnmpSharpNet

Partial Public Class GetData

#Region "Declarations"

#Region "ArrayLists"

#End Region

#Region "Strings"

#End Region

#End Region

#Region "Generic"

#End Region
    ''' <summary>
    ''' hostAddress is handed to SnmpSharpNet.IpAddress, so it is expected to be an IP address text.
    ''' version is matched after ToUpper and Trim, so letter case and surrounding spaces do not
    ''' affect which SNMP version is chosen.
    ''' </summary>
    Private Sub PollSnmpDevice8(ByVal hostAddress As String, ByVal community As String, ByVal version As String, ByVal detailed As Boolean)
        Try

            ' Declared as Object so it can hold a V1, V2 or V3 packet and later whatever Request
            ' returns. Its VbList members are therefore reached through late binding.
            Dim pkt As Object

            Dim communityString As OctetString = New OctetString(community)

            ' The community string is wrapped in an OctetString and held by AgentParameters, which
            ' also carries the version set in the Select below.
            Dim agentParams As AgentParameters = New AgentParameters(communityString)
            Dim firstOid As String = "1.3.6.1.4.1.900.1.1.2.1.0"
            Dim secondOid As String = "1.3.6.1.4.1.18334.1.1.1.5.7.2.2.1.5.1.1.14.2.1.3"
            ' Both timestamps are taken once so every line from this poll shares the same time.
            ' The day-first form goes into report lines and the XML and inventory output, and the
            ' ISO form goes to QueryTonerLevels.
            Dim logDate As String = Format(DateTime.Now(), "dd/MM/yyyy HH:mm:ss")
            Dim isoDate As String = Format(DateTime.Now(), "yyyy-MM-dd HH:mm:ss")
            ' Both lists are instance state shared with the other GetData methods, so each poll
            ' starts them empty.
            _reportLines.Clear()
            _detailLines.Clear()
            Dim versionText As String = version.ToUpper.Trim
            ' The packet created in each branch is replaced by the result of Request below, so
            ' only agentParams.Version shapes the request itself.
            Select Case (versionText)
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    pkt = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    pkt = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    pkt = New SnmpV3Packet()
            End Select
            Dim targetAddress As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(hostAddress)
            ' Targets UDP port 161, the standard SNMP agent port, with a 2000 ms timeout and one
            ' retry. The address is converted to System.Net.IPAddress because UdpTarget takes that
            ' type.
            Dim target As UdpTarget = New UdpTarget(CType(targetAddress, System.Net.IPAddress), 161, 2000, 1)
            ' Results are read back by position, so the order of these Add calls fixes the indices
            ' used below. Index 0 feeds statusValue, 1 currentFunction, 2 hexDetail2, 3
            ' hexDetail1, 4 lastStatusCode, 5 statusNumber, 6 statusText and 7 warningStatus.
            Dim requestPdu As Pdu = New Pdu(PduType.Get)
            requestPdu.VbList.Add("1.3.6.1.4.1.18334.1.1.1.5.7.2.2.1.5.1.1.14.1.1.11")
            requestPdu.VbList.Add("1.3.6.1.4.1.18334.1.1.1.5.7.2.2.1.5.1.1.14.1.1.12")
            requestPdu.VbList.Add("1.3.6.1.4.1.18334.1.1.1.5.7.2.2.1.5.1.1.14.1.1.7")
            requestPdu.VbList.Add("1.3.6.1.4.1.18334.1.1.1.5.7.2.2.1.5.1.1.14.1.1.15")
            requestPdu.VbList.Add("1.3.6.1.4.1.18334.1.1.1.5.7.2.2.1.5.1.1.14.1.1.10")
            requestPdu.VbList.Add("1.3.6.1.4.1.18334.1.1.1.5.7.2.2.1.5.1.1.14.1.1.17")
            requestPdu.VbList.Add("1.3.6.1.4.1.18334.1.1.1.5.7.2.2.1.5.1.1.14.1.1.10")
            requestPdu.VbList.Add("1.3.6.1.4.1.18334.1.1.1.5.7.2.2.1.5.1.1.14.1.1.8")
            ' The Finally closes the UDP socket even when Request throws. An SnmpException, such
            ' as a timeout, then reaches the outer handler.
            Try
                pkt = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try
            ' This holds the same OID text as secondOid. Both are passed separately to SaveInventoryReport.
            Dim statusDescription As String = "1.3.6.1.4.1.18334.1.1.1.5.7.2.2.1.5.1.1.14.2.1.3"
            Dim statusValue As String = pkt.VbList.Item(0).Value.ToString
            Dim hexStatus As String = String.Empty
            Dim hexDetail1 As String = pkt.VbList.Item(3).Value.ToString
            Dim hexDetail2 As String = pkt.VbList.Item(2).Value.ToString
            Dim currentFunction As String = pkt.VbList.Item(1).Value.ToString
            ' The value at index 5 is converted with CInt and becomes the base number for the
            ' status line and the printedCount subtraction.
            Dim statusNumber As Integer = CInt(pkt.VbList.Item(5).Value.ToString)
            ' Spaces, dashes and colons are removed so HexToString gets only hex digits. For
            ' example, "4F-4B" or "4F 4B" both become "4F4B". The same cleanup is applied to index
            ' 7 on the next line.
            Dim statusText As String = HexToString(pkt.VbList.Item(6).Value.ToString.Replace(" ", String.Empty).Replace("-", String.Empty).Replace(":", String.Empty))
            Dim warningStatus As String = HexToString(pkt.VbList.Item(7).Value.ToString.Replace(" ", String.Empty).Replace("-", String.Empty).Replace(":", String.Empty))
            Dim lastStatus As String = String.Empty
            Dim lastStatusCode As String = pkt.VbList.Item(4).Value.ToString
            ' The comparison is on text, so only the exact strings "32", "16", "8", "4" and "2"
            ' match. Any other code, such as "0" or "1", leaves lastStatus empty.
            Select Case (lastStatusCode)
                Case "32"
                    lastStatus = "Tray Opened"
                Case "16"
                    lastStatus = "processing"
                Case "8"
                    lastStatus = "chacking"
                Case "4"
                    lastStatus = "initializing"
                Case "2"
                    lastStatus = "warming"
            End Select
            ' In Visual Basic "\\" is not an escape, so the fields are separated by two literal
            ' backslashes. For example, the result looks like
            ' name\\serial\\date\\function\\STATUS: 1500.
            _reportLines.Add(_deviceName + "\\" + _deviceSerial + "\\" + logDate + "\\" + currentFunction + "\\STATUS: " + CStr(statusNumber))
            Dim totalCount As Integer = 0
            Dim groupACount As Integer = 0
            Dim groupBCount As Integer = 0
            Dim printedCount As Integer = 0
            Dim copyCount As Integer = 0
            Dim extraCount1 As Integer = 0
            Dim extraCount2 As Integer = 0
            ' Each QueryValueInt call sends its own SNMP request, so this block makes twelve more
            ' round trips to the device. printedCount is the base number minus the two copy
            ' counters. For example, statusNumber 1500 with counters 300 and 100 gives copyCount
            ' 400 and printedCount 1100, and it goes negative if the copy counters exceed the
            ' base.
            copyCount = QueryValueInt(hostAddress, community, version, "1.3.6.1.4.1.18334.1.1.1.5.7.2.2.1.5.1.1.14.1.1.16") + QueryValueInt(hostAddress, community, version, "1.3.6.1.4.1.18334.1.1.1.5.7.2.2.1.5.1.1.14.1.1.9")
            printedCount = statusNumber - copyCount
            ' groupACount adds six counters and groupBCount adds two, and totalCount is their sum.
            ' For example, group A values that add to 900 and group B values of 500 and 100 give a
            ' totalCount of 1500.
            groupACount = QueryValueInt(hostAddress, community, version, "1.3.6.1.4.1.18334.1.1.1.5.7.2.2.1.5.1.1.14.1.1.15") + QueryValueInt(hostAddress, community, version, "1.3.6.1.4.1.18334.1.1.1.5.7.2.2.1.5.1.1.14.3.2.2") + QueryValueInt(hostAddress, community, version, "1.3.6.1.4.1.18334.1.1.1.5.7.2.2.1.5.1.1.14.1.1.11") + QueryValueInt(hostAddress, community, version, "1.3.6.1.4.1.18334.1.1.1.5.7.2.2.1.5.1.1.14.1.1.13") + QueryValueInt(hostAddress, community, version, "1.3.6.1.4.1.18334.1.1.1.5.7.2.2.1.5.1.1.17") + QueryValueInt(hostAddress, community, version, "1.3.6.1.4.1.18334.1.1.1.5.7.2.2.1.5.1.1.14.1.1.14")
            groupBCount = QueryValueInt(hostAddress, community, version, "1.3.6.1.4.1.18334.1.1.1.5.7.2.2.1.5.1.1.14.3.2.1") + QueryValueInt(hostAddress, community, version, "1.3.6.1.4.1.18334.1.1.1.5.7.2.2.1.5.1.1.14.1.1.10")
            totalCount = groupBCount + groupACount
            extraCount1 = QueryValueInt(hostAddress, community, version, "1.3.6.1.4.1.18334.1.1.1.5.7.2.2.1.5.1.1.14.1.1.18")
            extraCount2 = QueryValueInt(hostAddress, community, version, "1.3.6.1.4.1.18334.1.1.1.5.7.2.2.1.5.1.1.14.1.1.12")
            ' Each label is appended right after currentFunction. Where a label has no leading
            ' space, the two run together in the output.
            _reportLines.Add(_deviceName + "\\" + _deviceSerial + "\\" + logDate + "\\" + currentFunction + "Contador Copia:" + CStr(copyCount))
            _reportLines.Add(_deviceName + "\\" + _deviceSerial + "\\" + logDate + "\\" + currentFunction + " TOTAL Impresso: " + CStr(printedCount))
            _reportLines.Add(_deviceName + "\\" + _deviceSerial + "\\" + logDate + "\\" + currentFunction + " TOTAL Total Contador: " + CStr(totalCount))
            _reportLines.Add(_deviceName + "\\" + _deviceSerial + "\\" + logDate + "\\" + currentFunction + "TOTAL Impressões Pb: " + CStr(groupBCount))
            _reportLines.Add(_deviceName + "\\" + _deviceSerial + "\\" + logDate + "\\" + currentFunction + " TOTAL Copia: " + CStr(groupACount))
            _reportLines.Add(_deviceName + "\\" + _deviceSerial + "\\" + logDate + "\\" + currentFunction + " TOTAL Impressão: " + CStr(extraCount2))
            _reportLines.Add(_deviceName + "\\" + _deviceSerial + "\\" + logDate + "\\" + currentFunction + "TOTAL: " + CStr(extraCount1))
            ' Sixteen calls share the same host, time, counter and status arguments. Four toner
            ' colors come first, then four drum, then four developer, and finally four uncolored
            ' parts using Color_Na. Each call adds three resource strings and a type and color
            ' pair from _dh to select one supply.
            QueryTonerLevels(hostAddress, community, version, isoDate, statusNumber, printedCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Cyan, statusValue, statusDescription, _deviceSerial, currentFunction)
            QueryTonerLevels(hostAddress, community, version, isoDate, statusNumber, printedCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Magenta, statusValue, statusDescription, _deviceSerial, currentFunction)
            QueryTonerLevels(hostAddress, community, version, isoDate, statusNumber, printedCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Yellow, statusValue, statusDescription, _deviceSerial, currentFunction)
            QueryTonerLevels(hostAddress, community, version, isoDate, statusNumber, printedCount, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Black, statusValue, statusDescription, _deviceSerial, currentFunction)
            QueryTonerLevels(hostAddress, community, version, isoDate, statusNumber, printedCount, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Drum_Photoconductor, _dh.Color_Cyan, statusValue, statusDescription, _deviceSerial, currentFunction)
            QueryTonerLevels(hostAddress, community, version, isoDate, statusNumber, printedCount, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Magenta, statusValue, statusDescription, _deviceSerial, currentFunction)
            QueryTonerLevels(hostAddress, community, version, isoDate, statusNumber, printedCount, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Yellow, statusValue, statusDescription, _deviceSerial, currentFunction)
            QueryTonerLevels(hostAddress, community, version, isoDate, statusNumber, printedCount, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), _dh.Drum_Photoconductor, _dh.Color_Black, statusValue, statusDescription, _deviceSerial, currentFunction)
            QueryTonerLevels(hostAddress, community, version, isoDate, statusNumber, printedCount, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Developer, _dh.Color_Cyan, statusValue, statusDescription, _deviceSerial, currentFunction)
            QueryTonerLevels(hostAddress, community, version, isoDate, statusNumber, printedCount, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Developer, _dh.Color_Magenta, statusValue, statusDescription, _deviceSerial, currentFunction)
            QueryTonerLevels(hostAddress, community, version, isoDate, statusNumber, printedCount, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Developer, _dh.Color_Yellow, statusValue, statusDescription, _deviceSerial, currentFunction)
            QueryTonerLevels(hostAddress, community, version, isoDate, statusNumber, printedCount, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), _dh.Developer, _dh.Color_Black, statusValue, statusDescription, _deviceSerial, currentFunction)
            QueryTonerLevels(hostAddress, community, version, isoDate, statusNumber, printedCount, ResourceStrings.GetString(82410064), ResourceStrings.GetString(82410037), ResourceStrings.GetString(82410006), _dh.Fuser, _dh.Color_Na, statusValue, statusDescription, _deviceSerial, currentFunction)
            QueryTonerLevels(hostAddress, community, version, isoDate, statusNumber, printedCount, ResourceStrings.GetString(82410475), ResourceStrings.GetString(82410444), ResourceStrings.GetString(82410401), _dh.Image_Transfer_Kit, _dh.Color_Na, statusValue, statusDescription, _deviceSerial, currentFunction)
            QueryTonerLevels(hostAddress, community, version, isoDate, statusNumber, printedCount, ResourceStrings.GetString(82410370), ResourceStrings.GetString(82410343), ResourceStrings.GetString(82410296), _dh.Transfer_Roller, _dh.Color_Na, statusValue, statusDescription, _deviceSerial, currentFunction)
            ' Only this call converts its _dh type value with CStr before passing it.
            QueryTonerLevels(hostAddress, community, version, isoDate, statusNumber, printedCount, ResourceStrings.GetString(82410269), ResourceStrings.GetString(82410750), ResourceStrings.GetString(82410707), CStr(_dh.Konica_Ozone_Filter), _dh.Color_Na, statusValue, statusDescription, _deviceSerial, currentFunction)
            ' Alerts come from this class's GetDeviceAlerts. Events come from _deviceEvents, which
            ' also receives the function, name, serial and base number for its records.
            Alertas = GetDeviceAlerts(hostAddress, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(hostAddress, community, version, currentFunction, _deviceName, _deviceSerial, statusNumber)

            ' The inner Try keeps failures in XML or inventory output apart from SNMP failures,
            ' and logs them under a fixed tag with the host and exception message.
            Try
                WriteXMLData(hostAddress, community, version, statusDescription, statusValue, currentFunction, logDate)
                ' hexStatus is still empty at this point. firstOid and secondOid are passed
                ' alongside the status fields so the inventory record can hold them.
                SaveInventoryReport(_deviceName, _deviceSerial, logDate, statusDescription, statusValue, currentFunction, hexStatus, hexDetail1, lastStatus, warningStatus, statusText, hostAddress, hexDetail2, firstOid, secondOid)
            Catch ex As Exception
                'Gravando LOG
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' Each log entry gets its own timestamp, and GravaLogError is called after the
                ' block of entries is complete.
                _errorLog.Add(Format(DateTime.Now(), "dd/MM/yyyy HH:mm:ss") + " [TRACKER:GetData.ikLoad_Konica_Minolta_Status_Hex]")
                _errorLog.Add(Format(DateTime.Now(), "dd/MM/yyyy HH:mm:ss") + " MessageError: " + hostAddress)
                _errorLog.Add(Format(DateTime.Now(), "dd/MM/yyyy HH:mm:ss") + " MessageError: " + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpSharpNet.SnmpException
            'Gravando LOG
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now(), "dd/MM/yyyy HH:mm:ss") + " Dispositivo não responde nas configurações padrões SNMP")
            _errorLog.Add(Format(DateTime.Now(), "dd/MM/yyyy HH:mm:ss") + " MessageError: " + hostAddress)
            _errorLog.Add(Format(DateTime.Now(), "dd/MM/yyyy HH:mm:ss") + " MessageError: " + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub
End Class

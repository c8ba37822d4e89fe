' Polls one printer over SNMP, turns the reply into page-counter and supply records, and passes
' them to the class's save, alert and report routines. A single Get request carries nineteen OIDs,
' and every later read picks its value by position in the reply. Results go into the shared
' _reportLines and _detailLines lists, which are cleared first, so after a call they hold only
' this device's rows. After the request the order is fixed: parse the reply, record the supplies,
' fetch alerts and events, then write the XML data and the inventory report. Each failure stage
' adds a framed block to _errorLog and flushes it through GravaLogError.
Imports System.Data.SqlClient

Imports SnmpSharpNet
Imports System.Text
Imports System.IO.Ports
Imports System.Management
Imports System.ServiceProcess

Partial Public Class GetData

#Region "Variaveis"

#End Region

#Region "Metodos"

  ''' <summary>
  ''' The reply is matched against versionText after trimming and upper-casing it, and community is
  ''' sent as the SNMP community string.
  ''' </summary>
  Private Sub QueryPrinterStatus7(ByVal hostAddress As String, ByVal community As String, ByVal versionText As String, ByVal detailed As Boolean)

    Try

      ' pkt is typed Object, so the .Pdu.VbList reads below are late-bound. Whatever packet the
      ' version branch creates is replaced by the reply that target.Request returns.
      Dim pkt As Object

      Dim communityString As OctetString = New OctetString(community)

      Dim agentParams As AgentParameters = New AgentParameters(communityString)

      Dim fixedValue1 As String = ResourceStrings.GetString(82443000)
      Dim fixedValue2 As String = ResourceStrings.GetString(82437233)

      Dim dateStamp As String
      Dim timestamp As String

      timestamp = Format(DateTime.Now, ResourceStrings.GetString(82439080))
      dateStamp = Format(DateTime.Now, ResourceStrings.GetString(82413824))

      ' These lists are class-level state shared with other code, so they are emptied before this
      ' device's rows are added.
      _reportLines.Clear()
      _detailLines.Clear()

      ' If versionText matches none of the cases, agentParams keeps the version its constructor
      ' gave it and pkt stays Nothing until the request assigns it.
      Select Case versionText.ToUpper.Trim
        Case ResourceStrings.GetString(82414588)
          'SNMP v1
          agentParams.Version = SnmpVersion.Ver1
          pkt = New SnmpV1Packet()
        Case ResourceStrings.GetString(82414568)
          'SNMP v2
          agentParams.Version = SnmpVersion.Ver2
          pkt = New SnmpV2Packet()
        Case ResourceStrings.GetString(82414564)
          agentParams.Version = SnmpVersion.Ver3
          pkt = New SnmpV3Packet()
      End Select

      Dim ip As IpAddress = New IpAddress(hostAddress)
      ' Port 161, 2000 ms timeout and 1 retry, as passed to the SnmpSharpNet UdpTarget
      ' constructor.
      Dim target As UdpTarget = New UdpTarget(CType(ip, System.Net.IPAddress), 161, 2000, 1)

      ' The order of the Add calls sets each value's index in the reply. For example, the ninth
      ' OID added is read back as VbList(8) for totalPages, so inserting or reordering an OID
      ' shifts every later read.
      Dim requestPdu As Pdu = New Pdu(PduType.Get)

      requestPdu.VbList.Add(ResourceStrings.GetString(82386066))
      requestPdu.VbList.Add(ResourceStrings.GetString(82439233))
      requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
      requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
      requestPdu.VbList.Add(ResourceStrings.GetString(82331539))
      requestPdu.VbList.Add(ResourceStrings.GetString(82337553))
      requestPdu.VbList.Add(ResourceStrings.GetString(82397990))
      requestPdu.VbList.Add(ResourceStrings.GetString(82398015))
      requestPdu.VbList.Add(ResourceStrings.GetString(82439498))
      requestPdu.VbList.Add(ResourceStrings.GetString(82331421))
      requestPdu.VbList.Add(ResourceStrings.GetString(82335991))

      requestPdu.VbList.Add(ResourceStrings.GetString(82442369))
      requestPdu.VbList.Add(ResourceStrings.GetString(82442309))
      requestPdu.VbList.Add(ResourceStrings.GetString(82442279))
      requestPdu.VbList.Add(ResourceStrings.GetString(82442715))
      requestPdu.VbList.Add(ResourceStrings.GetString(82437954))
      requestPdu.VbList.Add(ResourceStrings.GetString(82437894))
      requestPdu.VbList.Add(ResourceStrings.GetString(82442932))
      requestPdu.VbList.Add(ResourceStrings.GetString(82442856))

      ' Finally closes the UDP socket even when the request throws. An SnmpException from the
      ' request goes to the outer handler at the end of the method.
      Try
          pkt = target.Request(requestPdu, agentParams)
      Finally
          target.Close()
      End Try

      Dim infoText As String

      infoText = pkt.Pdu.VbList(0).Value.ToString()

      Dim profileName As String = ResourceStrings.GetString(82433320)

      Dim nameText As String = pkt.Pdu.VbList(1).Value.ToString()
      Dim locationText As String = pkt.Pdu.VbList(2).Value.ToString()

      Dim statusCode As String
      Dim statusText As String = String.Empty

      statusCode = pkt.Pdu.VbList(3).Value.ToString()

      ' If the code matches no case, statusText stays empty and is passed on to
      ' SaveInventoryReport that way.
      Select Case statusCode
        Case ResourceStrings.GetString(82437027)
          statusText = ResourceStrings.GetString(82436987)
        Case ResourceStrings.GetString(82437019)
          statusText = ResourceStrings.GetString(82436983)
        Case ResourceStrings.GetString(82437011)
          statusText = ResourceStrings.GetString(82436965)
        Case ResourceStrings.GetString(82437003)
          statusText = ResourceStrings.GetString(82436958)
        Case ResourceStrings.GetString(82436995)
          statusText = ResourceStrings.GetString(82436943)
      End Select

      Dim deviceId As String
      Dim extraText As String
      Dim hexText1 As String

      deviceId = pkt.Pdu.VbList(4).Value.ToString()
      extraText = pkt.Pdu.VbList(5).Value.ToString()
      ' A substring is removed before the text is passed to HexToString. VbList(7) on the next
      ' line gets the same treatment.
      hexText1 = HexToString(pkt.Pdu.VbList(6).Value.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))

      Dim hexText2 As String = HexToString(pkt.Pdu.VbList(7).Value.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))

      Dim totalPages As Integer
      Dim blackPages As Integer
      Dim colorPages As Integer

      ' CInt throws on a non-numeric value, and a short reply throws on a missing index. Neither
      ' is an SnmpException, so either one leaves the method uncaught before any report line is
      ' added.
      totalPages = CInt(pkt.Pdu.VbList(8).Value.ToString())
      blackPages = CInt(pkt.Pdu.VbList(9).Value.ToString())
      colorPages = CInt(pkt.Pdu.VbList(10).Value.ToString())

      ' All three rows share the same separator-joined prefix of device, serial, time and
      ' deviceId. They differ only in the label string and in which counter is appended: total,
      ' black, then color.
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & totalPages)
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443894) & blackPages)
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443870) & colorPages)

      ' Each supply is recorded and saved before the next one is read. A failure partway through
      ' keeps the earlier rows and saves, skips the rest, and still lets alerts, events and
      ' reports run below.
      Try

        Dim supplyId As String = String.Empty

        Dim serialDoc As String = CStr(_dh.Spl_Serial_Doc)
        Dim supplyExtra As String = String.Empty


        Dim supplyType As String
        Dim supplyLevel As Integer
        Dim supplyColor As String

        supplyType = _dh.Ink_Cartridge
        supplyLevel = 0
        supplyColor = String.Empty

        ' The field separator is stripped from the supply id so the id cannot add an extra field
        ' to the detail row.
        supplyId = pkt.Pdu.VbList(11).Value.ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
        supplyLevel = CInt(pkt.Pdu.VbList(12).Value.ToString)
        supplyColor = _dh.Color_Black
        supplyExtra = String.Empty

        _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & CStr(totalPages) & ResourceStrings.GetString(82438990) & supplyId & ResourceStrings.GetString(82438990) & serialDoc & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & supplyColor)

        ' Black and waste ink are saved with totalPages, while cyan, magenta and yellow are saved
        ' with colorPages. The detail rows always carry totalPages.
        SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, infoText, profileName, deviceId, _dh.Ink_Cartridge, _dh.Color_Black, supplyId, totalPages, serialDoc, supplyLevel)

        ' Each color reads a fixed pair of indices for id and level: cyan 13/14, magenta 15/16,
        ' yellow 17/18.
        supplyId = pkt.Pdu.VbList(13).Value.ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
        supplyLevel = CInt(pkt.Pdu.VbList(14).Value.ToString())
        supplyColor = _dh.Color_Cyan
        supplyExtra = String.Empty

        _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & CStr(totalPages) & ResourceStrings.GetString(82438990) & supplyId & ResourceStrings.GetString(82438990) & serialDoc & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & supplyColor)

        SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, infoText, profileName, deviceId, _dh.Ink_Cartridge, _dh.Color_Cyan, supplyId, colorPages, serialDoc, supplyLevel)

        supplyId = pkt.Pdu.VbList(15).Value.ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
        supplyLevel = CInt(pkt.Pdu.VbList(16).Value.ToString())
        supplyColor = _dh.Color_Magenta
        supplyExtra = String.Empty

        _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & CStr(totalPages) & ResourceStrings.GetString(82438990) & supplyId & ResourceStrings.GetString(82438990) & serialDoc & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & supplyColor)

        SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, infoText, profileName, deviceId, _dh.Ink_Cartridge, _dh.Color_Magenta, supplyId, colorPages, serialDoc, supplyLevel)

        supplyId = pkt.Pdu.VbList(17).Value.ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
        supplyLevel = CInt(pkt.Pdu.VbList(18).Value.ToString())
        supplyColor = _dh.Color_Yellow
        supplyExtra = String.Empty

        _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & CStr(totalPages) & ResourceStrings.GetString(82438990) & supplyId & ResourceStrings.GetString(82438990) & serialDoc & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & supplyColor)

        SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, infoText, profileName, deviceId, _dh.Ink_Cartridge, _dh.Color_Yellow, supplyId, colorPages, serialDoc, supplyLevel)

        ' Waste ink is not part of the batched reply. QueryValueText and QueryValueInt each send
        ' their own request with the same host, community and version.
        supplyType = _dh.Waste_Ink
        supplyId = QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82333931))
        supplyLevel = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82336463))
        supplyColor = _dh.Color_Na
        supplyExtra = String.Empty

        _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & CStr(totalPages) & ResourceStrings.GetString(82438990) & supplyId & ResourceStrings.GetString(82438990) & serialDoc & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & supplyColor)

        SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, infoText, profileName, deviceId, supplyType, supplyColor, supplyId, totalPages, serialDoc, supplyLevel)

      Catch ex As Exception

        ' The block is framed by the same marker string before and after, and each inner line is
        ' prefixed with the current time. GravaLogError is then called to write it out.
        _errorLog.Add(ResourceStrings.GetString(82438662))
        _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335931))
        _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostAddress)
        _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
        _errorLog.Add(ResourceStrings.GetString(82438662))

        Me.GravaLogError()

      End Try

      ' Runs whether or not the supply block failed, using the deviceId and totalPages parsed
      ' earlier.
      Alertas = GetDeviceAlerts(hostAddress, community, versionText)

      ' The result is stored in the member Eventos. The device's name, serial and total page count
      ' go along with the SNMP settings.
      Eventos = _deviceEvents.GetDeviceAlerts(hostAddress, community, versionText, deviceId, _deviceName, _deviceSerial, totalPages)

      Try

        ' If WriteXMLData throws, SaveInventoryReport is skipped for this poll.
        WriteXMLData(hostAddress, community, versionText, profileName, infoText, deviceId, timestamp)
        ' fixedValue1 and fixedValue2 are loaded once at the start of the method and are used only
        ' here.
        SaveInventoryReport(_deviceName, _deviceSerial, timestamp, profileName, infoText, deviceId, extraText, locationText, statusText, hexText1, hexText2, hostAddress, nameText, fixedValue1, fixedValue2)

      Catch ex As Exception

        _errorLog.Add(ResourceStrings.GetString(82438662))
        ' Same framed block as the supply handler, but with its own message string, so the log
        ' shows which stage failed.
        _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
        _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostAddress)
        _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
        _errorLog.Add(ResourceStrings.GetString(82438662))

        Me.GravaLogError()

      End Try

    Catch ex As SnmpSharpNet.SnmpException

      ' Only SnmpException is caught here. Any other exception raised outside the two inner
      ' handlers reaches the caller.
      _errorLog.Add(ResourceStrings.GetString(82438662))
      _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335860))
      _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostAddress)
      _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
      _errorLog.Add(ResourceStrings.GetString(82438662))

      Me.GravaLogError()

    End Try

  End Sub

#End Region

End Class

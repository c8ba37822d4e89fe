' Polls one printer over SNMP with a single Get request for fifteen values, then turns the reply
' into report lines, up to two supply-level records and an inventory record. Values are read from
' the reply by position, so the order of the VbList.Add calls fixes which index holds each
' reading. Readings go into the shared _reportLines and _detailLines lists, which are cleared at
' the start of each poll, and on to SaveSupplyLevel, WriteXMLData and SaveInventoryReport. Each
' supply reading has its own Try, so a bad value is logged and the poll goes on. SNMP failures are
' caught at the outer level and written through _errorLog and GravaLogError.
Imports SnmpSharpNet

Partial Public Class GetData

  ''' <summary>
  ''' as_ip is used both to build the SNMP target and, unchanged, for the alert, event and XML
  ''' calls, which receive the same community and protocol text.
  ''' </summary>
  Private Sub PollPrinter30(ByVal as_ip As String, ByVal an_community As String, ByVal comprot As String, ByVal ab_master_agent As Boolean)
    Try
      Dim lo_response As Object
      Dim lo_security_params As New OctetString(an_community)
      Dim loAgentParams As New AgentParameters(lo_security_params)

      Dim lo_equip_loc As String = ResourceStrings.GetString(82439336)
      Dim lo_equip_name As String = ResourceStrings.GetString(82439333)
      ' lo_sysdate is formatted once, so every report and detail line of this poll carries the
      ' same timestamp text even if the reads take time.
      Dim lo_sysdate As String = Format(Date.Now, ResourceStrings.GetString(82439080))

      ' This id is taken once and shared by both SaveSupplyLevel calls, so the toner and fuser
      ' readings of one poll carry the same id.
      Dim as_id As String = Format(Date.Now, ResourceStrings.GetString(82413824))

      ' Both lists are cleared before anything is read, so after the call they hold only this
      ' device's lines: one report line and at most two detail lines.
      _reportLines.Clear()
      _detailLines.Clear()

      ' The input is upper-cased and trimmed before comparison, so a case only matches if its
      ' resource text is already in that form. With no match, the agent version keeps its default
      ' and lo_response stays Nothing until Request assigns it.
      Select Case comprot.ToUpper.Trim
        Case ResourceStrings.GetString(82414588)
          loAgentParams.Version = SnmpVersion.Ver1
          lo_response = New SnmpV1Packet
        Case ResourceStrings.GetString(82414568)
          loAgentParams.Version = SnmpVersion.Ver2
          lo_response = New SnmpV2Packet
        Case ResourceStrings.GetString(82414564)
          loAgentParams.Version = SnmpVersion.Ver3
          lo_response = New SnmpV3Packet
      End Select

      ' The target uses UDP port 161 with a 2000 ms timeout and one retry, as SnmpSharpNet's
      ' UdpTarget takes them.
      Dim agent As New IpAddress(as_ip)
      'DEFINE O ALVO DO PACOTE
      Dim lo_target As New UdpTarget(CType(agent, System.Net.IPAddress), 161, 2000, 1)

      ' One Get PDU carries all fifteen identifiers. The first Add is reply index 0 and the last
      ' is index 14, and the CallByName reads below rely on exactly this order.
      Dim p As New Pdu(PduType.Get)

      'VARIAVEIS MIBID
      p.VbList.Add(ResourceStrings.GetString(82401073))
      p.VbList.Add(ResourceStrings.GetString(82392063))
      p.VbList.Add(ResourceStrings.GetString(82391976))
      p.VbList.Add(ResourceStrings.GetString(82439209))
      p.VbList.Add(ResourceStrings.GetString(82436139))
      p.VbList.Add(ResourceStrings.GetString(82439184))

      p.VbList.Add(ResourceStrings.GetString(82439468))
      p.VbList.Add(ResourceStrings.GetString(82439425))
      p.VbList.Add(ResourceStrings.GetString(82439906))
      p.VbList.Add(ResourceStrings.GetString(82439879))
      p.VbList.Add(ResourceStrings.GetString(82439832))
      p.VbList.Add(ResourceStrings.GetString(82439805))

      p.VbList.Add(ResourceStrings.GetString(82403079))
      p.VbList.Add(ResourceStrings.GetString(82399398))
      p.VbList.Add(ResourceStrings.GetString(82399447))

      'EXECUTA
      Try
          ' The reply replaces the packet object created in the Select Case. The earlier Select
          ' mainly sets loAgentParams.Version.
          lo_response = lo_target.Request(p, loAgentParams)
      Finally
          ' Closing in Finally releases the socket even when Request throws. The SnmpException
          ' then reaches the outer Catch.
          lo_target.Close()
      End Try

      'MONTA A VARIAVEL ASSIM QUE RECEBER O PACOTE DE RETORNO
      Dim lo_result As String = ResourceStrings.GetString(82402837)

      ' Each value is fetched late-bound in three steps by property name, with the middle step
      ' indexed by reply position, here 0. Its text is split on ';', so "abc;def;ghi" gives "abc"
      ' as fabricante, "def" as modelo, and the rest is ignored.
      Dim lo_sn_modelo() As String = CallByName(CallByName(CallByName(lo_response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString.Split(";")

      Dim lo_eq_fabricante As String = lo_sn_modelo(0)
      ' The index-0 value must contain at least one ';'. Otherwise this line throws
      ' IndexOutOfRangeException, which the outer SnmpException Catch does not handle, so the
      ' exception leaves the method.
      Dim lo_eq_modelo As String = lo_sn_modelo(1)
      Dim lo_equip_vendor As String = CallByName(CallByName(CallByName(lo_response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
      Dim lo_eq_serial As String = CallByName(CallByName(CallByName(lo_response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
      Dim lo_eq_ip As String = CallByName(CallByName(CallByName(lo_response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
      ' Index 5 must be numeric text. A failed CInt here is outside the per-supply Try blocks and
      ' leaves the method.
      Dim lo_snmp_count As Integer = CInt(CallByName(CallByName(CallByName(lo_response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString)

      Dim lo_color_kit As String = String.Empty
      Dim lo_color_kit_status As String = CallByName(CallByName(CallByName(lo_response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
      ' A status matching none of these cases leaves lo_color_kit empty, and the empty string is
      ' what SaveInventoryReport receives.
      Select Case lo_color_kit_status
        Case ResourceStrings.GetString(82437027)
          lo_color_kit = ResourceStrings.GetString(82436987)
        Case ResourceStrings.GetString(82437019)
          lo_color_kit = ResourceStrings.GetString(82436983)
        Case ResourceStrings.GetString(82437011)
          lo_color_kit = ResourceStrings.GetString(82436965)
        Case ResourceStrings.GetString(82437003)
          lo_color_kit = ResourceStrings.GetString(82436958)
        Case ResourceStrings.GetString(82436995)
          lo_color_kit = ResourceStrings.GetString(82436943)
      End Select

      ' The report line is added before any supply value is read, so it is present even when both
      ' supply reads fail.
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & lo_sysdate & ResourceStrings.GetString(82438990) & lo_eq_ip & ResourceStrings.GetString(82436922) & CStr(lo_snmp_count))


      'conta impressa preto
      Dim lo_kit_life As String = String.Empty
      Dim lo_kit_life_unit As String = String.Empty
      Dim lo_life As Integer = 0
      Dim lo_kit_position As String = String.Empty
      Dim lo_kit_capacity_percent As Integer = 0

      Try

        ' The first supply uses indices 12 (unit), 6 (life), 13 (position) and 14 (capacity
        ' percent), plus 8 and 7 for the percentage below.
        lo_kit_life_unit = CallByName(CallByName(CallByName(lo_response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim
        lo_kit_life = CallByName(CallByName(CallByName(lo_response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString
        lo_kit_position = CallByName(CallByName(CallByName(lo_response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim
        lo_kit_capacity_percent = CInt(CallByName(CallByName(CallByName(lo_response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString)
        ' "/" is floating division and CInt rounds half to even. Index 8 = 3 and index 7 = 8 give
        ' 37.5, stored as 38, while 1 and 8 give 12.5, stored as 12. A zero at index 7 gives
        ' Infinity or NaN, CInt throws, and the Catch below handles it.
        lo_life = CInt(CInt(CallByName(CallByName(CallByName(lo_response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(lo_response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)

        _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & lo_sysdate & ResourceStrings.GetString(82438990) & lo_eq_ip & ResourceStrings.GetString(82438990) & CStr(lo_snmp_count) & ResourceStrings.GetString(82438990) & lo_kit_life & ResourceStrings.GetString(82438990) & lo_kit_life_unit & ResourceStrings.GetString(82438990) & lo_kit_position & ResourceStrings.GetString(82438990) & _dh.Toner & ResourceStrings.GetString(82438990) & CStr(lo_life) & ResourceStrings.GetString(82438990) & _dh.Color_Black)
        ' as_id is shared with the second supply's SaveSupplyLevel call, and lo_result is passed
        ' unchanged.
        SaveSupplyLevel(_deviceName, _deviceSerial, as_id, lo_eq_fabricante, lo_result, lo_eq_ip, _dh.Toner, _dh.Color_Black, lo_kit_life, lo_snmp_count, lo_kit_capacity_percent, lo_kit_life_unit, lo_life)

      Catch ex As Exception
        ' Variables not yet read keep their empty or zero starting values here. The error text and
        ' ex.Message take the place of the life and unit fields, so the line shape differs from
        ' the success line.
        _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & lo_sysdate & ResourceStrings.GetString(82438990) & lo_eq_ip & ResourceStrings.GetString(82438990) & CStr(lo_snmp_count) & ResourceStrings.GetString(82401048) & ex.Message & ResourceStrings.GetString(82438990) & lo_kit_position & ResourceStrings.GetString(82438990) & _dh.Toner & ResourceStrings.GetString(82438990) & CStr(lo_life) & ResourceStrings.GetString(82438990) & _dh.Color_Black)
        _logger.SPL_Error(lo_eq_ip, ResourceStrings.GetString(82401029))
        _logger.SPL_Error(lo_eq_ip, ex.Message)
      End Try

      'conta longlife
      lo_kit_life = String.Empty
      lo_kit_life_unit = String.Empty
      lo_life = 0
      ' Position starts as "0", so a failed read below writes "0" in its error line, not an empty
      ' field.
      lo_kit_position = CStr(0)
      lo_kit_capacity_percent = 0

      Try
        lo_kit_life = CallByName(CallByName(CallByName(lo_response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString
        lo_kit_life_unit = ResourceStrings.GetString(82392178)
        lo_kit_position = ResourceStrings.GetString(82392178)
        ' The second supply does not read unit, position or capacity from the device. It uses a
        ' fixed resource text for both and -100 as the capacity value.
        lo_kit_capacity_percent = -100
        ' Same rounding as the first supply, with indices 11 over 10. Index 11 = 1 and index 10 =
        ' 4 give 25.
        lo_life = CInt(CInt(CallByName(CallByName(CallByName(lo_response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(lo_response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)
        _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & lo_sysdate & ResourceStrings.GetString(82438990) & lo_eq_ip & ResourceStrings.GetString(82438990) & CStr(lo_snmp_count) & ResourceStrings.GetString(82438990) & lo_kit_life & ResourceStrings.GetString(82438990) & lo_kit_life_unit & ResourceStrings.GetString(82438990) & lo_kit_position & ResourceStrings.GetString(82438990) & _dh.Fuser & ResourceStrings.GetString(82438990) & CStr(lo_life) & ResourceStrings.GetString(82438990) & _dh.Color_Na)

        SaveSupplyLevel(_deviceName, _deviceSerial, as_id, lo_eq_fabricante, lo_result, lo_eq_ip, _dh.Fuser, _dh.Color_Na, lo_kit_life, lo_snmp_count, lo_kit_capacity_percent, lo_kit_life_unit, lo_life)
      Catch ex As Exception
        _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & lo_sysdate & ResourceStrings.GetString(82438990) & lo_eq_ip & ResourceStrings.GetString(82438990) & CStr(lo_snmp_count) & ResourceStrings.GetString(82405594) & ex.Message & ResourceStrings.GetString(82438990) & lo_kit_position & ResourceStrings.GetString(82438990) & _dh.Fuser & ResourceStrings.GetString(82438990) & CStr(lo_life) & ResourceStrings.GetString(82438990) & _dh.Color_Na)
        _logger.SPL_Error(lo_eq_ip, ResourceStrings.GetString(82405575))
        _logger.SPL_Error(lo_eq_ip, ex.Message)
      End Try

      'verifica alertas do equipamento
      Alertas = Me.GetDeviceAlerts(as_ip, an_community, comprot)
      ' The alert and event reads run after both supplies and outside the inner Try. Only their
      ' SnmpExceptions are caught, by the outer handler.
      Eventos = _deviceEvents.GetDeviceAlerts(as_ip, an_community, comprot, lo_eq_ip, _deviceName, _deviceSerial, lo_snmp_count)

      'GRAVANDO FISICAMENTE OS DADOS DE SERVIÇO E CONTADOR
      Try

        'GRAVA XMLs
        WriteXMLData(as_ip, an_community, comprot, lo_result, lo_eq_fabricante, lo_eq_ip, lo_sysdate)

        'GRAVANDO TABELAS DO BANCO DE DADOS
        SaveInventoryReport(_deviceName, _deviceSerial, lo_sysdate, lo_result, lo_eq_fabricante, lo_eq_ip, lo_eq_modelo, lo_equip_vendor, lo_color_kit, String.Empty, String.Empty, as_ip, lo_eq_serial, lo_equip_loc, lo_equip_name)

      Catch ex As Exception
        ' The error block is framed by the same separator text at start and end, and each middle
        ' line is prefixed with the current time. If WriteXMLData throws, SaveInventoryReport is
        ' skipped.
        _errorLog.Add(ResourceStrings.GetString(82438662))
        _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
        _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & as_ip)
        _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
        _errorLog.Add(ResourceStrings.GetString(82438662))
        GravaLogError()
      End Try
    Catch sx As SnmpException
      ' Reached for SNMP errors from Request and from later calls. The same framed block is
      ' written as for storage errors, with a different heading text.
      _errorLog.Add(ResourceStrings.GetString(82438662))
      _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405532))
      _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & as_ip)
      _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & sx.Message)
      _errorLog.Add(ResourceStrings.GetString(82438662))
      GravaLogError()

    End Try
  End Sub

End Class

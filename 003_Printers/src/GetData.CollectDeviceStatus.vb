' Gathers one printer's page counters, supply levels and inventory data, turns them into delimited
' text rows and saves them, in two variants of the partial class GetData. CollectDeviceStatus
' combines SNMP reads (QueryValueText, QueryValueInt) with three HTTP pages whose
' semicolon-separated fields are parsed by RegexPantum. CollectDeviceSupplies reads SNMP only and
' records the total counter and one toner level. Both methods first reset the shared _reportLines
' and _detailLines lists and then fill them. They save each supply through SaveSupplyLevel, set
' Alertas and Eventos, and finish with WriteXMLData followed by SaveInventoryReport. Name and
' serial are read from the _deviceName and _deviceSerial fields rather than parameters, so those
' fields must hold the current device's values before either call.
Imports System.IO
Imports System.Management
Imports System.Net
Imports System.Text
Imports SnmpSharpNet

Partial Public Class GetData

  ''' <summary>
  ''' The outer handler catches only SnmpSharpNet.SnmpException. Any other exception thrown outside
  ''' the inner Try blocks leaves the method and reaches the caller with the lists partly filled.
  ''' This covers the SNMP reads before the HTTP pages, the total re-query, the name comparison and
  ''' the alert calls.
  ''' </summary>
  Private Sub CollectDeviceStatus(ByVal host As String, ByVal community As String, ByVal snmpVersion As String, ByVal detailed As Boolean)
    Try
      _logger.TraceLog(ResourceStrings.GetString(82430609), ResourceStrings.GetString(82339181))
      Dim inventoryTag As String = ResourceStrings.GetString(82439336)
      Dim inventoryGroup As String = ResourceStrings.GetString(82437233)
      Dim deviceId As String
      Dim timeStamp As String
      Dim dateStamp As String
      Dim statusCode As String
      timeStamp = Format(Date.Now, ResourceStrings.GetString(82439080))
      dateStamp = Format(Date.Now, ResourceStrings.GetString(82413824))
      ' Both lists are emptied so they hold only this device's rows. Rows then accumulate in call
      ' order: counter rows go to _reportLines and one row per supply goes to _detailLines.
      _reportLines.Clear()
      _detailLines.Clear()
      Dim modelTag As String = ResourceStrings.GetString(82430609)
      Dim protocolTag As String = ResourceStrings.GetString(82545117)
      Dim location As String = String.Empty
      Dim systemDescription As String = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82442456))
      Dim statusText As String = String.Empty
      statusCode = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82442432))
      ' If the returned code matches none of the five cases, statusText stays empty and is passed
      ' that way to SaveInventoryReport.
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
      deviceId = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82545096))
      Dim extraText1 As String = String.Empty
      Dim extraText2 As String = String.Empty
      Dim extraText3 As String = String.Empty
      ' This SNMP total is only a first value. A matching field in the first HTTP page replaces
      ' it, and the check after the pages queries it again if the result ends up zero.
      Dim totalPages As Integer = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82545064))
      Dim meterA As Integer
      Dim meterB As Integer
      Dim meterC As Integer
      Dim meterD As Integer
      Dim meterE As Integer
      Dim meterF As Integer
      Dim meterG As Integer
      Dim secondPageCount As Integer
      Dim adjustedTotal As Integer
      Dim extraCountA As Integer
      Dim extraCountB As Integer
      Dim extraCountSum As Integer
      ' Each counter starts at zero. A counter whose key never appears, or whose page request
      ' fails, is reported as 0.
      meterA = 0
      meterB = 0
      meterC = 0
      meterD = 0
      meterE = 0
      meterF = 0
      meterG = 0
      secondPageCount = 0
      adjustedTotal = 0
      extraCountA = 0
      extraCountB = 0
      extraCountSum = 0
      Try
        _logger.TraceLog(ResourceStrings.GetString(82430609), ResourceStrings.GetString(82545347))
        ' The URL is a resource prefix, the host and a page suffix, and the request method also
        ' comes from resources. Any exception in this block is logged and skips only the rest of
        ' this page. This includes a connection error, an error status raised by GetResponse or a
        ' failed read. totalPages and the meters then keep whatever values they already held.
        Dim statusRequest As HttpWebRequest = WebRequest.Create(ResourceStrings.GetString(82381403) + host + ResourceStrings.GetString(82545327))
        statusRequest.Method = ResourceStrings.GetString(82545281)
        Dim statusPage As String = String.Empty
        Using response As HttpWebResponse = statusRequest.GetResponse()
          Using reader As StreamReader = New StreamReader(response.GetResponseStream())
            statusPage = reader.ReadToEnd()
            _logger.TraceLog(ResourceStrings.GetString(82430609), statusPage)
          End Using
        End Using

        ' Each field is tested against every key on its own, so a field containing two keys sets
        ' both counters. If fields three and seven both contain the meterA key, the value parsed
        ' from field seven is kept.
        Dim statusFields As String() = statusPage.Split(";"c)
        For Each line As String In statusFields
          _logger.TraceLog(ResourceStrings.GetString(82545275), line)
          ' ToString on a String returns the same text, and Contains is an ordinal, case-sensitive
          ' substring test, so the key must appear exactly as stored.
          If line.ToString().Contains(ResourceStrings.GetString(82545258)) Then
            totalPages = RegexPantum(line)
          End If
          If line.ToString().Contains(ResourceStrings.GetString(82545238)) Then
            meterA = RegexPantum(line)
          End If
          If line.ToString().Contains(ResourceStrings.GetString(82545204)) Then
            meterB = RegexPantum(line)
          End If
          If line.ToString().Contains(ResourceStrings.GetString(82545183)) Then
            meterC = RegexPantum(line)
          End If
          If line.ToString().Contains(ResourceStrings.GetString(82545158)) Then
            meterD = RegexPantum(line)
          End If
          If line.ToString().Contains(ResourceStrings.GetString(82545634)) Then
            meterE = RegexPantum(line)
          End If
          If line.ToString().Contains(ResourceStrings.GetString(82545613)) Then
            meterF = RegexPantum(line)
          End If
          If line.ToString().Contains(ResourceStrings.GetString(82545588)) Then
            meterG = RegexPantum(line)
          End If
        Next
      Catch ex As Exception
        _logger.TraceLog(ResourceStrings.GetString(82430609), ResourceStrings.GetString(82545552) + ex.Message)
      End Try
      Try
        _logger.TraceLog(ResourceStrings.GetString(82430609), ResourceStrings.GetString(82545522))
        Dim counterRequest As HttpWebRequest = WebRequest.Create(ResourceStrings.GetString(82381403) + host + ResourceStrings.GetString(82545503))
        counterRequest.Method = ResourceStrings.GetString(82545281)
        Dim counterPage As String = String.Empty

        ' Only secondPageCount is taken from this page, using the same split-and-contains scheme.
        ' If the request fails, it stays 0 and adjustedTotal later equals totalPages.
        Using response2 As HttpWebResponse = counterRequest.GetResponse()
          Using reader2 As StreamReader = New StreamReader(response2.GetResponseStream())
            counterPage = reader2.ReadToEnd()
            _logger.TraceLog(ResourceStrings.GetString(82430609), counterPage)
          End Using
        End Using
        Dim counterFields As String() = counterPage.Split(";"c)
        For Each line In counterFields
          If line.ToString().Contains(ResourceStrings.GetString(82545470)) Then
            secondPageCount = RegexPantum(line)
          End If
        Next
      Catch ex As Exception
        _logger.TraceLog(ResourceStrings.GetString(82430609), ResourceStrings.GetString(82545552) + ex.Message)
      End Try
      Try
        _logger.TraceLog(ResourceStrings.GetString(82430609), ResourceStrings.GetString(82545435))
        Dim usageRequest As HttpWebRequest = WebRequest.Create(ResourceStrings.GetString(82381403) + host + ResourceStrings.GetString(82545412))
        usageRequest.Method = ResourceStrings.GetString(82545281)
        Dim usagePage As String = String.Empty

        Using response2 As HttpWebResponse = usageRequest.GetResponse()
          Using reader2 As StreamReader = New StreamReader(response2.GetResponseStream())
            usagePage = reader2.ReadToEnd()
            _logger.TraceLog(ResourceStrings.GetString(82430609), usagePage)
          End Using
        End Using
        ' Only the values matched by two of the four keys are kept, as extraCountA and
        ' extraCountB, which are later summed into a single row.
        Dim usageFields As String() = usagePage.Split(";"c)
        For Each line In usageFields
          If line.ToString().Contains(ResourceStrings.GetString(82545895)) Then
            RegexPantum(line)
          End If
          If line.ToString().Contains(ResourceStrings.GetString(82545858)) Then
            extraCountA = RegexPantum(line)
          End If
          If line.ToString().Contains(ResourceStrings.GetString(82545825)) Then
            RegexPantum(line)
          End If
          If line.ToString().Contains(ResourceStrings.GetString(82545800)) Then
            extraCountB = RegexPantum(line)
          End If
        Next
      Catch ex As Exception
        _logger.TraceLog(ResourceStrings.GetString(82430609), ResourceStrings.GetString(82545552) + ex.Message)
      End Try
      ' This runs when neither the SNMP read nor the first page gave a nonzero total, including
      ' when that page failed and the first query returned 0. The same SNMP value is requested
      ' once more, and a zero again is reported as 0.
      If totalPages.Equals(0) Then
        totalPages = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82545064))
      End If
      ' With totalPages 1500 and secondPageCount 300, adjustedTotal is 1200. With extraCountA 100
      ' and extraCountB 40, extraCountSum is 140. If the second count exceeds the total, the
      ' difference is negative and is written as such.
      adjustedTotal = totalPages - secondPageCount
      extraCountSum = extraCountB + extraCountA
      ' When the uppercased name equals the resource string, the subtraction is undone and the
      ' following assignment leaves totalPages unchanged. Each meter is set to Nothing, which for
      ' Integer is 0. For example, total 1500 and second 300 give adjustedTotal 1500, while
      ' secondPageCount and extraCountSum are still reported. A null _deviceName throws here, and
      ' the outer handler does not catch that exception.
      If _deviceName.ToUpper().Equals(ResourceStrings.GetString(82368035)) = True Then
        adjustedTotal = totalPages
        totalPages = adjustedTotal
        meterB = Nothing
        meterA = Nothing
        meterC = Nothing
        meterE = Nothing
        meterF = Nothing
        meterD = Nothing
        meterG = Nothing
      End If
      ' Every report row shares one prefix: name, serial, timestamp and deviceId joined by the
      ' separator resource string. A label resource string follows, with the Integer value
      ' appended directly after it. Rows are added as total, second, adjusted, summed extras, then
      ' meters C, B, E, F, D, G and A, and that is their order in _reportLines.
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & totalPages)
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437526) & secondPageCount)
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437538) & adjustedTotal)
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437485) & extraCountSum)
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82379870) & meterC)
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82392937) & meterB)
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82395569) & meterE)
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82545779) & meterF)
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82395528) & meterD)
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82401323) & meterG)
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82390642) & meterA)
      ' Any failure in this block drops the toner detail line and its save, and the message is logged.
      ' The drum reading below still runs.
      Try
        Dim tonerDescription As String = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82545762))
        Dim tonerPart As String = String.Empty
        Dim tonerExtra As String = String.Empty
        Dim tonerType As String
        Dim tonerLevel As Integer
        Dim tonerColor As String
        tonerType = _dh.Toner
        tonerLevel = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82545723))
        tonerColor = _dh.Color_Black
        ' A level of -3 from the query is stored as 1. Every other value, including other
        ' negatives such as -2, is kept as returned.
        If tonerLevel.Equals(-3) Then
          tonerLevel = 1
        End If
        ' The detail row has eleven separator-joined fields in fixed order: name, serial,
        ' timestamp, deviceId, totalPages, description, part, extra, type, level and color. Part
        ' and extra are always empty here.
        _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & tonerDescription & ResourceStrings.GetString(82438990) & tonerPart & ResourceStrings.GetString(82438990) & tonerExtra & ResourceStrings.GetString(82438990) & tonerType & ResourceStrings.GetString(82438990) & tonerLevel & ResourceStrings.GetString(82438990) & tonerColor)
        ' SaveSupplyLevel receives dateStamp rather than timeStamp, together with the final
        ' totalPages after any name-based override.
        SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, modelTag, protocolTag, deviceId, tonerType, tonerColor, tonerDescription, totalPages, tonerPart, tonerLevel)
      Catch ex As Exception
        _logger.TraceLog(ResourceStrings.GetString(82430609), ex.Message)
      End Try
      ' Any failure here drops the drum line and its save, logs the message, and the alerts and
      ' device record below are still produced.
      Try
        Dim drumDescription As String = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82545680))
        Dim drumPart As String = String.Empty
        Dim drumExtra As String = String.Empty
        Dim drumType As String
        Dim drumLevel As Integer
        Dim drumColor As String
        ' The drum block mirrors the toner block with its own description and level keys. Its type
        ' comes from _dh.Drum_Photoconductor, its color is the same _dh.Color_Black value, and -3
        ' is mapped to 1 in the same way.
        drumType = _dh.Drum_Photoconductor
        drumLevel = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82546167))
        drumColor = _dh.Color_Black
        If drumLevel.Equals(-3) Then
          drumLevel = 1
        End If
        _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & drumDescription & ResourceStrings.GetString(82438990) & drumPart & ResourceStrings.GetString(82438990) & drumExtra & ResourceStrings.GetString(82438990) & drumType & ResourceStrings.GetString(82438990) & drumLevel & ResourceStrings.GetString(82438990) & drumColor)
        SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, modelTag, protocolTag, deviceId, drumType, drumColor, drumDescription, totalPages, drumPart, drumLevel)
      Catch ex As Exception
        _logger.TraceLog(ResourceStrings.GetString(82430609), ex.Message)
      End Try
      ' Both alert calls sit outside any inner Try. An SnmpException here jumps to the outer
      ' handler and skips the XML write and the inventory save. The second call also receives
      ' deviceId, name, serial and the final totalPages.
      Alertas = GetDeviceAlerts(host, community, snmpVersion)
      Eventos = _deviceEvents.GetDeviceAlerts(host, community, snmpVersion, deviceId, _deviceName, _deviceSerial, totalPages)
      ' If the XML write fails, SaveInventoryReport is skipped and only the message is logged.
      Try
        WriteXMLData(host, community, snmpVersion, protocolTag, modelTag, deviceId, timeStamp)
        ' SaveInventoryReport receives timeStamp rather than dateStamp. extraText1, extraText2,
        ' extraText3 and location are always empty strings here, and inventoryTag and
        ' inventoryGroup come from resources.
        SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, protocolTag, modelTag, deviceId, extraText1, systemDescription, statusText, extraText2, extraText3, host, location, inventoryTag, inventoryGroup)
      Catch ex As Exception
        _logger.TraceLog(ResourceStrings.GetString(82430609), ResourceStrings.GetString(82544904) + ex.Message)
      End Try
    Catch ex As SnmpSharpNet.SnmpException
      ' The SNMP failure is logged with its own message prefix. Rows already added to the two
      ' lists stay in place.
      _logger.TraceLog(ResourceStrings.GetString(82430609), ResourceStrings.GetString(82546122) + ex.Message)
    End Try
  End Sub

  ''' <summary>
  ''' This SNMP-only variant fetches no HTTP pages, so the report gets just the total pages row and
  ''' the detail list only the toner row. It uses its own trace category, inventory group, model tag
  ''' and toner query keys. The status mapping, separators, save calls and exception handling match
  ''' CollectDeviceStatus.
  ''' </summary>
  Private Sub CollectDeviceSupplies(ByVal host As String, ByVal community As String, ByVal snmpVersion As String, ByVal detailed As Boolean)
    Try
      _logger.TraceLog(ResourceStrings.GetString(82430488), ResourceStrings.GetString(82339181))
      Dim inventoryTag As String = ResourceStrings.GetString(82439336)
      Dim inventoryGroup As String = ResourceStrings.GetString(82439333)
      Dim deviceId As String
      Dim timeStamp As String
      Dim dateStamp As String
      Dim statusCode As String
      timeStamp = Format(Date.Now, ResourceStrings.GetString(82439080))
      dateStamp = Format(Date.Now, ResourceStrings.GetString(82413824))
      _reportLines.Clear()
      _detailLines.Clear()
      Dim modelTag As String = ResourceStrings.GetString(82430488)
      Dim protocolTag As String = ResourceStrings.GetString(82545117)
      Dim location As String = String.Empty
      Dim systemDescription As String = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82442456))
      Dim statusText As String = String.Empty
      statusCode = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82442432))
      ' The mapping is the same as in CollectDeviceStatus, and an unmatched code leaves statusText
      ' empty.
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
      deviceId = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82545096))
      Dim extraText1 As String = String.Empty
      Dim extraText2 As String = String.Empty
      Dim extraText3 As String = String.Empty
      ' totalPages comes from a single SNMP read with no retry on zero. A 0 is written into the
      ' row and passed unchanged to the supply save and the event call.
      Dim totalPages As Integer = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82545064))
      ' This row uses the same prefix and total label as the first row of CollectDeviceStatus, so
      ' both methods produce a matching total row.
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & totalPages)
      ' A toner failure drops its detail line and save, logs the message, and the method then goes
      ' straight to alerts.
      Try
        Dim tonerDescription As String = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82545035))
        Dim tonerPart As String = String.Empty
        Dim tonerExtra As String = String.Empty
        Dim tonerType As String
        Dim tonerLevel As Integer
        Dim tonerColor As String
        tonerType = _dh.Toner
        tonerLevel = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82546085))
        tonerColor = _dh.Color_Black
        ' As in the other method, only -3 is replaced by 1. Other values are saved unchanged.
        If tonerLevel.Equals(-3) Then
          tonerLevel = 1
        End If
        ' The detail row uses the same eleven-field layout as the toner row of
        ' CollectDeviceStatus, with empty part and extra fields.
        _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & tonerDescription & ResourceStrings.GetString(82438990) & tonerPart & ResourceStrings.GetString(82438990) & tonerExtra & ResourceStrings.GetString(82438990) & tonerType & ResourceStrings.GetString(82438990) & tonerLevel & ResourceStrings.GetString(82438990) & tonerColor)
        SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, modelTag, protocolTag, deviceId, tonerType, tonerColor, tonerDescription, totalPages, tonerPart, tonerLevel)
      Catch ex As Exception
        _logger.TraceLog(ResourceStrings.GetString(82430488), ex.Message)
      End Try
      ' An SnmpException from either alert call skips the XML write and the inventory save,
      ' because it reaches the outer handler directly.
      Alertas = GetDeviceAlerts(host, community, snmpVersion)
      Eventos = _deviceEvents.GetDeviceAlerts(host, community, snmpVersion, deviceId, _deviceName, _deviceSerial, totalPages)
      Try
        ' WriteXMLData runs first, so if it throws, SaveInventoryReport is never called for this
        ' device.
        WriteXMLData(host, community, snmpVersion, protocolTag, modelTag, deviceId, timeStamp)
        SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, protocolTag, modelTag, deviceId, extraText1, systemDescription, statusText, extraText2, extraText3, host, location, inventoryTag, inventoryGroup)
      Catch ex As Exception
        _logger.TraceLog(ResourceStrings.GetString(82430488), ResourceStrings.GetString(82544904) + ex.Message)
      End Try
    Catch ex As SnmpSharpNet.SnmpException
      ' The message prefix resource differs from the one used by CollectDeviceStatus, so log
      ' entries show which method failed.
      _logger.TraceLog(ResourceStrings.GetString(82430488), ResourceStrings.GetString(82545386) + ex.Message)
    End Try
  End Sub

End Class

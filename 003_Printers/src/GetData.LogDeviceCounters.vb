' Polls one printer over SNMP in several variants that share one shape: read a serial and counter
' values from the device, rebuild the shared _reportLines list as delimited text lines, pass the
' values to the class's counter and supply helpers, write XML and save an inventory record, then
' refresh Alertas and Eventos. PollDeviceStatus3 and PollDeviceCounters2 send one multi-OID Get
' through UdpTarget and read the response by late binding, which needs Option Strict Off; the
' other variants fetch one value per call through QueryValueText and QueryValueInt. Every variant
' clears _reportLines first and reads _deviceName and _deviceSerial, so those fields must hold the
' current device before any call. An SnmpException is written to _errorLog and flushed with
' GravaLogError rather than rethrown.
Option Strict Off
Option Explicit On
Imports SnmpSharpNet

Partial Public Class GetData
#Region "Declarações"

#End Region

#Region "ObtemDados"
#Region "LogDeviceCounters"
    ''' <summary>
    ''' Obtém dados da impressora.
    ''' </summary>
    ''' <param name="pszIp">Ip</param>
    ''' <param name="pszCommunity">Community</param>
    ''' <param name="pszVersion">Version</param>
    Private Sub LogDeviceCounters(ByVal pszIp As String, ByVal pszCommunity As String, ByVal pszVersion As String)
        ' Only SnmpException is caught at this level. Any other exception raised outside the inner
        ' Try, such as a failed conversion, leaves the method and reaches the caller.
        Try
            Dim pduSn As String
            Dim insertDate As String
            Dim ConfigMessage As Int32
            Dim modelName As String
            Dim deviceType As String
            ' These two texts are loaded once and passed unchanged as the last two arguments of
            ' SaveInventoryReport.
            Dim ErroTnsTxt As String = ResourceStrings.GetString(82439336)
            Dim ErroMpsTxt As String = ResourceStrings.GetString(82439333)

            ' The timestamp is taken once, so every report line and the saved record for this poll
            ' carry the same value. The error-log entries format DateTime.Now again for each line.
            insertDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            ' _reportLines is a shared field, so clearing it here keeps lines from an earlier
            ' poll, or from another variant, out of this one.
            _reportLines.Clear()

            ' The model name is a fixed resource text chosen by this method, not a value read from
            ' the device.
            modelName = ResourceStrings.GetString(82386324)
            ' Each QueryValueText or QueryValueInt call is a separate request to the device. The
            ' same resource key 82387172 is the second OID in the batched Get of PollDeviceStatus3
            ' and PollDeviceCounters2.
            pduSn = QueryValueText(pszIp, pszCommunity, pszVersion, ResourceStrings.GetString(82387172))
            ConfigMessage = QueryValueInt(pszIp, pszCommunity, pszVersion, ResourceStrings.GetString(82387072))
            ' The second counter uses the same resource key, 82387688, that PollDeviceCounters2
            ' and the toner variants use for their second report line.
            Dim secondCounter As Int32 = QueryValueInt(pszIp, pszCommunity, pszVersion, ResourceStrings.GetString(82387688))
            deviceType = ResourceStrings.GetString(82390056)

            ' Every report line has the same prefix of device name, serial, timestamp and serial
            ' read from the device, joined by the separator text 82438990. Only the label text
            ' before the number changes between lines.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + insertDate + ResourceStrings.GetString(82438990) + pduSn + ResourceStrings.GetString(82436922) + CStr(ConfigMessage))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + insertDate + ResourceStrings.GetString(82438990) + pduSn + ResourceStrings.GetString(82437526) + CStr(secondCounter))
            ' ConfigMessage is passed for both of the last two parameters, so
            ' QueryPrinterCountersWithFallback receives the same count twice.
            QueryPrinterCountersWithFallback(pszIp, pszCommunity, pszVersion, modelName, pduSn, ConfigMessage, ConfigMessage)
            ' A failure writing XML or saving the record is logged here and polling still goes on
            ' to alerts and events. If WriteXMLData throws, SaveInventoryReport is skipped for this
            ' poll.
            Try
                WriteXMLData(pszIp, pszCommunity, pszVersion, deviceType, modelName, pduSn, insertDate)
                SaveInventoryReport(_deviceName, _deviceSerial, insertDate, deviceType, modelName, pduSn, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, pszIp, String.Empty, ErroTnsTxt, ErroMpsTxt)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            ' Alerts and events are refreshed only after the XML and save step, whether that step
            ' succeeded or was logged as an error.
            Alertas = GetDeviceAlerts(pszIp, pszCommunity, pszVersion)
            ' The events helper gets the serial and ConfigMessage read above, so it works from the
            ' values of this poll.
            Eventos = _deviceEvents.GetDeviceAlerts(pszIp, pszCommunity, pszVersion, pduSn, _deviceName, _deviceSerial, ConfigMessage)

        Catch ex As SnmpException
            ' The SNMP error entry records the target IP and the exception message on separate
            ' timestamped lines between two separator entries. It is then handed to GravaLogError,
            ' and nothing is rethrown.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + pszIp)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub
#End Region

#Region "PollDeviceStatus3"
    ''' <summary>
    ''' Obtém dados da impressora.
    ''' </summary>
    ''' <param name="pszIp">Ip</param>
    ''' <param name="pszCommunity">Community</param>
    ''' <param name="pszVersion">Version</param>
    Private Sub PollDeviceStatus3(ByVal pszIp As String, ByVal pszCommunity As String, ByVal pszVersion As String)
        ' Unlike LogDeviceCounters, this variant gets its values from one batched Get. A failure
        ' there skips the report lines, the save and the alert refresh for this poll.
        Try
            Dim ageV As Object
            Dim requestPdu As Pdu
            Dim pduSn As String
            Dim agent As AgentParameters
            Dim ConfigMessage As Int32
            Dim AdvisoryCode As Int32
            Dim _MCUCode As Int32
            Dim insertDate As String
            Dim modelName As String
            Dim Version As String
            Dim deviceType As String
            ' The community string is wrapped as an OctetString, and AgentParameters carries it
            ' and the SNMP version into the request.
            Dim oidOctetCommunity As New OctetString(pszCommunity)
            agent = New AgentParameters(oidOctetCommunity)
            Dim ErroTnsTxt As String = ResourceStrings.GetString(82439336)
            Dim ErroMpsTxt As String = ResourceStrings.GetString(82439333)

            insertDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            _reportLines.Clear()

            'Ver qual a versão de snmp
            Version = pszVersion.ToUpper.Trim
            ' The version text is upper-cased and trimmed before it is compared, so input like "
            ' v2c " matches the same case as "V2C" would. A null pszVersion throws
            ' NullReferenceException, which the SnmpException handler does not catch.
            Select Case Version
                Case ResourceStrings.GetString(82414588)
                    agent.Version = SnmpVersion.Ver1
                    ' The packet created in each case is replaced by the result of target.Request
                    ' below. The lasting effect of this Select is the value of agent.Version.
                    ageV = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agent.Version = SnmpVersion.Ver2
                    ageV = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agent.Version = SnmpVersion.Ver3
                    ageV = New SnmpV3Packet
            End Select

            ' The SnmpSharpNet IpAddress is converted to System.Net.IPAddress because UdpTarget
            ' takes that type.
            Dim Address As New IpAddress(pszIp)
            ' Arguments are port 161, a 2000 ms timeout and 1 retry, so an unreachable device
            ' holds this call for a few seconds before the request fails.
            Dim target As New UdpTarget(CType(Address, System.Net.IPAddress), 161, 2000, 1)

            ' Five OIDs go into one Get, so the device answers them in a single round trip.
            requestPdu = New Pdu(PduType.Get)
            requestPdu.VbList.Add(ResourceStrings.GetString(82386066))
            requestPdu.VbList.Add(ResourceStrings.GetString(82387172))
            requestPdu.VbList.Add(ResourceStrings.GetString(82390956))
            requestPdu.VbList.Add(ResourceStrings.GetString(82387112))
            requestPdu.VbList.Add(ResourceStrings.GetString(82387072))

            ' Close sits in a Finally so the UDP socket is released even when the request throws.
            ' The exception still propagates to the outer handler.
            Try
                ageV = target.Request(requestPdu, agent) 'Request
            Finally
                target.Close()
            End Try
            ' This fixed model-name resource differs from the ones chosen by the other variants.
            modelName = ResourceStrings.GetString(82389560)

            ' Each value is read through three chained late-bound property gets whose names come
            ' from resources. The middle get is given the positions 1 through 4, and position 0 is
            ' never requested here. ToString turns the returned object into text.
            pduSn = CallByName(CallByName(CallByName(ageV, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' CInt runs on the text form of the value. Non-numeric text raises
            ' InvalidCastException, which escapes this method because only SnmpException is
            ' caught.
            ConfigMessage = CInt(CallByName(CallByName(CallByName(ageV, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            ' AdvisoryCode and _MCUCode are still converted with CInt, so a non-numeric value at
            ' position 3 or 4 stops the method before any report line is written.
            AdvisoryCode = CInt(CallByName(CallByName(CallByName(ageV, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            _MCUCode = CInt(CallByName(CallByName(CallByName(ageV, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            deviceType = ResourceStrings.GetString(82390056)

            ' Only one report line is built here, for ConfigMessage. PollDeviceCounters2 adds a
            ' second line.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + insertDate + ResourceStrings.GetString(82438990) + pduSn + ResourceStrings.GetString(82436922) + CStr(ConfigMessage))
            ' The counter helper receives ConfigMessage taken from position 2 of the batched
            ' response, not from a separate query.
            QueryPrinterCountersWithFallback(pszIp, pszCommunity, pszVersion, modelName, pduSn, ConfigMessage, ConfigMessage)
            Try
                WriteXMLData(pszIp, pszCommunity, pszVersion, deviceType, modelName, pduSn, insertDate)
                SaveInventoryReport(_deviceName, _deviceSerial, insertDate, deviceType, modelName, pduSn, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, pszIp, String.Empty, ErroTnsTxt, ErroMpsTxt)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            ' The alert queries open their own requests with the same IP, community and version.
            ' They run after the batched target has already been closed.
            Alertas = GetDeviceAlerts(pszIp, pszCommunity, pszVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(pszIp, pszCommunity, pszVersion, pduSn, _deviceName, _deviceSerial, ConfigMessage)

        Catch ex As SnmpException
            ' A timeout or error in the batched Get lands here, so the log shows the IP and
            ' message, and nothing from this poll is saved.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + pszIp)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub
#End Region

#Region "PollDeviceCounters2"
    ''' <summary>
    ''' Obtém dados da impressora.
    ''' </summary>
    ''' <param name="pszIp">Ip</param>
    ''' <param name="pszCommunity">Community</param>
    ''' <param name="pszVersion">Version</param>
    Private Sub PollDeviceCounters2(ByVal pszIp As String, ByVal pszCommunity As String, ByVal pszVersion As String)
        ' This method follows the same batched Get and late-bound read as PollDeviceStatus3, then
        ' adds one separate counter query and a second report line.
        Try
            Dim ageV As Object
            Dim requestPdu As Pdu
            Dim pduSn As String
            Dim agent As AgentParameters
            Dim insertDate As String
            Dim ConfigMessage As Int32
            Dim AdvisoryCode As Int32
            Dim _MCUCode As Int32
            Dim modelName As String
            Dim Version As String
            Dim deviceType As String
            Dim oidOctetCommunity As New OctetString(pszCommunity)
            agent = New AgentParameters(oidOctetCommunity)
            Dim ErroTnsTxt As String = ResourceStrings.GetString(82439336)
            Dim ErroMpsTxt As String = ResourceStrings.GetString(82439333)

            insertDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            _reportLines.Clear()

            'Ver qual a versão de snmp
            Version = pszVersion.ToUpper.Trim
            Select Case Version
                Case ResourceStrings.GetString(82414588)
                    agent.Version = SnmpVersion.Ver1
                    ageV = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agent.Version = SnmpVersion.Ver2
                    ageV = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agent.Version = SnmpVersion.Ver3
                    ageV = New SnmpV3Packet
            End Select

            Dim Address As New IpAddress(pszIp)
            Dim target As New UdpTarget(CType(Address, System.Net.IPAddress), 161, 2000, 1)

            requestPdu = New Pdu(PduType.Get)
            requestPdu.VbList.Add(ResourceStrings.GetString(82386066))
            requestPdu.VbList.Add(ResourceStrings.GetString(82387172))
            requestPdu.VbList.Add(ResourceStrings.GetString(82390956))
            requestPdu.VbList.Add(ResourceStrings.GetString(82387112))
            requestPdu.VbList.Add(ResourceStrings.GetString(82387072))

            Try
                ageV = target.Request(requestPdu, agent) 'Request
            Finally
                target.Close()
            End Try
            ' Only this fixed model-name resource and the extra counter set this variant apart
            ' from PollDeviceStatus3.
            modelName = ResourceStrings.GetString(82389548)

            pduSn = CallByName(CallByName(CallByName(ageV, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ConfigMessage = CInt(CallByName(CallByName(CallByName(ageV, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            AdvisoryCode = CInt(CallByName(CallByName(CallByName(ageV, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            _MCUCode = CInt(CallByName(CallByName(CallByName(ageV, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            deviceType = ResourceStrings.GetString(82390056)
            ' This counter is fetched after the batched target is closed, as its own request, so
            ' it can fail independently with an SnmpException after the batched values were read.
            Dim secondCounter As Int32 = QueryValueInt(pszIp, pszCommunity, pszVersion, ResourceStrings.GetString(82387688))

            ' The two report lines are added in a fixed order, ConfigMessage first and the second
            ' counter after it, each with its own label resource.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + insertDate + ResourceStrings.GetString(82438990) + pduSn + ResourceStrings.GetString(82436922) + CStr(ConfigMessage))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + insertDate + ResourceStrings.GetString(82438990) + pduSn + ResourceStrings.GetString(82437526) + CStr(secondCounter))
            QueryPrinterCountersWithFallback(pszIp, pszCommunity, pszVersion, modelName, pduSn, ConfigMessage, ConfigMessage)
            Try
                WriteXMLData(pszIp, pszCommunity, pszVersion, deviceType, modelName, pduSn, insertDate)
                SaveInventoryReport(_deviceName, _deviceSerial, insertDate, deviceType, modelName, pduSn, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, pszIp, String.Empty, ErroTnsTxt, ErroMpsTxt)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            ' The refresh order matches the other variants: device alerts first, then the events
            ' helper with the serial and ConfigMessage.
            Alertas = GetDeviceAlerts(pszIp, pszCommunity, pszVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(pszIp, pszCommunity, pszVersion, pduSn, _deviceName, _deviceSerial, ConfigMessage)

        Catch ex As SnmpException
            ' Same SNMP error block as the other variants, covering both the batched Get and the
            ' separate counter query.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + pszIp)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub
#End Region

#Region "PollTonerSupplies"
    ''' <summary>
    ''' Obtém dados da impressora.
    ''' </summary>
    ''' <param name="pszIp">Ip</param>
    ''' <param name="pszCommunity">Community</param>
    ''' <param name="pszVersion">Version</param>
    Private Sub PollTonerSupplies(ByVal pszIp As String, ByVal pszCommunity As String, ByVal pszVersion As String)
        ' This toner variant reads identity texts and a status code as well as four counters, then
        ' passes two supply readings to ReadSnmpSample and ReadSnmpSampleDirect.
        Try
            Dim pduSn As String
            Dim insertDate As String
            Dim statusText As String
            Dim ConfigMessage As Int32
            Dim statusCode As String
            Dim modelName As String
            Dim InsertDateNotFormat As String
            Dim deviceType As String
            Dim ErroTnsTxt As String = ResourceStrings.GetString(82439336)
            Dim ErroMpsTxt As String = ResourceStrings.GetString(82439333)

            insertDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ' A second timestamp with a different format resource is taken here. Only the two
            ' supply readers receive it, while report lines and the saved record use insertDate.
            InsertDateNotFormat = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()

            ' This fixed model name is what the supply readers, WriteXMLData and
            ' SaveInventoryReport receive.
            modelName = ResourceStrings.GetString(82386398)
            pduSn = QueryValueText(pszIp, pszCommunity, pszVersion, ResourceStrings.GetString(82387172))
            ' Model, name and version texts are read only to be passed into SaveInventoryReport.
            ' The counter variants pass String.Empty in those positions.
            Dim pduModel As String = QueryValueText(pszIp, pszCommunity, pszVersion, ResourceStrings.GetString(82390491))
            Dim pduName As String = QueryValueText(pszIp, pszCommunity, pszVersion, ResourceStrings.GetString(82439233))
            Dim pduVersion As String = QueryValueText(pszIp, pszCommunity, pszVersion, ResourceStrings.GetString(82442456))
            ' The status code is kept as text, not converted to a number, so the Select below
            ' matches on exact string equality with each case resource.
            statusCode = QueryValueText(pszIp, pszCommunity, pszVersion, ResourceStrings.GetString(82442432))
            statusText = String.Empty

            ' statusCode is compared as text. A value matching none of the cases leaves statusText
            ' empty, and that empty text is what SaveInventoryReport receives.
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

            deviceType = ResourceStrings.GetString(82390056)
            ' ConfigMessage here comes from key 82390956, not from the key LogDeviceCounters uses
            ' for it.
            ConfigMessage = QueryValueInt(pszIp, pszCommunity, pszVersion, ResourceStrings.GetString(82390956))
            Dim secondCounter As Int32 = QueryValueInt(pszIp, pszCommunity, pszVersion, ResourceStrings.GetString(82387688))
            Dim thirdCounter As Int32 = QueryValueInt(pszIp, pszCommunity, pszVersion, ResourceStrings.GetString(82387072))
            ' The fourth counter reads the same key as ConfigMessage in a separate request, so the
            ' two values can differ if the device updates its count between the reads.
            Dim fourthCounter As Int32 = QueryValueInt(pszIp, pszCommunity, pszVersion, ResourceStrings.GetString(82390956))

            ' Four report lines are built in a fixed order. Each has the common device prefix,
            ' then one label resource and one counter.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + insertDate + ResourceStrings.GetString(82438990) + pduSn + ResourceStrings.GetString(82436922) + CStr(ConfigMessage))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + insertDate + ResourceStrings.GetString(82438990) + pduSn + ResourceStrings.GetString(82437526) + CStr(secondCounter))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + insertDate + ResourceStrings.GetString(82438990) + pduSn + ResourceStrings.GetString(82387370) + CStr(thirdCounter))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + insertDate + ResourceStrings.GetString(82438990) + pduSn + ResourceStrings.GetString(82387880) + CStr(fourthCounter))
            ' ConfigMessage fills both count parameters of the supply reader. The three resource
            ' texts, the two _dh members and the device type select what is read and how it is
            ' recorded.
            ReadSnmpSample(pszIp, pszCommunity, pszVersion, InsertDateNotFormat, ConfigMessage, ConfigMessage, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, modelName, ResourceStrings.GetString(82390056), _deviceSerial, pduSn)
            ' The Direct reader takes the same parameter layout, with its own three resource texts
            ' and a different pair of _dh members.
            ReadSnmpSampleDirect(pszIp, pszCommunity, pszVersion, InsertDateNotFormat, ConfigMessage, ConfigMessage, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Waste_Toner, _dh.Color_Na, modelName, ResourceStrings.GetString(82390056), _deviceSerial, pduSn)
            Try
                WriteXMLData(pszIp, pszCommunity, pszVersion, deviceType, modelName, pduSn, insertDate)
                ' Unlike the counter variants, this save passes the model, version, status text
                ' and name read from the device. The status text is empty when no case matched.
                SaveInventoryReport(_deviceName, _deviceSerial, insertDate, deviceType, modelName, pduSn, pduModel, pduVersion, statusText, String.Empty, String.Empty, pszIp, pduName, ErroTnsTxt, ErroMpsTxt)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            ' Alerts and events are refreshed only when all the reads above succeed. An
            ' SnmpException from any of them skips straight to the handler.
            Alertas = GetDeviceAlerts(pszIp, pszCommunity, pszVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(pszIp, pszCommunity, pszVersion, pduSn, _deviceName, _deviceSerial, ConfigMessage)

        Catch ex As SnmpException
            ' Any failed query in this variant, including the supply readers' own requests if they
            ' raise SnmpException, is logged here with the IP and message.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + pszIp)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub
#End Region

#Region "PollTonerSupplyAlerts"
    ''' <summary>
    ''' Obtém dados da impressora.
    ''' </summary>
    ''' <param name="pszIp">Ip</param>
    ''' <param name="pszCommunity">Community</param>
    ''' <param name="pszVersion">Version</param>
    Private Sub PollTonerSupplyAlerts(ByVal pszIp As String, ByVal pszCommunity As String, ByVal pszVersion As String)
        ' Apart from its fixed model-name resource, this method repeats the queries, report lines,
        ' supply reads and save of PollTonerSupplies step by step.
        Try
            Dim pduSn As String
            Dim insertDate As String
            Dim statusText As String
            Dim ConfigMessage As Int32
            Dim statusCode As String
            Dim modelName As String
            Dim InsertDateNotFormat As String
            Dim deviceType As String
            Dim ErroTnsTxt As String = ResourceStrings.GetString(82439336)
            Dim ErroMpsTxt As String = ResourceStrings.GetString(82439333)

            insertDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            InsertDateNotFormat = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()

            ' This model-name resource is the only value that separates this variant from
            ' PollTonerSupplies. It reaches the supply readers, the XML writer and the saved
            ' record.
            modelName = ResourceStrings.GetString(82386375)
            pduSn = QueryValueText(pszIp, pszCommunity, pszVersion, ResourceStrings.GetString(82387172))
            Dim pduModel As String = QueryValueText(pszIp, pszCommunity, pszVersion, ResourceStrings.GetString(82390491))
            Dim pduName As String = QueryValueText(pszIp, pszCommunity, pszVersion, ResourceStrings.GetString(82439233))
            Dim pduVersion As String = QueryValueText(pszIp, pszCommunity, pszVersion, ResourceStrings.GetString(82442456))
            statusCode = QueryValueText(pszIp, pszCommunity, pszVersion, ResourceStrings.GetString(82442432))
            statusText = String.Empty

            ' A status code matching no case leaves statusText empty for SaveInventoryReport.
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

            deviceType = ResourceStrings.GetString(82390056)
            ' As in PollTonerSupplies, ConfigMessage and the fourth counter come from the same key
            ' through two independent reads.
            ConfigMessage = QueryValueInt(pszIp, pszCommunity, pszVersion, ResourceStrings.GetString(82390956))
            Dim secondCounter As Int32 = QueryValueInt(pszIp, pszCommunity, pszVersion, ResourceStrings.GetString(82387688))
            Dim thirdCounter As Int32 = QueryValueInt(pszIp, pszCommunity, pszVersion, ResourceStrings.GetString(82387072))
            ' Each of these counter reads is a separate device request, so one failing read
            ' abandons the rest of the poll through the SnmpException handler.
            Dim fourthCounter As Int32 = QueryValueInt(pszIp, pszCommunity, pszVersion, ResourceStrings.GetString(82390956))

            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + insertDate + ResourceStrings.GetString(82438990) + pduSn + ResourceStrings.GetString(82436922) + CStr(ConfigMessage))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + insertDate + ResourceStrings.GetString(82438990) + pduSn + ResourceStrings.GetString(82437526) + CStr(secondCounter))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + insertDate + ResourceStrings.GetString(82438990) + pduSn + ResourceStrings.GetString(82387370) + CStr(thirdCounter))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + insertDate + ResourceStrings.GetString(82438990) + pduSn + ResourceStrings.GetString(82387880) + CStr(fourthCounter))
            ' The supply readers run before the XML and save step. An exception other than
            ' SnmpException raised by them leaves the method, skipping the save.
            ReadSnmpSample(pszIp, pszCommunity, pszVersion, InsertDateNotFormat, ConfigMessage, ConfigMessage, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, modelName, ResourceStrings.GetString(82390056), _deviceSerial, pduSn)
            ReadSnmpSampleDirect(pszIp, pszCommunity, pszVersion, InsertDateNotFormat, ConfigMessage, ConfigMessage, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Waste_Toner, _dh.Color_Na, modelName, ResourceStrings.GetString(82390056), _deviceSerial, pduSn)
            Try
                WriteXMLData(pszIp, pszCommunity, pszVersion, deviceType, modelName, pduSn, insertDate)
                ' The identity texts and the mapped status text go into fixed argument positions
                ' of SaveInventoryReport. Empty strings fill the two positions this variant has no
                ' data for.
                SaveInventoryReport(_deviceName, _deviceSerial, insertDate, deviceType, modelName, pduSn, pduModel, pduVersion, statusText, String.Empty, String.Empty, pszIp, pduName, ErroTnsTxt, ErroMpsTxt)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            ' This poll's alerts replace the previous contents of Alertas and Eventos once the
            ' save step has run.
            Alertas = GetDeviceAlerts(pszIp, pszCommunity, pszVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(pszIp, pszCommunity, pszVersion, pduSn, _deviceName, _deviceSerial, ConfigMessage)

        Catch ex As SnmpException
            ' This handler matches the other variants: separator, timestamped message, IP and
            ' exception text, separator, then GravaLogError.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + pszIp)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub
#End Region
#End Region

End Class

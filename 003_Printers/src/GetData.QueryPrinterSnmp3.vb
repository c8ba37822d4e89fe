Imports System.Xml
Imports System.IO
Imports SnmpSharpNet
Imports System.Net
Imports TorneRo.Printers.Library.SNMP

Partial Public Class GetData

    Private Sub QueryPrinterSnmp3(ByVal deviceAddress As String, ByVal community As String, ByVal connectionType As String, ByVal enabled As Boolean)

        Try

            Dim communityString As OctetString

            Dim agentParams As AgentParameters
            Dim requestPdu As Pdu
            Dim response As Object
            Dim reportDate As String

            communityString = New OctetString(community)
            agentParams = New AgentParameters(communityString)

            Dim profileDevices As String = ResourceStrings.GetString(82443000)
            Dim profileMps As String = ResourceStrings.GetString(82437233)

            reportDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            Dim dateTonner As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()
            _detailLines.Clear()

            Select Case connectionType.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    response = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    response = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    response = New SnmpV3Packet()
            End Select

            Dim agentAddress As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(deviceAddress)
            Dim target As UdpTarget = New UdpTarget(agentAddress, 161, 2000, 1)

            'Formação de PDU

            requestPdu = New Pdu(PduType.Get)

            'OIDs array

            requestPdu.VbList.Add(ResourceStrings.GetString(82412720))
            requestPdu.VbList.Add(ResourceStrings.GetString(82391976))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82390088))
            requestPdu.VbList.Add(ResourceStrings.GetString(82370789))
            requestPdu.VbList.Add(ResourceStrings.GetString(82370678))
            requestPdu.VbList.Add(ResourceStrings.GetString(82372839))
            requestPdu.VbList.Add(ResourceStrings.GetString(82372784))
            requestPdu.VbList.Add(ResourceStrings.GetString(82371448))
            requestPdu.VbList.Add(ResourceStrings.GetString(82371410))

            Try
                response = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try

            Dim StringSysDescr As String = response.Pdu.VbList(0).Value.ToString()
            Dim devicedescr As String() = StringSysDescr.Split(New Char() {" "c})

            Dim StringNome As String = response.Pdu.VbList(1).Value.ToString()
            Dim StringSpeed As String = response.Pdu.VbList(2).Value.ToString()
            Dim StringMacAddress As String = String.Empty
            Dim StringMacAdapt As String = CStr(response.Pdu.VbList(3).Value.ToString())
            Select Case StringMacAdapt
                Case ResourceStrings.GetString(82437027) : StringMacAddress = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019) : StringMacAddress = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011) : StringMacAddress = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003) : StringMacAddress = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995) : StringMacAddress = ResourceStrings.GetString(82436943)
            End Select

            Dim StringModel As String = HexToString(CStr(response.Pdu.VbList(4).Value.ToString()).Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim StringSerialnumber As String = HexToString(CStr(response.Pdu.VbList(5).Value.ToString()).Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim TonerValue1 As Integer = response.Pdu.VbList(6).Value.ToString()
            Dim TonerValue2 As Integer = response.Pdu.VbList(7).Value.ToString()
            Dim TonerValue3 As Integer = response.Pdu.VbList(8).Value.ToString()
            Dim TonerValue4 As Integer = response.Pdu.VbList(9).Value.ToString()
            Dim TonerValue5 As Integer = response.Pdu.VbList(10).Value.ToString()

            Dim FlagStatus As String = String.Empty
            Dim FlagAlerts As String = String.Empty

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & StringModel & ResourceStrings.GetString(82436922) & TonerValue1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & StringModel & ResourceStrings.GetString(82443894) & TonerValue2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & StringModel & ResourceStrings.GetString(82443870) & TonerValue3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & StringModel & ResourceStrings.GetString(82407848) & TonerValue4)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & StringModel & ResourceStrings.GetString(82407824) & TonerValue5)

            Try

                Dim sw As WebClient = New DeviceWebClient(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, deviceAddress))
                Dim result As String = sw.DownloadString(ResourceStrings.GetString(82381403) & deviceAddress & ResourceStrings.GetString(82370850))

                sw.Dispose()

                Dim existirDirHttpAux As Boolean = Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651)).Equals(False)

                If existirDirHttpAux = True Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651))
                End If

                Dim url As String = My.Application.Info.DirectoryPath & ResourceStrings.GetString(82396135) & deviceAddress & ResourceStrings.GetString(82402613) & Format(DateTime.Now, ResourceStrings.GetString(82374233)) & ResourceStrings.GetString(82414409)

                Try
                File.WriteAllText(url, result.Replace(ResourceStrings.GetString(82374220), String.Empty).Replace(ResourceStrings.GetString(82374214), String.Empty).Replace(ResourceStrings.GetString(82370823), String.Empty))

                Dim playXML As XmlDocument = New XmlDocument()
                playXML.XmlResolver = Nothing
                playXML.Load(url)

                Dim LifecyleLife As Integer = playXML.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371112)).SelectSingleNode(ResourceStrings.GetString(82374835)).InnerText
                Dim LifecyleLifeLeft As Integer = playXML.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371112)).SelectSingleNode(ResourceStrings.GetString(82374811)).InnerText

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & StringModel & ResourceStrings.GetString(82437485) & (LifecyleLife + LifecyleLifeLeft))

                Finally
                    File.Delete(url)
                End Try

            Catch ex As Exception

            End Try

            HP_Toner_LaserJet_XML(deviceAddress, dateTonner, StringSysDescr, StringModel, TonerValue1, TonerValue3)

            Alertas = GetDeviceAlerts(deviceAddress, community, connectionType)

            'Events

            Eventos = _deviceEvents.GetDeviceAlerts(deviceAddress, community, connectionType, StringModel, _deviceName, _deviceSerial, TonerValue1)

            Try

                WriteXMLData(deviceAddress, community, connectionType, devicedescr(0), StringSysDescr, StringModel, reportDate)

                SaveInventoryReport(_deviceName, _deviceSerial, reportDate, devicedescr(0), StringSysDescr, StringModel, StringSerialnumber, StringSpeed, StringMacAddress, FlagStatus, FlagAlerts, deviceAddress, StringNome, profileDevices, profileMps)

            Catch snmpex As Exception

                Dim sEx As Exception = snmpex

                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & sEx.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

        Catch ex As SnmpException

            Dim sEx As SnmpException = ex

            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82392920))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & deviceAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & sEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()

        End Try

    End Sub


End Class

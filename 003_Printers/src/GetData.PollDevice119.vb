' Polls one network printer over SNMP and over an HTTP page, then hands the combined readings to
' report, alert, event, XML and inventory routines of the same class. PollDevice119 clears the
' shared _reportLines and _detailLines buffers and sends one Get request for eight OIDs. It maps
' the status answer to a text and decodes four hex-encoded answers with HexToString. It then sums
' fixed line positions of the page into two counters and their total. Those values feed three
' report lines and a fixed sequence of helper calls, and failures are recorded through _errorLog
' and GravaLogError.
Imports System.Security.Cryptography
Imports System.Text
Imports System.Net
Imports System.Security.Permissions
Imports Microsoft.Win32
Imports System.ServiceProcess
Imports System.Management
Imports System.Text.RegularExpressions.Regex
Imports System.Data.SqlClient
Imports System.Security
Imports TorneRo.Resources.Library.Associations
Imports SnmpSharpNet


Imports TorneRo.Resources.Library


Partial Public Class GetData

#Region " Declara"
    'Declaração das variáveis globais

    'Variável de Objeto de eventos

#End Region

#Region " Impressoras na Rede "
    ''' <summary>
    ''' The version argument is upper-cased and trimmed before matching, so letter case and
    ''' surrounding spaces do not affect the choice; community is wrapped in an OctetString for the
    ''' agent parameters.
    ''' </summary>
    Private Sub PollDevice119(ByVal host As String, ByVal community As String, ByVal version As String, ByVal flag As Boolean)
        Try
            Dim array As String()
            Dim packet As Object
            Dim pdu As Pdu
            Dim tonerSize, status, dateText, statusCode As String
            Dim agentParams As AgentParameters
            Dim deviceInfo As String
            Dim despertador2, despertador3 As Integer
            Dim versionText As String
            Dim sn2 As Integer

            Dim communityString As New OctetString(community)
            agentParams = New AgentParameters(communityString)

            ' hail and comp are not used in this method except as the last two arguments of
            ' SaveInventoryReport.
            Dim hail As String = ResourceStrings.GetString(82443000)
            Dim comp As String = ResourceStrings.GetString(82439333)

            ' The timestamp is formatted once, so all three report lines and the XML and inventory
            ' calls share the same date text.
            dateText = Format(Date.Now, ResourceStrings.GetString(82439080))

            ' The shared buffers are emptied first so lines from an earlier poll are not mixed
            ' with this device's lines.
            _reportLines.Clear()
            _detailLines.Clear()
            versionText = version.ToUpper.Trim

            ' If the text matches none of the three cases, the version stays as the
            ' AgentParameters constructor left it, and packet stays Nothing until the request
            ' result replaces it.
            Select Case versionText
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet
            End Select


            Dim ip As New SnmpSharpNet.IpAddress(host)
            ' UDP port 161 with a 2000 ms timeout and one retry.
            Dim target As New UdpTarget(ip, 161, 2000, 1)

            pdu = New Pdu(PduType.Get)

            ' The order of these eight adds fixes the VbList indexes read below: 0 device info, 1
            ' and 2 info1 and info2, 3 status code, 4 to 7 hex-encoded values.
            pdu.VbList.Add(ResourceStrings.GetString(82412720))
            pdu.VbList.Add(ResourceStrings.GetString(82391976))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82368311))
            pdu.VbList.Add(ResourceStrings.GetString(82370789))
            pdu.VbList.Add(ResourceStrings.GetString(82436187))
            pdu.VbList.Add(ResourceStrings.GetString(82370581))

            ' Finally closes the target even when Request throws, and an SnmpException from
            ' Request then reaches the outer Catch.
            Try
                packet = target.Request(pdu, agentParams)
            Finally
                target.Close()
            End Try

            ' packet is declared As Object, so Pdu and VbList are resolved late-bound at run time.
            deviceInfo = packet.Pdu.VbList(0).Value.ToString()
            deviceInfo.Split(New Char() {" "c})

            Dim info1 As String = packet.Pdu.VbList(1).Value.ToString
            Dim info2 As String = packet.Pdu.VbList(2).Value.ToString

            status = String.Empty

            statusCode = packet.Pdu.VbList(3).Value.ToString
            ' A status code that matches no case leaves status as the empty string set above.
            Select Case statusCode
                Case ResourceStrings.GetString(82437027)
                    status = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    status = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    status = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    status = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    status = ResourceStrings.GetString(82436943)

            End Select

            ' Five substrings are stripped before HexToString decodes the rest, and the same chain
            ' is applied to answers 4, 5, 7 and 6; note valor reads index 7 and valor2 reads index
            ' 6.
            tonerSize = HexToString(packet.Pdu.VbList(4).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Toner_Level As String = HexToString(packet.Pdu.VbList(5).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim valor As String = HexToString(packet.Pdu.VbList(7).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim valor2 As String = HexToString(packet.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            array = Web_Request(ResourceStrings.GetString(82381403) & host & ResourceStrings.GetString(82377966), ResourceStrings.GetString(82313597)).Split(Chr(13))
            ' Every fourth line from 302 to 354 is summed, fourteen lines in all, while
            ' despertador3 sums the lines one position later; if each of those fourteen lines held
            ' 10, despertador2 would be 140.
            despertador2 = CInt(array(302)) + CInt(array(306)) + CInt(array(310)) + CInt(array(314)) + CInt(array(318)) + CInt(array(322)) + CInt(array(326)) + CInt(array(330)) + CInt(array(334)) + CInt(array(338)) + CInt(array(342)) + CInt(array(346)) + CInt(array(350)) + CInt(array(354))
            despertador3 = CInt(array(303)) + CInt(array(307)) + CInt(array(311)) + CInt(array(315)) + CInt(array(319)) + CInt(array(323)) + CInt(array(327)) + CInt(array(331)) + CInt(array(335)) + CInt(array(339)) + CInt(array(343)) + CInt(array(347)) + CInt(array(351)) + CInt(array(355))
            ' With despertador2 = 140 and despertador3 = 60, sn2 = 200.
            sn2 = despertador3 + despertador2
            Dim Toner_Level2 As Integer = despertador2
            Dim Toner_Level3 As Integer = despertador3


            ' The three lines share the prefix of name, serial, date and toner size, and differ
            ' only in the suffix label and in the value: the total, then each counter.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & tonerSize & ResourceStrings.GetString(82436922) & sn2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & tonerSize & ResourceStrings.GetString(82443894) & Toner_Level2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & tonerSize & ResourceStrings.GetString(82443870) & Toner_Level3)

            ' The two counters are passed separately, and the total is not passed.
            Call HP_TonerOnly_BCMY_SNMP_5550(host, community, version, _deviceName, _deviceSerial, deviceInfo, tonerSize, despertador2, despertador3)

            ' Alertas and Eventos are class members overwritten on each poll; the event call also
            ' receives the total sn2.
            Alertas = GetDeviceAlerts(host, community, version)

            Eventos = _deviceEvents.GetDeviceAlerts(host, community, version, tonerSize, _deviceName, _deviceSerial, sn2)

            ' This inner block keeps a failure in the XML or inventory write from escaping,
            ' although the report lines and helper calls above have already run.
            Try
                WriteXMLData(host, community, version, ResourceStrings.GetString(82433432), deviceInfo, tonerSize, dateText)
                SaveInventoryReport(_deviceName, _deviceSerial, dateText, ResourceStrings.GetString(82433432), deviceInfo, tonerSize, Toner_Level, info2, status, valor, valor2, host, info1, hail, comp)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try


        Catch Excp As SnmpSharpNet.SnmpException
            'Verificar e gravar elementos no log
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' An SNMP failure logs its host and message between two separator entries, then
            ' GravaLogError is called, and the method returns without building any report lines.
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82375120))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Excp.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub
#End Region

End Class

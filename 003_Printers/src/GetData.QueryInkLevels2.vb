' Polls one printer over SNMP and over HTTP, and turns both answers into report lines and
' hand-offs to other members of GetData. An SNMP Get for six values gives the name, identity and
' status fields. The device then returns an XML document, which is saved to a file under the
' application folder, parsed for counters and deleted. Each counter becomes one line in the shared
' _reportLines, built as _deviceName, _deviceSerial, pollDate and printerSerial joined by one
' separator, then a label and the value. Only an SnmpException is caught at the outer level, while
' failures in the HTTP and XML stage are logged and skip the three closing calls.
Imports System.IO
Imports System.Data.SqlClient
Imports System.Management
Imports SnmpSharpNet
Imports System.Security.Cryptography.X509Certificates
Imports System.Net
Imports System.Xml
Imports System.ServiceProcess
Imports System.Net.Security
Partial Public Class GetData

#Region " HP Ink printer models : Officejet, officejet Pro K(T)(C)(CM) "

    ''' <summary>
    ''' The flag parameter is not read anywhere in this method.
    ''' </summary>
    Private Sub QueryInkLevels2(ByVal deviceIp As String, ByVal community As String, ByVal versionName As String, ByVal flag As Boolean)
        _logger.TraceLog(ResourceStrings.GetString(82326008) & deviceIp, ResourceStrings.GetString(82358185))
        Try
            Dim communityString As New OctetString(community)
            Dim agentParams As New AgentParameters(communityString)
            Dim fixedValue1 As String = ResourceStrings.GetString(82443000)
            Dim fixedValue2 As String = ResourceStrings.GetString(82439333)
            ' pollDate is part of every report line, but pollTime only goes to
            ' HP_Ink_OfficeJet_MCYK_XML.
            Dim pollDate As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim pollTime As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' _reportLines is shared state, and it is emptied before any work starts, so lines
            ' from an earlier poll are gone even if this poll fails early.
            _reportLines.Clear()
            Dim packet As Object = Nothing
            ' The input is upper-cased and trimmed, but the resource values are not, so they must
            ' already be upper-case with no spaces to ever match. If no case matches, agentParams
            ' keeps its default version and packet stays Nothing until Request assigns it.
            Select Case versionName.ToUpper().Trim()
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet()
            End Select
            Dim agentAddress As New SnmpSharpNet.IpAddress(deviceIp)
            ' The arguments are port 161, a 2000 millisecond timeout and one retry, following the
            ' SnmpSharpNet UdpTarget constructor order.
            Dim target As New UdpTarget(CType(agentAddress, System.Net.IPAddress), 161, 2000, 1)
            ' The six entries are added in a fixed order, and the later late-bound reads pick
            ' values by the positions 0 to 5 in that same order.
            Dim request As New Pdu(PduType.Get)
            request.VbList.Add(ResourceStrings.GetString(82412720))
            request.VbList.Add(ResourceStrings.GetString(82391976))
            request.VbList.Add(ResourceStrings.GetString(82439209))
            request.VbList.Add(ResourceStrings.GetString(82436139))
            request.VbList.Add(ResourceStrings.GetString(82368311))
            request.VbList.Add(ResourceStrings.GetString(82371372))
            Try
                ' The Finally block closes the UDP socket even when the request throws. The
                ' exception then reaches the outer handler if it is an SnmpException, and the
                ' caller otherwise.
                packet = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try
            ' Three late-bound reads by name walk the response, and the middle read takes the
            ' index. Any failure here, such as a Nothing packet, is not an SnmpException, so it
            ' escapes this method.
            Dim printerName As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim deviceType As String = ResourceStrings.GetString(82433432)
            Dim printerInfo1 As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim printerInfo2 As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' Five resource-defined substrings are removed from the raw value before HexToString
            ' converts what is left. printerInfo5 below goes through the same cleanup.
            Dim printerSerial As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim printerInfo5 As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            _logger.TraceLog(ResourceStrings.GetString(82326008) & deviceIp, printerName)
            _logger.TraceLog(ResourceStrings.GetString(82326008) & deviceIp, deviceType)
            _logger.TraceLog(ResourceStrings.GetString(82326008) & deviceIp, printerInfo1)
            _logger.TraceLog(ResourceStrings.GetString(82326008) & deviceIp, printerInfo2)
            _logger.TraceLog(ResourceStrings.GetString(82326008) & deviceIp, printerSerial)
            _logger.TraceLog(ResourceStrings.GetString(82326008) & deviceIp, printerInfo5)
            Dim statusText As String = String.Empty
            ' Index 3 holds the status and is read separately from the other five values. If it
            ' matches none of the five cases, statusText stays empty and is logged and saved as
            ' empty.
            Dim statusCode As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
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
            _logger.TraceLog(ResourceStrings.GetString(82326008) & deviceIp, statusText)
            ' Everything from the HTTP download to SaveInventoryReport shares this handler. One
            ' failure logs readEx.Message and skips the remaining steps, but report lines already
            ' added stay in _reportLines.
            Try
                Dim totalCount As Integer = 0
                Dim firstCount As Integer = 0
                Dim secondCount As Integer = 0
                Dim supplySize As Integer = 0
                Dim supplyUsed As Integer = 0
                Dim supplyLeft As Integer = 0
                Dim extraCount1 As Integer = 0
                Dim extraCount2 As Integer = 0
                Dim cartridgeSize As Integer = 0
                Dim cartridgeUsed As Integer = 0
                Dim cartridgeLeft As Integer = 0
                Dim referenceCount As Integer

                Dim client As New WebClient()
                ' The URL is a resource prefix, then the device address, then a resource suffix.
                Dim response As String = client.DownloadString(ResourceStrings.GetString(82381403) & deviceIp & ResourceStrings.GetString(82370850))
                client.Dispose()
                ' The folder is created before the file write that needs it, because
                ' File.WriteAllText does not create missing directories.
                Dim dirMissing As Boolean = Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651)).Equals(False)
                If dirMissing Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651))
                End If
                ' The path contains the device address and a formatted timestamp, so polls of
                ' different devices, or of one device at different times, write separate files.
                Dim xmlPath As String = My.Application.Info.DirectoryPath & ResourceStrings.GetString(82396135) & deviceIp & ResourceStrings.GetString(82402613) & Format(DateTime.Now, ResourceStrings.GetString(82374233)) & ResourceStrings.GetString(82414409)
                ' The Finally block deletes the temporary file whether parsing succeeds or throws.
                ' A failure from File.Delete itself would reach the readEx handler.
                Try
                ' Two resource-defined substrings are removed from the response before it is saved
                ' and loaded as XML.
                File.WriteAllText(xmlPath, response.Replace(ResourceStrings.GetString(82374220), String.Empty).Replace(ResourceStrings.GetString(82370823), String.Empty))
                Dim doc As New XmlDocument()
                ' With no resolver, Load does not fetch external resources such as DTDs or
                ' entities that the device's document might point to.
                doc.XmlResolver = Nothing
                doc.Load(xmlPath)

                ' Each counter is read by walking three nodes by name and converting InnerText
                ' with CInt. A missing node throws NullReferenceException and non-numeric text
                ' throws InvalidCastException, and both end this stage through readEx.
                totalCount = CInt(doc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
                firstCount = CInt(doc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371252)).InnerText)
                secondCount = CInt(doc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371216)).InnerText)
                ' referenceCount is the text of the first child of a different element, not a
                ' named node.
                referenceCount = CInt(doc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371193)).ChildNodes(0).InnerText)

                Dim chkpages As Boolean
                ' For two device names only, a totalCount below referenceCount is raised to it.
                ' For example, totalCount 1200 and referenceCount 1500 give 1500, while 1800 stays
                ' 1800. The raised value is used in the first report line and passed to
                ' HP_Ink_OfficeJet_MCYK_XML.
                chkpages = _deviceName.ToUpper().Equals(ResourceStrings.GetString(82382441)) And totalCount < referenceCount
                If chkpages Then
                    totalCount = referenceCount
                End If
                Dim chkpages2 As Boolean
                chkpages2 = _deviceName.ToUpper().Equals(ResourceStrings.GetString(82388431)) And totalCount < referenceCount
                If chkpages2 Then
                    totalCount = referenceCount
                End If

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pollDate & ResourceStrings.GetString(82438990) & printerSerial & ResourceStrings.GetString(82436922) & totalCount)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pollDate & ResourceStrings.GetString(82438990) & printerSerial & ResourceStrings.GetString(82443894) & firstCount)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pollDate & ResourceStrings.GetString(82438990) & printerSerial & ResourceStrings.GetString(82443870) & secondCount)
                ' This line reports the sum of the two counts, so secondCount 300 and firstCount
                ' 700 give 1000.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pollDate & ResourceStrings.GetString(82438990) & printerSerial & ResourceStrings.GetString(82443833) & (secondCount + firstCount))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pollDate & ResourceStrings.GetString(82438990) & printerSerial & ResourceStrings.GetString(82371168) & referenceCount)

                ' These three values come from a different element but use the same child names as
                ' totalCount, firstCount and secondCount.
                supplySize = CInt(doc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
                supplyUsed = CInt(doc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371252)).InnerText)
                supplyLeft = CInt(doc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371216)).InnerText)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pollDate & ResourceStrings.GetString(82438990) & printerSerial & ResourceStrings.GetString(82437526) & supplySize)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pollDate & ResourceStrings.GetString(82438990) & printerSerial & ResourceStrings.GetString(82407848) & supplyUsed)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pollDate & ResourceStrings.GetString(82438990) & printerSerial & ResourceStrings.GetString(82407824) & supplyLeft)

                extraCount1 = CInt(doc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371112)).SelectSingleNode(ResourceStrings.GetString(82371095)).InnerText)
                extraCount2 = CInt(doc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371580)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
                ' extraCount2 is reported before extraCount1, the reverse of the order in which
                ' they are read.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pollDate & ResourceStrings.GetString(82438990) & printerSerial & ResourceStrings.GetString(82437499) & extraCount2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pollDate & ResourceStrings.GetString(82438990) & printerSerial & ResourceStrings.GetString(82437485) & extraCount1)

                Try
                    Dim idx_cartridge As Integer = 0
                    ' The loop scans the children of the element that held totalCount, logs one
                    ' child's text for each, and stops at the first child whose text equals a
                    ' resource value. Indexes 0 to 1000 are tried, which is 1001 passes in all.
                    Do
                        Try
                            ' Past the last child, ChildNodes returns Nothing and this line
                            ' throws. The catch below logs it and the loop moves on, so a document
                            ' with no matching child logs up to 1001 failures.
                            _logger.TraceLog(ResourceStrings.GetString(82326008) & deviceIp, doc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).ChildNodes(idx_cartridge).SelectSingleNode(ResourceStrings.GetString(82314963)).InnerText)
                            Dim isMatch As Boolean = doc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).ChildNodes(idx_cartridge).SelectSingleNode(ResourceStrings.GetString(82314963)).InnerText.Equals(ResourceStrings.GetString(82314951))
                            If isMatch Then
                                cartridgeSize = CInt(doc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).ChildNodes(idx_cartridge).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
                                cartridgeUsed = CInt(doc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).ChildNodes(idx_cartridge).SelectSingleNode(ResourceStrings.GetString(82371252)).InnerText)
                                ' The remainder is computed here rather than read from the
                                ' document, so a size of 500 with 120 used gives 380.
                                cartridgeLeft = cartridgeSize - cartridgeUsed
                                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pollDate & ResourceStrings.GetString(82438990) & printerSerial & ResourceStrings.GetString(82380239) & cartridgeSize)
                                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pollDate & ResourceStrings.GetString(82438990) & printerSerial & ResourceStrings.GetString(82380222) & cartridgeUsed)
                                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pollDate & ResourceStrings.GetString(82438990) & printerSerial & ResourceStrings.GetString(82380196) & cartridgeLeft)
                                ' Only the first matching child is reported, and any later matches
                                ' are ignored.
                                Exit Do
                            End If
                        Catch loopEx As Exception
                            _logger.TraceLog(ResourceStrings.GetString(82326008) & deviceIp, ResourceStrings.GetString(82314924) & loopEx.Message)
                        End Try
                        idx_cartridge = idx_cartridge + 1
                    Loop While idx_cartridge <= 1000
                Catch listEx As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82326008) & deviceIp, ResourceStrings.GetString(82314911) & listEx.Message)
                End Try
                Finally
                    File.Delete(xmlPath)
                End Try

                ' These three calls run only when the download and every counter read succeeded.
                ' They receive totalCount after any raise to referenceCount.
                HP_Ink_OfficeJet_MCYK_XML(deviceIp, pollTime, printerName, printerSerial, totalCount, secondCount)
                WriteXMLData(deviceIp, community, versionName, deviceType, printerName, printerSerial, pollDate)
                ' The two String.Empty arguments and fixedValue1 and fixedValue2 are the same on
                ' every call from this method, and statusText may be empty.
                SaveInventoryReport(_deviceName, _deviceSerial, pollDate, deviceType, printerName, printerSerial, printerInfo5, printerInfo2, statusText, String.Empty, String.Empty, deviceIp, printerInfo1, fixedValue1, fixedValue2)
            Catch readEx As Exception
                _logger.TraceLog(ResourceStrings.GetString(82326008) & deviceIp, ResourceStrings.GetString(82371497) & readEx.Message)
            End Try
        Catch snmpEx As SnmpException
            ' A failed SNMP request writes two log entries: a fixed message, then the exception
            ' text.
            _logger.TraceLog(ResourceStrings.GetString(82326008) & deviceIp, ResourceStrings.GetString(82378750))
            _logger.TraceLog(ResourceStrings.GetString(82326008) & deviceIp, snmpEx.Message)
        End Try
    End Sub

#End Region

End Class

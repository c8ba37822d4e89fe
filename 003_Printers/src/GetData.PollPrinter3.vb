Imports System.IO
Imports System.Xml
Imports System.Net
Imports System.Text
Imports TorneRo.Resources.Library
Imports SnmpSharpNet
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Text.Encoding
Imports System.Data

Partial Public Class GetData

	Private Sub PollPrinter3(address As String, community As String, version As String, flag As Boolean)
		_logger.TraceLog(ResourceStrings.GetString(82319350) & address, ResourceStrings.GetString(82358185))
		Dim decodedValue4, timeStamp As String
		Dim document As XmlDocument
		Dim response As Object
		Dim request As Pdu
		Dim mappedStatus, snmpValue3 As String
		Dim parameters As AgentParameters
		Dim snmpValue0 As String
		Dim groupOneThird As Integer
		Dim presetText, versionText As String
		Dim groupOneFirst, groupOneSecond As Integer
		Dim filePath, snmpValue1, snmpValue2, decodedValue5 As String
		Dim groupTwoFirst, groupTwoSecond, groupTwoThird, groupThreeValue, groupFourValue As Integer
		Dim client As WebClient
		Dim communityString As OctetString
		Dim defaultValueA, defaultValueB, dateStamp As String
		Dim ipAddr As SnmpSharpNet.IpAddress
		Dim target As SnmpSharpNet.UdpTarget
		Dim content As String
		Dim childValue As Integer
		Dim missingFolder As Boolean
		Dim ex As Exception
		Dim snmpEx As SnmpSharpNet.SnmpException
		Try
			communityString = New OctetString(community)
			parameters = New AgentParameters(communityString)
			defaultValueA = ResourceStrings.GetString(82443000)
			defaultValueB = ResourceStrings.GetString(82437233)
			timeStamp = Format(Date.Now, ResourceStrings.GetString(82439080))
			dateStamp = Format(Date.Now, ResourceStrings.GetString(82413824))
			_reportLines.Clear()
			versionText = version.ToUpper.Trim
			Select Case versionText
				Case ResourceStrings.GetString(82414588)
					parameters.Version = SnmpVersion.Ver1
					response = New SnmpV1Packet
					Exit Select
				Case ResourceStrings.GetString(82414568)
					parameters.Version = SnmpVersion.Ver2
					response = New SnmpV2Packet
					Exit Select
				Case ResourceStrings.GetString(82414564)
					parameters.Version = SnmpVersion.Ver3
					response = New SnmpV3Packet
					Exit Select
			End Select
			ipAddr = New SnmpSharpNet.IpAddress(address)
			target = New SnmpSharpNet.UdpTarget(CType(ipAddr, System.Net.IPAddress), 161, 2000, 1)
			request = New Pdu(PduType.Get)
			request.VbList.Add(ResourceStrings.GetString(82412720))
			request.VbList.Add(ResourceStrings.GetString(82391976))
			request.VbList.Add(ResourceStrings.GetString(82439209))
			request.VbList.Add(ResourceStrings.GetString(82436139))
			request.VbList.Add(ResourceStrings.GetString(82368311))
			request.VbList.Add(ResourceStrings.GetString(82371372))
			Try
				response = target.Request(request, parameters)
			Finally
				target.Close()
			End Try
			snmpValue0 = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
			presetText = ResourceStrings.GetString(82433432)
			snmpValue1 = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
			snmpValue2 = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
			decodedValue4 = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
			decodedValue5 = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
			_logger.TraceLog(ResourceStrings.GetString(82319350) & address, snmpValue0)
			_logger.TraceLog(ResourceStrings.GetString(82319350) & address, presetText)
			_logger.TraceLog(ResourceStrings.GetString(82319350) & address, snmpValue1)
			_logger.TraceLog(ResourceStrings.GetString(82319350) & address, snmpValue2)
			_logger.TraceLog(ResourceStrings.GetString(82319350) & address, decodedValue4)
			_logger.TraceLog(ResourceStrings.GetString(82319350) & address, decodedValue5)
			mappedStatus = String.Empty
			snmpValue3 = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
			Select Case snmpValue3
				Case ResourceStrings.GetString(82437027)
					mappedStatus = ResourceStrings.GetString(82436987)
				Case ResourceStrings.GetString(82437019)
					mappedStatus = ResourceStrings.GetString(82436983)
				Case ResourceStrings.GetString(82437011)
					mappedStatus = ResourceStrings.GetString(82436965)
				Case ResourceStrings.GetString(82437003)
					mappedStatus = ResourceStrings.GetString(82436958)
				Case ResourceStrings.GetString(82436995)
					mappedStatus = ResourceStrings.GetString(82436943)
			End Select
			_logger.TraceLog(ResourceStrings.GetString(82319350) & address, mappedStatus)
			Try
				groupOneFirst = 0
				groupOneSecond = 0
				groupOneThird = 0
				groupTwoFirst = 0
				groupTwoSecond = 0
				groupTwoThird = 0
				groupThreeValue = 0
				groupFourValue = 0

				client = New DeviceWebClient(New RemoteCertificateValidationCallback(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, address)))
				content = client.DownloadString(ResourceStrings.GetString(82381403) & address & ResourceStrings.GetString(82370850))
				client.Dispose()
				missingFolder = Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651)).Equals(False)
				If missingFolder Then Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651))
				filePath = My.Application.Info.DirectoryPath & ResourceStrings.GetString(82396135) & address & ResourceStrings.GetString(82402613) & Format(Date.Now, ResourceStrings.GetString(82374233)) & ResourceStrings.GetString(82414409)
				Try
				File.WriteAllText(filePath, content.Replace(ResourceStrings.GetString(82374220), String.Empty).Replace(ResourceStrings.GetString(82370823), String.Empty))
				document = New XmlDocument()
				document.Load(filePath)

				groupOneFirst = CInt(document.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
				groupOneSecond = CInt(document.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371252)).InnerText)
				groupOneThird = CInt(document.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371216)).InnerText)

				childValue = CInt(document.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371193)).ChildNodes(0).InnerText)

				_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & decodedValue4 & ResourceStrings.GetString(82436922) & CStr(groupOneFirst))
				_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & decodedValue4 & ResourceStrings.GetString(82443894) & CStr(groupOneSecond))
				_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & decodedValue4 & ResourceStrings.GetString(82443870) & CStr(groupOneThird))
				_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & decodedValue4 & ResourceStrings.GetString(82443833) & CStr(groupOneThird + groupOneSecond))
				_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & decodedValue4 & ResourceStrings.GetString(82371168) & CStr(childValue))

				groupTwoFirst = CInt(document.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
				groupTwoSecond = CInt(document.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371252)).InnerText)
				groupTwoThird = CInt(document.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371216)).InnerText)
				_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & decodedValue4 & ResourceStrings.GetString(82437526) & CStr(groupTwoFirst))
				_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & decodedValue4 & ResourceStrings.GetString(82407848) & CStr(groupTwoSecond))
				_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & decodedValue4 & ResourceStrings.GetString(82407824) & CStr(groupTwoThird))

				groupThreeValue = CInt(document.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371112)).SelectSingleNode(ResourceStrings.GetString(82371095)).InnerText)
				groupFourValue = CInt(document.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371580)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
				_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & decodedValue4 & ResourceStrings.GetString(82437499) & CStr(groupFourValue))
				_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & decodedValue4 & ResourceStrings.GetString(82437485) & CStr(groupThreeValue))
				Finally
				    File.Delete(filePath)
				End Try
				HP_Ink_OfficeJet_MCYK_XML(address, dateStamp, snmpValue0, decodedValue4, groupOneFirst, groupOneThird)
				WriteXMLData(address, community, version, presetText, snmpValue0, decodedValue4, timeStamp)
				SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, presetText, snmpValue0, decodedValue4, decodedValue5, snmpValue2, mappedStatus, String.Empty, String.Empty, address, snmpValue1, defaultValueA, defaultValueB)
			Catch ex
				_logger.TraceLog(ResourceStrings.GetString(82319350) & address, ResourceStrings.GetString(82371497) & ex.Message)
			End Try
		Catch snmpEx
			_logger.TraceLog(ResourceStrings.GetString(82319350) & address, ResourceStrings.GetString(82378750))
			_logger.TraceLog(ResourceStrings.GetString(82319350) & address, snmpEx.Message)
		End Try
	End Sub
End Class

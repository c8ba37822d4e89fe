' Reads printer identity, page counters and consumable levels over SNMP, then records them as
' report lines, XML data, an inventory report and alerts. ScanDeviceStatus and ScanDeviceSupplies
' follow one path: clear the shared _reportLines buffer, read text values through QueryValueText
' and counters through QueryValueInt, append delimited lines, sample each consumable, save the XML
' data and inventory report, then fill Alertas and Eventos. ScanDeviceInfo sends a single SNMP Get
' with SnmpSharpNet and reads the answers by position. BrotherDirectAccounting rewrites a
' per-serial XML file and keeps one value from the previous copy. Failures are written to
' _errorLog as framed blocks, and GravaLogError is called after each block.
Imports TorneRo.Resources.Library
Imports System.IO
Imports SnmpSharpNet
Imports System.Xml

Partial Public Class GetData


#Region " References "

#End Region

#Region "  Methods  "
    ''' <summary>
    ''' Scans a device with the resource-keyed identity values and four counters. The outer handler
    ''' catches only SnmpException, so any other exception from the query helpers reaches the
    ''' caller. An exception raised while saving is caught by the inner handler, so the two alert
    ''' reads still run after it.
    ''' </summary>
    Private Sub ScanDeviceStatus(ByVal address As String, ByVal community As String, ByVal version As String)
        Try
            Dim hostName As String
            Dim pageCount As Integer
            Dim description, readDate, colorName As String
            Dim readStamp As String
            Dim colorCode As String


            Dim communityOctet As New OctetString(community)
            Dim parameters As New AgentParameters(communityOctet)
            ' This colorType key is one of the two values that BrotherDirectAccounting compares
            ' against after lowercasing its Color argument. ScanDeviceSupplies passes the other
            ' key.
            Dim colorType As String = ResourceStrings.GetString(82439336)
            Dim deviceKind As String = ResourceStrings.GetString(82437233)


            ' readDate is used in the report lines, the XML data and the inventory report.
            ' readStamp uses a different format and is passed only to the per-consumable samples.
            ' Each is formatted from its own DateTime.Now call.
            readDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            readStamp = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' _reportLines is shared across scans. Clearing it before any Add keeps lines from an
            ' earlier device out of this device's output.
            _reportLines.Clear()
            description = ResourceStrings.GetString(82389325)
            ' hostName is read first because every report line and every sample call below
            ' includes it.
            hostName = QueryValueText(address, community, version, ResourceStrings.GetString(82387172))
            Dim model As String = QueryValueText(address, community, version, ResourceStrings.GetString(82390491))

            Dim serialNumber As String = QueryValueText(address, community, version, ResourceStrings.GetString(82439233))

            Dim ipText As String = QueryValueText(address, community, version, ResourceStrings.GetString(82442456))
            colorCode = QueryValueText(address, community, version, ResourceStrings.GetString(82442432))
            colorName = String.Empty
            ' Maps the queried code to a display name by comparing it with five resource values.
            ' When the code matches none of them, or the query returns nothing that matches,
            ' colorName stays empty and that empty value goes to SaveInventoryReport.
            Select Case colorCode
                Case ResourceStrings.GetString(82437027)
                    colorName = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    colorName = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    colorName = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    colorName = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    colorName = ResourceStrings.GetString(82436943)
            End Select
            ' pageCount is used three ways: the first report line, both count arguments of every
            ' sample call, and the final device-events call.
            pageCount = QueryValueInt(address, community, version, ResourceStrings.GetString(82387072))
            Dim reading1 As Integer = QueryValueInt(address, community, version, ResourceStrings.GetString(82393105))
            Dim reading2 As Integer = QueryValueInt(address, community, version, ResourceStrings.GetString(82393577))
            Dim copyCount As Integer = QueryValueInt(address, community, version, ResourceStrings.GetString(82387216))
            Dim manufacturer As String = ResourceStrings.GetString(82390056)

            ' Each line has the same layout: _deviceName, _deviceSerial, readDate and hostName
            ' joined by one separator key, then a per-counter label key and the value. The Integer
            ' is turned into text by concatenation, so a pageCount of 1500 makes the line end with
            ' the label followed by 1500.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & hostName & ResourceStrings.GetString(82436922) & pageCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & hostName & ResourceStrings.GetString(82437526) & reading1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & hostName & ResourceStrings.GetString(82437538) & reading2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & hostName & ResourceStrings.GetString(82437485) & copyCount)


            ' Each sample call passes three resource keys that differ per call, plus a pair of _dh
            ' arguments. The timestamp, the count pair, the description, the manufacturer key and
            ' the identity values are the same in every call.
            ReadSnmpSample(address, community, version, readStamp, pageCount, pageCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, description, ResourceStrings.GetString(82390056), _deviceSerial, hostName)
            ReadSnmpSample(address, community, version, readStamp, pageCount, pageCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Fuser, _dh.Color_Na, description, ResourceStrings.GetString(82390056), _deviceSerial, hostName)
            ReadSnmpSample(address, community, version, readStamp, pageCount, pageCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Transfer_Roller, _dh.Color_Na, description, ResourceStrings.GetString(82390056), _deviceSerial, hostName)
            ReadSnmpSample(address, community, version, readStamp, pageCount, pageCount, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.ADF_Maintenance_Kit, _dh.Color_Na, description, ResourceStrings.GetString(82390056), _deviceSerial, hostName)
            ReadSnmpSample(address, community, version, readStamp, pageCount, pageCount, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Tray_1_PaperFeeding_Roller_Unit, _dh.Color_Na, description, ResourceStrings.GetString(82390056), _deviceSerial, hostName)


            ' This inner Try means a failure while writing the XML data or the inventory report is
            ' logged here and does not skip the alert reads that follow.
            Try
                WriteXMLData(address, community, version, manufacturer, description, hostName, readDate)
                SaveInventoryReport(_deviceName, _deviceSerial, readDate, manufacturer, description, hostName, model, ipText, colorName, String.Empty, String.Empty, address, serialNumber, colorType, deviceKind)

            Catch ex As Exception
                ' The error block opens and closes with the same framing key. Each line between
                ' them is prefixed with the time in the same format as readDate.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Both alert reads are outside the inner Try. An SnmpException thrown by either one
            ' goes to the outer handler, which logs the address.
            Alertas = GetDeviceAlerts(address, community, version)

            ' The device-events call also receives the identity values and pageCount, unlike the
            ' local GetDeviceAlerts call above it.
            Eventos = _deviceEvents.GetDeviceAlerts(address, community, version, hostName, _deviceName, _deviceSerial, pageCount)

        Catch ex As SnmpException
            ' The SNMP error block also records the address, so the log shows which device failed.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & address)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same flow as ScanDeviceStatus, but uses a different colorType and description
    ''' key. It reads more counters and samples more consumables, and it derives one counter by
    ''' subtraction.
    ''' </summary>
    Private Sub ScanDeviceSupplies(ByVal address As String, ByVal community As String, ByVal version As String)
        Try
            Dim hostName As String
            Dim pageCount As Integer
            Dim readDate, description, readStamp As String
            Dim colorName As String
            Dim colorCode As String

            Dim communityOctet As New OctetString(community)
            Dim parameters As New AgentParameters(communityOctet)
            ' This colorType key is the other value that BrotherDirectAccounting recognizes when
            ' it normalizes its Color argument.
            Dim colorType As String = ResourceStrings.GetString(82443000)
            Dim deviceKind As String = ResourceStrings.GetString(82437233)


            readDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            readStamp = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            description = ResourceStrings.GetString(82389298)
            hostName = QueryValueText(address, community, version, ResourceStrings.GetString(82387172))
            Dim model As String = QueryValueText(address, community, version, ResourceStrings.GetString(82390491))

            Dim serialNumber As String = QueryValueText(address, community, version, ResourceStrings.GetString(82439233))

            Dim ipText As String = QueryValueText(address, community, version, ResourceStrings.GetString(82442456))

            colorCode = QueryValueText(address, community, version, ResourceStrings.GetString(82442432))
            colorName = String.Empty
            Select Case colorCode
                Case ResourceStrings.GetString(82437027)
                    colorName = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    colorName = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    colorName = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    colorName = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    colorName = ResourceStrings.GetString(82436943)
            End Select
            Dim manufacturer As String = ResourceStrings.GetString(82390056)

            ' pageCount here comes from a different resource key than in ScanDeviceStatus. The key
            ' that ScanDeviceStatus used for pageCount is read below as reading1.
            pageCount = QueryValueInt(address, community, version, ResourceStrings.GetString(82390956))
            Dim remainingCount As Integer = QueryValueInt(address, community, version, ResourceStrings.GetString(82390916))
            ' usedCount is the difference between the two counters. For example, pageCount 10000
            ' and remainingCount 2500 give 7500. When remainingCount is larger than pageCount, the
            ' result is negative, and no check is made.
            Dim usedCount As Integer = pageCount - remainingCount
            Dim copyCount As Integer = QueryValueInt(address, community, version, ResourceStrings.GetString(82387216))

            Dim reading1 As Integer = QueryValueInt(address, community, version, ResourceStrings.GetString(82387072))
            ' reading2 uses the same key as pageCount, so it is a second, separate read of that
            ' value rather than a copy of it.
            Dim reading2 As Integer = QueryValueInt(address, community, version, ResourceStrings.GetString(82390956))
            Dim reading3 As Integer = QueryValueInt(address, community, version, ResourceStrings.GetString(82390876))
            Dim reading4 As Integer = QueryValueInt(address, community, version, ResourceStrings.GetString(82386978))
            Dim reading5 As Integer = QueryValueInt(address, community, version, ResourceStrings.GetString(82393351))
            Dim reading6 As Integer = QueryValueInt(address, community, version, ResourceStrings.GetString(82393823))

            ' Writes ten lines in the same layout as ScanDeviceStatus: the two counters read
            ' first, the derived usedCount, the six readings, and finally copyCount.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & hostName & ResourceStrings.GetString(82436922) & pageCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & hostName & ResourceStrings.GetString(82443894) & remainingCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & hostName & ResourceStrings.GetString(82443870) & usedCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & hostName & ResourceStrings.GetString(82388777) & reading1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & hostName & ResourceStrings.GetString(82388490) & reading2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & hostName & ResourceStrings.GetString(82388976) & reading3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & hostName & ResourceStrings.GetString(82388944) & reading4)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & hostName & ResourceStrings.GetString(82388912) & reading5)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & hostName & ResourceStrings.GetString(82388887) & reading6)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & hostName & ResourceStrings.GetString(82437485) & copyCount)

            ' The first four calls use the same key triples as the first four samples in
            ' ScanDeviceStatus. Here each passes _dh.Toner with a different _dh color.
            ReadSnmpSample(address, community, version, readStamp, pageCount, pageCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, description, ResourceStrings.GetString(82390056), _deviceSerial, hostName)
            ReadSnmpSample(address, community, version, readStamp, pageCount, pageCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, description, ResourceStrings.GetString(82390056), _deviceSerial, hostName)
            ReadSnmpSample(address, community, version, readStamp, pageCount, pageCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, description, ResourceStrings.GetString(82390056), _deviceSerial, hostName)
            ReadSnmpSample(address, community, version, readStamp, pageCount, pageCount, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, description, ResourceStrings.GetString(82390056), _deviceSerial, hostName)
            ' The last five consumables go through ReadSnmpSampleDirect rather than
            ' ReadSnmpSample, with the same argument layout. The first of them reuses the key
            ' triple of the last sample in ScanDeviceStatus.
            ReadSnmpSampleDirect(address, community, version, readStamp, pageCount, pageCount, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, description, ResourceStrings.GetString(82390056), _deviceSerial, hostName)
            ReadSnmpSampleDirect(address, community, version, readStamp, pageCount, pageCount, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, description, ResourceStrings.GetString(82390056), _deviceSerial, hostName)
            ReadSnmpSampleDirect(address, community, version, readStamp, pageCount, pageCount, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Cyan, description, ResourceStrings.GetString(82390056), _deviceSerial, hostName)
            ReadSnmpSampleDirect(address, community, version, readStamp, pageCount, pageCount, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, description, ResourceStrings.GetString(82390056), _deviceSerial, hostName)
            ReadSnmpSampleDirect(address, community, version, readStamp, pageCount, pageCount, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Yellow, description, ResourceStrings.GetString(82390056), _deviceSerial, hostName)


            Try
                WriteXMLData(address, community, version, manufacturer, description, hostName, readDate)
                ' The color name position receives the value from the Select Case above. The two
                ' arguments after it are always empty here.
                SaveInventoryReport(_deviceName, _deviceSerial, readDate, manufacturer, description, hostName, model, ipText, colorName, String.Empty, String.Empty, address, serialNumber, colorType, deviceKind)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' As in ScanDeviceStatus, the alert reads run after the save and outside its error
            ' handler.
            Alertas = GetDeviceAlerts(address, community, version)

            Eventos = _deviceEvents.GetDeviceAlerts(address, community, version, hostName, _deviceName, _deviceSerial, pageCount)

        Catch ex As SnmpException
            ' This block uses the same message key as ScanDeviceStatus, so the log entries from
            ' the two scans read alike.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & address)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites the XML file named after DeviceSerial with the given details and carries over the
    ''' previous last-page value. Every exception is sent to _logger.TraceLog rather than _errorLog.
    ''' A Nothing Color therefore fails at ToLower and is traced without writing anything.
    ''' </summary>
    Public Sub BrotherDirectAccounting(ByVal DeviceSerial As String, ByVal DeviceModel As String, ByVal HostName As String, ByVal Endereco As String, ByVal Color As String)
        Try

            ' Creates the resource-keyed folder under the application directory when it is
            ' missing. CreateDirectory also creates any missing parent folders.
            If Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82391330)).Equals(False) Then
                Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82391330))
            End If

            Dim LastPage As String = String.Empty

            ' Converts the two colorType values used by the scans into file values. The comparison
            ' is made on the lowercased argument, so a differently cased form of the same value
            ' still matches. Any other value is written unchanged.
            If Color.ToLower.Equals(ResourceStrings.GetString(82443000)) = True Then
                Color = ResourceStrings.GetString(82391804)
            End If
            If Color.ToLower.Equals(ResourceStrings.GetString(82439336)) = True Then
                Color = ResourceStrings.GetString(82391796)
            End If

            Dim document As XmlDocument

            Try
                document = New XmlDocument
                ' With no resolver, Load cannot fetch any external resource that the file refers
                ' to.
                document.XmlResolver = Nothing
                ' When the file is missing or unreadable, the exception is traced and LastPage
                ' stays empty. The file is then written with an empty last-page element.
                document.Load(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82391788) & DeviceSerial & ResourceStrings.GetString(82414409))

                ' Reads the child element under the root. Both keys match the ones the writer
                ' below uses, so a value written by one run is read back by the next. A missing
                ' node throws on the chained call and is traced.
                LastPage = document.SelectSingleNode(ResourceStrings.GetString(82414402)).SelectSingleNode(ResourceStrings.GetString(82414792)).InnerText

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82391737), ResourceStrings.GetString(82391709) & ex.Message)
            End Try

            ' The writer replaces the whole file. With a Nothing encoding, XmlTextWriter writes
            ' UTF-8 with no encoding attribute in the declaration.
            Dim writer As New XmlTextWriter(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82391788) & DeviceSerial & ResourceStrings.GetString(82414409), Nothing)
            writer.WriteStartDocument()
            writer.Formatting = Formatting.Indented
            writer.WriteStartElement(ResourceStrings.GetString(82414402))
            writer.WriteElementString(ResourceStrings.GetString(82391652), DeviceModel)
            writer.WriteElementString(ResourceStrings.GetString(82414828), DeviceSerial)
            writer.WriteElementString(ResourceStrings.GetString(82391635), HostName)
            writer.WriteElementString(ResourceStrings.GetString(82391628), Endereco)
            writer.WriteElementString(ResourceStrings.GetString(82391613), Color)
            ' Writes back the value loaded above, unchanged. This method never computes a new
            ' last-page value.
            writer.WriteElementString(ResourceStrings.GetString(82414792), LastPage)
            writer.WriteEndElement()
            writer.Close()

        Catch ex As Exception
            _logger.TraceLog(ResourceStrings.GetString(82391737), ResourceStrings.GetString(82391607) & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sends one SNMP Get for six resource-keyed variables and reads the response by position: 0
    ''' and 1 are used as description and host, 2, 4 and 3 fill the model, IP and serial positions
    ''' of the inventory report, and 5 is the counter. Only an SnmpException is logged here.
    ''' </summary>
    Private Sub ScanDeviceInfo(ByVal address As String, ByVal community As String, ByVal version As String)
        Try
            Dim packet As Object
            Dim request As Pdu
            Dim parameters As AgentParameters
            Dim readDate As String
            Dim descriptionParts As String()

            Dim communityOctet As OctetString = New OctetString(community)
            parameters = New AgentParameters(communityOctet)
            Dim colorType As String = ResourceStrings.GetString(82439336)
            Dim deviceKind As String = ResourceStrings.GetString(82439333)
            readDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            _reportLines.Clear()

            ' The version text is trimmed and uppercased before it is compared with three keys.
            ' When none matches, the SNMP version is not set and packet stays Nothing until the
            ' response replaces it.
            Select Case version.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    parameters.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    parameters.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    parameters.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet
            End Select

            Dim agentAddress As New IpAddress(address)
            ' Targets UDP port 161 with a 2000 ms timeout and one retry.
            Dim target As New UdpTarget(agentAddress, 161, 2000, 1)
            request = New Pdu(PduType.Get)
            ' The order of these six Adds sets the response index that each value is read from
            ' below. Reordering them moves values into the wrong report fields.
            request.VbList.Add(ResourceStrings.GetString(82412720))
            request.VbList.Add(ResourceStrings.GetString(82392063))
            request.VbList.Add(ResourceStrings.GetString(82392030))
            request.VbList.Add(ResourceStrings.GetString(82391976))
            request.VbList.Add(ResourceStrings.GetString(82439209))
            request.VbList.Add(ResourceStrings.GetString(82439184))
            Try
                packet = target.Request(request, parameters)
            Finally
                target.Close()
            End Try
            ' Takes a response entry through a late-bound chain of three resource-named members,
            ' the middle one indexed, and turns it into a string. The value at index 0 is split on
            ' single spaces. For example, A B 9 becomes A, B and 9, and only the first part is
            ' used below.
            descriptionParts = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString.Split(New Char() {" "c})

            ' Builds one report line in the same layout as the other scans, with entry 1 in the
            ' host position and entry 5 as the counter value.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString & ResourceStrings.GetString(82436922) & CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            ' Runs before the inner Try, so an SnmpException thrown here skips the XML data and
            ' the inventory report.
            QueryPrinterStatus(address, community, version)
            Try
                ' Fills the argument positions that the other scans use for manufacturer,
                ' description and host with the first word of entry 0, the full entry 0 and entry
                ' 1.
                WriteXMLData(address, community, version, descriptionParts(0), CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString, CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString, readDate)
                ' The color name position and the two positions after it are empty. Entry 3 goes
                ' in the position the other scans fill with serialNumber, just after address.
                SaveInventoryReport(_deviceName, _deviceSerial, readDate, descriptionParts(0), CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString, CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString, CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString, CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString, String.Empty, String.Empty, String.Empty, address, CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString, colorType, deviceKind)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' The SNMP error block uses its own message key, which differs from the one used by
            ' the two counter scans.
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82391955))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & address)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub
#End Region

End Class

' Polls a printer over SNMP and turns the answers into counter report lines, per-supply detail
' lines and stored records. ScanDevice runs the whole sequence for one device: it queries counters
' and identity values one at a time, writes the counter lines, then calls ReadSupplyLevels, the
' two alert readers, WriteXMLData and SaveInventoryReport, in that order. ReadSupplyLevels and
' ReadInkLevels2 each send a single SNMP Get and cut fixed-width hexadecimal fields out of one
' response string to get each supply's level. ReadInkLevels2 takes its page and count values from
' its caller, while ReadSupplyLevels asks the device for them. All three methods share the fields
' _deviceName, _deviceSerial, _dh, _detailLines and _errorLog, and log SNMP failures the same way.
Imports SnmpSharpNet
Imports System.Management
Imports System.Net.Sockets
Imports System.Text
Imports System.Data.OleDb
Imports System.Data.SqlClient

Partial Public Class GetData

    ''' <summary>
    ''' Reads up to six supply levels (four ink colours, a laser supply and a fuser) from one SNMP
    ''' value and records each one. The page value, sample value and both counters come from the
    ''' caller rather than from the device. Each supply is parsed inside its own Try with an empty
    ''' Catch, so one unreadable supply does not stop the ones after it. Only SnmpException is
    ''' caught by the outer handler; any other exception from the request setup reaches the caller.
    ''' </summary>
    Private Sub ReadInkLevels2(ByVal ipAddress As String, ByVal community As String, ByVal version As String, ByVal sampleValue As String, ByVal pageValue As String, ByVal monoCount As Integer, ByVal colorCount As Integer)

        Try

            Dim supplyName As String
            Dim serialNumber As String
            Dim supplyType As String

            Dim level As Integer
            Dim colorName As String
            Dim dateText As String
            Dim responseText As String
            Dim cartridgeText As String
            Dim nameKey As String

            Dim agentParams As AgentParameters
            Dim packet As Object
            Dim requestPdu As Pdu
            'SNMP community name
            Dim communityString As OctetString = New OctetString(community)

            ' Define agent parameters class
            agentParams = New AgentParameters(communityString)

            ' One timestamp is taken before the request and shared by every detail line and saved
            ' record from this call, so all supplies of one read carry the same time.
            dateText = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' The version text is upper-cased and trimmed before it is compared with the resource
            ' strings, so case and surrounding spaces in the caller's value do not affect the
            ' match.
            Select Case version.ToUpper().Trim()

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

            ' The SnmpSharpNet target sends to UDP port 161 with a 2000 ms timeout and one retry.
            Dim agentAddress As IpAddress = New IpAddress(ipAddress)

            ' Construct target
            Dim target As UdpTarget = New UdpTarget(agentAddress, 161, 2000, 1)

            ' Pdu class used for all requests
            requestPdu = New Pdu(PduType.[Get])

            ' Add values to variable bindings
            requestPdu.VbList.Add(ResourceStrings.GetString(82391884))

            ' Close runs in Finally so the target's socket is released even when Request throws;
            ' the SnmpException then reaches the outer handler below.
            Try
                packet = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try
            ' Only the first variable binding is requested, so the whole supply table arrives as
            ' one string, and every block below searches within that same text.
            responseText = packet.Pdu.VbList(0).Value.ToString()

            ' The same key is passed to SaveSupplyLevel for every supply, in this method and in
            ' ReadSupplyLevels.
            nameKey = ResourceStrings.GetString(82391832)

            Try

                supplyName = ResourceStrings.GetString(82392481)

                serialNumber = _dh.Spl_Serial_Doc
                cartridgeText = ResourceStrings.GetString(82392178)
                supplyType = _dh.Ink_Cartridge
                ' The marker is located in the response, then the 20 characters starting there are
                ' taken, then the 5 at offset 15 inside them (response positions marker+15 to
                ' marker+19). A resource string is removed from those characters and the rest is
                ' parsed as hexadecimal, divided by 100 and rounded by CInt. For example, text
                ' "1F40" is 8000 and gives level 80, while 250 gives 2.5, which CInt rounds to the
                ' even value 2. A missing marker makes IndexOf return -1 and Substring throw, as
                ' does a response too short after the marker; the empty Catch then skips this
                ' supply.
                level = CInt(Convert.ToInt32(responseText.Substring(responseText.IndexOf(ResourceStrings.GetString(82392419)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)
                colorName = _dh.Color_Black

                ' The detail line joins the fields with one delimiter resource string in a fixed
                ' order. Anything that reads _detailLines depends on that order and on the field
                ' count.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & pageValue & ResourceStrings.GetString(82438990) & monoCount & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & cartridgeText & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & level & ResourceStrings.GetString(82438990) & colorName)
                ' The black supply is saved with monoCount, as are the laser and fuser supplies
                ' below. Nothing is added or saved when the level parse above throws, because
                ' these lines are never reached.
                SaveSupplyLevel(_deviceName, _deviceSerial, dateText, sampleValue, nameKey, pageValue, supplyType, colorName, supplyName, monoCount, serialNumber, level)

            Catch

            End Try

            Try

                supplyName = ResourceStrings.GetString(82392465)

                serialNumber = _dh.Spl_Serial_Doc
                cartridgeText = ResourceStrings.GetString(82392178)
                supplyType = _dh.Ink_Cartridge
                ' Same parsing as the black block, but keyed on a different marker string. Each
                ' colour relies on its own marker being present in the response.
                level = CInt(Convert.ToInt32(responseText.Substring(responseText.IndexOf(ResourceStrings.GetString(82392410)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)
                colorName = _dh.Color_Cyan

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & pageValue & ResourceStrings.GetString(82438990) & monoCount & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & cartridgeText & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & level & ResourceStrings.GetString(82438990) & colorName)
                ' Cyan, magenta and yellow are saved with colorCount instead of monoCount.
                SaveSupplyLevel(_deviceName, _deviceSerial, dateText, sampleValue, nameKey, pageValue, supplyType, colorName, supplyName, colorCount, serialNumber, level)

            Catch

            End Try

            Try

                supplyName = ResourceStrings.GetString(82392462)

                serialNumber = _dh.Spl_Serial_Doc
                cartridgeText = ResourceStrings.GetString(82392178)
                supplyType = _dh.Ink_Cartridge
                level = CInt(Convert.ToInt32(responseText.Substring(responseText.IndexOf(ResourceStrings.GetString(82392405)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)
                colorName = _dh.Color_Magenta

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & pageValue & ResourceStrings.GetString(82438990) & monoCount & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & cartridgeText & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & level & ResourceStrings.GetString(82438990) & colorName)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateText, sampleValue, nameKey, pageValue, supplyType, colorName, supplyName, colorCount, serialNumber, level)

            Catch

            End Try

            Try

                supplyName = ResourceStrings.GetString(82392432)

                serialNumber = _dh.Spl_Serial_Doc
                cartridgeText = ResourceStrings.GetString(82392178)
                supplyType = _dh.Ink_Cartridge
                level = CInt(Convert.ToInt32(responseText.Substring(responseText.IndexOf(ResourceStrings.GetString(82392396)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)
                colorName = _dh.Color_Yellow

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & pageValue & ResourceStrings.GetString(82438990) & monoCount & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & cartridgeText & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & level & ResourceStrings.GetString(82438990) & colorName)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateText, sampleValue, nameKey, pageValue, supplyType, colorName, supplyName, colorCount, serialNumber, level)

            Catch

            End Try

            Try

                ' For the laser and fuser blocks, supplyType and colorName come from different _dh
                ' members than in the ink blocks. The field layout of the detail line and the save
                ' call stays the same.
                supplyType = _dh.Laser
                supplyName = ResourceStrings.GetString(82392282)

                serialNumber = _dh.Spl_Serial_Doc

                colorName = _dh.Color_Na
                cartridgeText = ResourceStrings.GetString(82392178)
                ' Uses the same 20-character window and offset 15 as the ink blocks, only with
                ' this supply's marker.
                level = CInt(Convert.ToInt32(responseText.Substring(responseText.IndexOf(ResourceStrings.GetString(82392269)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & pageValue & ResourceStrings.GetString(82438990) & monoCount & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & cartridgeText & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & level & ResourceStrings.GetString(82438990) & colorName)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateText, sampleValue, nameKey, pageValue, supplyType, colorName, supplyName, monoCount, serialNumber, level)

            Catch

            End Try

            Try

                supplyType = _dh.Fuser
                supplyName = ResourceStrings.GetString(82392260)

                serialNumber = _dh.Spl_Serial_Doc

                colorName = _dh.Color_Na
                cartridgeText = ResourceStrings.GetString(82392178)
                ' The fuser level is found through its own marker. It is recorded against
                ' monoCount, like black and laser.
                level = CInt(Convert.ToInt32(responseText.Substring(responseText.IndexOf(ResourceStrings.GetString(82392247)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & pageValue & ResourceStrings.GetString(82438990) & monoCount & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & cartridgeText & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & level & ResourceStrings.GetString(82438990) & colorName)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateText, sampleValue, nameKey, pageValue, supplyType, colorName, supplyName, monoCount, serialNumber, level)

            Catch

            End Try

        Catch ex As SnmpException

            ' The error block is written as several _errorLog entries. The same resource string
            ' opens and closes it, and the lines between carry a timestamp, a message, the device
            ' address and the exception text.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82392238))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            ' GravaLogError is called after the block is complete, so it receives all entries of
            ' this failure together.
            GravaLogError()

        End Try

    End Sub

    ''' <summary>
    ''' Asks the device in one Get for a first value, a page value, a mono counter and the supply
    ''' table. It then parses and records four ink levels (black, cyan, magenta, yellow). Unlike
    ''' ReadInkLevels2, the serial and cartridge fields are written as empty strings, and the window
    ''' and offset used to parse each level are different.
    ''' </summary>
    Private Sub ReadSupplyLevels(ByVal ipAddress As String, ByVal community As String, ByVal version As String, ByVal colorCount As Integer)

        Try

            Dim supplyName As String
            Dim serialNumber As String
            Dim supplyType As String
            Dim level As Integer
            Dim colorName As String
            Dim dateText As String
            Dim pageText As String
            Dim responseText As String
            Dim packet As Object
            Dim cartridgeText As String
            Dim requestPdu As Pdu
            Dim monoCount As Integer
            Dim agentParams As AgentParameters
            Dim firstValue As String
            Dim nameKey As String
            'SNMP community name
            Dim communityString As OctetString = New OctetString(community)
            agentParams = New AgentParameters(communityString)

            ' As in ReadInkLevels2, one timestamp is shared by all supplies recorded in this call.
            dateText = Format(Date.Now, ResourceStrings.GetString(82413824))

            Select Case version.ToUpper().Trim()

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

            Dim agentAddress As IpAddress = New IpAddress(ipAddress)

            ' Construct target
            Dim target As UdpTarget = New UdpTarget(agentAddress, 161, 2000, 1)

            ' Pdu class used for all requests
            requestPdu = New Pdu(PduType.[Get])

            ' Add values to variable bindings
            requestPdu.VbList.Add(ResourceStrings.GetString(82412720))
            ' The four bindings are read back by position (0 to 3) further down. Inserting or
            ' reordering an Add here shifts every value read below.
            requestPdu.VbList.Add(ResourceStrings.GetString(82392063))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439184))
            requestPdu.VbList.Add(ResourceStrings.GetString(82391884))

            ' Close in Finally releases the target's socket whether or not the request succeeds.
            Try
                packet = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try
            ' firstValue fills the position in SaveSupplyLevel that ReadInkLevels2 fills with its
            ' sampleValue argument.
            firstValue = packet.Pdu.VbList(0).Value.ToString()
            pageText = packet.Pdu.VbList(1).Value.ToString()
            ' The third binding must be numeric text. Otherwise CInt throws an exception that is
            ' not an SnmpException, so it escapes this method's handler and reaches ScanDevice.
            monoCount = CInt(packet.Pdu.VbList(2).Value.ToString())
            ' The supply table is the fourth binding. Every level below is cut from this one
            ' string.
            responseText = packet.Pdu.VbList(3).Value.ToString()

            nameKey = ResourceStrings.GetString(82391832)

            Try

                supplyName = ResourceStrings.GetString(82392481)

                ' Serial and cartridge text are left empty here. ReadInkLevels2 fills them from
                ' _dh and a resource string.
                serialNumber = String.Empty
                cartridgeText = String.Empty
                supplyType = _dh.Ink_Cartridge
                ' Takes 14 characters starting at the marker, then the 5 at offset 9 inside them
                ' (marker+9 to marker+13). A resource string is removed, the rest is parsed as
                ' hexadecimal, divided by 100 and rounded by CInt. For example, "2710" is 10000
                ' and gives 100, and "0BB8" is 3000 and gives 30. A missing marker or a response
                ' that is too short throws, and the empty Catch then skips only this colour.
                level = CInt(Convert.ToInt32(responseText.Substring(responseText.IndexOf(ResourceStrings.GetString(82392391)), 14).Substring(9, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)
                colorName = _dh.Color_Black

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & pageText & ResourceStrings.GetString(82438990) & monoCount & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & cartridgeText & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & level & ResourceStrings.GetString(82438990) & colorName)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateText, firstValue, nameKey, pageText, supplyType, colorName, supplyName, monoCount, serialNumber, level)

            Catch

            End Try

            Try

                supplyName = ResourceStrings.GetString(82392465)

                serialNumber = String.Empty
                cartridgeText = String.Empty
                supplyType = _dh.Ink_Cartridge
                level = CInt(Convert.ToInt32(responseText.Substring(responseText.IndexOf(ResourceStrings.GetString(82392382)), 14).Substring(9, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)
                colorName = _dh.Color_Cyan

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & pageText & ResourceStrings.GetString(82438990) & monoCount & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & cartridgeText & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & level & ResourceStrings.GetString(82438990) & colorName)
                ' The colour inks are saved with the colorCount argument that ScanDevice passes
                ' in. Black is saved with the monoCount read from the device.
                SaveSupplyLevel(_deviceName, _deviceSerial, dateText, firstValue, nameKey, pageText, supplyType, colorName, supplyName, colorCount, serialNumber, level)

            Catch

            End Try

            Try

                supplyName = ResourceStrings.GetString(82392462)

                serialNumber = String.Empty
                cartridgeText = String.Empty
                supplyType = _dh.Ink_Cartridge
                ' The magenta and yellow markers differ from the ones ReadInkLevels2 uses for the
                ' same colours, so the two methods expect differently formatted supply tables.
                level = CInt(Convert.ToInt32(responseText.Substring(responseText.IndexOf(ResourceStrings.GetString(82413733)), 14).Substring(9, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)
                colorName = _dh.Color_Magenta

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & pageText & ResourceStrings.GetString(82438990) & monoCount & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & cartridgeText & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & level & ResourceStrings.GetString(82438990) & colorName)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateText, firstValue, nameKey, pageText, supplyType, colorName, supplyName, colorCount, serialNumber, level)

            Catch

            End Try

            Try

                supplyName = ResourceStrings.GetString(82392432)

                serialNumber = String.Empty
                cartridgeText = String.Empty
                supplyType = _dh.Ink_Cartridge
                level = CInt(Convert.ToInt32(responseText.Substring(responseText.IndexOf(ResourceStrings.GetString(82413691)), 14).Substring(9, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)
                colorName = _dh.Color_Yellow

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & pageText & ResourceStrings.GetString(82438990) & monoCount & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & cartridgeText & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & level & ResourceStrings.GetString(82438990) & colorName)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateText, firstValue, nameKey, pageText, supplyType, colorName, supplyName, colorCount, serialNumber, level)

            Catch

            End Try

        Catch ex As SnmpException

            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82392238))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()

        End Try

    End Sub

    ''' <summary>
    ''' Runs one full poll of a device: counters and identity values, then supply levels, alerts,
    ''' events, XML output and the inventory record. Each QueryValueText and QueryValueInt call is a
    ''' separate request. An SnmpException raised directly in this method stops the remaining steps
    ''' and is logged. Exceptions from WriteXMLData or SaveInventoryReport are logged by the inner
    ''' handler instead.
    ''' </summary>
    Private Sub ScanDevice(ByVal ipAddress As String, ByVal community As String, ByVal version As String, ByVal fullScan As Boolean)

        Try

            ' DeviceHomolog is set before any query, so it already holds this value even when a
            ' later step fails.
            DeviceHomolog = ResourceStrings.GetString(82437252)

            Dim manufacturer As String
            Dim deviceId As String
            Dim timestamp As String
            Dim colorCount As Integer
            Dim totalCount As Integer
            Dim monoCount As Integer
            Dim monoPrints As Integer
            Dim colorPrints As Integer
            Dim nameKey As String
            Dim modelText As String

            Dim colorKey As String = ResourceStrings.GetString(82443000)
            Dim totalKey As String = ResourceStrings.GetString(82437233)

            ' This timestamp is shared by every report line and by WriteXMLData and
            ' SaveInventoryReport, so all outputs from one scan carry the same time.
            timestamp = Format(Date.Now, ResourceStrings.GetString(82439080))

            ' _reportLines is cleared at the start of each scan, so it holds only this device's
            ' lines. _detailLines is not cleared here; ReadSupplyLevels keeps appending to it.
            _reportLines.Clear()

            manufacturer = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442432))

            ' When the returned text exactly matches one of five resource strings, it is replaced
            ' by the paired resource string. Any other value, including an empty one, is passed on
            ' unchanged.
            Select Case manufacturer

                Case ResourceStrings.GetString(82437027)
                    manufacturer = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    manufacturer = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    manufacturer = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    manufacturer = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    manufacturer = ResourceStrings.GetString(82436943)

            End Select

            totalCount = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82439498))

            ' monoCount and colorCount are each the sum of two separately queried counters. For
            ' example, mono counters 1200 and 300 give 1500, and colour counters 400 and 100 give
            ' 500.
            monoCount = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82392361)) + QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82392827))

            colorCount = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82392781)) + QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82392735))

            ' monoPrints and colorPrints ask again for only the first counter of each sum above.
            ' With the same example figures they are 1200 and 400, so printTotal is 1600.
            monoPrints = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82392361))
            colorPrints = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82392781))

            Dim printTotal As Integer = monoPrints + colorPrints

            ' grandTotal adds all four counters. In the example it is 1500 + 500 = 2000, and it
            ' differs from totalCount, which is read from the device directly.
            Dim grandTotal As Integer = colorCount + monoCount

            ' This is the same key that the supply-level methods pass to SaveSupplyLevel.
            nameKey = ResourceStrings.GetString(82391832)
            modelText = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82386066))
            deviceId = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82390088))
            ' The five report values are only passed to SaveInventoryReport, in the non-sequential
            ' order noted at that call.
            Dim reportValue1 As String = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82392673))
            Dim reportValue2 As String = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82439233))
            Dim reportValue3 As String = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442456))
            Dim reportValue4 As String = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82436163))
            Dim reportValue5 As String = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82436187))


            ' Each of the seven report lines repeats device name, serial, timestamp and deviceId,
            ' followed by a label resource string and one counter. Readers of _reportLines rely on
            ' this order.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & totalCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443894) & monoCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443870) & colorCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380239) & printTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380222) & monoPrints)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380196) & colorPrints)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443833) & grandTotal)


            ' colorCount is passed in so the colour inks are saved with the summed colour counter.
            ' ReadSupplyLevels reads its own mono counter from the device.
            ReadSupplyLevels(ipAddress, community, version, colorCount)

            ' Device alerts come from this class's own GetDeviceAlerts, while events come from the
            ' _deviceEvents object. That object also receives the identity values and totalCount.
            Alertas = GetDeviceAlerts(ipAddress, community, version)

            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, version, deviceId, _deviceName, _deviceSerial, totalCount)

            ' WriteXMLData and SaveInventoryReport share one Try, so if the XML step throws, the
            ' inventory record is not saved. The failure is logged here and does not reach the
            ' outer SnmpException handler.
            Try

                WriteXMLData(ipAddress, community, version, nameKey, modelText, deviceId, timestamp)

                ' The arguments are positional and not in numbered order: reportValue3 comes
                ' before manufacturer, and reportValue2 comes after ipAddress. Keep them aligned
                ' with the parameter order of SaveInventoryReport.
                SaveInventoryReport(_deviceName, _deviceSerial, timestamp, nameKey, modelText, deviceId, reportValue1, reportValue3, manufacturer, reportValue4, reportValue5, ipAddress, reportValue2, colorKey, totalKey)

            Catch ex As Exception

                ' Same block layout as the SNMP error log, but with a different message resource
                ' string and without the device address.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

        Catch ex As SnmpException

            ' This message resource string differs from the one used by the supply-level methods,
            ' so the log shows which step failed. An SnmpException raised inside ReadSupplyLevels
            ' is handled there and does not reach this handler.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82392637))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            ' As in the other handlers, GravaLogError runs after the whole error block has been
            ' added.
            GravaLogError()

        End Try

    End Sub

End Class

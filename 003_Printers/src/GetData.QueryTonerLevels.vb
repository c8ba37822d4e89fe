' Polls one printer with a single SNMP GET and reads consumable levels out of the returned value
' as text. QueryTonerLevels and QueryInkLevels run the same pipeline. They build agent parameters
' from the community string and version, send the request through a UdpTarget, reach into the
' response by late-bound property reads, then cut five hex characters after a per-supply marker
' and scale them by 100. A supply that parses is appended as a delimited row to the shared
' _detailLines list and passed to SaveSupplyLevel, with tray and colour labels taken from _dh. A
' failure inside one supply's block is caught there so later supplies still run, while an
' SnmpException is written to _errorLog and followed by a GravaLogError call.
#Region "Imports"
Imports System.Text
Imports System.Net.Mail
Imports System.Data.SqlClient
Imports TorneRo.Resources.Db
Imports Microsoft.Win32
Imports System.Net
Imports SnmpSharpNet
#End Region

Partial Public Class GetData


    ''' <summary>
    ''' Runs ten supply blocks in a fixed order: black, cyan, magenta and yellow toner, then the
    ''' four drums of the same colours, then laser and fuser. The Spl_Name_Tray parameter is
    ''' forwarded unchanged as the fourth argument of SaveSupplyLevel in every block. It is separate
    ''' from the local _Spl_Name_Tray, which each block sets from _dh. Spl_Id_Tray and Count_Supply
    ''' are both id values, and the blocks choose between them as noted at each call.
    ''' </summary>
    Private Sub QueryTonerLevels(ByVal ipAddress As String, ByVal agentReadCommunityValue As String, ByVal snmpversion As String, ByVal Spl_Name_Tray As String, ByVal Local_Printer As String, ByVal Spl_Id_Tray As Integer, ByVal Count_Supply As Integer)

        Try

            ' These locals are shared by all blocks. Each block assigns all six per-supply values
            ' (sensor, serial, remaining label, tray, percent, colour) before building its row, so
            ' a block that throws partway leaves nothing from itself in the next row.
            Dim _Spl_Name_Tray, _Spl_Serial_Doc, _Spl_Color As String
            Dim _Spl_Name_Sensor, _Spl_Name_Restante As String
            Dim _Spl_Toner_Porcent As Integer
            Dim _Spl_Date_Log As String
            Dim _Printer_Status As String
            Dim _Spl_Status As String
            Dim agentParams As AgentParameters
            Dim okPacket As Object
            Dim okVersion As String

            ' The community string is wrapped as an OctetString because AgentParameters takes that
            ' type and sends it with the request for the agent to check.
            Dim byteString As New OctetString(agentReadCommunityValue)
            agentParams = New AgentParameters(byteString)

            ' Taken once, before the request, so every row written by this call carries the same
            ' date text even though the blocks run later. The format pattern comes from the
            ' resource table.
            _Spl_Date_Log = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Uppercased and trimmed so that surrounding spaces or letter case in the stored
            ' setting do not stop a match against the three version labels. If no label matches,
            ' nothing is assigned here and agentParams keeps the version its constructor gave it.
            okVersion = snmpversion.ToUpper().Trim()
            Select Case okVersion
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver1
                    okPacket = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver2
                    okPacket = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver3
                    okPacket = New SnmpV3Packet
                Case Else

            End Select

            Dim IP As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(ipAddress)
            ' SnmpSharpNet's UdpTarget takes peer, port, timeout in milliseconds and retry count:
            ' standard SNMP port 161, a 2000 ms wait and one retry.
            Dim Target As New UdpTarget(IP, 161, 2000, 1)
            Dim pdu As New Pdu(PduType.Get)

            ' Only one variable binding is requested. Every supply level below is cut out of the
            ' text of this one returned value, so all the markers searched for later must appear
            ' inside it.
            pdu.VbList.Add(ResourceStrings.GetString(82391884))

            ' The Finally closes the UDP target whether Request returns or throws. An
            ' SnmpException raised by Request then reaches the outer handler, and no supply rows
            ' are produced for this call.
            Try
                okPacket = Target.Request(pdu, agentParams)
            Finally
                Target.Close()
            End Try

            ' okPacket is typed Object, so its members are reached with CallByName. It reads a
            ' property of the packet, then an indexed property at index 0 (the first entry), then
            ' a property of that entry, and turns the result into a string. A failure here falls
            ' outside the per-supply blocks. Only SnmpException is handled by the outer Catch, so
            ' any other exception leaves the method to its caller.
            _Printer_Status = CallByName(CallByName(CallByName(okPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' One status value is shared by all rows saved in this call, whatever level each
            ' supply reports.
            _Spl_Status = ResourceStrings.GetString(82391832)

            'Change for Black Toner
            Try
                ' Black toner: sensor label, marker and colour are the only parts that differ from
                ' the cyan, magenta and yellow toner blocks below.
                _Spl_Name_Sensor = ResourceStrings.GetString(82391830)

                _Spl_Serial_Doc = _dh.Spl_Serial_Doc

                _Spl_Name_Restante = ResourceStrings.GetString(82392178)
                _Spl_Name_Tray = _dh.Toner
                ' IndexOf finds the black marker and 20 characters are taken from there. The five
                ' at offset 15 (window positions 16 to 20) are kept, and every occurrence of the
                ' resource text is removed. The remainder is parsed as base 16 and divided by 100,
                ' and CInt then rounds halves to even. Example: "1F40" is 8000, and 8000 / 100 =
                ' 80; "00FA" is 250, which gives 2.5 and rounds to 2. A missing marker gives -1
                ' and Substring throws, as does a window past the text's end or a non-hex
                ' character. The Catch then skips this supply.
                _Spl_Toner_Porcent = CInt(Convert.ToInt32(_Printer_Status.Substring(_Printer_Status.IndexOf(ResourceStrings.GetString(82392312)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)
                _Spl_Color = _dh.Color_Black

                ' Builds one row of eleven fields joined by the same separator resource: device
                ' name, device serial, date, local printer, Spl_Id_Tray, sensor, serial, remaining
                ' label, tray, percent and colour. The row is added before SaveSupplyLevel, so if
                ' saving throws, the row is still in _detailLines.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _Spl_Date_Log & ResourceStrings.GetString(82438990) & Local_Printer & ResourceStrings.GetString(82438990) & Spl_Id_Tray & ResourceStrings.GetString(82438990) & _Spl_Name_Sensor & ResourceStrings.GetString(82438990) & _Spl_Serial_Doc & ResourceStrings.GetString(82438990) & _Spl_Name_Restante & ResourceStrings.GetString(82438990) & _Spl_Name_Tray & ResourceStrings.GetString(82438990) & _Spl_Toner_Porcent & ResourceStrings.GetString(82438990) & _Spl_Color)
                ' Passes the parameter tray name and this supply's tray label as separate
                ' arguments. In the id position, the black toner call passes Spl_Id_Tray, while
                ' the cyan, magenta and yellow toner calls below pass Count_Supply; the detail row
                ' above records Spl_Id_Tray in every block.
                SaveSupplyLevel(_deviceName, _deviceSerial, _Spl_Date_Log, Spl_Name_Tray, _Spl_Status, Local_Printer, _Spl_Name_Tray, _Spl_Color, _Spl_Name_Sensor, Spl_Id_Tray, _Spl_Serial_Doc, _Spl_Toner_Porcent)
            Catch ex As Exception

            End Try

            'Change for Cian Toner
            Try

                ' Cyan toner: same steps as black, with its own sensor label, marker and colour.
                _Spl_Name_Sensor = ResourceStrings.GetString(82392172)

                _Spl_Serial_Doc = _dh.Spl_Serial_Doc

                _Spl_Name_Restante = ResourceStrings.GetString(82392178)
                _Spl_Name_Tray = _dh.Toner
                ' Same five-character hex parse as the black block, anchored on the cyan marker. A
                ' value of "2710" is 10000, which gives 100 after division.
                _Spl_Toner_Porcent = CInt(Convert.ToInt32(_Printer_Status.Substring(_Printer_Status.IndexOf(ResourceStrings.GetString(82392159)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)
                _Spl_Color = _dh.Color_Cyan

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _Spl_Date_Log & ResourceStrings.GetString(82438990) & Local_Printer & ResourceStrings.GetString(82438990) & Spl_Id_Tray & ResourceStrings.GetString(82438990) & _Spl_Name_Sensor & ResourceStrings.GetString(82438990) & _Spl_Serial_Doc & ResourceStrings.GetString(82438990) & _Spl_Name_Restante & ResourceStrings.GetString(82438990) & _Spl_Name_Tray & ResourceStrings.GetString(82438990) & _Spl_Toner_Porcent & ResourceStrings.GetString(82438990) & _Spl_Color)
                ' Count_Supply, not Spl_Id_Tray, goes in the id position here and in the magenta
                ' and yellow toner calls.
                SaveSupplyLevel(_deviceName, _deviceSerial, _Spl_Date_Log, Spl_Name_Tray, _Spl_Status, Local_Printer, _Spl_Name_Tray, _Spl_Color, _Spl_Name_Sensor, Count_Supply, _Spl_Serial_Doc, _Spl_Toner_Porcent)
            Catch ex As Exception

            End Try

            'Change for Magenta Toner
            Try
                ' Magenta toner: same steps, magenta sensor label, marker and colour.
                _Spl_Name_Sensor = ResourceStrings.GetString(82392150)

                _Spl_Serial_Doc = _dh.Spl_Serial_Doc

                _Spl_Name_Restante = ResourceStrings.GetString(82392178)
                _Spl_Name_Tray = _dh.Toner
                _Spl_Toner_Porcent = CInt(Convert.ToInt32(_Printer_Status.Substring(_Printer_Status.IndexOf(ResourceStrings.GetString(82392122)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)
                _Spl_Color = _dh.Color_Magenta

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _Spl_Date_Log & ResourceStrings.GetString(82438990) & Local_Printer & ResourceStrings.GetString(82438990) & Spl_Id_Tray & ResourceStrings.GetString(82438990) & _Spl_Name_Sensor & ResourceStrings.GetString(82438990) & _Spl_Serial_Doc & ResourceStrings.GetString(82438990) & _Spl_Name_Restante & ResourceStrings.GetString(82438990) & _Spl_Name_Tray & ResourceStrings.GetString(82438990) & _Spl_Toner_Porcent & ResourceStrings.GetString(82438990) & _Spl_Color)
                SaveSupplyLevel(_deviceName, _deviceSerial, _Spl_Date_Log, Spl_Name_Tray, _Spl_Status, Local_Printer, _Spl_Name_Tray, _Spl_Color, _Spl_Name_Sensor, Count_Supply, _Spl_Serial_Doc, _Spl_Toner_Porcent)
            Catch ex As Exception

            End Try

            'Change for Yellow Toner
            Try
                ' Yellow toner: same steps, yellow sensor label, marker and colour. This ends the
                ' toner blocks that share the _dh.Toner tray label.
                _Spl_Name_Sensor = ResourceStrings.GetString(82392117)

                _Spl_Serial_Doc = _dh.Spl_Serial_Doc

                _Spl_Name_Restante = ResourceStrings.GetString(82392178)
                _Spl_Name_Tray = _dh.Toner
                _Spl_Toner_Porcent = CInt(Convert.ToInt32(_Printer_Status.Substring(_Printer_Status.IndexOf(ResourceStrings.GetString(82392102)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)
                _Spl_Color = _dh.Color_Yellow

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _Spl_Date_Log & ResourceStrings.GetString(82438990) & Local_Printer & ResourceStrings.GetString(82438990) & Spl_Id_Tray & ResourceStrings.GetString(82438990) & _Spl_Name_Sensor & ResourceStrings.GetString(82438990) & _Spl_Serial_Doc & ResourceStrings.GetString(82438990) & _Spl_Name_Restante & ResourceStrings.GetString(82438990) & _Spl_Name_Tray & ResourceStrings.GetString(82438990) & _Spl_Toner_Porcent & ResourceStrings.GetString(82438990) & _Spl_Color)
                SaveSupplyLevel(_deviceName, _deviceSerial, _Spl_Date_Log, Spl_Name_Tray, _Spl_Status, Local_Printer, _Spl_Name_Tray, _Spl_Color, _Spl_Name_Sensor, Count_Supply, _Spl_Serial_Doc, _Spl_Toner_Porcent)
            Catch ex As Exception

            End Try

            'Change for Drum
            Try

                ' Drum blocks: all four use the Drum_Photoconductor tray label and are told apart
                ' by colour and sensor label. Their markers are different resource strings from
                ' the toner markers, so a drum and a toner of the same colour are read from
                ' different places in the text.
                _Spl_Name_Tray = _dh.Drum_Photoconductor
                _Spl_Name_Sensor = ResourceStrings.GetString(82392081)

                _Spl_Serial_Doc = _dh.Spl_Serial_Doc

                _Spl_Color = _dh.Color_Black
                _Spl_Name_Restante = ResourceStrings.GetString(82392178)
                ' Same parse as the toner blocks, anchored on the black drum marker. If that
                ' marker is absent, only this drum row is skipped.
                _Spl_Toner_Porcent = CInt(Convert.ToInt32(_Printer_Status.Substring(_Printer_Status.IndexOf(ResourceStrings.GetString(82392066)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _Spl_Date_Log & ResourceStrings.GetString(82438990) & Local_Printer & ResourceStrings.GetString(82438990) & Spl_Id_Tray & ResourceStrings.GetString(82438990) & _Spl_Name_Sensor & ResourceStrings.GetString(82438990) & _Spl_Serial_Doc & ResourceStrings.GetString(82438990) & _Spl_Name_Restante & ResourceStrings.GetString(82438990) & _Spl_Name_Tray & ResourceStrings.GetString(82438990) & _Spl_Toner_Porcent & ResourceStrings.GetString(82438990) & _Spl_Color)
                ' The black drum call passes Spl_Id_Tray in the id position, while the cyan,
                ' magenta and yellow drum calls below pass Count_Supply.
                SaveSupplyLevel(_deviceName, _deviceSerial, _Spl_Date_Log, Spl_Name_Tray, _Spl_Status, Local_Printer, _Spl_Name_Tray, _Spl_Color, _Spl_Name_Sensor, Spl_Id_Tray, _Spl_Serial_Doc, _Spl_Toner_Porcent)
            Catch ex As Exception

            End Try

            ' Cyan drum: drum tray label with cyan colour and its own sensor label and marker.
            Try

                _Spl_Name_Tray = _dh.Drum_Photoconductor
                _Spl_Name_Sensor = ResourceStrings.GetString(82392573)

                _Spl_Serial_Doc = _dh.Spl_Serial_Doc

                _Spl_Color = _dh.Color_Cyan
                _Spl_Name_Restante = ResourceStrings.GetString(82392178)
                _Spl_Toner_Porcent = CInt(Convert.ToInt32(_Printer_Status.Substring(_Printer_Status.IndexOf(ResourceStrings.GetString(82392558)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _Spl_Date_Log & ResourceStrings.GetString(82438990) & Local_Printer & ResourceStrings.GetString(82438990) & Spl_Id_Tray & ResourceStrings.GetString(82438990) & _Spl_Name_Sensor & ResourceStrings.GetString(82438990) & _Spl_Serial_Doc & ResourceStrings.GetString(82438990) & _Spl_Name_Restante & ResourceStrings.GetString(82438990) & _Spl_Name_Tray & ResourceStrings.GetString(82438990) & _Spl_Toner_Porcent & ResourceStrings.GetString(82438990) & _Spl_Color)
                SaveSupplyLevel(_deviceName, _deviceSerial, _Spl_Date_Log, Spl_Name_Tray, _Spl_Status, Local_Printer, _Spl_Name_Tray, _Spl_Color, _Spl_Name_Sensor, Count_Supply, _Spl_Serial_Doc, _Spl_Toner_Porcent)
            Catch ex As Exception

            End Try

            ' Magenta drum: drum tray label with magenta colour and its own sensor label and
            ' marker.
            Try

                _Spl_Name_Tray = _dh.Drum_Photoconductor
                _Spl_Name_Sensor = ResourceStrings.GetString(82392537)

                _Spl_Serial_Doc = _dh.Spl_Serial_Doc

                _Spl_Color = _dh.Color_Magenta
                _Spl_Name_Restante = ResourceStrings.GetString(82392178)
                _Spl_Toner_Porcent = CInt(Convert.ToInt32(_Printer_Status.Substring(_Printer_Status.IndexOf(ResourceStrings.GetString(82392522)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _Spl_Date_Log & ResourceStrings.GetString(82438990) & Local_Printer & ResourceStrings.GetString(82438990) & Spl_Id_Tray & ResourceStrings.GetString(82438990) & _Spl_Name_Sensor & ResourceStrings.GetString(82438990) & _Spl_Serial_Doc & ResourceStrings.GetString(82438990) & _Spl_Name_Restante & ResourceStrings.GetString(82438990) & _Spl_Name_Tray & ResourceStrings.GetString(82438990) & _Spl_Toner_Porcent & ResourceStrings.GetString(82438990) & _Spl_Color)
                SaveSupplyLevel(_deviceName, _deviceSerial, _Spl_Date_Log, Spl_Name_Tray, _Spl_Status, Local_Printer, _Spl_Name_Tray, _Spl_Color, _Spl_Name_Sensor, Count_Supply, _Spl_Serial_Doc, _Spl_Toner_Porcent)
            Catch ex As Exception

            End Try

            ' Yellow drum: drum tray label with yellow colour and its own sensor label and marker.
            ' This is the last block that passes Count_Supply.
            Try

                _Spl_Name_Tray = _dh.Drum_Photoconductor
                _Spl_Name_Sensor = ResourceStrings.GetString(82392517)

                _Spl_Serial_Doc = _dh.Spl_Serial_Doc

                _Spl_Color = _dh.Color_Yellow
                _Spl_Name_Restante = ResourceStrings.GetString(82392178)
                _Spl_Toner_Porcent = CInt(Convert.ToInt32(_Printer_Status.Substring(_Printer_Status.IndexOf(ResourceStrings.GetString(82392502)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _Spl_Date_Log & ResourceStrings.GetString(82438990) & Local_Printer & ResourceStrings.GetString(82438990) & Spl_Id_Tray & ResourceStrings.GetString(82438990) & _Spl_Name_Sensor & ResourceStrings.GetString(82438990) & _Spl_Serial_Doc & ResourceStrings.GetString(82438990) & _Spl_Name_Restante & ResourceStrings.GetString(82438990) & _Spl_Name_Tray & ResourceStrings.GetString(82438990) & _Spl_Toner_Porcent & ResourceStrings.GetString(82438990) & _Spl_Color)
                SaveSupplyLevel(_deviceName, _deviceSerial, _Spl_Date_Log, Spl_Name_Tray, _Spl_Status, Local_Printer, _Spl_Name_Tray, _Spl_Color, _Spl_Name_Sensor, Count_Supply, _Spl_Serial_Doc, _Spl_Toner_Porcent)
            Catch ex As Exception

            End Try

            'Change for Laser
            Try
                ' Laser and fuser are not tied to a colour, so both use Color_Na and pass
                ' Spl_Id_Tray. Their sensor labels and markers are the same resources used by the
                ' ink method.
                _Spl_Name_Tray = _dh.Laser
                _Spl_Name_Sensor = ResourceStrings.GetString(82392282)

                _Spl_Serial_Doc = _dh.Spl_Serial_Doc

                _Spl_Color = _dh.Color_Na
                _Spl_Name_Restante = ResourceStrings.GetString(82392178)
                _Spl_Toner_Porcent = CInt(Convert.ToInt32(_Printer_Status.Substring(_Printer_Status.IndexOf(ResourceStrings.GetString(82392269)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _Spl_Date_Log & ResourceStrings.GetString(82438990) & Local_Printer & ResourceStrings.GetString(82438990) & Spl_Id_Tray & ResourceStrings.GetString(82438990) & _Spl_Name_Sensor & ResourceStrings.GetString(82438990) & _Spl_Serial_Doc & ResourceStrings.GetString(82438990) & _Spl_Name_Restante & ResourceStrings.GetString(82438990) & _Spl_Name_Tray & ResourceStrings.GetString(82438990) & _Spl_Toner_Porcent & ResourceStrings.GetString(82438990) & _Spl_Color)
                SaveSupplyLevel(_deviceName, _deviceSerial, _Spl_Date_Log, Spl_Name_Tray, _Spl_Status, Local_Printer, _Spl_Name_Tray, _Spl_Color, _Spl_Name_Sensor, Spl_Id_Tray, _Spl_Serial_Doc, _Spl_Toner_Porcent)
            Catch ex As Exception

            End Try

            'Change for Fuser
            Try

                ' Fuser: same shape as the laser block, with its own tray label, sensor label and
                ' marker.
                _Spl_Name_Tray = _dh.Fuser
                _Spl_Name_Sensor = ResourceStrings.GetString(82392260)

                _Spl_Serial_Doc = _dh.Spl_Serial_Doc

                _Spl_Color = _dh.Color_Na
                _Spl_Name_Restante = ResourceStrings.GetString(82392178)
                _Spl_Toner_Porcent = CInt(Convert.ToInt32(_Printer_Status.Substring(_Printer_Status.IndexOf(ResourceStrings.GetString(82392247)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _Spl_Date_Log & ResourceStrings.GetString(82438990) & Local_Printer & ResourceStrings.GetString(82438990) & Spl_Id_Tray & ResourceStrings.GetString(82438990) & _Spl_Name_Sensor & ResourceStrings.GetString(82438990) & _Spl_Serial_Doc & ResourceStrings.GetString(82438990) & _Spl_Name_Restante & ResourceStrings.GetString(82438990) & _Spl_Name_Tray & ResourceStrings.GetString(82438990) & _Spl_Toner_Porcent & ResourceStrings.GetString(82438990) & _Spl_Color)
                SaveSupplyLevel(_deviceName, _deviceSerial, _Spl_Date_Log, Spl_Name_Tray, _Spl_Status, Local_Printer, _Spl_Name_Tray, _Spl_Color, _Spl_Name_Sensor, Spl_Id_Tray, _Spl_Serial_Doc, _Spl_Toner_Porcent)
            Catch ex As Exception

            End Try

        Catch ex As SnmpException
            ' Writes five entries: a separator line, three lines each prefixed by a timestamp in
            ' the resource format (a fixed message, the IP address, then the exception message),
            ' and the separator again. GravaLogError is called once the five are in place. Each
            ' timestamp reads DateTime.Now again, so the three can differ slightly.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82392238))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

    ''' <summary>
    ''' Same request, parsing and logging as QueryTonerLevels, but with six blocks: black, cyan,
    ''' magenta and yellow ink, all labelled Ink_Cartridge, then laser and fuser. There are no drum
    ''' blocks. The ink blocks search the same colour markers as the toner blocks, so for one
    ''' response they yield the same percentages; only sensor labels and tray label differ.
    ''' </summary>
    Private Sub QueryInkLevels(ByVal ipAddress As String, ByVal agentReadCommunityValue As String, ByVal snmpversion As String, ByVal Spl_Name_Tray As String, ByVal Local_Printer As String, ByVal Spl_Id_Tray As Integer, ByVal Count_Supply As Integer)

        Try
            ' These locals are reused across the six blocks the same way as in the toner method.
            ' Every block assigns each per-supply value before building its row.
            Dim _Spl_Name_Tray, _Spl_Serial_Doc, _Spl_Color As String
            Dim _Spl_Name_Sensor, _Spl_Name_Restante As String
            Dim _Spl_Toner_Porcent As Integer
            Dim _Spl_Date_Log As String
            Dim _Printer_Status As String
            Dim _Spl_Status As String
            Dim agentParams As AgentParameters
            Dim okPacket As Object
            Dim okVersion As String

            ' The community string is wrapped the same way as in the toner method and goes into
            ' the agent parameters for this one request.
            Dim byteString As New OctetString(agentReadCommunityValue)
            agentParams = New AgentParameters(byteString)

            ' Captured once so all six possible rows from this call share one date string.
            _Spl_Date_Log = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Normalized and matched exactly as in QueryTonerLevels. An unmatched label leaves the
            ' constructor's version in agentParams.
            okVersion = snmpversion.ToUpper().Trim()
            Select Case okVersion
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver1
                    okPacket = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver2
                    okPacket = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver3
                    okPacket = New SnmpV3Packet
                Case Else

            End Select

            Dim IP As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(ipAddress)
            ' Same port, 2000 ms timeout and single retry as the toner query, so an unreachable
            ' printer costs each method about the same wait.
            Dim Target As New UdpTarget(IP, 161, 2000, 1)
            Dim pdu As New Pdu(PduType.Get)

            ' Requests the same single value as the toner method. All ink, laser and fuser levels
            ' are cut from its text.
            pdu.VbList.Add(ResourceStrings.GetString(82391884))

            ' The target is closed in the Finally whether or not Request throws. An SnmpException
            ' then skips straight to the error log below.
            Try
                okPacket = Target.Request(pdu, agentParams)
            Finally
                Target.Close()
            End Try

            ' Same three-level late-bound read as the toner method: the packet property, the entry
            ' at index 0, then that entry's property as text. Exceptions other than SnmpException
            ' here leave the method.
            _Printer_Status = CallByName(CallByName(CallByName(okPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            _Spl_Status = ResourceStrings.GetString(82391832)

            'Change for Black Ink
            Try
                ' Black ink: same steps as black toner, with an ink sensor label and the
                ' Ink_Cartridge tray label.
                _Spl_Name_Sensor = ResourceStrings.GetString(82392481)

                _Spl_Serial_Doc = _dh.Spl_Serial_Doc

                _Spl_Name_Restante = ResourceStrings.GetString(82392178)
                _Spl_Name_Tray = _dh.Ink_Cartridge
                ' Same parse as the toner method: 20 characters from the marker, five at offset
                ' 15, resource text removed, base 16, divided by 100. "0BB8" is 3000 and becomes
                ' 30. A missing marker or bad digits make this block skip its row.
                _Spl_Toner_Porcent = CInt(Convert.ToInt32(_Printer_Status.Substring(_Printer_Status.IndexOf(ResourceStrings.GetString(82392312)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)
                _Spl_Color = _dh.Color_Black

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _Spl_Date_Log & ResourceStrings.GetString(82438990) & Local_Printer & ResourceStrings.GetString(82438990) & Spl_Id_Tray & ResourceStrings.GetString(82438990) & _Spl_Name_Sensor & ResourceStrings.GetString(82438990) & _Spl_Serial_Doc & ResourceStrings.GetString(82438990) & _Spl_Name_Restante & ResourceStrings.GetString(82438990) & _Spl_Name_Tray & ResourceStrings.GetString(82438990) & _Spl_Toner_Porcent & ResourceStrings.GetString(82438990) & _Spl_Color)
                ' The black ink call passes Spl_Id_Tray in the id position. The cyan, magenta and
                ' yellow ink calls pass Count_Supply.
                SaveSupplyLevel(_deviceName, _deviceSerial, _Spl_Date_Log, Spl_Name_Tray, _Spl_Status, Local_Printer, _Spl_Name_Tray, _Spl_Color, _Spl_Name_Sensor, Spl_Id_Tray, _Spl_Serial_Doc, _Spl_Toner_Porcent)
            Catch ex As Exception

            End Try

            'Change for Cian Ink
            Try
                ' Cyan ink: same steps with the cyan ink sensor label and the cyan marker shared
                ' with the toner method.
                _Spl_Name_Sensor = ResourceStrings.GetString(82392465)

                _Spl_Serial_Doc = _dh.Spl_Serial_Doc

                _Spl_Name_Restante = ResourceStrings.GetString(82392178)
                _Spl_Name_Tray = _dh.Ink_Cartridge
                _Spl_Toner_Porcent = CInt(Convert.ToInt32(_Printer_Status.Substring(_Printer_Status.IndexOf(ResourceStrings.GetString(82392159)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)
                _Spl_Color = _dh.Color_Cyan

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _Spl_Date_Log & ResourceStrings.GetString(82438990) & Local_Printer & ResourceStrings.GetString(82438990) & Spl_Id_Tray & ResourceStrings.GetString(82438990) & _Spl_Name_Sensor & ResourceStrings.GetString(82438990) & _Spl_Serial_Doc & ResourceStrings.GetString(82438990) & _Spl_Name_Restante & ResourceStrings.GetString(82438990) & _Spl_Name_Tray & ResourceStrings.GetString(82438990) & _Spl_Toner_Porcent & ResourceStrings.GetString(82438990) & _Spl_Color)
                SaveSupplyLevel(_deviceName, _deviceSerial, _Spl_Date_Log, Spl_Name_Tray, _Spl_Status, Local_Printer, _Spl_Name_Tray, _Spl_Color, _Spl_Name_Sensor, Count_Supply, _Spl_Serial_Doc, _Spl_Toner_Porcent)
            Catch ex As Exception

            End Try

            'Change for Magenta Ink
            Try
                ' Magenta ink: same steps with the magenta ink sensor label and shared magenta
                ' marker.
                _Spl_Name_Sensor = ResourceStrings.GetString(82392462)

                _Spl_Serial_Doc = _dh.Spl_Serial_Doc

                _Spl_Name_Restante = ResourceStrings.GetString(82392178)
                _Spl_Name_Tray = _dh.Ink_Cartridge
                _Spl_Toner_Porcent = CInt(Convert.ToInt32(_Printer_Status.Substring(_Printer_Status.IndexOf(ResourceStrings.GetString(82392122)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)
                _Spl_Color = _dh.Color_Magenta

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _Spl_Date_Log & ResourceStrings.GetString(82438990) & Local_Printer & ResourceStrings.GetString(82438990) & Spl_Id_Tray & ResourceStrings.GetString(82438990) & _Spl_Name_Sensor & ResourceStrings.GetString(82438990) & _Spl_Serial_Doc & ResourceStrings.GetString(82438990) & _Spl_Name_Restante & ResourceStrings.GetString(82438990) & _Spl_Name_Tray & ResourceStrings.GetString(82438990) & _Spl_Toner_Porcent & ResourceStrings.GetString(82438990) & _Spl_Color)
                SaveSupplyLevel(_deviceName, _deviceSerial, _Spl_Date_Log, Spl_Name_Tray, _Spl_Status, Local_Printer, _Spl_Name_Tray, _Spl_Color, _Spl_Name_Sensor, Count_Supply, _Spl_Serial_Doc, _Spl_Toner_Porcent)
            Catch ex As Exception

            End Try

            'Change for Yellow Ink
            Try
                ' Yellow ink: same steps with the yellow ink sensor label and shared yellow
                ' marker. This is the last block that passes Count_Supply.
                _Spl_Name_Sensor = ResourceStrings.GetString(82392432)

                _Spl_Serial_Doc = _dh.Spl_Serial_Doc

                _Spl_Name_Restante = ResourceStrings.GetString(82392178)
                _Spl_Name_Tray = _dh.Ink_Cartridge
                _Spl_Toner_Porcent = CInt(Convert.ToInt32(_Printer_Status.Substring(_Printer_Status.IndexOf(ResourceStrings.GetString(82392102)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)
                _Spl_Color = _dh.Color_Yellow

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _Spl_Date_Log & ResourceStrings.GetString(82438990) & Local_Printer & ResourceStrings.GetString(82438990) & Spl_Id_Tray & ResourceStrings.GetString(82438990) & _Spl_Name_Sensor & ResourceStrings.GetString(82438990) & _Spl_Serial_Doc & ResourceStrings.GetString(82438990) & _Spl_Name_Restante & ResourceStrings.GetString(82438990) & _Spl_Name_Tray & ResourceStrings.GetString(82438990) & _Spl_Toner_Porcent & ResourceStrings.GetString(82438990) & _Spl_Color)
                SaveSupplyLevel(_deviceName, _deviceSerial, _Spl_Date_Log, Spl_Name_Tray, _Spl_Status, Local_Printer, _Spl_Name_Tray, _Spl_Color, _Spl_Name_Sensor, Count_Supply, _Spl_Serial_Doc, _Spl_Toner_Porcent)
            Catch ex As Exception

            End Try

            'Change for Laser
            Try
                ' Laser block identical to the one in QueryTonerLevels: same tray label, sensor
                ' label, marker and Color_Na, with Spl_Id_Tray as the id.
                _Spl_Name_Tray = _dh.Laser
                _Spl_Name_Sensor = ResourceStrings.GetString(82392282)

                _Spl_Serial_Doc = _dh.Spl_Serial_Doc

                _Spl_Color = _dh.Color_Na
                _Spl_Name_Restante = ResourceStrings.GetString(82392178)
                _Spl_Toner_Porcent = CInt(Convert.ToInt32(_Printer_Status.Substring(_Printer_Status.IndexOf(ResourceStrings.GetString(82392269)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _Spl_Date_Log & ResourceStrings.GetString(82438990) & Local_Printer & ResourceStrings.GetString(82438990) & Spl_Id_Tray & ResourceStrings.GetString(82438990) & _Spl_Name_Sensor & ResourceStrings.GetString(82438990) & _Spl_Serial_Doc & ResourceStrings.GetString(82438990) & _Spl_Name_Restante & ResourceStrings.GetString(82438990) & _Spl_Name_Tray & ResourceStrings.GetString(82438990) & _Spl_Toner_Porcent & ResourceStrings.GetString(82438990) & _Spl_Color)
                SaveSupplyLevel(_deviceName, _deviceSerial, _Spl_Date_Log, Spl_Name_Tray, _Spl_Status, Local_Printer, _Spl_Name_Tray, _Spl_Color, _Spl_Name_Sensor, Spl_Id_Tray, _Spl_Serial_Doc, _Spl_Toner_Porcent)
            Catch ex As Exception

            End Try

            'Change for Fuser
            Try
                ' Fuser block identical to the toner method's fuser block. Its Catch is the last
                ' per-supply handler before the SNMP error handler.
                _Spl_Name_Tray = _dh.Fuser
                _Spl_Name_Sensor = ResourceStrings.GetString(82392260)

                _Spl_Serial_Doc = _dh.Spl_Serial_Doc

                _Spl_Color = _dh.Color_Na
                _Spl_Name_Restante = ResourceStrings.GetString(82392178)
                _Spl_Toner_Porcent = CInt(Convert.ToInt32(_Printer_Status.Substring(_Printer_Status.IndexOf(ResourceStrings.GetString(82392247)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _Spl_Date_Log & ResourceStrings.GetString(82438990) & Local_Printer & ResourceStrings.GetString(82438990) & Spl_Id_Tray & ResourceStrings.GetString(82438990) & _Spl_Name_Sensor & ResourceStrings.GetString(82438990) & _Spl_Serial_Doc & ResourceStrings.GetString(82438990) & _Spl_Name_Restante & ResourceStrings.GetString(82438990) & _Spl_Name_Tray & ResourceStrings.GetString(82438990) & _Spl_Toner_Porcent & ResourceStrings.GetString(82438990) & _Spl_Color)
                SaveSupplyLevel(_deviceName, _deviceSerial, _Spl_Date_Log, Spl_Name_Tray, _Spl_Status, Local_Printer, _Spl_Name_Tray, _Spl_Color, _Spl_Name_Sensor, Spl_Id_Tray, _Spl_Serial_Doc, _Spl_Toner_Porcent)
            Catch ex As Exception

            End Try

        Catch ex As SnmpException
            ' Same five-entry error record as the toner method: separator, timestamped fixed
            ' message, timestamped IP, timestamped exception message, separator. GravaLogError is
            ' then called.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82392238))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

End Class

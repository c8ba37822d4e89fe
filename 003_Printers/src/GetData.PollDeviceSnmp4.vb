' Polls one networked printer over SNMP and records its identity, page counters, error counters
' and four toner supplies. A single Get request fetches nineteen values, and the reply is read
' back by position, so the order of the request list and the order of the index reads must match.
' Page and error counters become lines in the shared _reportLines list. Each toner reading becomes
' a line in _detailLines plus one SaveSupplyLevel call, and the identity fields end up in
' WriteXMLData and SaveInventoryReport. The error counters, toners and XML/inventory stages each
' sit in their own Try block, so one failing stage does not stop the ones after it.
Imports TorneRo.Resources.Library
Imports SnmpSharpNet
Imports System.Data.OleDb
Imports System.Data.Common
Imports System.IO.Ports
Imports System.Management
Imports System.Data.SqlClient
Imports System.Text

Partial Public Class GetData

#Region " Declarations "

    'Parameters from classes

#End Region

#Region " Get Printer Information and Insert Into DB "

    ''' <summary>
    ''' Polls the printer at ip with the given community string and SNMP version text. Only an
    ''' SnmpException is caught at the outer level. Any other exception outside the three inner Try
    ''' blocks leaves this method and goes to the caller: for example, a non-numeric page count at
    ''' the CInt reads, or a failure in the two alert calls.
    ''' </summary>
    Private Sub PollDeviceSnmp4(ByVal ip As String, ByVal community As String, ByVal SNMPVersion As String, ByVal Color As Boolean)

        ' The outer Try covers the single bulk request and the alert calls. An SnmpException
        ' thrown there, such as a timeout, is logged once and ends this poll with whatever lines
        ' were already added.
        Try

            Dim sModel As String
            Dim sFecha As String

            Dim oPkt As Object

            Dim oVbCollection As SnmpSharpNet.Pdu

            Dim sTonerDescription As String
            Dim sLevelToner As Integer
            Dim sSerieToner As String
            Dim sCartridgeToner As String
            Dim sColorToner As String

            Dim iMonoPages As Integer

            Dim sDescription As String
            Dim sManufacturer As String
            Dim sStatus As String
            Dim sStatusCode As String

            Dim oParam As SnmpSharpNet.AgentParameters

            Dim sFechaHora As String
            Dim iColorPages As Integer
            Dim sTypeToner As String
            Dim sVersion As String

            Dim PaperJam As Integer
            Dim ClearingPaperJams As Integer
            Dim DoorOpen As Integer
            Dim ClearingDoorOpen As Integer
            Dim OutOfPaper As Integer
            Dim ClearingOutOfPaper As Integer
            Dim PaperMisfeed As Integer
            Dim ClearingPaperMisfeed As Integer
            Dim CloseTopCover As Integer
            Dim ClearingTopCover As Integer
            Dim ToheavyPaper As Integer
            Dim ClearingHeavyPaper As Integer
            Dim NonGenuienHPSupply As Integer
            Dim ClearingHPSupply As Integer
            Dim CannotPrintDuplex As Integer
            Dim ClearingDuplex As Integer

            ' The community string is wrapped as an OctetString because AgentParameters takes it
            ' in that form. The same raw string is passed again to every QueryValueInt call below.
            Dim oCommunity As SnmpSharpNet.OctetString = New SnmpSharpNet.OctetString(community)
            oParam = New SnmpSharpNet.AgentParameters(oCommunity)

            ' Device type and data source are fixed resource values, not read from the printer.
            ' They are only passed through to SaveInventoryReport.
            Dim sDeviceType As String = ResourceStrings.GetString(82443000)
            Dim sDataSource As String = ResourceStrings.GetString(82437233)

            ' Two timestamps are taken from separate Date.Now calls in two resource formats.
            ' sFecha goes into the report, detail, XML and inventory records, and sFechaHora is
            ' used only for SaveSupplyLevel.
            sFecha = Format(Date.Now, ResourceStrings.GetString(82439080))
            sFechaHora = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Both lists are class-level state shared with the rest of GetData. Clearing them here
            ' means that, once this call returns, they hold only this printer's lines.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The version text is upper-cased and trimmed before matching, so input such as " v2c
            ' " compares the same as its upper-case form against the three resource values.
            sVersion = SNMPVersion.ToUpper.Trim

            ' Only oParam.Version from this choice reaches the request. If no case matches,
            ' Version keeps whatever AgentParameters set it to, and oPkt is still assigned later
            ' by Request.
            Select Case sVersion

                Case ResourceStrings.GetString(82414588)
                    oParam.Version = SnmpSharpNet.SnmpVersion.Ver1
                    oPkt = New SnmpSharpNet.SnmpV1Packet()

                Case ResourceStrings.GetString(82414568)
                    oParam.Version = SnmpSharpNet.SnmpVersion.Ver2
                    oPkt = New SnmpSharpNet.SnmpV2Packet()

                Case ResourceStrings.GetString(82414564)
                    oParam.Version = SnmpSharpNet.SnmpVersion.Ver3
                    oPkt = New SnmpSharpNet.SnmpV3Packet()

            End Select

            ' UdpTarget is built on port 161 with a 2000 ms timeout and 1 retry, so an unreachable
            ' printer costs about two timeouts before an SnmpException reaches the outer handler.
            Dim EndPoint As IpAddress = New SnmpSharpNet.IpAddress(ip)
            Dim Objetivo As UdpTarget = New SnmpSharpNet.UdpTarget(CType(EndPoint, System.Net.IPAddress), 161, 2000, 1)
            ' Every value is requested in one Get PDU, so all nineteen come back in one reply.
            ' Items 0 to 10 are identity and page fields, and items 11 to 18 are four toner
            ' description/level pairs.
            oVbCollection = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)
            ' The position of each Add fixes the VbList index read below: this one is item 0, the
            ' next item 1, and so on up to item 18. Inserting or removing an entry shifts every
            ' later index.
            oVbCollection.VbList.Add(ResourceStrings.GetString(82386066))
            oVbCollection.VbList.Add(ResourceStrings.GetString(82439233))
            oVbCollection.VbList.Add(ResourceStrings.GetString(82439209))
            oVbCollection.VbList.Add(ResourceStrings.GetString(82436139))
            oVbCollection.VbList.Add(ResourceStrings.GetString(82331539))
            oVbCollection.VbList.Add(ResourceStrings.GetString(82337553))
            oVbCollection.VbList.Add(ResourceStrings.GetString(82397990))
            oVbCollection.VbList.Add(ResourceStrings.GetString(82398015))
            oVbCollection.VbList.Add(ResourceStrings.GetString(82439498))
            oVbCollection.VbList.Add(ResourceStrings.GetString(82331421))
            oVbCollection.VbList.Add(ResourceStrings.GetString(82335991))
            oVbCollection.VbList.Add(ResourceStrings.GetString(82442369))
            oVbCollection.VbList.Add(ResourceStrings.GetString(82442309))
            oVbCollection.VbList.Add(ResourceStrings.GetString(82442279))
            oVbCollection.VbList.Add(ResourceStrings.GetString(82442715))
            oVbCollection.VbList.Add(ResourceStrings.GetString(82437954))
            oVbCollection.VbList.Add(ResourceStrings.GetString(82437894))
            oVbCollection.VbList.Add(ResourceStrings.GetString(82442932))
            oVbCollection.VbList.Add(ResourceStrings.GetString(82442856))

            ' Request returns the response packet, which replaces the object created in the
            ' version Select. From here on oPkt is accessed late-bound through Object.
            Try
                oPkt = Objetivo.Request(oVbCollection, oParam)
            Finally
                ' Finally closes the UDP socket even when Request throws, and the exception still
                ' moves on to the outer SnmpException handler.
                Objetivo.Close()
            End Try

            ' Item 0 supplies the description. The manufacturer on the next line is a fixed
            ' resource value, not part of the reply.
            sDescription = oPkt.VbList.Item(0).Value.ToString
            sManufacturer = ResourceStrings.GetString(82433320)
            Dim sSystemName As String = oPkt.VbList.Item(1).Value.ToString
            Dim sLocation As String = oPkt.VbList.Item(2).Value.ToString
            sStatus = String.Empty
            ' The raw status code is item 3 as text. It is matched as a string against five
            ' resource codes, and each match maps to a display text.
            sStatusCode = oPkt.VbList.Item(3).Value.ToString

            ' If the printer reports a code outside the five cases, sStatus stays String.Empty,
            ' and that empty value is what SaveInventoryReport receives.
            Select Case sStatusCode

                Case ResourceStrings.GetString(82437027)
                    sStatus = ResourceStrings.GetString(82436987)

                Case ResourceStrings.GetString(82437019)
                    sStatus = ResourceStrings.GetString(82436983)

                Case ResourceStrings.GetString(82437011)
                    sStatus = ResourceStrings.GetString(82436965)

                Case ResourceStrings.GetString(82437003)
                    sStatus = ResourceStrings.GetString(82436958)

                Case ResourceStrings.GetString(82436995)
                    sStatus = ResourceStrings.GetString(82436943)

            End Select

            ' Items 4 and 5 are model and firmware. sModel also becomes part of every report and
            ' detail line and is passed to the event collector.
            sModel = oPkt.VbList.Item(4).Value.ToString
            Dim sFirmware As String = oPkt.VbList.Item(5).Value.ToString
            ' Serial and asset tag (items 6 and 7) arrive as hex dump text. A separator resource
            ' string is stripped from that text first, then HexToString turns the remaining hex
            ' digits into characters.
            Dim sSerial As String = HexToString(oPkt.VbList.Item(6).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim sAssetTag As String = HexToString(oPkt.VbList.Item(7).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Items 8 to 10 are converted with CInt from their text form, so "15230" becomes
            ' 15230. A reply that is not numeric throws InvalidCastException, which the outer
            ' SnmpException handler does not catch.
            iMonoPages = CInt(oPkt.VbList.Item(8).Value.ToString)
            Dim iTotalPages As Integer = CInt(oPkt.VbList.Item(9).Value.ToString)
            iColorPages = CInt(oPkt.VbList.Item(10).Value.ToString)

            ' Report lines join device name, device serial, date and model with the separator
            ' resource, then a per-counter label and the value. These three page-count lines are
            ' added before the counter block, so they stay even if that block fails.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sFecha & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82436922) & iMonoPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sFecha & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82443894) & iTotalPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sFecha & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82443870) & iColorPages)

            ' Error counters are read with sixteen separate QueryValueInt calls, each its own
            ' request, rather than from the bulk reply above.
            Try

                PaperJam = QueryValueInt(ip, community, SNMPVersion, ResourceStrings.GetString(82336593))
                ClearingPaperJams = QueryValueInt(ip, community, SNMPVersion, ResourceStrings.GetString(82336552))
                ' Each total is the raw counter minus its clearing counter. For example, 12 jams
                ' with 9 clearings gives a total of 3. If the clearing count is larger, the result
                ' is negative and is reported as is.
                Dim TotalPaperJams As Integer = PaperJam - ClearingPaperJams

                DoorOpen = QueryValueInt(ip, community, SNMPVersion, ResourceStrings.GetString(82336515))
                ClearingDoorOpen = QueryValueInt(ip, community, SNMPVersion, ResourceStrings.GetString(82336986))
                Dim TotalDoorOpen As Integer = DoorOpen - ClearingDoorOpen

                OutOfPaper = QueryValueInt(ip, community, SNMPVersion, ResourceStrings.GetString(82336949))
                ClearingOutOfPaper = QueryValueInt(ip, community, SNMPVersion, ResourceStrings.GetString(82336908))
                Dim TotalOutOfPaper As Integer = OutOfPaper - ClearingOutOfPaper

                PaperMisfeed = QueryValueInt(ip, community, SNMPVersion, ResourceStrings.GetString(82336871))
                ClearingPaperMisfeed = QueryValueInt(ip, community, SNMPVersion, ResourceStrings.GetString(82336830))
                Dim TotalPaperMisfeeds As Integer = PaperMisfeed - ClearingPaperMisfeed

                CloseTopCover = QueryValueInt(ip, community, SNMPVersion, ResourceStrings.GetString(82336777))
                ClearingTopCover = QueryValueInt(ip, community, SNMPVersion, ResourceStrings.GetString(82337248))
                Dim TotalTopCover As Integer = CloseTopCover - ClearingTopCover

                ToheavyPaper = QueryValueInt(ip, community, SNMPVersion, ResourceStrings.GetString(82337211))
                ClearingHeavyPaper = QueryValueInt(ip, community, SNMPVersion, ResourceStrings.GetString(82337170))
                Dim TotalHeavyPaper As Integer = ToheavyPaper - ClearingHeavyPaper

                NonGenuienHPSupply = QueryValueInt(ip, community, SNMPVersion, ResourceStrings.GetString(82337133))
                ClearingHPSupply = QueryValueInt(ip, community, SNMPVersion, ResourceStrings.GetString(82337092))
                Dim TotalClearingHP As Integer = NonGenuienHPSupply - ClearingHPSupply

                CannotPrintDuplex = QueryValueInt(ip, community, SNMPVersion, ResourceStrings.GetString(82337055))
                ClearingDuplex = QueryValueInt(ip, community, SNMPVersion, ResourceStrings.GetString(82337526))
                Dim TotalDuplex As Integer = CannotPrintDuplex - ClearingDuplex

                ' All sixteen queries run before any line is added. If one query fails, none of
                ' these 24 lines is written and the handler logs the error.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sFecha & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82380239) & PaperJam)
                ' For every counter the lines follow the same order: raw value, then the computed
                ' total, then the clearing value. The label resource on each line tells the three
                ' apart.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sFecha & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82380222) & TotalPaperJams)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sFecha & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82380196) & ClearingPaperJams)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sFecha & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82379870) & DoorOpen)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sFecha & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82380173) & TotalDoorOpen)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sFecha & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82380147) & ClearingDoorOpen)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sFecha & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82392937) & OutOfPaper)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sFecha & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82330673) & TotalOutOfPaper)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sFecha & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82330663) & ClearingOutOfPaper)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sFecha & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82337453) & PaperMisfeed)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sFecha & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82337413) & TotalPaperMisfeeds)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sFecha & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82337436) & ClearingPaperMisfeed)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sFecha & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82349351) & CloseTopCover)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sFecha & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82330775) & TotalTopCover)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sFecha & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82330749) & ClearingTopCover)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sFecha & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82395569) & ToheavyPaper)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sFecha & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82330722) & TotalHeavyPaper)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sFecha & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82330696) & ClearingHeavyPaper)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sFecha & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82337387) & NonGenuienHPSupply)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sFecha & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82337343) & TotalClearingHP)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sFecha & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82337360) & ClearingHPSupply)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sFecha & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82401323) & CannotPrintDuplex)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sFecha & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82337285) & TotalDuplex)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sFecha & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82337307) & ClearingDuplex)

            Catch ex As Exception

                ' Failures in the counter block are logged as a framed entry: a separator line,
                ' timestamped lines with ip and the exception message, then a closing separator.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' GravaLogError is called at once for each failure, so the framed entry is handled
                ' before the method goes on to the toner block.
                GravaLogError()

            End Try

            ' The toner block handles black, cyan, magenta and yellow in turn, using the fixed
            ' reply pairs 11/12, 13/14, 15/16 and 17/18. If one color throws, the colors before it
            ' are already saved and the ones after it are skipped.
            Try

                ' These defaults are set before any reply item is read. Toner serial and type come
                ' from _dh, not from the printer, and are the same for all four colors.
                sTonerDescription = String.Empty
                sSerieToner = CStr(_dh.Spl_Serial_Doc)
                sCartridgeToner = String.Empty
                sTypeToner = _dh.Ink_Cartridge
                sLevelToner = 0
                sColorToner = String.Empty

                ' The field separator is removed from the toner description so that the text
                ' cannot add extra fields to the separator-joined detail line built from it.
                sTonerDescription = oPkt.VbList.Item(11).Value.ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                ' The level is converted with CInt, so a non-numeric level throws here. The
                ' handler below then catches it, and this color and all later colors are skipped.
                sLevelToner = CInt(oPkt.VbList.Item(12).Value.ToString)
                sColorToner = _dh.Color_Black
                sCartridgeToner = String.Empty
                ' The detail line always carries iMonoPages as its page count, including on the
                ' cyan, magenta and yellow lines.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sFecha & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82438990) & iMonoPages & ResourceStrings.GetString(82438990) & sTonerDescription & ResourceStrings.GetString(82438990) & sSerieToner & ResourceStrings.GetString(82438990) & sCartridgeToner & ResourceStrings.GetString(82438990) & sTypeToner & ResourceStrings.GetString(82438990) & sLevelToner & ResourceStrings.GetString(82438990) & sColorToner)
                ' Black is saved with the mono page count. The three color toners below are saved
                ' with iColorPages instead.
                SaveSupplyLevel(_deviceName, _deviceSerial, sFechaHora, sDescription, sManufacturer, sModel, _dh.Ink_Cartridge, _dh.Color_Black, sTonerDescription, iMonoPages, sSerieToner, sLevelToner)

                sTonerDescription = oPkt.VbList.Item(13).Value.ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                sLevelToner = CInt(oPkt.VbList.Item(14).Value.ToString)
                sColorToner = _dh.Color_Cyan
                sCartridgeToner = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sFecha & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82438990) & iMonoPages & ResourceStrings.GetString(82438990) & sTonerDescription & ResourceStrings.GetString(82438990) & sSerieToner & ResourceStrings.GetString(82438990) & sCartridgeToner & ResourceStrings.GetString(82438990) & sTypeToner & ResourceStrings.GetString(82438990) & sLevelToner & ResourceStrings.GetString(82438990) & sColorToner)
                ' Cyan uses reply items 13 and 14 and is saved against the color page count.
                SaveSupplyLevel(_deviceName, _deviceSerial, sFechaHora, sDescription, sManufacturer, sModel, _dh.Ink_Cartridge, _dh.Color_Cyan, sTonerDescription, iColorPages, sSerieToner, sLevelToner)

                sTonerDescription = oPkt.VbList.Item(15).Value.ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                sLevelToner = CInt(oPkt.VbList.Item(16).Value.ToString)
                sColorToner = _dh.Color_Magenta
                sCartridgeToner = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sFecha & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82438990) & iMonoPages & ResourceStrings.GetString(82438990) & sTonerDescription & ResourceStrings.GetString(82438990) & sSerieToner & ResourceStrings.GetString(82438990) & sCartridgeToner & ResourceStrings.GetString(82438990) & sTypeToner & ResourceStrings.GetString(82438990) & sLevelToner & ResourceStrings.GetString(82438990) & sColorToner)
                ' Magenta uses reply items 15 and 16, with the same line layout and color page
                ' count as cyan.
                SaveSupplyLevel(_deviceName, _deviceSerial, sFechaHora, sDescription, sManufacturer, sModel, _dh.Ink_Cartridge, _dh.Color_Magenta, sTonerDescription, iColorPages, sSerieToner, sLevelToner)

                sTonerDescription = oPkt.VbList.Item(17).Value.ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                sLevelToner = CInt(oPkt.VbList.Item(18).Value.ToString)
                sColorToner = _dh.Color_Yellow
                sCartridgeToner = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sFecha & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82438990) & iMonoPages & ResourceStrings.GetString(82438990) & sTonerDescription & ResourceStrings.GetString(82438990) & sSerieToner & ResourceStrings.GetString(82438990) & sCartridgeToner & ResourceStrings.GetString(82438990) & sTypeToner & ResourceStrings.GetString(82438990) & sLevelToner & ResourceStrings.GetString(82438990) & sColorToner)
                ' Yellow uses reply items 17 and 18. It is the last supply written, so it is the
                ' only one lost when just its own items fail.
                SaveSupplyLevel(_deviceName, _deviceSerial, sFechaHora, sDescription, sManufacturer, sModel, _dh.Ink_Cartridge, _dh.Color_Yellow, sTonerDescription, iColorPages, sSerieToner, sLevelToner)

            Catch ex As Exception

                ' The toner handler adds a stage label line, which the counter handler does not,
                ' so the two failures can be told apart in the log.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335931))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

            ' Both alert lookups run outside any inner Try. An SnmpException here goes to the
            ' outer handler and skips the XML and inventory step, and any other exception leaves
            ' the method.
            Alertas = GetDeviceAlerts(ip, community, SNMPVersion)
            ' The event collector receives the model, device identity and mono page count gathered
            ' above, so it must run after the bulk reply has been parsed.
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, SNMPVersion, sModel, _deviceName, _deviceSerial, iMonoPages)

            ' The XML and inventory writes share one Try block and one stage label in the error
            ' log.
            Try

                ' The XML is written before the device details. If WriteXMLData fails,
                ' SaveInventoryReport is not reached.
                WriteXMLData(ip, community, SNMPVersion, sManufacturer, sDescription, sModel, sFecha)
                ' The inventory record collects the identity fields from the bulk reply: the
                ' mapped status text, the hex-decoded serial and asset tag, ip and system name,
                ' plus the fixed device type and data source.
                SaveInventoryReport(_deviceName, _deviceSerial, sFecha, sManufacturer, sDescription, sModel, sFirmware, sLocation, sStatus, sSerial, sAssetTag, ip, sSystemName, sDeviceType, sDataSource)

            Catch ex As Exception

                ' The log layout matches the other stage handlers: a separator line, a stage label
                ' line, a line with ip, a line with the message, and a closing separator.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

        Catch x As SnmpSharpNet.SnmpException

            ' Only SnmpException reaches this handler, mainly from the bulk Request or the alert
            ' calls. Its stage label sets it apart from the three inner handlers.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335860))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & x.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' After logging, the method returns normally. Report lines added before the failure
            ' remain in _reportLines.
            GravaLogError()

        End Try

    End Sub

#End Region

End Class

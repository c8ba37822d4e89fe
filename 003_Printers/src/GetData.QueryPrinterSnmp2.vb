' Polls one printer with a single SNMP Get request for fourteen values and fetches a page count
' through Web_Request, then turns the reply into report lines, wear-level rows and an inventory
' record. The class-level lists carry the results: _reportLines gets four counter lines,
' _detailLines gets one row per wear item, and _errorLog collects the messages that GravaLogError
' receives after each failure. The steps run in a fixed order: SNMP request, page count, counter
' lines, toner via HP_TonerOnly_Black_SNMP, wear items, then WriteXMLData and SaveInventoryReport.
' A page count failure ends the poll, while a wear or XML failure is logged and the remaining
' steps still run.
Option Strict Off
Imports System.Net
Imports TorneRo.Resources.Library
Imports SnmpSharpNet
Imports System.Net.NetworkInformation
Imports TorneRo.Resources.Library.VersionInfo
Imports System.Management
Imports HWND = System.IntPtr
Imports System.io
Imports System.Data
Imports System.Text

Partial Public Class GetData

    ''' <summary>
    ''' strVersion is upper-cased and trimmed before it is matched, so letter case and surrounding
    ''' spaces in the version text do not matter.
    ''' </summary>
    Private Sub QueryPrinterSnmp2(ByVal printerIP As String, ByVal strCommunity As String, ByVal strVersion As String)
        Try
            Dim input As String = strCommunity
            Dim communityName As New SnmpSharpNet.OctetString(input)

            ' SNMP community name
            Dim agentParams As New SnmpSharpNet.AgentParameters(communityName)
            ' These two values are taken from resources and passed unchanged to
            ' SaveInventoryReport, separately from the serial and asset tag read from the device.
            Dim serialNumber As String = ResourceStrings.GetString(82439336)
            Dim assetTag As String = ResourceStrings.GetString(82437233)

            Dim printerModel As String
            Dim card As String
            Dim nextCheck As String
            ' Both stamps are taken once, so every line from this poll carries the same time. The
            ' error entries call Date.Now again, so their times can differ.
            Dim timeStamp As String = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim dateStamp As String = Format(Date.Now, ResourceStrings.GetString(82413824))
            Dim result As Object
            ' Only _reportLines is cleared on each call, so it holds just this poll's counter
            ' lines. _detailLines is not cleared here and keeps growing across polls.
            _reportLines.Clear()

            ' Set SNMP version
            Select Case strVersion.ToUpper.Trim
                ' None of these cases is an Else. Whichever packet is created here is overwritten
                ' by the reply from target.Request below.
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver1
                    result = New SnmpSharpNet.SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver2
                    result = New SnmpSharpNet.SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver3
                    result = New SnmpSharpNet.SnmpV3Packet
            End Select

            Dim agentAddress As New SnmpSharpNet.IpAddress(printerIP)
            Dim defaultText As String
            ' Construct target
            Dim target As New SnmpSharpNet.UdpTarget(CType(agentAddress, System.Net.IPAddress), 161, 2000, 1)
            ' All fourteen values go out in one Get PDU. Every later read from result takes an
            ' index, and those indexes run from 0 to 13.
            Dim rootOid As New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)
            rootOid.VbList.Add(ResourceStrings.GetString(82386066))
            rootOid.VbList.Add(ResourceStrings.GetString(82390088))
            rootOid.VbList.Add(ResourceStrings.GetString(82370789))
            rootOid.VbList.Add(ResourceStrings.GetString(82439233))
            rootOid.VbList.Add(ResourceStrings.GetString(82442456))
            rootOid.VbList.Add(ResourceStrings.GetString(82439498))
            rootOid.VbList.Add(ResourceStrings.GetString(82314113))
            rootOid.VbList.Add(ResourceStrings.GetString(82314077))
            rootOid.VbList.Add(ResourceStrings.GetString(82442279))
            rootOid.VbList.Add(ResourceStrings.GetString(82442745))
            rootOid.VbList.Add(ResourceStrings.GetString(82442715))
            rootOid.VbList.Add(ResourceStrings.GetString(82437954))
            rootOid.VbList.Add(ResourceStrings.GetString(82437924))
            rootOid.VbList.Add(ResourceStrings.GetString(82437894))
            ' Make SNMP request
            Try
                ' The Finally closes the target even when Request throws. The exception still
                ' propagates to the SnmpException handler at the end of the method.
                result = target.Request(rootOid, agentParams)
            Finally
                target.Close()
            End Try
            ' Each value is read through three late-bound CallByName gets on result, and the
            ' middle get receives an index. These three counters are converted with CInt before
            ' the page count is fetched. Non-numeric text throws an exception that the
            ' SnmpException Catch does not handle, so it leaves the method.
            Dim Total_Color_Black_VS2 = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim Timer_VS2 = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim Counter_VS2 = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim SerialNumber_VS2 As String
            Dim AssetTag_VS2 As String
            ' This starting value of 0 is never reported, because a failed page count exits the
            ' method before any line is written.
            Dim PageCounter_VS2 As Integer = 0

            ' Any failure here is logged and ends the poll, so no page count is written. This
            ' includes a reply with no carriage return, where stringT(1) is out of
            ' range, or non-numeric text.
            Try
                ' The reply is split on carriage returns, and only its second line is used. That
                ' line is cut at the first period, two strings are removed from it, and the rest
                ' is converted. For example, if the second line read "12345.67" and contained
                ' neither removed string, the count would be 12345.
                Dim stringT() As String = Web_Request(ResourceStrings.GetString(82381403) & printerIP & ResourceStrings.GetString(82377966), ResourceStrings.GetString(82314025)).ToString.Split(vbCr)
                Dim stringT1() As String = stringT(1).Split("."c)
                PageCounter_VS2 = CInt(stringT1(0).Replace(ResourceStrings.GetString(82402764), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty))
            Catch exPage As Exception
                ' Each error entry is framed by the same marker line before and after. It records
                ' the printer address and the exception message, and GravaLogError is called
                ' before the Exit Sub.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & printerIP)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & exPage.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
                Exit Sub
            End Try
            ' Several substrings are stripped from the value at index 2 before HexToString
            ' converts it. The result goes only to SaveInventoryReport.
            SerialNumber_VS2 = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            defaultText = ResourceStrings.GetString(82433432)

            printerModel = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            nextCheck = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            AssetTag_VS2 = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            card = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' All four lines share a prefix of device name, device serial, time stamp and
            ' nextCheck, joined by the same separator string. They differ only in the label string
            ' and the value at the end.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & nextCheck & ResourceStrings.GetString(82436922) & PageCounter_VS2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & nextCheck & ResourceStrings.GetString(82437526) & Timer_VS2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & nextCheck & ResourceStrings.GetString(82437485) & Counter_VS2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & nextCheck & ResourceStrings.GetString(82381431) & Total_Color_Black_VS2)

            ' Toner is handled by HP_TonerOnly_Black_SNMP, which gets the page count already
            ' parsed and a final argument of 0. It runs before the wear readings, so any error
            ' handling for toner is its own.
            HP_TonerOnly_Black_SNMP(printerIP, strCommunity, strVersion, _deviceName, _deviceSerial, printerModel, nextCheck, PageCounter_VS2, 0)

            ' Both wear readings share one Try. A failure in the maintenance kit therefore skips
            ' the paper feed too, and the error is logged.
            Try
                'Print Cartridge (maintenance Kit)
                Dim typeA As String = String.Empty
                ' typeB and typeC hold the same resource string. typeB, typeC, typeF and typeG are
                ' kept unchanged for the paper feed row as well.
                Dim typeB As String = ResourceStrings.GetString(82392178)
                Dim typeC As String = ResourceStrings.GetString(82392178)
                Dim typeD As String = String.Empty
                Dim typeE As Integer = 0
                Dim typeF As String = _dh.Color_Na
                Dim typeG As String = ResourceStrings.GetString(82433432)
                typeA = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString
                typeD = _dh.Maintenance_Kit
                ' current / max * 100 uses floating division, then CInt rounds half to even. For
                ' example, 45000 / 200000 * 100 = 22.5 becomes 22. A max of 0 gives Infinity or
                ' NaN, and CInt throws, which lands in the Catch below. The result can exceed 100
                ' when current is above max.
                typeE = CInt(CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)
                ' Commas in the maintenance kit text become spaces here, but the paper feed text
                ' below is written as is. The row is added before SaveSupplyLevel runs, so it
                ' stays in _detailLines even if the save throws.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateStamp & ResourceStrings.GetString(82438990) & nextCheck & ResourceStrings.GetString(82438990) & PageCounter_VS2 & ResourceStrings.GetString(82438990) & typeA.Replace(",", " ") & ResourceStrings.GetString(82438990) & typeB & ResourceStrings.GetString(82438990) & typeC & ResourceStrings.GetString(82438990) & typeD & ResourceStrings.GetString(82438990) & typeE & ResourceStrings.GetString(82438990) & typeF)
                ' SaveSupplyLevel receives the same values as the detail row, in a different
                ' order, plus printerModel and typeG.
                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, printerModel, typeG, nextCheck, typeD, typeF, typeA, PageCounter_VS2, typeB, typeE)
                'Paper Feed
                typeA = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString
                typeD = _dh.Paper_Feed
                ' The paper feed uses index 13 over index 12, the same current-over-max pattern as
                ' indexes 10 over 9 above.
                typeE = CInt(CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateStamp & ResourceStrings.GetString(82438990) & nextCheck & ResourceStrings.GetString(82438990) & PageCounter_VS2 & ResourceStrings.GetString(82438990) & typeA & ResourceStrings.GetString(82438990) & typeB & ResourceStrings.GetString(82438990) & typeC & ResourceStrings.GetString(82438990) & typeD & ResourceStrings.GetString(82438990) & typeE & ResourceStrings.GetString(82438990) & typeF)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, printerModel, typeG, nextCheck, typeD, typeF, typeA, PageCounter_VS2, typeB, typeE)

            Catch exWear As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & printerIP)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & exWear.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' The XML is written first, so a failure there also skips SaveInventoryReport.
            Try
                WriteXMLData(printerIP, strCommunity, strVersion, defaultText, printerModel, nextCheck, timeStamp)
                ' The three empty strings are passed unchanged. serialNumber and assetTag here are
                ' the resource defaults set at the start, while SerialNumber_VS2 and AssetTag_VS2
                ' are the values read from the device.
                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, defaultText, printerModel, nextCheck, SerialNumber_VS2, AssetTag_VS2, String.Empty, String.Empty, String.Empty, printerIP, card, serialNumber, assetTag)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' Unlike the other handlers, this one logs a fixed message in place of the printer
                ' address.
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch eSnmp As SnmpSharpNet.SnmpException
            ' SNMP returned an error
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' The SNMP handler writes one more fixed line than the others, before the address and
            ' the message. It is the only exception type this outer Try catches.
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82391955))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & printerIP)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & eSnmp.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub


End Class

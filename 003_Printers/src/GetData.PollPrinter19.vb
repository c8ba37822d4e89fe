' Polls one printer over SNMP and over a web request, then writes counter, supply and inventory
' records into state shared by the class. PollPrinter19 sends one SNMP Get with nineteen entries
' and reads the reply by position. It takes page counters from a web reply split on carriage
' returns, and tries a second URL prefix if the first one fails. The counters go to _reportLines,
' the supply levels go to _detailLines and SaveSupplyLevel, and the SNMP values go to
' GetDeviceAlerts, _deviceEvents, WriteXMLData and SaveInventoryReport. Each stage has its own
' Try, so a failure is logged through _errorLog and GravaLogError and the later stages still run,
' except when both web requests fail, which ends the poll early.
#Region " Imports Statements "

Imports System.Net
Imports System.Text
Imports System.Math
Imports System.Management
Imports System.ServiceProcess

Imports TorneRo.Resources.Library
Imports SnmpSharpNet

#End Region

Partial Public Class GetData

#Region " Variables Declarations "

    ' ** Message Arrays

#End Region

#Region " Get Data From Equipament using SnmpSharpNet "

    ''' <summary>
    ''' Runs the whole poll for one device and returns nothing. sType chooses the SNMP version,
    ''' Community becomes the agent's community string, and all results land in shared members
    ''' (_reportLines, _detailLines, _errorLog, Alertas, Eventos) or in the save methods.
    ''' </summary>
    Private Sub PollPrinter19(ByVal IpAddress As String, ByVal Community As String, ByVal sType As String, ByVal Flag As Boolean)

        ' This outer Try handles only SnmpSharpNet.SnmpException. Any other exception thrown
        ' outside the inner Try blocks, such as a failing late-bound read of the SNMP reply,
        ' passes on to the caller.
        Try

            Dim Sn As String

            Dim pdu As SnmpSharpNet.Pdu

            Dim response As Object

            Dim DateTimeNow, dpToner2 As String

            Dim dpColorMax, PesoX As Integer

            Dim Peso(), Peso2() As String

            Dim dpToner1SerialNumber, dpdpAlerta As String

            Dim Peso5 As Integer

            Dim ModelAB, ModelAA, dpPrinterMibColorSopported, Indice As String

            Dim Params As SnmpSharpNet.AgentParameters

            Dim Dt1 As String

            Dim Peso4 As Integer

            Dim dpToner1LifeRemaining, dpColorModelInstalledSupply, sVersion As String

            Dim Tnr() As String

            ' The community string is wrapped in an OctetString because AgentParameters takes it
            ' in that form. The same Params object carries the version chosen below into the
            ' request.
            Dim OidO As New SnmpSharpNet.OctetString(Community)

            Params = New SnmpSharpNet.AgentParameters(OidO)

            ' Both maximum-speed values come from resources and are not read from the device. They
            ' are only passed through to SaveInventoryReport.
            Dim dpDocumentMaxSpeedLetterBlack As String = ResourceStrings.GetString(82443000)

            Dim dpDocumentMaxSpeedLegalBlack As String = ResourceStrings.GetString(82437233)

            ' DateTimeNow stamps every report, detail and inventory line. Dt1 uses a different
            ' format and is used only for SaveSupplyLevel.
            DateTimeNow = Format(Date.Now, ResourceStrings.GetString(82439080))

            Dt1 = Format(Date.Now, ResourceStrings.GetString(82413824))

            'Captura de Informações Iniciais

            _reportLines.Clear()

            ' Both lists are class members, so they are emptied here to keep lines from an earlier
            ' poll out of this device's output.
            _detailLines.Clear()

            ' Upper-casing and trimming lets sType match the version cases regardless of case or
            ' surrounding spaces.
            sVersion = sType.ToUpper().Trim()

            ' When no case matches, Params.Version keeps the value the AgentParameters constructor
            ' gave it.
            Select Case sVersion

                Case ResourceStrings.GetString(82414588)

                    Params.Version = SnmpSharpNet.SnmpVersion.Ver1

                    ' This packet object is replaced by whatever target.Request returns, so it
                    ' matters only until the request is made.
                    response = New SnmpSharpNet.SnmpV1Packet()

                Case ResourceStrings.GetString(82414568)

                    Params.Version = SnmpSharpNet.SnmpVersion.Ver2

                    response = New SnmpSharpNet.SnmpV2Packet()

                Case ResourceStrings.GetString(82414564)

                    Params.Version = SnmpSharpNet.SnmpVersion.Ver3

                    response = New SnmpSharpNet.SnmpV3Packet()

            End Select

            Dim agent As New SnmpSharpNet.IpAddress(IpAddress)

            ' Port 161 is the standard SNMP agent port. The request waits 2000 ms and retries
            ' once.
            Dim target As New SnmpSharpNet.UdpTarget(CType(agent, System.Net.IPAddress), 161, 2000, 1)

            ' The order of these additions sets the positions read back from the reply. The first
            ' entry is position 0 and the last is position 18. Positions 0–7 are read right after
            ' the request and 11–18 in the optional section.
            pdu = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)

            pdu.VbList.Add(ResourceStrings.GetString(82412720))

            pdu.VbList.Add(ResourceStrings.GetString(82439233))

            pdu.VbList.Add(ResourceStrings.GetString(82439209))

            pdu.VbList.Add(ResourceStrings.GetString(82436139))

            pdu.VbList.Add(ResourceStrings.GetString(82331539))

            pdu.VbList.Add(ResourceStrings.GetString(82331496))

            pdu.VbList.Add(ResourceStrings.GetString(82397990))

            pdu.VbList.Add(ResourceStrings.GetString(82398015))

            pdu.VbList.Add(ResourceStrings.GetString(82331459))

            pdu.VbList.Add(ResourceStrings.GetString(82331421))

            pdu.VbList.Add(ResourceStrings.GetString(82335991))

            pdu.VbList.Add(ResourceStrings.GetString(82439468))

            pdu.VbList.Add(ResourceStrings.GetString(82439906))

            pdu.VbList.Add(ResourceStrings.GetString(82439879))

            pdu.VbList.Add(ResourceStrings.GetString(82439805))

            pdu.VbList.Add(ResourceStrings.GetString(82439774))

            pdu.VbList.Add(ResourceStrings.GetString(82439700))

            pdu.VbList.Add(ResourceStrings.GetString(82398913))

            pdu.VbList.Add(ResourceStrings.GetString(82398855))

            ' Finally closes the UDP target even when Request throws. An SnmpException thrown here
            ' then goes to the outer handler.
            Try
                response = target.Request(pdu, Params)
            Finally
                target.Close()
            End Try

            ' Each value is read through three late-bound property reads on the reply, the middle
            ' one indexed by position. Late binding works on the Object-typed response whichever
            ' packet version came back. ModelAB takes position 0.
            ModelAB = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' ModelAA is a fixed resource value, not something reported by the device.
            ModelAA = ResourceStrings.GetString(82433320)

            Dim dpMibPagesPrinted As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            Dim dpPrinterMibDaysPrinted As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            dpPrinterMibColorSopported = String.Empty

            Indice = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' Converts the raw value at position 3 into one of five resource strings. Any other
            ' value leaves dpPrinterMibColorSopported as the empty string set just above.
            Select Case Indice

                Case ResourceStrings.GetString(82437027)

                    dpPrinterMibColorSopported = ResourceStrings.GetString(82436987)

                Case ResourceStrings.GetString(82437019)

                    dpPrinterMibColorSopported = ResourceStrings.GetString(82436983)

                Case ResourceStrings.GetString(82437011)

                    dpPrinterMibColorSopported = ResourceStrings.GetString(82436965)

                Case ResourceStrings.GetString(82437003)

                    dpPrinterMibColorSopported = ResourceStrings.GetString(82436958)

                Case ResourceStrings.GetString(82436995)

                    dpPrinterMibColorSopported = ResourceStrings.GetString(82436943)

            End Select

            ' Sn comes from position 4 and is the device field embedded in every report and detail
            ' line and passed to every save call.
            Sn = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            Dim dpPrinterMibOctetDaysPrinted As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' A resource substring is removed from the raw text before HexToString converts it.
            ' The same step is applied to position 7 below.
            Dim dpPrinterMibPrintedColorMode As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim dpPrinterMibCopiesEfetectPrinted As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))

            Try

                ' The web reply is split on carriage returns and fields are taken by line index:
                ' 2, 3 and 4 on their own, and 39–44 summed in pairs. A reply with fewer than 45
                ' lines, or a non-numeric field, throws and sends control to the fallback.
                Peso = Web_Request(ResourceStrings.GetString(82389888) & IpAddress & ResourceStrings.GetString(82335791), ResourceStrings.GetString(82336252)).ToString().Split(Chr(13))

                ' PesoX is reused later as the counter field of every detail line, as the level
                ' argument of the black SaveSupplyLevel call, and in the _deviceEvents call.
                PesoX = CInt(Peso(2).Trim())

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeNow & ResourceStrings.GetString(82438990) & Sn & ResourceStrings.GetString(82436922) & PesoX)

                Peso4 = CInt(Peso(3).Trim())

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeNow & ResourceStrings.GetString(82438990) & Sn & ResourceStrings.GetString(82443894) & Peso4)

                Peso5 = CInt(Peso(4).Trim())

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeNow & ResourceStrings.GetString(82438990) & Sn & ResourceStrings.GetString(82443870) & Peso5)

                Dim Peso6 As Integer

                Peso6 = CInt(Peso(39).Trim()) + CInt(Peso(40).Trim())

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeNow & ResourceStrings.GetString(82438990) & Sn & ResourceStrings.GetString(82437526) & Peso6)

                Dim Peso7 As Integer

                Peso7 = CInt(Peso(41).Trim()) + CInt(Peso(42).Trim())

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeNow & ResourceStrings.GetString(82438990) & Sn & ResourceStrings.GetString(82437499) & Peso7)

                Dim PesoColor As Integer

                PesoColor = CInt(Peso(43).Trim()) + CInt(Peso(44).Trim())

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeNow & ResourceStrings.GetString(82438990) & Sn & ResourceStrings.GetString(82437485) & PesoColor)

            Catch ex1 As Exception

                ' Report lines added before the first failure are dropped, and this
                ' attempt adds its own lines in their place.
                _reportLines.Clear()

                Try

                    ' Same request and parsing as the first attempt. Only the URL prefix differs;
                    ' the suffix and the second argument stay the same.
                    Peso2 = Web_Request(ResourceStrings.GetString(82381403) & IpAddress & ResourceStrings.GetString(82335791), ResourceStrings.GetString(82336252)).ToString().Split(Chr(13))

                    PesoX = CInt(Peso2(2).Trim())

                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeNow & ResourceStrings.GetString(82438990) & Sn & ResourceStrings.GetString(82436922) & PesoX)

                    Peso4 = CInt(Peso2(3).Trim())

                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeNow & ResourceStrings.GetString(82438990) & Sn & ResourceStrings.GetString(82443894) & Peso4)

                    Peso5 = CInt(Peso2(4).Trim())

                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeNow & ResourceStrings.GetString(82438990) & Sn & ResourceStrings.GetString(82443870) & Peso5)

                    Dim Peso6 As Integer

                    Peso6 = CInt(Peso2(39).Trim()) + CInt(Peso2(40).Trim())

                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeNow & ResourceStrings.GetString(82438990) & Sn & ResourceStrings.GetString(82437526) & Peso6)

                    Dim Peso7 As Integer

                    Peso7 = CInt(Peso2(41).Trim()) + CInt(Peso2(42).Trim())

                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeNow & ResourceStrings.GetString(82438990) & Sn & ResourceStrings.GetString(82437499) & Peso7)

                    Dim PesoColor As Integer

                    PesoColor = CInt(Peso2(43).Trim()) + CInt(Peso2(44).Trim())

                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeNow & ResourceStrings.GetString(82438990) & Sn & ResourceStrings.GetString(82437485) & PesoColor)

                Catch

                    ' Error entries follow one pattern: a separator line, a timestamped message,
                    ' the IP address, the exception message and another separator, then
                    ' GravaLogError. The message logged is ex1's, the first attempt's error, not
                    ' the fallback's.
                    _errorLog.Add(ResourceStrings.GetString(82438662))

                    _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82336118))

                    _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IpAddress)

                    _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex1.Message)

                    _errorLog.Add(ResourceStrings.GetString(82438662))

                    GravaLogError()

                    ' Returning here skips the supply rows, the counter refresh, the alert and
                    ' event collection and the inventory save for this device.
                    Return

                End Try

            End Try

            'Captura de Informações Opicionais

            Try

                ' Fields reset here keep the same values across all four rows:
                ' dpToner1LifeRemaining stays empty and dpColorModelInstalledSupply stays the
                ' ink-cartridge value.
                dpToner2 = String.Empty

                dpToner1LifeRemaining = String.Empty

                dpToner1SerialNumber = String.Empty

                dpColorModelInstalledSupply = _dh.Ink_Cartridge

                dpColorMax = 0

                dpdpAlerta = String.Empty

                ' Each colour reads two reply positions: the odd one gives the level text and the
                ' next even one gives the maximum. Black uses 11 and 12. CInt throws if the
                ' maximum is not numeric.
                dpToner2 = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString()

                dpColorMax = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString())

                dpdpAlerta = _dh.Color_Black

                dpToner1SerialNumber = String.Empty

                ' A detail line has eleven fields: device name, device serial, timestamp, Sn,
                ' PesoX, level, life remaining, toner serial, supply model, maximum and colour,
                ' all separated by the same resource string.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeNow & ResourceStrings.GetString(82438990) & Sn & ResourceStrings.GetString(82438990) & PesoX & ResourceStrings.GetString(82438990) & dpToner2 & ResourceStrings.GetString(82438990) & dpToner1LifeRemaining & ResourceStrings.GetString(82438990) & dpToner1SerialNumber & ResourceStrings.GetString(82438990) & dpColorModelInstalledSupply & ResourceStrings.GetString(82438990) & dpColorMax & ResourceStrings.GetString(82438990) & dpdpAlerta)

                ' The black row passes PesoX as its counter. The cyan, magenta and yellow rows
                ' pass Peso5.
                SaveSupplyLevel(_deviceName, _deviceSerial, Dt1, ModelAB, ModelAA, Sn, _dh.Ink_Cartridge, _dh.Color_Black, dpToner2, PesoX, CStr(_dh.Spl_Serial_Doc), dpColorMax)

                ' Cyan reads positions 13 and 14. A failure from here on stops the remaining
                ' colours, but the rows already added and saved stay in place.
                dpToner2 = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString()

                dpColorMax = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString())

                dpdpAlerta = _dh.Color_Cyan

                dpToner1SerialNumber = String.Empty

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeNow & ResourceStrings.GetString(82438990) & Sn & ResourceStrings.GetString(82438990) & PesoX & ResourceStrings.GetString(82438990) & dpToner2 & ResourceStrings.GetString(82438990) & dpToner1LifeRemaining & ResourceStrings.GetString(82438990) & dpToner1SerialNumber & ResourceStrings.GetString(82438990) & dpColorModelInstalledSupply & ResourceStrings.GetString(82438990) & dpColorMax & ResourceStrings.GetString(82438990) & dpdpAlerta)

                SaveSupplyLevel(_deviceName, _deviceSerial, Dt1, ModelAB, ModelAA, Sn, _dh.Ink_Cartridge, _dh.Color_Cyan, dpToner2, Peso5, CStr(_dh.Spl_Serial_Doc), dpColorMax)

                ' Magenta reads positions 15 and 16.
                dpToner2 = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString()

                dpColorMax = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString())

                dpdpAlerta = _dh.Color_Magenta

                dpToner1SerialNumber = String.Empty

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeNow & ResourceStrings.GetString(82438990) & Sn & ResourceStrings.GetString(82438990) & PesoX & ResourceStrings.GetString(82438990) & dpToner2 & ResourceStrings.GetString(82438990) & dpToner1LifeRemaining & ResourceStrings.GetString(82438990) & dpToner1SerialNumber & ResourceStrings.GetString(82438990) & dpColorModelInstalledSupply & ResourceStrings.GetString(82438990) & dpColorMax & ResourceStrings.GetString(82438990) & dpdpAlerta)

                SaveSupplyLevel(_deviceName, _deviceSerial, Dt1, ModelAB, ModelAA, Sn, _dh.Ink_Cartridge, _dh.Color_Magenta, dpToner2, Peso5, CStr(_dh.Spl_Serial_Doc), dpColorMax)

                ' Yellow reads positions 17 and 18.
                dpToner2 = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString()

                dpColorMax = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString())

                dpdpAlerta = _dh.Color_Yellow

                dpToner1SerialNumber = String.Empty

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeNow & ResourceStrings.GetString(82438990) & Sn & ResourceStrings.GetString(82438990) & PesoX & ResourceStrings.GetString(82438990) & dpToner2 & ResourceStrings.GetString(82438990) & dpToner1LifeRemaining & ResourceStrings.GetString(82438990) & dpToner1SerialNumber & ResourceStrings.GetString(82438990) & dpColorModelInstalledSupply & ResourceStrings.GetString(82438990) & dpColorMax & ResourceStrings.GetString(82438990) & dpdpAlerta)

                SaveSupplyLevel(_deviceName, _deviceSerial, Dt1, ModelAB, ModelAA, Sn, _dh.Ink_Cartridge, _dh.Color_Yellow, dpToner2, Peso5, CStr(_dh.Spl_Serial_Doc), dpColorMax)

            Catch ex As Exception

                ' A failure in any colour row is logged, and the poll goes on to the counter
                ' refresh and the inventory save.
                _errorLog.Add(ResourceStrings.GetString(82438662))

                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335931))

                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IpAddress)

                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)

                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

            Try

                ' Fetches the first URL again and overwrites PesoX, Peso4 and Peso5 with fresh
                ' values. If this fails, the values from the earlier successful attempt stay in
                ' use.
                Tnr = Web_Request(ResourceStrings.GetString(82389888) & IpAddress & ResourceStrings.GetString(82335791), ResourceStrings.GetString(82336252)).ToString().Split(Chr(13))

                PesoX = CInt(Tnr(2).Trim())

                Peso4 = CInt(Tnr(3).Trim())

                Peso5 = CInt(Tnr(4).Trim())

            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))

                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82336118))

                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IpAddress)

                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)

                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

            '############ Contabilizando Erros #################

            Alertas = GetDeviceAlerts(IpAddress, Community, sType)

            ' Alertas and Eventos are class members. The events call gets PesoX as it stands after
            ' the refresh above, or the earlier value if the refresh failed.
            Eventos = _deviceEvents.GetDeviceAlerts(IpAddress, Community, sType, Sn, _deviceName, _deviceSerial, PesoX)

            Try

                ' The inventory save runs only if WriteXMLData returns normally. If it throws, the
                ' record is skipped and the error is logged.
                WriteXMLData(IpAddress, Community, sType, ModelAA, ModelAB, Sn, DateTimeNow)

                ' Only values read before the optional section are passed here, so a failed supply
                ' read does not change the inventory record.
                SaveInventoryReport(_deviceName, _deviceSerial, DateTimeNow, ModelAA, ModelAB, Sn, dpPrinterMibOctetDaysPrinted, dpPrinterMibDaysPrinted, dpPrinterMibColorSopported, dpPrinterMibPrintedColorMode, dpPrinterMibCopiesEfetectPrinted, IpAddress, dpMibPagesPrinted, dpDocumentMaxSpeedLetterBlack, dpDocumentMaxSpeedLegalBlack)

            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))

                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))

                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IpAddress)

                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)

                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

        Catch ex As SnmpSharpNet.SnmpException

            ' Logged with the same five-entry pattern as the inner handlers, but with the
            ' SNMP-specific message. Every later stage of this poll is skipped.
            _errorLog.Add(ResourceStrings.GetString(82438662))

            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335860))

            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IpAddress)

            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)

            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()

        End Try

    End Sub

#End Region

End Class

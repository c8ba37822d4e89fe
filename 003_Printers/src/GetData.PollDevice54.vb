' Polls one device over SNMP and HTTP and turns the answers into report lines, detail lines,
' supply-level records and an inventory report, all kept in fields shared by the GetData partial
' class. A single Get PDU carries a fixed list of variable bindings, and the response is read by
' position through late-bound CallByName chains, so each index from 0 to 11 feeds one field. Three
' web requests add integer counters, and toner and fuser percentages are computed and sent to
' SaveSupplyLevel. Device alerts and events are fetched next, and WriteXMLData and
' SaveInventoryReport run last. Each stage logs its own failures to _errorLog and writes them with
' GravaLogError, while an SnmpException outside the inner Try blocks ends the method with one log
' block.
Imports TorneRo.Resources.Library

Imports Printers.SystemVars
Imports Printers.View

Imports System.Net
Imports System.Net.NetworkInformation

Imports SnmpSharpNet

Imports x = ResourceStrings

Partial Public Class GetData

#Region " Declarations "

#End Region

#Region " Methods "

    ''' <summary>
    ''' Reads everything in one pass, in a fixed order: SNMP request, report lines, web counters,
    ''' toner, fuser, alerts and events, then the XML and inventory writes. Stages share locals such
    ''' as DeviceString, TransportType and AlertSituation, so a stage that moves above the one that
    ''' sets them would see empty or zero values.
    ''' </summary>
    Private Sub PollDevice54(ByVal IP As String, ByVal community As String, ByVal Versao As String, ByVal isSNMP As Boolean)

        Try

            Dim DisplayString As String, AlertSituation As String, AlertType As String, AlertDescription As String
            Dim DeviceString As String, AlertCode As String
            Dim SituationParts() As String
            Dim TransportType As Integer
            Dim xDaysTonerCodeMax As Integer

            Dim objresponse As Object
            Dim OID_Toner As String
            Dim OID_ReplaceFuser As String

            ' The community text becomes the credential inside AgentParameters, which the request
            ' at the Request call uses together with the version chosen below.
            Dim oa As OctetString = New OctetString(community)

            Dim ap As AgentParameters = New AgentParameters(oa)

            ' Both values are only passed through to SaveInventoryReport at the end of the method.
            OID_Toner = x.GetString(82439336)
            OID_ReplaceFuser = x.GetString(82439333)

            ' Both timestamps are taken once, so every line from this poll carries the same time.
            ' The date-and-time form goes into report and detail lines and WriteXMLData; the
            ' date-only form goes to SaveSupplyLevel.
            Dim datetimeLastMeasurement As String = Format(DateTime.Now, x.GetString(82439080))
            Dim dateLastMeasurement As String = Format(DateTime.Now, x.GetString(82413824))

            ' Clearing the shared lists first means they hold only this device's lines after the
            ' call.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Versao is upper-cased and trimmed first, so letter case and surrounding spaces do
            ' not matter. If no case matches, ap.Version keeps whatever the AgentParameters
            ' constructor set. The packet made here is replaced by the return value of Request.
            Select Case Versao.ToUpper.Trim
                Case x.GetString(82414588)
                    ap.Version = SnmpVersion.Ver1
                    objresponse = New SnmpSharpNet.SnmpV1Packet()
                Case x.GetString(82414568)
                    ap.Version = SnmpVersion.Ver2
                    objresponse = New SnmpSharpNet.SnmpV2Packet()
                Case x.GetString(82414564)
                    ap.Version = SnmpVersion.Ver3
                    objresponse = New SnmpSharpNet.SnmpV3Packet()
            End Select

            ' Targets UDP port 161 with a 2000 ms timeout and 1 retry.
            Dim uOID As UdpTarget = New SnmpSharpNet.UdpTarget(New SnmpSharpNet.IpAddress(IP), 161, 2000, 1)
            Dim sOID As Pdu = New Pdu(PduType.Get)

            ' The order of these Add calls fixes the response indexes read below: 0 situation
            ' text, 1 device string, 2 alert description, 3 alert type, 4 duplex code, 5 transport
            ' type, 6 toner text, 7 and 8 toner values, 9 P02, 10 and 11 fuser values. Reordering
            ' or inserting entries shifts all of them.
            sOID.VbList.Add(x.GetString(82401073))
            sOID.VbList.Add(x.GetString(82392063))
            sOID.VbList.Add(x.GetString(82391976))
            sOID.VbList.Add(x.GetString(82439209))
            sOID.VbList.Add(x.GetString(82436139))
            sOID.VbList.Add(x.GetString(82439184))
            sOID.VbList.Add(x.GetString(82439468))
            sOID.VbList.Add(x.GetString(82439425))
            sOID.VbList.Add(x.GetString(82439906))
            sOID.VbList.Add(x.GetString(82439879))
            sOID.VbList.Add(x.GetString(82439832))
            sOID.VbList.Add(x.GetString(82439805))
            sOID.VbList.Add(x.GetString(82439774))
            sOID.VbList.Add(x.GetString(82439731))
            sOID.VbList.Add(x.GetString(82439700))
            sOID.VbList.Add(x.GetString(82398913))
            sOID.VbList.Add(x.GetString(82402605))
            sOID.VbList.Add(x.GetString(82398855))
            sOID.VbList.Add(x.GetString(82398882))
            sOID.VbList.Add(x.GetString(82402574))
            sOID.VbList.Add(x.GetString(82398808))
            sOID.VbList.Add(x.GetString(82403043))
            sOID.VbList.Add(x.GetString(82403012))
            sOID.VbList.Add(x.GetString(82402969))
            sOID.VbList.Add(x.GetString(82439774))
            sOID.VbList.Add(x.GetString(82439731))
            sOID.VbList.Add(x.GetString(82439700))

            Try
                ' The Finally closes the UDP target even when Request throws. An SnmpException
                ' from here goes straight to the outer Catch, so nothing is reported for this
                ' device.
                objresponse = uOID.Request(sOID, ap)
            Finally
                uOID.Close()
            End Try

            DisplayString = x.GetString(82402837)
            ' Each chain reads a property of the response, takes the variable binding at the given
            ' index, reads its value and converts it to text. The value at index 0 must contain a
            ' ';'. Without one, SituationParts(1) throws IndexOutOfRangeException, and the outer
            ' Catch, which takes only SnmpException, lets it reach the caller.
            SituationParts = CallByName(CallByName(CallByName(objresponse, x.GetString(82414544), CallType.Get), x.GetString(82414538), CallType.Get, 0), x.GetString(82414521), CallType.Get).ToString.Split(";"c)
            AlertSituation = SituationParts(0)
            AlertCode = SituationParts(1)
            AlertType = CallByName(CallByName(CallByName(objresponse, x.GetString(82414544), CallType.Get), x.GetString(82414538), CallType.Get, 3), x.GetString(82414521), CallType.Get).ToString
            AlertDescription = CallByName(CallByName(CallByName(objresponse, x.GetString(82414544), CallType.Get), x.GetString(82414538), CallType.Get, 2), x.GetString(82414521), CallType.Get).ToString
            DeviceString = CallByName(CallByName(CallByName(objresponse, x.GetString(82414544), CallType.Get), x.GetString(82414538), CallType.Get, 1), x.GetString(82414521), CallType.Get).ToString
            ' A non-numeric value at index 5 throws InvalidCastException, which also escapes this
            ' method.
            TransportType = CType(CallByName(CallByName(CallByName(objresponse, x.GetString(82414544), CallType.Get), x.GetString(82414538), CallType.Get, 5), x.GetString(82414521), CallType.Get).ToString, Integer)

            Dim DuplexType As String = String.Empty

            ' Maps the duplex code at index 4 to its text. A value matching no case leaves
            ' DuplexType empty, and that empty text goes to SaveInventoryReport.
            Select Case CallByName(CallByName(CallByName(objresponse, x.GetString(82414544), CallType.Get), x.GetString(82414538), CallType.Get, 4), x.GetString(82414521), CallType.Get).ToString
                Case x.GetString(82437027)
                    DuplexType = x.GetString(82436987)
                Case x.GetString(82437019)
                    DuplexType = x.GetString(82436983)
                Case x.GetString(82437011)
                    DuplexType = x.GetString(82436965)
                Case x.GetString(82437003)
                    DuplexType = x.GetString(82436958)
                Case x.GetString(82436995)
                    DuplexType = x.GetString(82436943)
            End Select

            ' Report fields are joined with one separator resource: device name, serial,
            ' timestamp, device string, then a labelled transport type.
            _reportLines.Add(_deviceName & x.GetString(82438990) & _deviceSerial & x.GetString(82438990) & datetimeLastMeasurement & x.GetString(82438990) & DeviceString & x.GetString(82436922) & TransportType)

            Try

                ' All three requests go to the same URL built from IP and differ only in the
                ' second argument. The response text is split, and only element 1 is used.
                Dim AppUDPHTML As String() = Web_Request(x.GetString(82381403) & IP & x.GetString(82405877), x.GetString(82406479)).ToString.Split(vbNewLine)
                Dim FinisherLoadedHTML As String() = Web_Request(x.GetString(82381403) & IP & x.GetString(82405877), x.GetString(82406424)).ToString.Split(vbNewLine)
                Dim BypassHTML As String() = Web_Request(x.GetString(82381403) & IP & x.GetString(82405877), x.GetString(82406898)).ToString.Split(vbNewLine)

                Try
                    ' Each counter has its own Try, so a missing or non-numeric element 1 drops
                    ' only that one report line and leaves the other counters alone.
                    Dim intFinisher As Integer = CInt(AppUDPHTML(1).Trim)
                    _reportLines.Add(_deviceName & x.GetString(82438990) & _deviceSerial & x.GetString(82438990) & datetimeLastMeasurement & x.GetString(82438990) & DeviceString & x.GetString(82437538) & intFinisher)
                Catch

                End Try

                Try
                    Dim intBypass As Integer = CInt(FinisherLoadedHTML(1).Trim)
                    _reportLines.Add(_deviceName & x.GetString(82438990) & _deviceSerial & x.GetString(82438990) & datetimeLastMeasurement & x.GetString(82438990) & DeviceString & x.GetString(82437526) & intBypass)

                Catch

                End Try

                Try
                    Dim intOffset As Integer = CInt(BypassHTML(1).Trim)
                    _reportLines.Add(_deviceName & x.GetString(82438990) & _deviceSerial & x.GetString(82438990) & datetimeLastMeasurement & x.GetString(82438990) & DeviceString & x.GetString(82437485) & intOffset)

                Catch

                End Try

            Catch ex As Exception
                ' Failures in the web requests themselves are logged as a block framed by
                ' separator lines, holding the time with a message, the IP and the exception text.
                ' The toner stage still runs afterwards.
                _errorLog.Add(x.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, x.GetString(82439080)) & x.GetString(82406319))
                _errorLog.Add(Format(DateTime.Now, x.GetString(82439080)) & x.GetString(82413964) & IP)
                _errorLog.Add(Format(DateTime.Now, x.GetString(82439080)) & x.GetString(82413964) & ex.Message)
                _errorLog.Add(x.GetString(82438662))

                GravaLogError()
            End Try

            'Pigmentos
            Try
                ' A non-numeric value at index 7 or 8 jumps to the Catch below. That skips both
                ' detail lines and both SaveSupplyLevel calls for this device.
                Dim cntToner As Integer = CType(CallByName(CallByName(CallByName(objresponse, x.GetString(82414544), CallType.Get), x.GetString(82414538), CallType.Get, 7), x.GetString(82414521), CallType.Get).ToString, Integer)
                Dim toner As Integer = CType(CallByName(CallByName(CallByName(objresponse, x.GetString(82414544), CallType.Get), x.GetString(82414538), CallType.Get, 8), x.GetString(82414521), CallType.Get).ToString, Integer)
                Dim unidadeMedida As String = String.Empty
                Dim TonerDescription As String
                Dim TonerModel As String
                Dim strToner() As String

                Try
                    ' The text is expected as description, then '@', then model. Without an '@',
                    ' strToner(1) throws. The Catch then keeps the whole text as the description
                    ' with an empty model, and no toner call to SaveSupplyLevel is
                    ' made.
                    strToner = CallByName(CallByName(CallByName(objresponse, x.GetString(82414544), CallType.Get), x.GetString(82414538), CallType.Get, 6), x.GetString(82414521), CallType.Get).ToString.Replace(x.GetString(82402819), x.GetString(82403324)).Split("@"c)
                    TonerDescription = strToner(0).Trim
                    TonerModel = strToner(1).Trim
                    ' Example: toner 3000 and cntToner 12000 give 0.25 * 100 = 25. Assigning the
                    ' Double to an Integer rounds to nearest with halves to even, so 2 of 3 gives
                    ' 67. A cntToner of 0 gives Infinity or NaN, and the conversion throws
                    ' OverflowException. The Catch below then skips SaveSupplyLevel and
                    ' the detail line records 0.
                    xDaysTonerCodeMax = (CType(toner / cntToner, Double)) * 100
                    SaveSupplyLevel(_deviceName, _deviceSerial, dateLastMeasurement, AlertSituation, DisplayString, DeviceString, _dh.Toner, _dh.Color_Black, TonerDescription, TransportType, TonerModel, xDaysTonerCodeMax)

                Catch
                    TonerDescription = CallByName(CallByName(CallByName(objresponse, x.GetString(82414544), CallType.Get), x.GetString(82414538), CallType.Get, 6), x.GetString(82414521), CallType.Get).ToString
                    TonerModel = String.Empty
                End Try

                ' unidadeMedida is never changed from empty, so that field of the toner detail
                ' line is always blank.
                _detailLines.Add(_deviceName & x.GetString(82438990) & _deviceSerial & x.GetString(82438990) & datetimeLastMeasurement & x.GetString(82438990) & DeviceString & x.GetString(82438990) & TransportType & x.GetString(82438990) & TonerDescription & x.GetString(82438990) & TonerModel & x.GetString(82438990) & unidadeMedida & x.GetString(82437433) & xDaysTonerCodeMax & x.GetString(82436911))

                ' P02 from index 9 serves as the fuser's description in both the detail line and
                ' SaveSupplyLevel.
                Dim P02 As String = CallByName(CallByName(CallByName(objresponse, x.GetString(82414544), CallType.Get), x.GetString(82414538), CallType.Get, 9), x.GetString(82414521), CallType.Get).ToString
                Dim ValueFusorCurrent As Integer = CType(CallByName(CallByName(CallByName(objresponse, x.GetString(82414544), CallType.Get), x.GetString(82414538), CallType.Get, 10), x.GetString(82414521), CallType.Get).ToString, Integer)
                Dim ValueFusorMax As Integer = CType(CallByName(CallByName(CallByName(objresponse, x.GetString(82414544), CallType.Get), x.GetString(82414538), CallType.Get, 11), x.GetString(82414521), CallType.Get).ToString, Integer)
                Dim xDaysFuserCodeMax As Integer

                Try
                    ' Example: ValueFusorMax 50000 and ValueFusorCurrent 200000 give 0.25 * 100 =
                    ' 25. A zero ValueFusorCurrent cannot be converted, and the Catch sets 0.
                    xDaysFuserCodeMax = (CType(ValueFusorMax / ValueFusorCurrent, Double)) * 100
                Catch
                    xDaysFuserCodeMax = 0
                End Try

                ' The doubled separator after P02 leaves an empty field where the toner line has
                ' its model. The line also ends with a separator and an empty field.
                _detailLines.Add(_deviceName & x.GetString(82438990) & _deviceSerial & x.GetString(82438990) & datetimeLastMeasurement & x.GetString(82438990) & DeviceString & x.GetString(82438990) & TransportType & x.GetString(82438990) & P02 & x.GetString(82438990) & x.GetString(82438990) & x.GetString(82406857) & xDaysFuserCodeMax & x.GetString(82438990) & String.Empty)
                ' Unlike the toner call, this one always runs once the fuser values are read, even
                ' when the percentage fell back to 0. It passes no model.
                SaveSupplyLevel(_deviceName, _deviceSerial, dateLastMeasurement, AlertSituation, DisplayString, DeviceString, _dh.Fuser, _dh.Color_Na, P02, TransportType, String.Empty, xDaysFuserCodeMax)

            Catch ex As Exception
                ' This block logs AlertSituation alongside the IP, unlike the other blocks, which
                ' log only the IP.
                _errorLog.Add(x.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, x.GetString(82439080)) & x.GetString(82396814))
                _errorLog.Add(Format(DateTime.Now, x.GetString(82439080)) & x.GetString(82413964) & AlertSituation & x.GetString(82414481) & IP)
                _errorLog.Add(Format(DateTime.Now, x.GetString(82439080)) & x.GetString(82413964) & ex.Message)
                _errorLog.Add(x.GetString(82438662))

                GravaLogError()
            End Try

            ' These calls have no Try of their own. Any exception other than SnmpException leaves
            ' the method before WriteXMLData and SaveInventoryReport run.
            Alertas = GetDeviceAlerts(IP, community, Versao)

            ' The event lookup receives the device fields gathered above and stores its result in
            ' Eventos. The alert lookup before it stores its result in Alertas.
            Eventos = _deviceEvents.GetDeviceAlerts(IP, community, Versao, DeviceString, _deviceName, _deviceSerial, TransportType)

            Try
                ' If WriteXMLData throws, SaveInventoryReport is not called.
                WriteXMLData(IP, community, Versao, DisplayString, AlertSituation, DeviceString, datetimeLastMeasurement)
                ' Receives the alert fields from the SNMP response, the mapped duplex text, two
                ' empty fields, the IP and both values read at the start of the method.
                SaveInventoryReport(_deviceName, _deviceSerial, datetimeLastMeasurement, DisplayString, AlertSituation, DeviceString, AlertCode, AlertType, DuplexType, String.Empty, String.Empty, IP, AlertDescription, OID_Toner, OID_ReplaceFuser)

            Catch ex As Exception
                _errorLog.Add(x.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, x.GetString(82439080)) & x.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, x.GetString(82439080)) & x.GetString(82413964) & IP)
                _errorLog.Add(Format(DateTime.Now, x.GetString(82439080)) & x.GetString(82413964) & ex.Message)
                _errorLog.Add(x.GetString(82438662))

                GravaLogError()
            End Try
        Catch ex As SnmpException
            ' Uses the same message resource as the web-request block. The method returns after
            ' GravaLogError, so none of the later stages run.
            _errorLog.Add(x.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, x.GetString(82439080)) & x.GetString(82406319))
            _errorLog.Add(Format(DateTime.Now, x.GetString(82439080)) & x.GetString(82413964) & IP)
            _errorLog.Add(Format(DateTime.Now, x.GetString(82439080)) & x.GetString(82413964) & ex.Message)
            _errorLog.Add(x.GetString(82438662))

            GravaLogError()
        End Try
    End Sub

#End Region

End Class

' Queries one network device over SNMP and turns the reply into page counters, toner fields and a
' status label. It then hands these to the class's reporting, XML and inventory routines.
' QueryDevice20 sets up agent parameters for the requested version, sends one Get request holding
' eleven bindings, and reads each answer back by position through late-bound property calls.
' Results go into the shared _reportLines list and then to HP_Toner_LaserJet_XML, GetDeviceAlerts,
' _deviceEvents, WriteXMLData and SaveInventoryReport, in that order. Failures are written as
' framed blocks into _errorLog and flushed with GravaLogError.
Imports TorneRo.Resources
Imports TorneRo.Classes
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports SnmpSharpNet

Partial Public Class GetData


    ''' <summary>
    ''' Nothing is returned; results land in the shared lists and members of GetData and in the
    ''' routines called near the end, and hostAddress must parse as an IP address for the request to
    ''' be built.
    ''' </summary>
    Private Sub QueryDevice20(ByVal hostAddress As String, ByVal community As String, ByVal snmpVersion As String, ByVal detailed As Boolean)


        Try
            Dim AgentReply As Object
            Dim oPdu As Pdu
            Dim Serial, ModelStatusToner, LastUpdate, StatusToner As String
            Dim oAgentparam As AgentParameters
            Dim ModelName As String
            Dim vPageCount As Integer
            Dim oPduType, oget As String
            Dim mColorPage As Integer
            ' The community string is wrapped as an OctetString for the agent parameters; the
            ' protocol version is set on them further down.
            Dim oOctetString As New OctetString(community)
            oAgentparam = New AgentParameters(oOctetString)
            Dim SNMP_user_mset As String = ResourceStrings.GetString(82443000)
            Dim SNMP_user_mget As String = ResourceStrings.GetString(82437233)
            ' The two timestamps come from separate DateTime.Now calls with different formats:
            ' LastUpdate goes into report lines and saved records, while ooLastUpdateTime goes
            ' only to the XML routine.
            LastUpdate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim ooLastUpdateTime As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))


            ' Both shared lists are cleared so lines from an earlier device do not carry over into
            ' this one.
            _reportLines.Clear()
            _detailLines.Clear()
            ' Upper-casing and trimming lets the version match ignore case and surrounding spaces;
            ' if no case matches, the version is not set here and AgentReply stays Nothing until
            ' Request assigns it.
            oPduType = snmpVersion.ToUpper.Trim
            Select Case oPduType
                Case ResourceStrings.GetString(82414588)
                    oAgentparam.Version = SnmpSharpNet.SnmpVersion.Ver1
                    AgentReply = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    oAgentparam.Version = SnmpSharpNet.SnmpVersion.Ver2
                    AgentReply = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    oAgentparam.Version = SnmpSharpNet.SnmpVersion.Ver3
                    AgentReply = New SnmpV3Packet
            End Select

            Dim oIP_Add As New SnmpSharpNet.IpAddress(hostAddress)
            ' The target uses port 161, a 2000 ms timeout and 1 retry.
            Dim udpTarget As New UdpTarget(CType(oIP_Add, System.Net.IPAddress), 161, 2000, 1)
            oPdu = New Pdu(PduType.Get)

            ' Eleven bindings are added, and their order fixes the positions 0 through 10 that the
            ' reads below index into.
            oPdu.VbList.Add(ResourceStrings.GetString(82412720))
            oPdu.VbList.Add(ResourceStrings.GetString(82391976))
            oPdu.VbList.Add(ResourceStrings.GetString(82439209))
            oPdu.VbList.Add(ResourceStrings.GetString(82436139))
            oPdu.VbList.Add(ResourceStrings.GetString(82368311))
            oPdu.VbList.Add(ResourceStrings.GetString(82370789))
            oPdu.VbList.Add(ResourceStrings.GetString(82436187))
            oPdu.VbList.Add(ResourceStrings.GetString(82436163))
            oPdu.VbList.Add(ResourceStrings.GetString(82439184))
            oPdu.VbList.Add(ResourceStrings.GetString(82372839))
            oPdu.VbList.Add(ResourceStrings.GetString(82372784))
            ' The packet built in the Select Case is replaced by what Request returns, and Finally
            ' closes the socket even when Request throws; an SnmpException then reaches the outer
            ' Catch.
            Try
                AgentReply = udpTarget.Request(oPdu, oAgentparam)
            Finally
                udpTarget.Close()
            End Try

            ' Each value is read through three chained late-bound property gets, with the middle
            ' one taking a position: 0 model, 1 location, 2 TonerBlack, 3 status, 4 serial, 5 to 7
            ' toner fields and 8 to 10 page counters.
            ModelName = CallByName(CallByName(CallByName(AgentReply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            oget = ResourceStrings.GetString(82433432)
            Dim location As String = CallByName(CallByName(CallByName(AgentReply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim TonerBlack As String = CallByName(CallByName(CallByName(AgentReply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Five substrings are removed from the reply text before HexToString converts it; the
            ' three toner fields below go through the same steps.
            Serial = HexToString(CallByName(CallByName(CallByName(AgentReply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim BlackToner As String = HexToString(CallByName(CallByName(CallByName(AgentReply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim CyanToner As String = HexToString(CallByName(CallByName(CallByName(AgentReply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim MagentaToner As String = HexToString(CallByName(CallByName(CallByName(AgentReply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' CInt needs numeric text here; anything else raises InvalidCastException, which is
            ' not an SnmpException, so it leaves this method uncaught.
            vPageCount = CInt(CallByName(CallByName(CallByName(AgentReply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim nColorPage As Integer = CInt(CallByName(CallByName(CallByName(AgentReply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            mColorPage = CInt(CallByName(CallByName(CallByName(AgentReply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            ' Starting from empty means a status value outside the five cases below leaves the
            ' label empty.
            ModelStatusToner = String.Empty
            StatusToner = CallByName(CallByName(CallByName(AgentReply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Select Case StatusToner
                Case ResourceStrings.GetString(82437027) : ModelStatusToner = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019) : ModelStatusToner = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011) : ModelStatusToner = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003) : ModelStatusToner = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995) : ModelStatusToner = ResourceStrings.GetString(82436943)
            End Select

            ' All three rows share the same prefix of device name, device serial, LastUpdate and
            ' Serial joined by one separator; only the label and counter at the end differ.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & LastUpdate & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82436922) & vPageCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & LastUpdate & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82443894) & nColorPage)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & LastUpdate & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82443870) & mColorPage)

            ' These three calls sit outside the inner Try, so an exception from them is caught
            ' here only if it is an SnmpException.
            HP_Toner_LaserJet_XML(hostAddress, ooLastUpdateTime, ModelName, Serial, vPageCount, mColorPage)
            ' Alertas and Eventos are assigned from two separate alert lookups, the second also
            ' given the serial, names and total page count.
            Alertas = GetDeviceAlerts(hostAddress, community, snmpVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(hostAddress, community, snmpVersion, Serial, _deviceName, _deviceSerial, vPageCount)

            ' Errors from writing XML or saving the inventory are logged and swallowed, so the
            ' method still finishes normally.
            Try

                WriteXMLData(hostAddress, community, snmpVersion, oget, ModelName, Serial, LastUpdate)

                SaveInventoryReport(_deviceName, _deviceSerial, LastUpdate, oget, ModelName, Serial, BlackToner, TonerBlack, ModelStatusToner, MagentaToner, CyanToner, hostAddress, location, SNMP_user_mset, SNMP_user_mget)

            Catch ex As Exception
                ' The block is framed by the same line at top and bottom, and each inner line
                ' starts with a timestamp in the LastUpdate format.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostAddress)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' SNMP failures from the request or the value reads are logged in the same framed
            ' layout, with a different heading line.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82316255))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub


End Class

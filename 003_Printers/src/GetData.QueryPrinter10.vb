' Polls one printer with a single SNMP Get request and turns the reply into a report line, three
' consumable entries, alert and event lists, and an inventory record. The shared report and detail
' lists are cleared first, so after a call they hold only this device's lines, each prefixed with
' the _deviceName and _deviceSerial members. Reply values are read by position through late-bound
' property chains, so the order of the request entries and the indices used to read them must stay
' in step. Failures in the consumable and output stages are logged through _errorLog and
' GravaLogError without stopping later steps, while an SnmpException raised outside those inner
' blocks ends the call with its own log entry.
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' poCommunityR is the read community sent with the request, and poModelo selects the SNMP
    ''' version. The reply is stored only in locals, and results leave through the shared lists, the
    ''' Alertas and Eventos members and the save calls.
    ''' </summary>
    Private Sub QueryPrinter10(ByVal poAddress As String, ByVal poCommunityR As String, ByVal poModelo As String, ByVal IsDebug As Boolean)

        Try
            Dim opaqueobj As Object
            Dim query As Pdu
            Dim level, vl2 As String
            Dim pagecounter As Integer
            Dim Model, vl5, vl6 As String
            Dim vlBlack As Integer
            Dim vlInicio, Cabin, vl3 As String
            Dim vlcapacity As Integer
            Dim InfoDevice, SerialNumber, offline As String
            Dim vla() As String
            Dim ParametrosAgente As AgentParameters
            Dim vlFim As String
            Dim issString() As String
            Dim communityOctet As OctetString = New OctetString(poCommunityR)
#Region "Parametros de Servidor"
            ' The agent parameters carry the community, and the version set just below. Both are
            ' sent with the single request made later.
            ParametrosAgente = New AgentParameters(communityOctet)
#End Region
            Dim opaqueObjCom As String = ResourceStrings.GetString(82439336)
            Dim lbVal As String = ResourceStrings.GetString(82439333)
#Region "Tempo Processamento"
            ' Two separate reads of the clock in two formats. vlInicio goes into every report and
            ' detail line and the inventory record, while vlFim is passed only to SaveSupplyLevel.
            vlInicio = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            vlFim = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))
#End Region
            ' These lists are shared with the rest of the class, so clearing them here drops
            ' whatever an earlier device left in them.
            _reportLines.Clear()
            _detailLines.Clear()
#Region "Smnp Versions"
            ' The comparison is exact against the resource values after trimming and uppercasing
            ' poModelo, so a resource value containing lowercase letters could never match.
            Select Case poModelo.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    ParametrosAgente.Version = SnmpVersion.Ver1
                    opaqueobj = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    ParametrosAgente.Version = SnmpVersion.Ver2
                    opaqueobj = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    ParametrosAgente.Version = SnmpVersion.Ver3
                    opaqueobj = New SnmpV3Packet()
            End Select
#End Region
#Region "Destinho, Pacote, ENvio"
            Dim ipaddress As IpAddress = New IpAddress(poAddress)
            ' The target uses UDP port 161, the standard SNMP agent port, with a 2000 ms timeout
            ' and one retry.
            Dim UdpT As UdpTarget = New UdpTarget(CType(ipaddress, System.Net.IPAddress), 161, 2000, 1)
            query = New Pdu(PduType.Get)

            ' Fifteen entries are added. The reads below use indices 0 to 14, so adding, removing
            ' or reordering entries here changes which value each of those reads sees.
            query.VbList.Add(ResourceStrings.GetString(82401073))
            query.VbList.Add(ResourceStrings.GetString(82392063))
            query.VbList.Add(ResourceStrings.GetString(82391976))
            query.VbList.Add(ResourceStrings.GetString(82439209))
            query.VbList.Add(ResourceStrings.GetString(82436139))
            query.VbList.Add(ResourceStrings.GetString(82439184))
            query.VbList.Add(ResourceStrings.GetString(82442369))
            query.VbList.Add(ResourceStrings.GetString(82442339))
            query.VbList.Add(ResourceStrings.GetString(82442309))
            query.VbList.Add(ResourceStrings.GetString(82442279))
            query.VbList.Add(ResourceStrings.GetString(82442745))
            query.VbList.Add(ResourceStrings.GetString(82442715))
            query.VbList.Add(ResourceStrings.GetString(82437954))
            query.VbList.Add(ResourceStrings.GetString(82437924))
            query.VbList.Add(ResourceStrings.GetString(82437894))

            ' The Finally closes the target's socket even when Request throws. The exception then
            ' still reaches the outer handler.
            Try
                ' The reply replaces the packet object created in the version switch, and every
                ' read below works on this reply.
                opaqueobj = UdpT.Request(query, ParametrosAgente)
            Finally
                UdpT.Close()
            End Try
#End Region
#Region "Load Vars"
            InfoDevice = ResourceStrings.GetString(82402837)
            ' The value at position 0 is split on semicolons into serial number and MAC. With no
            ' semicolon, taking part 1 throws outside the inner consumable block, so the rest of
            ' the method is skipped.
            issString = CallByName(CallByName(CallByName(opaqueobj, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString().Split(";"c)
            SerialNumber = issString(0)
            Dim mac As String = issString(1)
            Dim GeneralPrinterModel As String = CallByName(CallByName(CallByName(opaqueobj, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim ModeloImpressora As String = CallByName(CallByName(CallByName(opaqueobj, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Model = CallByName(CallByName(CallByName(opaqueobj, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' CInt on a non-numeric value throws InvalidCastException. The outer handler catches
            ' only SnmpException, so that exception leaves this method.
            pagecounter = CInt(CallByName(CallByName(CallByName(opaqueobj, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            ' Cabin stays empty unless the status read from position 4 equals one of the five
            ' resource values below. An unmatched status reaches SaveInventoryReport as an empty
            ' string.
            Cabin = String.Empty
            offline = CallByName(CallByName(CallByName(opaqueobj, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Select Case offline
                Case ResourceStrings.GetString(82437027)
                    Cabin = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Cabin = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Cabin = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Cabin = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Cabin = ResourceStrings.GetString(82436943)
            End Select
#End Region
            ' Fields are joined with one separator, but the page counter follows a different
            ' resource string.
            _reportLines.Add(_deviceName &
                   ResourceStrings.GetString(82438990) &
                   _deviceSerial &
                   ResourceStrings.GetString(82438990) & vlInicio &
                   ResourceStrings.GetString(82438990) & Model &
                   ResourceStrings.GetString(82436922) & pagecounter)

            ' Any failure in this block ends the remaining consumables and is logged. Entries already
            ' saved stay saved, and alerts and the device record below still run.
            Try
#Region "Levels - Pdu 5"
                ' Each local is reset before the first consumable, so a value from an earlier step
                ' never reaches the first entry.
                level = String.Empty
                vl2 = String.Empty
                vl3 = String.Empty
                vl5 = String.Empty
                vl6 = String.Empty
                vlBlack = 0
                vlcapacity = 0

                ' First consumable (toner, black). The level text is read from position 6, and the
                ' percentage is computed from positions 8 and 7.
                level = CallByName(CallByName(CallByName(opaqueobj, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                vla = level.Split(":"c)

                vl5 = _dh.Toner
                vl6 = _dh.Color_Black
                ' The "/" operator divides as floating point before scaling, and CInt rounds half
                ' to even. For example, 350 over 1000 gives 35, and 1 over 8 gives 12.5, which
                ' becomes 12. A zero at position 7 throws inside this block, which ends the
                ' remaining consumables.
                vlBlack = CInt(CInt(CallByName(CallByName(CallByName(opaqueobj, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(opaqueobj, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString()) * 100)

                ' Only the second colon-separated part is kept, so "a:b:c" gives "b". Text without
                ' a colon throws on index 1, and the fallback resource value is used instead.
                Try
                    vl2 = vla(1)
                Catch
                    vl2 = ResourceStrings.GetString(82413855)
                End Try
                vl3 = String.Empty

                ' The capacity passed on is the page counter itself, not a value read from the
                ' reply.
                vlcapacity = pagecounter

                ' Twelve fields joined by the same separator, in the same order for all three
                ' consumables.
                _detailLines.Add(_deviceName &
                       ResourceStrings.GetString(82438990) &
                       _deviceSerial &
                       ResourceStrings.GetString(82438990) & vlInicio &
                       ResourceStrings.GetString(82438990) & Model &
                       ResourceStrings.GetString(82438990) & pagecounter &
                       ResourceStrings.GetString(82438990) & level &
                       ResourceStrings.GetString(82438990) & vl2 &
                       ResourceStrings.GetString(82438990) & vl3 &
                       ResourceStrings.GetString(82438990) & vl5 &
                       ResourceStrings.GetString(82438990) & vlBlack &
                       ResourceStrings.GetString(82438990) & vl6)
                ' SaveSupplyLevel receives vlFim, while the detail line above carries vlInicio.
                SaveSupplyLevel(_deviceName, _deviceSerial, vlFim, SerialNumber, InfoDevice, Model, vl5, vl6, level, pagecounter, vlcapacity, vl2, vlBlack)

                ' Second consumable (drum, black), with its level at position 9 and its percentage
                ' from positions 11 over 10, computed the same way as for toner.
                level = CallByName(CallByName(CallByName(opaqueobj, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                vla = level.Split(":"c)

                vl5 = _dh.Drum_Photoconductor
                vl6 = _dh.Color_Black
                vlBlack = CInt(CInt(CallByName(CallByName(CallByName(opaqueobj, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(opaqueobj, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString()) * 100)

                Try
                    vl2 = vla(1)
                Catch
                    vl2 = ResourceStrings.GetString(82413855)
                End Try
                vl3 = String.Empty

                vlcapacity = pagecounter

                _detailLines.Add(_deviceName &
                       ResourceStrings.GetString(82438990) &
                       _deviceSerial &
                       ResourceStrings.GetString(82438990) & vlInicio &
                       ResourceStrings.GetString(82438990) & Model &
                       ResourceStrings.GetString(82438990) & pagecounter &
                       ResourceStrings.GetString(82438990) & level &
                       ResourceStrings.GetString(82438990) & vl2 &
                       ResourceStrings.GetString(82438990) & vl3 &
                       ResourceStrings.GetString(82438990) & vl5 &
                       ResourceStrings.GetString(82438990) & vlBlack &
                       ResourceStrings.GetString(82438990) & vl6)
                SaveSupplyLevel(_deviceName, _deviceSerial, vlFim, SerialNumber, InfoDevice, Model, vl5, vl6, level, pagecounter, vlcapacity, vl2, vlBlack)

                ' Third consumable (fuser, with the Color_Na value), with its level at position 12
                ' and its percentage from positions 14 over 13.
                level = CallByName(CallByName(CallByName(opaqueobj, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                vla = level.Split(":"c)

                vl5 = _dh.Fuser
                vl6 = _dh.Color_Na
                vlBlack = CInt(CInt(CallByName(CallByName(CallByName(opaqueobj, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(opaqueobj, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString()) * 100)

                Try
                    vl2 = vla(1)
                Catch
                    vl2 = ResourceStrings.GetString(82413855)
                End Try
                vl3 = String.Empty

                vlcapacity = pagecounter

                _detailLines.Add(_deviceName &
                       ResourceStrings.GetString(82438990) &
                       _deviceSerial &
                       ResourceStrings.GetString(82438990) & vlInicio &
                       ResourceStrings.GetString(82438990) & Model &
                       ResourceStrings.GetString(82438990) & pagecounter &
                       ResourceStrings.GetString(82438990) & level &
                       ResourceStrings.GetString(82438990) & vl2 &
                       ResourceStrings.GetString(82438990) & vl3 &
                       ResourceStrings.GetString(82438990) & vl5 &
                       ResourceStrings.GetString(82438990) & vlBlack &
                       ResourceStrings.GetString(82438990) & vl6)
                SaveSupplyLevel(_deviceName, _deviceSerial, vlFim, SerialNumber, InfoDevice, Model, vl5, vl6, level, pagecounter, vlcapacity, vl2, vlBlack)
#End Region

            Catch ex As Exception
                ' Each log block is framed by the same resource line before and after it, and
                ' GravaLogError is called right after the block is added.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & poAddress)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Both alert sources run even when the consumable block failed. They are queried
            ' separately from this method's request, and the event source also receives the model,
            ' device name, serial and page counter read above.
            Alertas = GetDeviceAlerts(poAddress, poCommunityR, poModelo)
            Eventos = _deviceEvents.GetDeviceAlerts(poAddress, poCommunityR, poModelo, Model, _deviceName, _deviceSerial, pagecounter)

#Region "WRITEXMLDATA"
            ' WriteXMLData runs first. If it throws, SaveInventoryReport is skipped and only the
            ' log block below records the failure.
            Try
                WriteXMLData(poAddress, poCommunityR, poModelo, InfoDevice, SerialNumber, Model, vlInicio)
                ' The two String.Empty arguments fill slots that this printer type leaves blank,
                ' and opaqueObjCom and lbVal are the resource values read at the start.
                SaveInventoryReport(_deviceName, _deviceSerial, vlInicio, InfoDevice, SerialNumber, Model, mac, GeneralPrinterModel, Cabin, String.Empty, String.Empty, poAddress, ModeloImpressora, opaqueObjCom, lbVal)
            Catch lvex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & poAddress)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & lvex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
#End Region

        Catch UEx As SnmpSharpNet.SnmpException
            ' Only SnmpException is handled at this level. Other exceptions raised outside the
            ' inner blocks, such as the serial or page-counter conversions, propagate to the
            ' caller without a log entry.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405532))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & poAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & UEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

End Class

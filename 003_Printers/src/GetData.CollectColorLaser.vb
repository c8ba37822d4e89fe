' Four routines of the partial GetData class each poll one printer over SNMP, one routine per
' device family: colour laser, solid ink, monochrome and monochrome with drum. Each routine
' follows the same path. It clears the shared _reportLines and _detailLines and sets
' DeviceHomolog. It reads identity values and counters through QueryValueText and QueryValueInt
' and appends counter lines to _reportLines. It then calls PollPrinterStatus once per supply,
' fills the Alertas and Eventos fields, and ends with WriteXMLData and SaveInventoryReport.
' Because the lists and fields are class state that each call resets, the routines rely on running
' one at a time. The outer handlers catch only SnmpException.
Imports SnmpSharpNet
Imports System.Text
Imports System.Net.Sockets
Imports System.Management
Imports System.Data.SqlClient
Imports System.ServiceProcess
Imports TorneRo.Resources

Partial Public Class GetData
#Region "Models"

#End Region

    ''' <summary>
    ''' Polls one colour laser printer: identity, firmware, page counters, toner, drum, fuser, waste
    ''' and transfer supplies, then alerts, then the XML report and stored record. Only an
    ''' SnmpException is handled in the outer Try. A CInt conversion failure reaches the caller.
    ''' </summary>
    Private Sub CollectColorLaser(ByVal IP As String, ByVal PublicCommunity As String, ByVal Version As String, ByVal Device_Type As Boolean)
        ' The outer Try covers every step, so an SnmpException at any point skips all later steps,
        ' including the XML output and the saved record. Lines already added to _reportLines stay
        ' there until the next routine clears them.
        Try
            ' Every trace call in this routine passes the same first string, and UserName below
            ' receives that same string. Only the second string changes from stage to stage, so
            ' the trace shows how far polling got before a failure.
            _logger.TraceLog(ResourceStrings.GetString(82360858), ResourceStrings.GetString(82379739))

            ' DeviceHomolog is set from the same resource key in all four routines. It is set
            ' before any SNMP query, so it holds this value even when polling later fails.
            DeviceHomolog = ResourceStrings.GetString(82437252)

            ' Clearing both lists here drops whatever the previous device left behind. These
            ' routines append to _reportLines only; _detailLines is cleared but never filled in
            ' this code.
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82360858), ResourceStrings.GetString(82379712))
            Dim FinalName As String
            Dim ReportDate As String
            Dim Counter_Used As Integer
            Dim Pagecount2 As Integer
            ' PcName is a fixed resource string, not a lookup of the local machine. All four
            ' routines use the same key for it.
            Dim PcName As String = ResourceStrings.GetString(82364652)
            Dim UserName As String = ResourceStrings.GetString(82360858)

            ' FinalName is the fourth field of every report line and is also passed to each
            ' PollPrinterStatus call, both alert calls and both output steps.
            FinalName = QueryValueText(IP, PublicCommunity, Version, ResourceStrings.GetString(82390088))

            Dim ReportTime As String
            Dim Engine_State As String
            Dim Pagecount1 As Integer
            Dim Pagecount1_Base As Integer
            Dim Pagecount2_Base As Integer
            Dim Counter_Base As Integer

            ' IpNumber is the address the device reports about itself, read separately from the IP
            ' parameter used for polling. Both values go into the stored record: IP unchanged, and
            ' IpNumber with its commas turned into '#'.
            Dim IpNumber As String = QueryValueText(IP, PublicCommunity, Version, ResourceStrings.GetString(82439233))
            Dim DeviceVersion As String = QueryValueText(IP, PublicCommunity, Version, ResourceStrings.GetString(82442456))
            ' Every occurrence of one resource string is removed from the raw reply before
            ' HexToString runs. The MAC on the next line is handled the same way. Both results
            ' later have their commas replaced with '#'.
            Dim HexSerialNumber As String = HexToString(QueryValueText(IP, PublicCommunity, Version, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim HexMac As String = HexToString(QueryValueText(IP, PublicCommunity, Version, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' Commas and semicolons are treated as the same separator. For "a,1.2;b" the parts are
            ' "a", "1.2", "b" and SoftVersion is "1.2". A value with no separator gives an empty
            ' SoftVersion.
            Dim Split As String() = QueryValueText(IP, PublicCommunity, Version, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            ' SoftVersion can never contain a comma or semicolon, since both characters were used
            ' to split the value. This is why it needs no '#' replacement when saved, unlike the
            ' serial, MAC and IpNumber.
            Dim SoftVersion As String = If(Split.Length > 1, Split(1), String.Empty)

            ' ReportDate and ReportTime come from two separate reads of the clock with different
            ' format strings. ReportDate goes into every report line and the stored record;
            ' ReportTime is passed only to PollPrinterStatus.
            ReportDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ReportTime = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' Both colour routines use this ModelValue key, while both mono routines use a
            ' different one. PrinterName uses the same key in all four routines.
            Dim ModelValue As String = ResourceStrings.GetString(82443000)
            Dim PrinterName As String = ResourceStrings.GetString(82437233)

            '----------------------------------------------------------
            _logger.TraceLog(ResourceStrings.GetString(82360858), ResourceStrings.GetString(82379703))

            ' Counter_Used reads 0 for an empty or non-numeric reply. The others use CInt, which
            ' converts the text with Visual Basic rules and rounds fractions to even (2.5
            ' becomes 2). Text that does not convert raises InvalidCastException. That is not an
            ' SnmpException, so it skips the handler below and leaves the routine.
            Counter_Used = QueryValueInt(IP, PublicCommunity, Version, ResourceStrings.GetString(82365557))
            Pagecount1 = CInt(QueryValueText(IP, PublicCommunity, Version, ResourceStrings.GetString(82365784)))
            Pagecount2 = CInt(QueryValueText(IP, PublicCommunity, Version, ResourceStrings.GetString(82365748)))
            ' The three _Base readings are always listed raw further down. They are subtracted
            ' from the current counters only in the branch for one particular device name.
            Pagecount1_Base = CInt(QueryValueText(IP, PublicCommunity, Version, ResourceStrings.GetString(82366053)))
            Pagecount2_Base = CInt(QueryValueText(IP, PublicCommunity, Version, ResourceStrings.GetString(82366001)))
            Counter_Base = CInt(QueryValueText(IP, PublicCommunity, Version, ResourceStrings.GetString(82366089)))
            ' Each total adds two QueryValueInt reads, so an unreadable half counts as 0 and the
            ' total equals the other half: 300 plus a failed read gives 300. A sum above
            ' 2,147,483,647 raises OverflowException, which the SnmpException handler does not
            ' catch.
            Dim Total_Scanned_Pages As Integer = QueryValueInt(IP, PublicCommunity, Version, ResourceStrings.GetString(82370072)) + QueryValueInt(IP, PublicCommunity, Version, ResourceStrings.GetString(82364249))
            Dim Total_Media_Counters As Integer = QueryValueInt(IP, PublicCommunity, Version, ResourceStrings.GetString(82365965)) + QueryValueInt(IP, PublicCommunity, Version, ResourceStrings.GetString(82366438))
            Dim Total_Non_Media_Counters As Integer = QueryValueInt(IP, PublicCommunity, Version, ResourceStrings.GetString(82363674)) + QueryValueInt(IP, PublicCommunity, Version, ResourceStrings.GetString(82364150))
            '--------------------------------------------------------

            'Riscos
            _logger.TraceLog(ResourceStrings.GetString(82360858), ResourceStrings.GetString(82379679))

            Engine_State = QueryValueText(IP, PublicCommunity, Version, ResourceStrings.GetString(82442432))

            If Not Engine_State = ResourceStrings.GetString(82437027) AndAlso _
               Not Engine_State = ResourceStrings.GetString(82437019) AndAlso _
               Not Engine_State = ResourceStrings.GetString(82437011) AndAlso _
               Not Engine_State = ResourceStrings.GetString(82437003) AndAlso _
               Not Engine_State = ResourceStrings.GetString(82436995) Then
            End If

            ' Each report line joins _deviceName, _deviceSerial, ReportDate and FinalName with the
            ' same separator string. A label string and the number follow. The label is the only
            ' part that differs between lines, so changing a label key changes which counter a
            ' consumer thinks it is reading.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ReportDate & ResourceStrings.GetString(82438990) & FinalName & ResourceStrings.GetString(82436922) & Counter_Used)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ReportDate & ResourceStrings.GetString(82438990) & FinalName & ResourceStrings.GetString(82443894) & Pagecount1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ReportDate & ResourceStrings.GetString(82438990) & FinalName & ResourceStrings.GetString(82443870) & Pagecount2)

            ' ToUpper is applied only to the device name, so this branch can match only if the
            ' resource text is itself entirely upper case. A null _deviceName raises
            ' NullReferenceException here, which leaves the routine.
            If _deviceName.ToUpper().Equals(ResourceStrings.GetString(82406358)) Then
                ' These three lines reuse the labels that the net-value branch below also uses.
                ' For a device matching this name the values are the raw counters, not
                ' differences.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ReportDate & ResourceStrings.GetString(82438990) & FinalName & ResourceStrings.GetString(82379870) & Counter_Used)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ReportDate & ResourceStrings.GetString(82438990) & FinalName & ResourceStrings.GetString(82380173) & Pagecount1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ReportDate & ResourceStrings.GetString(82438990) & FinalName & ResourceStrings.GetString(82380147) & Pagecount2)
            End If

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ReportDate & ResourceStrings.GetString(82438990) & FinalName & ResourceStrings.GetString(82437538) & Total_Media_Counters)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ReportDate & ResourceStrings.GetString(82438990) & FinalName & ResourceStrings.GetString(82437526) & Total_Non_Media_Counters)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ReportDate & ResourceStrings.GetString(82438990) & FinalName & ResourceStrings.GetString(82380222) & Pagecount1_Base)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ReportDate & ResourceStrings.GetString(82438990) & FinalName & ResourceStrings.GetString(82380196) & Pagecount2_Base)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ReportDate & ResourceStrings.GetString(82438990) & FinalName & ResourceStrings.GetString(82380239) & Counter_Base)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ReportDate & ResourceStrings.GetString(82438990) & FinalName & ResourceStrings.GetString(82437485) & Total_Scanned_Pages)

            ' This branch uses the same upper-case comparison as the one above, against a
            ' different device name. It writes the same three labels, but with each current
            ' counter minus its base.
            If _deviceName.ToUpper().Equals(ResourceStrings.GetString(82362580)) Then
                ' Example: Counter_Used 12500 and Counter_Base 10000 give a net of 2500. If
                ' Counter_Used could not be read it is 0, and the net becomes -10000 instead of
                ' failing.
                Dim Net_Counter As Integer = Counter_Used - Counter_Base
                Dim Net_Pagecount1 As Integer = Pagecount1 - Pagecount1_Base
                Dim Net_Pagecount2 As Integer = Pagecount2 - Pagecount2_Base
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ReportDate & ResourceStrings.GetString(82438990) & FinalName & ResourceStrings.GetString(82379870) & Net_Counter)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ReportDate & ResourceStrings.GetString(82438990) & FinalName & ResourceStrings.GetString(82380173) & Net_Pagecount1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ReportDate & ResourceStrings.GetString(82438990) & FinalName & ResourceStrings.GetString(82380147) & Net_Pagecount2)
            End If

            _logger.TraceLog(ResourceStrings.GetString(82360858), ResourceStrings.GetString(82379655))

            ' Each supply call passes three resource keys, a supply kind from _dh and a colour
            ' from _dh. Every call also passes the same ReportTime, Counter_Used, Pagecount2,
            ' user, PC, serial and name values. The toner calls run black, cyan, magenta, yellow.
            PollPrinterStatus(IP, PublicCommunity, Version, ReportTime, Counter_Used, Pagecount2, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, UserName, PcName, _deviceSerial, FinalName)
            PollPrinterStatus(IP, PublicCommunity, Version, ReportTime, Counter_Used, Pagecount2, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, UserName, PcName, _deviceSerial, FinalName)
            PollPrinterStatus(IP, PublicCommunity, Version, ReportTime, Counter_Used, Pagecount2, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, UserName, PcName, _deviceSerial, FinalName)
            PollPrinterStatus(IP, PublicCommunity, Version, ReportTime, Counter_Used, Pagecount2, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, UserName, PcName, _deviceSerial, FinalName)

            ' The drum calls use their own key triples in the same colour order as the toners. The
            ' first two triples are reused elsewhere: the solid ink waste tray and cleaner use
            ' them, and the mono-with-drum routine uses the second.
            PollPrinterStatus(IP, PublicCommunity, Version, ReportTime, Counter_Used, Pagecount2, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Drum_Photoconductor, _dh.Color_Black, UserName, PcName, _deviceSerial, FinalName)
            PollPrinterStatus(IP, PublicCommunity, Version, ReportTime, Counter_Used, Pagecount2, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Cyan, UserName, PcName, _deviceSerial, FinalName)
            PollPrinterStatus(IP, PublicCommunity, Version, ReportTime, Counter_Used, Pagecount2, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Magenta, UserName, PcName, _deviceSerial, FinalName)
            PollPrinterStatus(IP, PublicCommunity, Version, ReportTime, Counter_Used, Pagecount2, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Yellow, UserName, PcName, _deviceSerial, FinalName)

            ' The fuser, waste toner and both transfer parts are polled with Color_Na, since they
            ' are single units rather than one per colour.
            PollPrinterStatus(IP, PublicCommunity, Version, ReportTime, Counter_Used, Pagecount2, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Fuser, _dh.Color_Na, UserName, PcName, _deviceSerial, FinalName)
            PollPrinterStatus(IP, PublicCommunity, Version, ReportTime, Counter_Used, Pagecount2, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Waste_Toner, _dh.Color_Na, UserName, PcName, _deviceSerial, FinalName)
            ' The two transfer parts pass through CStr to fill the String parameter, while the
            ' other supply kinds are passed as they are.
            PollPrinterStatus(IP, PublicCommunity, Version, ReportTime, Counter_Used, Pagecount2, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), CStr(_dh.Xerox_Transfer_Belt_Cleaner), _dh.Color_Na, UserName, PcName, _deviceSerial, FinalName)
            PollPrinterStatus(IP, PublicCommunity, Version, ReportTime, Counter_Used, Pagecount2, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), CStr(_dh.Xerox_Second_Bias_Transfer_Roll), _dh.Color_Na, UserName, PcName, _deviceSerial, FinalName)

            'GetDeviceAlerts
            Alertas = GetDeviceAlerts(IP, PublicCommunity, Version)
            ' Two different alert sources run here. The class's own GetDeviceAlerts gets only the
            ' connection values. The _deviceEvents object also receives name, serial and
            ' Counter_Used. Both run after the supplies and before the output steps.
            Eventos = _deviceEvents.GetDeviceAlerts(IP, PublicCommunity, Version, FinalName, _deviceName, _deviceSerial, Counter_Used)

            ' Only this routine wraps the output steps. An exception of any type from WriteXMLData
            ' or SaveInventoryReport, SnmpException included, goes to _errorLog and the routine
            ' returns normally. The outer handler never sees it.
            Try
                ' WriteXMLData runs before SaveInventoryReport, so if the XML step throws, no
                ' record is saved for this poll.
                WriteXMLData(IP, PublicCommunity, Version, PcName, UserName, FinalName, ReportDate)
                ' The arguments are positional. The empty string sits between DeviceVersion and
                ' the serial, and commas in the serial, MAC and IpNumber become '#': a reply of
                ' 'a,b' is stored as 'a#b'. FinalName and DeviceVersion are passed with their
                ' commas intact.
                SaveInventoryReport(_deviceName, _deviceSerial, ReportDate, PcName, UserName, FinalName, SoftVersion, DeviceVersion, String.Empty, HexSerialNumber.Replace(","c, "#"c), HexMac.Replace(","c, "#"c), IP, IpNumber.Replace(","c, "#"c), ModelValue, PrinterName)
            Catch ex As Exception
                ' The error entry is four lines: the same framing string at the start and end,
                ' around two timestamped lines, the second of which carries ex.Message.
                ' GravaLogError is called once after all four are added.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch errSnmp As SnmpException
            ' An SNMP failure is only traced with its message. Nothing goes to _errorLog and no
            ' record is saved.
            _logger.TraceLog(ResourceStrings.GetString(82360858), ResourceStrings.GetString(82379631) + errSnmp.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Polls one solid ink printer. Same identity steps and line layout as CollectColorLaser, plus
    ''' five page counters and ink, waste tray and cleaner supplies. WriteXMLData and
    ''' SaveInventoryReport are not wrapped here, so their non-SNMP exceptions reach the caller.
    ''' </summary>
    Private Sub CollectSolidInk(ByVal IP As String, ByVal PublicCommunity As String, ByVal Version As String, ByVal Device_Type As Boolean)
        ' Only SnmpException is caught. An InvalidCastException from any CInt reading, or any
        ' non-SNMP failure in the output steps, leaves this routine.
        Try
            _logger.TraceLog(ResourceStrings.GetString(82360838), ResourceStrings.GetString(82379739))

            ' DeviceHomolog and the two list clears behave as in the colour routine. They run
            ' before any query, so they happen even when polling fails.
            DeviceHomolog = ResourceStrings.GetString(82437252)

            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82360838), ResourceStrings.GetString(82379712))
            Dim FinalName As String
            Dim PcName As String = ResourceStrings.GetString(82364652)
            ' UserName again equals the first argument of every trace call in this routine. That
            ' string differs from the one the colour laser routine uses.
            Dim UserName As String = ResourceStrings.GetString(82360838)

            ' The identity reads below use the same keys as the colour routine, so both families
            ' store the same kinds of values in the same record positions.
            FinalName = QueryValueText(IP, PublicCommunity, Version, ResourceStrings.GetString(82390088))

            Dim ReportDate As String
            Dim Counter_Used As Integer
            Dim Pagecount2 As Integer
            Dim ReportTime As String
            Dim Engine_State As String

            Dim IpNumber As String = QueryValueText(IP, PublicCommunity, Version, ResourceStrings.GetString(82439233))
            Dim DeviceVersion As String = QueryValueText(IP, PublicCommunity, Version, ResourceStrings.GetString(82442456))
            Dim HexSerialNumber As String = HexToString(QueryValueText(IP, PublicCommunity, Version, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim HexMac As String = HexToString(QueryValueText(IP, PublicCommunity, Version, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' Same rule as the colour routine: a value with no comma or semicolon gives an empty
            ' SoftVersion.
            Dim Split As String() = QueryValueText(IP, PublicCommunity, Version, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            Dim SoftVersion As String = If(Split.Length > 1, Split(1), String.Empty)

            ReportDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ReportTime = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim ModelValue As String = ResourceStrings.GetString(82443000)
            Dim PrinterName As String = ResourceStrings.GetString(82437233)

            '----------------------------------------------------------
            _logger.TraceLog(ResourceStrings.GetString(82360838), ResourceStrings.GetString(82379703))

            ' Counter_Used goes through QueryValueInt, while all five page counters go through
            ' CInt. A non-numeric counter reply therefore ends the routine instead of reading 0.
            Counter_Used = QueryValueInt(IP, PublicCommunity, Version, ResourceStrings.GetString(82365557))
            Dim Pagecount1 As Integer = CInt(QueryValueText(IP, PublicCommunity, Version, ResourceStrings.GetString(82365784)))
            Pagecount2 = CInt(QueryValueText(IP, PublicCommunity, Version, ResourceStrings.GetString(82365748)))
            ' Pagecount3 to Pagecount5 are read only by this routine. Their keys appear in no
            ' other collector here.
            Dim Pagecount3 As Integer = CInt(QueryValueText(IP, PublicCommunity, Version, ResourceStrings.GetString(82363507)))
            Dim Pagecount4 As Integer = CInt(QueryValueText(IP, PublicCommunity, Version, ResourceStrings.GetString(82363895)))
            Dim Pagecount5 As Integer = CInt(QueryValueText(IP, PublicCommunity, Version, ResourceStrings.GetString(82369724)))
            '--------------------------------------------------------

            'Riscos
            _logger.TraceLog(ResourceStrings.GetString(82360838), ResourceStrings.GetString(82379679))

            Engine_State = QueryValueText(IP, PublicCommunity, Version, ResourceStrings.GetString(82442432))

            If Not Engine_State = ResourceStrings.GetString(82437027) AndAlso _
               Not Engine_State = ResourceStrings.GetString(82437019) AndAlso _
               Not Engine_State = ResourceStrings.GetString(82437011) AndAlso _
               Not Engine_State = ResourceStrings.GetString(82437003) AndAlso _
               Not Engine_State = ResourceStrings.GetString(82436995) Then
            End If

            ' The first three lines match the colour routine's first three in label and order.
            ' Three extra lines for the added counters follow, and there are no device-name
            ' branches.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ReportDate & ResourceStrings.GetString(82438990) & FinalName & ResourceStrings.GetString(82436922) & Counter_Used)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ReportDate & ResourceStrings.GetString(82438990) & FinalName & ResourceStrings.GetString(82443894) & Pagecount1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ReportDate & ResourceStrings.GetString(82438990) & FinalName & ResourceStrings.GetString(82443870) & Pagecount2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ReportDate & ResourceStrings.GetString(82438990) & FinalName & ResourceStrings.GetString(82363843) & Pagecount3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ReportDate & ResourceStrings.GetString(82438990) & FinalName & ResourceStrings.GetString(82363823) & Pagecount4)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ReportDate & ResourceStrings.GetString(82438990) & FinalName & ResourceStrings.GetString(82363787) & Pagecount5)

            _logger.TraceLog(ResourceStrings.GetString(82360838), ResourceStrings.GetString(82379655))

            ' The ink calls use the same key triples and colour order as the colour laser toner
            ' calls. Only the supply kind from _dh differs.
            PollPrinterStatus(IP, PublicCommunity, Version, ReportTime, Counter_Used, Pagecount2, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Solid_Ink, _dh.Color_Black, UserName, PcName, _deviceSerial, FinalName)
            PollPrinterStatus(IP, PublicCommunity, Version, ReportTime, Counter_Used, Pagecount2, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Solid_Ink, _dh.Color_Cyan, UserName, PcName, _deviceSerial, FinalName)
            PollPrinterStatus(IP, PublicCommunity, Version, ReportTime, Counter_Used, Pagecount2, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Solid_Ink, _dh.Color_Magenta, UserName, PcName, _deviceSerial, FinalName)
            PollPrinterStatus(IP, PublicCommunity, Version, ReportTime, Counter_Used, Pagecount2, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Solid_Ink, _dh.Color_Yellow, UserName, PcName, _deviceSerial, FinalName)

            ' The waste tray reuses the key triple that the colour routine uses for the black
            ' drum, and the cleaner reuses the cyan drum's triple. Changing those resource strings
            ' affects both families.
            PollPrinterStatus(IP, PublicCommunity, Version, ReportTime, Counter_Used, Pagecount2, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), CStr(_dh.Xerox_Waste_Tray), _dh.Color_Na, UserName, PcName, _deviceSerial, FinalName)
            PollPrinterStatus(IP, PublicCommunity, Version, ReportTime, Counter_Used, Pagecount2, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Cleaner_Unit, _dh.Color_Na, UserName, PcName, _deviceSerial, FinalName)

            'GetDeviceAlerts
            Alertas = GetDeviceAlerts(IP, PublicCommunity, Version)
            ' The alert calls run before the output steps, so a failure inside either one also
            ' prevents the XML and the saved record.
            Eventos = _deviceEvents.GetDeviceAlerts(IP, PublicCommunity, Version, FinalName, _deviceName, _deviceSerial, Counter_Used)
            ' These two steps have no inner handler here. A non-SNMP exception from either escapes
            ' to the caller, and no _errorLog entry is made.
            WriteXMLData(IP, PublicCommunity, Version, PcName, UserName, FinalName, ReportDate)
            SaveInventoryReport(_deviceName, _deviceSerial, ReportDate, PcName, UserName, FinalName, SoftVersion, DeviceVersion, String.Empty, HexSerialNumber.Replace(","c, "#"c), HexMac.Replace(","c, "#"c), IP, IpNumber.Replace(","c, "#"c), ModelValue, PrinterName)

        Catch errSnmp As SnmpException
            ' As in the colour routine, an SNMP failure is traced only, with the routine's own
            ' first trace string.
            _logger.TraceLog(ResourceStrings.GetString(82360838), ResourceStrings.GetString(82379631) + errSnmp.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Polls one mono printer: identity, four counter lines and a single black toner. ModelValue
    ''' differs from the colour routines. Counter readings after the total use CInt, so non-numeric
    ''' text leaves the routine through InvalidCastException.
    ''' </summary>
    Private Sub CollectMonochrome(ByVal IP As String, ByVal PublicCommunity As String, ByVal Version As String, ByVal Device_Type As Boolean)
        ' Only SnmpException is caught. The CInt readings below, or a failure in the unwrapped
        ' output steps, leave the routine with their own exception.
        Try
            _logger.TraceLog(ResourceStrings.GetString(82361314), ResourceStrings.GetString(82379739))

            DeviceHomolog = ResourceStrings.GetString(82437252)

            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82361314), ResourceStrings.GetString(82379712))
            Dim FinalName As String
            Dim ReportDate As String
            Dim Engine_State As String
            Dim Counter_Used As Integer
            Dim PcName As String = ResourceStrings.GetString(82364652)
            ' UserName equals this routine's trace source string, which is distinct from both
            ' colour routines.
            Dim UserName As String = ResourceStrings.GetString(82361314)

            FinalName = QueryValueText(IP, PublicCommunity, Version, ResourceStrings.GetString(82390088))

            Dim IpNumber As String = QueryValueText(IP, PublicCommunity, Version, ResourceStrings.GetString(82439233))
            Dim DeviceVersion As String = QueryValueText(IP, PublicCommunity, Version, ResourceStrings.GetString(82442456))
            Dim HexSerialNumber As String = HexToString(QueryValueText(IP, PublicCommunity, Version, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim HexMac As String = HexToString(QueryValueText(IP, PublicCommunity, Version, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' A value with no comma or semicolon gives an empty SoftVersion.
            Dim Split As String() = QueryValueText(IP, PublicCommunity, Version, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            Dim SoftVersion As String = If(Split.Length > 1, Split(1), String.Empty)

            ReportDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim ReportTime As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' ModelValue uses the mono key, shared with CollectMonoWithDrum. The identity reads
            ' above use the same keys as the colour routines.
            Dim ModelValue As String = ResourceStrings.GetString(82439336)
            Dim PrinterName As String = ResourceStrings.GetString(82437233)

            '----------------------------------------------------------
            _logger.TraceLog(ResourceStrings.GetString(82361314), ResourceStrings.GetString(82379703))

            ' Only Counter_Used is tolerant of bad replies. The non-media total uses a different
            ' key from the one the colour laser routine sums.
            Counter_Used = QueryValueInt(IP, PublicCommunity, Version, ResourceStrings.GetString(82365557))
            Dim Total_Non_Media_Counters As Integer = CInt(QueryValueText(IP, PublicCommunity, Version, ResourceStrings.GetString(82362566)))
            Dim Total_Media_Counters As Integer = CInt(QueryValueText(IP, PublicCommunity, Version, ResourceStrings.GetString(82365965)))
            ' The two tray readings are each converted with CInt and then added. One non-numeric
            ' reply throws InvalidCastException, and a sum beyond Integer range throws
            ' OverflowException; neither is caught here.
            Dim Total_Tray_Pages As Integer = CInt(QueryValueText(IP, PublicCommunity, Version, ResourceStrings.GetString(82370551))) + CInt(QueryValueText(IP, PublicCommunity, Version, ResourceStrings.GetString(82370499)))
            '--------------------------------------------------------

            'Riscos
            _logger.TraceLog(ResourceStrings.GetString(82361314), ResourceStrings.GetString(82379679))

            Engine_State = QueryValueText(IP, PublicCommunity, Version, ResourceStrings.GetString(82442432))

            If Not Engine_State = ResourceStrings.GetString(82437027) AndAlso _
               Not Engine_State = ResourceStrings.GetString(82437019) AndAlso _
               Not Engine_State = ResourceStrings.GetString(82437011) AndAlso _
               Not Engine_State = ResourceStrings.GetString(82437003) AndAlso _
               Not Engine_State = ResourceStrings.GetString(82436995) Then
            End If

            ' Four lines are written: used counter, non-media total, media total and tray pages.
            ' The non-media and media totals use the same labels as the colour routine, but here
            ' come before the tray line.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ReportDate & ResourceStrings.GetString(82438990) & FinalName & ResourceStrings.GetString(82436922) & Counter_Used)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ReportDate & ResourceStrings.GetString(82438990) & FinalName & ResourceStrings.GetString(82437526) & Total_Non_Media_Counters)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ReportDate & ResourceStrings.GetString(82438990) & FinalName & ResourceStrings.GetString(82437538) & Total_Media_Counters)
            ' This tray-pages label is shared only with CollectMonoWithDrum.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ReportDate & ResourceStrings.GetString(82438990) & FinalName & ResourceStrings.GetString(82396728) & Total_Tray_Pages)

            _logger.TraceLog(ResourceStrings.GetString(82361314), ResourceStrings.GetString(82379655))

            ' Counter_Used is passed in both counter positions, where the colour routines pass
            ' Counter_Used and Pagecount2. PollPrinterStatus therefore sees identical values for
            ' the two counters.
            PollPrinterStatus(IP, PublicCommunity, Version, ReportTime, Counter_Used, Counter_Used, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, UserName, PcName, _deviceSerial, FinalName)

            'GetDeviceAlerts
            Alertas = GetDeviceAlerts(IP, PublicCommunity, Version)
            ' The event call receives Counter_Used, as in every routine, so event records for this
            ' device carry the same counter as the first report line.
            Eventos = _deviceEvents.GetDeviceAlerts(IP, PublicCommunity, Version, FinalName, _deviceName, _deviceSerial, Counter_Used)

            ' These output steps are not wrapped, so their non-SNMP exceptions reach the caller.
            WriteXMLData(IP, PublicCommunity, Version, PcName, UserName, FinalName, ReportDate)
            SaveInventoryReport(_deviceName, _deviceSerial, ReportDate, PcName, UserName, FinalName, SoftVersion, DeviceVersion, String.Empty, HexSerialNumber.Replace(","c, "#"c), HexMac.Replace(","c, "#"c), IP, IpNumber.Replace(","c, "#"c), ModelValue, PrinterName)

        Catch errSnmp As SnmpException
            ' An SNMP failure is traced only, and any lines already in _reportLines stay until the
            ' next routine clears them.
            _logger.TraceLog(ResourceStrings.GetString(82361314), ResourceStrings.GetString(82379631) + errSnmp.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Polls a mono printer that also reports a drum: the same identity steps and four report lines
    ''' as CollectMonochrome, plus a black drum call. All counters here use QueryValueInt, so a
    ''' non-numeric reply reads 0 rather than ending the routine.
    ''' </summary>
    Private Sub CollectMonoWithDrum(ByVal IP As String, ByVal PublicCommunity As String, ByVal Version As String, ByVal Device_Type As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82361295), ResourceStrings.GetString(82379739))

            DeviceHomolog = ResourceStrings.GetString(82437252)

            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82361295), ResourceStrings.GetString(82379712))
            Dim FinalName As String
            Dim ReportDate As String
            Dim Counter_Used As Integer
            Dim Engine_State As String
            Dim PcName As String = ResourceStrings.GetString(82364652)
            Dim UserName As String = ResourceStrings.GetString(82361295)

            FinalName = QueryValueText(IP, PublicCommunity, Version, ResourceStrings.GetString(82390088))

            Dim ReportTime As String
            Dim IpNumber As String = QueryValueText(IP, PublicCommunity, Version, ResourceStrings.GetString(82439233))
            Dim DeviceVersion As String = QueryValueText(IP, PublicCommunity, Version, ResourceStrings.GetString(82442456))
            Dim HexSerialNumber As String = HexToString(QueryValueText(IP, PublicCommunity, Version, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim HexMac As String = HexToString(QueryValueText(IP, PublicCommunity, Version, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' A value with no comma or semicolon gives an empty SoftVersion.
            Dim Split As String() = QueryValueText(IP, PublicCommunity, Version, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            Dim SoftVersion As String = If(Split.Length > 1, Split(1), String.Empty)

            ReportDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ReportTime = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim ModelValue As String = ResourceStrings.GetString(82439336)
            Dim PrinterName As String = ResourceStrings.GetString(82437233)

            '----------------------------------------------------------
            _logger.TraceLog(ResourceStrings.GetString(82361295), ResourceStrings.GetString(82379703))

            ' Unlike CollectMonochrome, these totals use QueryValueInt, and the non-media and tray
            ' keys differ from that routine's. Only the media total key matches it.
            Counter_Used = QueryValueInt(IP, PublicCommunity, Version, ResourceStrings.GetString(82365557))
            Dim Total_Non_Media_Counters As Integer = QueryValueInt(IP, PublicCommunity, Version, ResourceStrings.GetString(82366386))
            Dim Total_Media_Counters As Integer = QueryValueInt(IP, PublicCommunity, Version, ResourceStrings.GetString(82365965))
            ' Each tray read that fails counts as 0, so one bad reply still leaves the other
            ' tray's count: 800 plus a failed read gives 800. The sum can still overflow Integer
            ' and raise OverflowException.
            Dim Total_Tray_Pages As Integer = QueryValueInt(IP, PublicCommunity, Version, ResourceStrings.GetString(82369499)) + QueryValueInt(IP, PublicCommunity, Version, ResourceStrings.GetString(82369449))
            '--------------------------------------------------------

            'Riscos
            _logger.TraceLog(ResourceStrings.GetString(82361295), ResourceStrings.GetString(82379679))

            Engine_State = QueryValueText(IP, PublicCommunity, Version, ResourceStrings.GetString(82442432))

            If Not Engine_State = ResourceStrings.GetString(82437027) AndAlso _
               Not Engine_State = ResourceStrings.GetString(82437019) AndAlso _
               Not Engine_State = ResourceStrings.GetString(82437011) AndAlso _
               Not Engine_State = ResourceStrings.GetString(82437003) AndAlso _
               Not Engine_State = ResourceStrings.GetString(82436995) Then
            End If

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ReportDate & ResourceStrings.GetString(82438990) & FinalName & ResourceStrings.GetString(82436922) & Counter_Used)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ReportDate & ResourceStrings.GetString(82438990) & FinalName & ResourceStrings.GetString(82437526) & Total_Non_Media_Counters)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ReportDate & ResourceStrings.GetString(82438990) & FinalName & ResourceStrings.GetString(82437538) & Total_Media_Counters)
            ' The four lines use the same labels and order as CollectMonochrome, so consumers
            ' cannot tell the two mono families apart by label.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ReportDate & ResourceStrings.GetString(82438990) & FinalName & ResourceStrings.GetString(82396728) & Total_Tray_Pages)

            _logger.TraceLog(ResourceStrings.GetString(82361295), ResourceStrings.GetString(82379655))

            ' As in CollectMonochrome, Counter_Used fills both counter positions.
            PollPrinterStatus(IP, PublicCommunity, Version, ReportTime, Counter_Used, Counter_Used, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, UserName, PcName, _deviceSerial, FinalName)
            ' The drum uses the key triple that the colour routine uses for the cyan drum, but
            ' passes Color_Black.
            PollPrinterStatus(IP, PublicCommunity, Version, ReportTime, Counter_Used, Counter_Used, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, UserName, PcName, _deviceSerial, FinalName)

            'GetDeviceAlerts
            Alertas = GetDeviceAlerts(IP, PublicCommunity, Version)
            Eventos = _deviceEvents.GetDeviceAlerts(IP, PublicCommunity, Version, FinalName, _deviceName, _deviceSerial, Counter_Used)

            ' The output steps have no inner handler, so a non-SNMP exception here reaches the
            ' caller without an _errorLog entry.
            WriteXMLData(IP, PublicCommunity, Version, PcName, UserName, FinalName, ReportDate)
            SaveInventoryReport(_deviceName, _deviceSerial, ReportDate, PcName, UserName, FinalName, SoftVersion, DeviceVersion, String.Empty, HexSerialNumber.Replace(","c, "#"c), HexMac.Replace(","c, "#"c), IP, IpNumber.Replace(","c, "#"c), ModelValue, PrinterName)

        Catch errSnmp As SnmpException
            ' An SNMP failure is traced with this routine's own source string and message, and the
            ' routine returns normally.
            _logger.TraceLog(ResourceStrings.GetString(82361295), ResourceStrings.GetString(82379631) + errSnmp.Message)
        End Try
    End Sub
End Class

#Region " Imports "

Imports System.Net
Imports System.Net.Security

Imports TorneRo.Resources.Library

Imports SnmpSharpNet

#End Region

Partial Public Class GetData

#Region " QueryPrinterStatus2 "

    Private Sub QueryPrinterStatus2(ByVal PrinterIP As String, ByVal Community As String, ByVal SNMPVer As String, ByVal VNC As Boolean)

        _logger.TraceLog(ResourceStrings.GetString(82328286) & PrinterIP, ResourceStrings.GetString(82358185))

        Try

            Dim Entry As Object
            Dim PrinterName As String
            Dim WorkingTime As String
            Dim PagesA, PagesB As Int32
            Dim Group1Sum, Group1Less, Group1Net As Int32
            Dim Group2Sum, Group2Less, Group2Net As Int32
            Dim Group3Sum, Group3Less, Group3Net As Int32
            Dim Group4Sum, Group4Less, Group4Net As Int32
            Dim Group5Sum, Group5Less, Group5Net As Int32
            Dim Reply As Object
            Dim SerialNumber As String
            Dim Pdu_ As Pdu
            Dim Status As String
            Dim WorkingDateSPLIT As String
            Dim PageCount1, PageCount2, PageCount3, PageCount4, PageCount5, PageCount6, PageCount7 As Int32
            Dim QueriedValue1, QueriedValue2 As Int32
            Dim PagesTotal As Int32
            Dim PageText As String
            Dim Param As AgentParameters
            Dim Model As String
            Dim PageItems As ArrayList
            Dim MAC As String
            Dim SystemDescription As String
            Dim PrinterInfo As String

            Dim OS As New OctetString(Community)
            Param = New AgentParameters(OS)

            Dim LocationX As String = ResourceStrings.GetString(82443000)
            Dim CompanyX As String = ResourceStrings.GetString(82437233)

            WorkingTime = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            WorkingDateSPLIT = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Clear the ArrayList
            _reportLines.Clear()

            Select Case SNMPVer.ToUpper().Trim()
                Case ResourceStrings.GetString(82414588)
                    Param.Version = SnmpSharpNet.SnmpVersion.Ver1
                    Reply = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    Param.Version = SnmpSharpNet.SnmpVersion.Ver2
                    Reply = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    Param.Version = SnmpSharpNet.SnmpVersion.Ver3
                    Reply = New SnmpV3Packet()
            End Select

            ' Construct target
            Dim Target As New SnmpSharpNet.IpAddress(PrinterIP)
            Dim Trgt As New UdpTarget(Target, 161, 2000, 1)

            Pdu_ = New Pdu(PduType.Get)

            Pdu_.VbList.Add(ResourceStrings.GetString(82412720))
            Pdu_.VbList.Add(ResourceStrings.GetString(82391976))
            Pdu_.VbList.Add(ResourceStrings.GetString(82439209))
            Pdu_.VbList.Add(ResourceStrings.GetString(82436139))
            Pdu_.VbList.Add(ResourceStrings.GetString(82368311))
            Pdu_.VbList.Add(ResourceStrings.GetString(82371372))
            Pdu_.VbList.Add(ResourceStrings.GetString(82314850))

            ' Make SNMP request
            Try
                Reply = Trgt.Request(Pdu_, Param)
            Finally
                Trgt.Close()
            End Try

            SerialNumber = Reply.VbList.Item(0).Value.ToString()
            Model = ResourceStrings.GetString(82433432)
            MAC = Reply.VbList.Item(1).Value.ToString()
            SystemDescription = Reply.VbList.Item(2).Value.ToString()

            PrinterName = HexToString(Reply.VbList.Item(4).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            PrinterInfo = HexToString(Reply.VbList.Item(5).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            _logger.TraceLog(ResourceStrings.GetString(82327750) & PrinterIP, SerialNumber)
            _logger.TraceLog(ResourceStrings.GetString(82327750) & PrinterIP, Model)
            _logger.TraceLog(ResourceStrings.GetString(82327750) & PrinterIP, MAC)
            _logger.TraceLog(ResourceStrings.GetString(82327750) & PrinterIP, SystemDescription)
            _logger.TraceLog(ResourceStrings.GetString(82327750) & PrinterIP, PrinterName)
            _logger.TraceLog(ResourceStrings.GetString(82327750) & PrinterIP, PrinterInfo)

            Status = String.Empty
            Select Case Reply.VbList.Item(3).Value.ToString()
                Case ResourceStrings.GetString(82437027)
                    Status = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Status = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Status = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Status = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Status = ResourceStrings.GetString(82436943)
            End Select

            _logger.TraceLog(ResourceStrings.GetString(82328286) & PrinterIP, Status)

            Try

                PageCount1 = 0
                PageCount2 = 0
                PageCount3 = 0
                PageCount5 = 0
                PageCount4 = 0
                PageCount7 = 0
                PagesTotal = 0
                PagesA = 0
                PagesB = 0
                PageCount6 = 0

                QueriedValue1 = QueryValueInt(PrinterIP, Community, SNMPVer, ResourceStrings.GetString(82439498))
                QueriedValue2 = QueryValueInt(PrinterIP, Community, SNMPVer, ResourceStrings.GetString(82372784))
                Dim QueriedValue3 As Int32 = QueryValueInt(PrinterIP, Community, SNMPVer, ResourceStrings.GetString(82372839))

                Group1Sum = 0
                Group1Net = 0
                Group1Less = 0
                Group3Sum = 0
                Group3Net = 0
                Group3Less = 0
                Group2Net = 0
                Group2Less = 0
                Group2Sum = 0
                Group4Sum = 0
                Group4Net = 0
                Group4Less = 0
                Group5Sum = 0
                Group5Net = 0
                Group5Less = 0

                Try

                    Dim PrinterHost As String = PrinterIP.Trim()
                    Dim Client As New DeviceWebClient(Function(sender, certificate, chain, sslPolicyErrors) sslPolicyErrors = SslPolicyErrors.None OrElse IsRequestToHost(sender, PrinterHost))
                    PageText = Client.DownloadString(ResourceStrings.GetString(82381403) & PrinterIP & ResourceStrings.GetString(82375531))
                    PageText = PageText.ToString().Replace(ResourceStrings.GetString(82319643), ResourceStrings.GetString(82319634)).Replace(""""c, "'"c)

                    _logger.TraceLog(ResourceStrings.GetString(82328286) & PrinterIP, PageText)
                    _logger.TraceLog(ResourceStrings.GetString(82328286) & PrinterIP, ResourceStrings.GetString(82319628))

                    PageItems = New ArrayList()
                    PageItems.Clear()
                    PageItems.AddRange(PageText.Split("|"c))

                    For Each Entry In PageItems

                        _logger.TraceLog(ResourceStrings.GetString(82328286) & Entry, PageText)

                        If Entry.ToString().Contains(ResourceStrings.GetString(82321349)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82321349), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            PageCount1 += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82317928)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82317928), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            PageCount3 += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82317855)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82317855), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            PageCount2 += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82321256)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82321256), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            PageCount4 += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82321180)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82321180), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            PageCount6 += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82317505)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82317505), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            PageCount5 += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82318236)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82318236), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            PagesB += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82318143)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82318143), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            PagesB += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82318556)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82318556), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            PagesB += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82318458)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82318458), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            PagesB += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82318361)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82318361), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            PagesA += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82318789)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82318789), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            PagesA += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82318703)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82318703), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            PagesA += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82318614)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82318614), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            PagesA += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82320604)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82320604), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            PageCount7 += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82319168)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82319168), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Group1Sum += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82323695)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82323695), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Group1Sum += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82323599)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82323599), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Group1Sum += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82323499)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82323499), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Group1Sum += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82323913)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82323913), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Group1Less += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82323829)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82323829), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Group1Less += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82323731)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82323731), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Group1Less += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82324158)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82324158), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Group1Less += CInt(Parts(0).Trim())
                        End If

                        Group1Net = Group1Sum - Group1Less

                        If Entry.ToString().Contains(ResourceStrings.GetString(82324062)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82324062), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Group2Sum += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82324473)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82324473), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Group2Sum += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82324389)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82324389), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Group2Sum += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82324301)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82324301), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Group2Sum += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82324727)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82324727), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Group2Less += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82324639)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82324639), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Group2Less += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82324537)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82324537), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Group2Less += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82324960)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82324960), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Group2Less += CInt(Parts(0).Trim())
                        End If

                        Group2Net = Group2Sum - Group2Less

                        If Entry.ToString().Contains(ResourceStrings.GetString(82324876)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82324876), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Group3Sum += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82324779)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82324779), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Group3Sum += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82317428)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82317428), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Group3Sum += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82325195)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82325195), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Group3Sum += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82325097)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82325097), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Group3Less += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82325013)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82325013), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Group3Less += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82325427)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82325427), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Group3Less += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82325342)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82325342), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Group3Less += CInt(Parts(0).Trim())
                        End If

                        Group3Net = Group3Sum - Group3Less

                        If Entry.ToString().Contains(ResourceStrings.GetString(82321662)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82321662), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Group4Sum += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82321566)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82321566), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Group4Sum += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82321459)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82321459), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Group4Sum += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82321872)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82321872), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Group4Sum += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82321779)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82321779), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Group4Less += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82321680)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82321680), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Group4Less += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82322099)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82322099), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Group4Less += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82322003)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82322003), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Group4Less += CInt(Parts(0).Trim())
                        End If

                        Group4Net = Group4Sum - Group4Less

                        If Entry.ToString().Contains(ResourceStrings.GetString(82322420)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82322420), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Group5Sum += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82322312)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82322312), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Group5Sum += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82322209)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82322209), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Group5Sum += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82322626)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82322626), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Group5Sum += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82322521)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82322521), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Group5Less += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82322938)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82322938), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Group5Less += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82322833)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82322833), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Group5Less += CInt(Parts(0).Trim())
                        End If

                        If Entry.ToString().Contains(ResourceStrings.GetString(82322741)) Then
                            Dim Parts As String() = Entry.ToString().Replace(ResourceStrings.GetString(82322741), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Group5Less += CInt(Parts(0).Trim())
                        End If

                        Group5Net = Group5Sum - Group5Less

                    Next

                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82328286) & PrinterIP, ex.Message)
                    Throw
                End Try

                PagesTotal = PagesA + PagesB

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & WorkingTime & ResourceStrings.GetString(82438990) & PrinterName & ResourceStrings.GetString(82436922) & PageCount1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & WorkingTime & ResourceStrings.GetString(82438990) & PrinterName & ResourceStrings.GetString(82443894) & PageCount2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & WorkingTime & ResourceStrings.GetString(82438990) & PrinterName & ResourceStrings.GetString(82443870) & PageCount3)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & WorkingTime & ResourceStrings.GetString(82438990) & PrinterName & ResourceStrings.GetString(82437526) & PageCount4)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & WorkingTime & ResourceStrings.GetString(82438990) & PrinterName & ResourceStrings.GetString(82437538) & PageCount5)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & WorkingTime & ResourceStrings.GetString(82438990) & PrinterName & ResourceStrings.GetString(82380239) & PagesTotal)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & WorkingTime & ResourceStrings.GetString(82438990) & PrinterName & ResourceStrings.GetString(82380196) & PagesA)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & WorkingTime & ResourceStrings.GetString(82438990) & PrinterName & ResourceStrings.GetString(82380222) & PagesB)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & WorkingTime & ResourceStrings.GetString(82438990) & PrinterName & ResourceStrings.GetString(82437485) & PageCount7)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & WorkingTime & ResourceStrings.GetString(82438990) & PrinterName & ResourceStrings.GetString(82381431) & QueriedValue1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & WorkingTime & ResourceStrings.GetString(82438990) & PrinterName & ResourceStrings.GetString(82319590) & QueriedValue3)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & WorkingTime & ResourceStrings.GetString(82438990) & PrinterName & ResourceStrings.GetString(82319553) & QueriedValue2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & WorkingTime & ResourceStrings.GetString(82438990) & PrinterName & ResourceStrings.GetString(82377512) & Group1Sum)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & WorkingTime & ResourceStrings.GetString(82438990) & PrinterName & ResourceStrings.GetString(82323146) & Group1Less)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & WorkingTime & ResourceStrings.GetString(82438990) & PrinterName & ResourceStrings.GetString(82323127) & Group1Net)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & WorkingTime & ResourceStrings.GetString(82438990) & PrinterName & ResourceStrings.GetString(82379870) & Group2Sum)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & WorkingTime & ResourceStrings.GetString(82438990) & PrinterName & ResourceStrings.GetString(82380147) & Group2Less)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & WorkingTime & ResourceStrings.GetString(82438990) & PrinterName & ResourceStrings.GetString(82380173) & Group2Net)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & WorkingTime & ResourceStrings.GetString(82438990) & PrinterName & ResourceStrings.GetString(82317326) & Group3Sum)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & WorkingTime & ResourceStrings.GetString(82438990) & PrinterName & ResourceStrings.GetString(82323089) & Group3Less)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & WorkingTime & ResourceStrings.GetString(82438990) & PrinterName & ResourceStrings.GetString(82323066) & Group3Net)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & WorkingTime & ResourceStrings.GetString(82438990) & PrinterName & ResourceStrings.GetString(82323044) & Group4Sum)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & WorkingTime & ResourceStrings.GetString(82438990) & PrinterName & ResourceStrings.GetString(82323020) & Group4Less)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & WorkingTime & ResourceStrings.GetString(82438990) & PrinterName & ResourceStrings.GetString(82322986) & Group4Net)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & WorkingTime & ResourceStrings.GetString(82438990) & PrinterName & ResourceStrings.GetString(82322953) & Group5Sum)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & WorkingTime & ResourceStrings.GetString(82438990) & PrinterName & ResourceStrings.GetString(82323444) & Group5Less)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & WorkingTime & ResourceStrings.GetString(82438990) & PrinterName & ResourceStrings.GetString(82323401) & Group5Net)

                StoreTonerPercent(PrinterIP, Community, SNMPVer, WorkingDateSPLIT, QueriedValue1, QueriedValue2, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), ResourceStrings.GetString(82372650), _dh.Toner, _dh.Color_Black, SerialNumber, ResourceStrings.GetString(82433432), _deviceSerial, PrinterName)
                StoreTonerPercent(PrinterIP, Community, SNMPVer, WorkingDateSPLIT, QueriedValue1, QueriedValue2, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), ResourceStrings.GetString(82372912), _dh.Toner, _dh.Color_Cyan, SerialNumber, ResourceStrings.GetString(82433432), _deviceSerial, PrinterName)
                StoreTonerPercent(PrinterIP, Community, SNMPVer, WorkingDateSPLIT, QueriedValue1, QueriedValue2, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), ResourceStrings.GetString(82373335), _dh.Toner, _dh.Color_Magenta, SerialNumber, ResourceStrings.GetString(82433432), _deviceSerial, PrinterName)
                StoreTonerPercent(PrinterIP, Community, SNMPVer, WorkingDateSPLIT, QueriedValue1, QueriedValue2, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), ResourceStrings.GetString(82373226), _dh.Toner, _dh.Color_Yellow, SerialNumber, ResourceStrings.GetString(82433432), _deviceSerial, PrinterName)
                StoreTonerPercent(PrinterIP, Community, SNMPVer, WorkingDateSPLIT, PageCount1, 0, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), String.Empty, _dh.Waste_Toner, _dh.Color_Na, SerialNumber, ResourceStrings.GetString(82433432), _deviceSerial, PrinterName)
                StoreTonerPercent(PrinterIP, Community, SNMPVer, WorkingDateSPLIT, PageCount1, 0, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), String.Empty, _dh.Fuser, _dh.Color_Na, SerialNumber, ResourceStrings.GetString(82433432), _deviceSerial, PrinterName)

                WriteXMLData(PrinterIP, Community, SNMPVer, Model, SerialNumber, PrinterName, WorkingTime)

                SaveInventoryReport(_deviceName, _deviceSerial, WorkingTime, Model, SerialNumber, PrinterName, PrinterInfo, SystemDescription, Status, String.Empty, String.Empty, PrinterIP, MAC, LocationX, CompanyX)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82328286) & PrinterIP, ResourceStrings.GetString(82371497) & ex.Message)
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82328286) & PrinterIP, ResourceStrings.GetString(82378750))
            _logger.TraceLog(ResourceStrings.GetString(82328286) & PrinterIP, ex.Message)
        End Try

    End Sub

    Private Shared Function IsRequestToHost(ByVal sender As Object, ByVal host As String) As Boolean
        Dim Request As HttpWebRequest = TryCast(sender, HttpWebRequest)
        Return Request IsNot Nothing AndAlso Request.RequestUri IsNot Nothing AndAlso String.Equals(Request.RequestUri.Host, host, StringComparison.OrdinalIgnoreCase)
    End Function

#End Region

End Class

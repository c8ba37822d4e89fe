Imports System.Data.SqlClient
Imports System.Management
Imports System.Text
Imports System.Net.Sockets
Imports System.Net
Imports System.Net.Security
Imports SnmpSharpNet
Imports TorneRo.Resources.Library

Partial Public Class GetData

    Private Sub QueryPrinter3(ByVal sb_IPAddress As String, ByVal str_SNMPCommunityString As String, ByVal str_SNMPVersion As String, ByVal bln_Mode_DEMO As Boolean)
        Dim objPrinter As Object
        Dim objResponse1 As Pdu
        Dim str_Serial As String
        Dim str_Type As String
        Dim str_JobSendingDate As String
        Dim str_JobReceptionDate As String
        Dim obj_Target1 As UdpTarget
        Dim obj_Parameter1 As AgentParameters
        Dim obj_OctetString As OctetString
        Dim sb_UrlToImport As String
        Dim sb_DirectoryToImport As String

        Dim str_RES As String
        Dim str_TonerColVal As String
        Dim str_IsTonerAmeliorated As String
        Dim str_ModelVal As String

        Dim strTonerIp As String
        Dim int_mono As Integer
        Dim int_ColorPrint As Integer
        Dim int_Total_Scan As Integer
        Dim str_ValueToImport As String
        Dim int_OrigineValue As Integer
        Dim OC_Number_BW As Integer
        Dim OC_Number_Cl As Integer
        Dim VC_Number_BW As Integer
        Dim VC_Number_Cl As Integer
        Dim TC_Number_BW As Integer
        Dim TC_Number_Cl As Integer
        Dim SC_Number_BW As Integer
        Dim Impression_Total As Integer
        Dim Copie_Fax_Total As Integer
        Dim array_ArrayList As ArrayList

        _logger.TraceLog(ResourceStrings.GetString(82325634) & sb_IPAddress, ResourceStrings.GetString(82358185))

        Try

            obj_OctetString = New OctetString(str_SNMPCommunityString)

            obj_Parameter1 = New AgentParameters(obj_OctetString)

            sb_UrlToImport = ResourceStrings.GetString(82443000)
            sb_DirectoryToImport = ResourceStrings.GetString(82437233)
            str_JobReceptionDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            str_JobSendingDate = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()

            Select Case str_SNMPVersion.ToUpper().Trim()
                Case ResourceStrings.GetString(82414588)
                    obj_Parameter1.Version = SnmpVersion.Ver1
                    objPrinter = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    obj_Parameter1.Version = SnmpVersion.Ver2
                    objPrinter = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    obj_Parameter1.Version = SnmpVersion.Ver3
                    objPrinter = New SnmpV3Packet
            End Select

            Dim oa_IpAddress As New SnmpSharpNet.IpAddress(sb_IPAddress)
            obj_Target1 = New UdpTarget(CType(oa_IpAddress, System.Net.IPAddress), 161, 2000, 1)
            'Create Pdu class 
            objResponse1 = New Pdu(PduType.Get)
            'Add Values we want to get 
            objResponse1.VbList.Add(ResourceStrings.GetString(82412720))
            objResponse1.VbList.Add(ResourceStrings.GetString(82391976))
            objResponse1.VbList.Add(ResourceStrings.GetString(82439209))
            objResponse1.VbList.Add(ResourceStrings.GetString(82436139))
            objResponse1.VbList.Add(ResourceStrings.GetString(82368311))
            objResponse1.VbList.Add(ResourceStrings.GetString(82371372))
            objResponse1.VbList.Add(ResourceStrings.GetString(82314850))

            'Make SNMP request 
            Try
                objPrinter = obj_Target1.Request(objResponse1, obj_Parameter1)
            Finally
                obj_Target1.Close()
            End Try
            str_ModelVal = objPrinter.Pdu.VbList(0).Value.ToString()
            str_RES = ResourceStrings.GetString(82433432)
            str_TonerColVal = objPrinter.Pdu.VbList(1).Value.ToString()
            str_IsTonerAmeliorated = objPrinter.Pdu.VbList(2).Value.ToString()
            str_Serial = HexToString(objPrinter.Pdu.VbList(4).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            strTonerIp = HexToString(objPrinter.Pdu.VbList(5).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            _logger.TraceLog(ResourceStrings.GetString(82325634) & sb_IPAddress, str_ModelVal)
            _logger.TraceLog(ResourceStrings.GetString(82325634) & sb_IPAddress, str_RES)
            _logger.TraceLog(ResourceStrings.GetString(82325634) & sb_IPAddress, str_TonerColVal)
            _logger.TraceLog(ResourceStrings.GetString(82325634) & sb_IPAddress, str_IsTonerAmeliorated)
            _logger.TraceLog(ResourceStrings.GetString(82325634) & sb_IPAddress, str_Serial)
            _logger.TraceLog(ResourceStrings.GetString(82325634) & sb_IPAddress, strTonerIp)
            str_Type = String.Empty
            Select Case objPrinter.Pdu.VbList(3).Value.ToString()
                Case ResourceStrings.GetString(82437027)
                    str_Type = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    str_Type = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    str_Type = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    str_Type = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    str_Type = ResourceStrings.GetString(82436943)
            End Select
            _logger.TraceLog(ResourceStrings.GetString(82325634) & sb_IPAddress, str_Type)
            Try

                OC_Number_BW = 0
                OC_Number_Cl = 0
                VC_Number_BW = 0
                TC_Number_BW = 0
                VC_Number_Cl = 0
                TC_Number_Cl = 0
                Impression_Total = 0
                Copie_Fax_Total = 0
                int_OrigineValue = 0
                SC_Number_BW = 0

                int_mono = QueryValueInt(sb_IPAddress, str_SNMPCommunityString, str_SNMPVersion, ResourceStrings.GetString(82439498))
                int_ColorPrint = QueryValueInt(sb_IPAddress, str_SNMPCommunityString, str_SNMPVersion, ResourceStrings.GetString(82372784))
                int_Total_Scan = QueryValueInt(sb_IPAddress, str_SNMPCommunityString, str_SNMPVersion, ResourceStrings.GetString(82372839))

                Try
                    Dim WClient As New DeviceWebClient(New RemoteCertificateValidationCallback(Function(sender, certificate, chain, errors) errors = SslPolicyErrors.None OrElse (TypeOf sender Is HttpWebRequest AndAlso String.Equals(DirectCast(sender, HttpWebRequest).RequestUri.Host, sb_IPAddress, StringComparison.OrdinalIgnoreCase))))
                    str_ValueToImport = WClient.DownloadString(ResourceStrings.GetString(82381403) & sb_IPAddress & ResourceStrings.GetString(82375531))
                    str_ValueToImport = str_ValueToImport.ToString.Replace(ResourceStrings.GetString(82319643), ResourceStrings.GetString(82319634)).Replace(""""c, "'"c)
                    _logger.TraceLog(ResourceStrings.GetString(82318265) & sb_IPAddress, str_ValueToImport)
                    _logger.TraceLog(ResourceStrings.GetString(82318265) & sb_IPAddress, ResourceStrings.GetString(82319628))
                    array_ArrayList = New ArrayList
                    array_ArrayList.Clear()
                    array_ArrayList.AddRange(str_ValueToImport.Split(New Char() {"|"c}))
                    For Each Counter As Object In array_ArrayList
                        _logger.TraceLog(ResourceStrings.GetString(82318265) & Counter, str_ValueToImport)
                        If Counter.ToString.Contains(ResourceStrings.GetString(82321349)) Then
                            Dim arrayVal As String() = Counter.ToString.Replace(ResourceStrings.GetString(82321349), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split(New Char() {"."c})
                            OC_Number_BW = OC_Number_BW + CInt(arrayVal(0).Trim)
                        End If

                        If Counter.ToString.Contains(ResourceStrings.GetString(82317928)) Then
                            Dim arrayVal As String() = Counter.ToString.Replace(ResourceStrings.GetString(82317928), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split(New Char() {"."c})

                            VC_Number_BW = VC_Number_BW + CInt(arrayVal(0).Trim)
                        End If

                        If Counter.ToString.Contains(ResourceStrings.GetString(82317855)) Then
                            Dim arrayVal As String() = Counter.ToString.Replace(ResourceStrings.GetString(82317855), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split(New Char() {"."c})

                            OC_Number_Cl = OC_Number_Cl + CInt(arrayVal(0).Trim)
                        End If

                        If Counter.ToString.Contains(ResourceStrings.GetString(82321256)) Then
                            Dim arrayVal As String() = Counter.ToString.Replace(ResourceStrings.GetString(82321256), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split(New Char() {"."c})
                            VC_Number_Cl = VC_Number_Cl + CInt(arrayVal(0).Trim)
                        End If

                        If Counter.ToString.Contains(ResourceStrings.GetString(82321180)) Then
                            Dim arrayVal As String() = Counter.ToString.Replace(ResourceStrings.GetString(82321180), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split(New Char() {"."c})
                            SC_Number_BW = SC_Number_BW + CInt(arrayVal(0).Trim)
                        End If

                        If Counter.ToString.Contains(ResourceStrings.GetString(82317505)) Then
                            Dim arrayVal As String() = Counter.ToString.Replace(ResourceStrings.GetString(82317505), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split(New Char() {"."c})
                            TC_Number_BW = TC_Number_BW + CInt(arrayVal(0).Trim)
                        End If

                        If Counter.ToString.Contains(ResourceStrings.GetString(82318236)) Then
                            Dim arrayVal As String() = Counter.ToString.Replace(ResourceStrings.GetString(82318236), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split(New Char() {"."c})
                            int_OrigineValue = int_OrigineValue + CInt(arrayVal(0).Trim)
                        End If
                        If Counter.ToString.Contains(ResourceStrings.GetString(82318143)) Then
                            Dim arrayVal As String() = Counter.ToString.Replace(ResourceStrings.GetString(82318143), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split(New Char() {"."c})
                            int_OrigineValue = int_OrigineValue + CInt(arrayVal(0).Trim)
                        End If
                        If Counter.ToString.Contains(ResourceStrings.GetString(82318556)) Then
                            Dim arrayVal As String() = Counter.ToString.Replace(ResourceStrings.GetString(82318556), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split(New Char() {"."c})
                            int_OrigineValue = int_OrigineValue + CInt(arrayVal(0).Trim)
                        End If
                        If Counter.ToString.Contains(ResourceStrings.GetString(82318458)) Then
                            Dim arrayVal As String() = Counter.ToString.Replace(ResourceStrings.GetString(82318458), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split(New Char() {"."c})
                            int_OrigineValue = int_OrigineValue + CInt(arrayVal(0).Trim)
                        End If

                        If Counter.ToString.Contains(ResourceStrings.GetString(82318361)) Then
                            Dim arrayVal As String() = Counter.ToString.Replace(ResourceStrings.GetString(82318361), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split(New Char() {"."c})
                            Copie_Fax_Total = Copie_Fax_Total + CInt(arrayVal(0).Trim)
                        End If
                        If Counter.ToString.Contains(ResourceStrings.GetString(82318789)) Then
                            Dim arrayVal As String() = Counter.ToString.Replace(ResourceStrings.GetString(82318789), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split(New Char() {"."c})
                            Copie_Fax_Total = Copie_Fax_Total + CInt(arrayVal(0).Trim)
                        End If
                        If Counter.ToString.Contains(ResourceStrings.GetString(82318703)) Then
                            Dim arrayVal As String() = Counter.ToString.Replace(ResourceStrings.GetString(82318703), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split(New Char() {"."c})
                            Copie_Fax_Total = Copie_Fax_Total + CInt(arrayVal(0).Trim)
                        End If
                        If Counter.ToString.Contains(ResourceStrings.GetString(82318614)) Then
                            Dim arrayVal As String() = Counter.ToString.Replace(ResourceStrings.GetString(82318614), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split(New Char() {"."c})
                            Copie_Fax_Total = Copie_Fax_Total + CInt(arrayVal(0).Trim)
                        End If

                        If Counter.ToString.Contains(ResourceStrings.GetString(82320604)) Then
                            Dim arrayVal As String() = Counter.ToString.Replace(ResourceStrings.GetString(82320604), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split(New Char() {"."c})
                            TC_Number_Cl = TC_Number_Cl + CInt(arrayVal(0).Trim)
                        End If
                    Next
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82318265) & sb_IPAddress, ex.Message)
                    Throw
                End Try
                Impression_Total = Copie_Fax_Total + int_OrigineValue

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_JobReceptionDate & ResourceStrings.GetString(82438990) & str_Serial & ResourceStrings.GetString(82436922) & OC_Number_BW)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_JobReceptionDate & ResourceStrings.GetString(82438990) & str_Serial & ResourceStrings.GetString(82443894) & OC_Number_Cl)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_JobReceptionDate & ResourceStrings.GetString(82438990) & str_Serial & ResourceStrings.GetString(82443870) & VC_Number_BW)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_JobReceptionDate & ResourceStrings.GetString(82438990) & str_Serial & ResourceStrings.GetString(82437526) & VC_Number_Cl)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_JobReceptionDate & ResourceStrings.GetString(82438990) & str_Serial & ResourceStrings.GetString(82437538) & TC_Number_BW)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_JobReceptionDate & ResourceStrings.GetString(82438990) & str_Serial & ResourceStrings.GetString(82380239) & Impression_Total)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_JobReceptionDate & ResourceStrings.GetString(82438990) & str_Serial & ResourceStrings.GetString(82380196) & Copie_Fax_Total)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_JobReceptionDate & ResourceStrings.GetString(82438990) & str_Serial & ResourceStrings.GetString(82380222) & int_OrigineValue)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_JobReceptionDate & ResourceStrings.GetString(82438990) & str_Serial & ResourceStrings.GetString(82437485) & TC_Number_Cl)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_JobReceptionDate & ResourceStrings.GetString(82438990) & str_Serial & ResourceStrings.GetString(82381431) & int_mono)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_JobReceptionDate & ResourceStrings.GetString(82438990) & str_Serial & ResourceStrings.GetString(82319590) & int_Total_Scan)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_JobReceptionDate & ResourceStrings.GetString(82438990) & str_Serial & ResourceStrings.GetString(82319553) & int_ColorPrint)

                'Toner
                StoreTonerPercent(sb_IPAddress, str_SNMPCommunityString, str_SNMPVersion, str_JobSendingDate, int_mono, int_ColorPrint, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), ResourceStrings.GetString(82372650), _dh.Toner, _dh.Color_Black, str_ModelVal, ResourceStrings.GetString(82433432), _deviceSerial, str_Serial)
                StoreTonerPercent(sb_IPAddress, str_SNMPCommunityString, str_SNMPVersion, str_JobSendingDate, int_mono, int_ColorPrint, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), ResourceStrings.GetString(82372912), _dh.Toner, _dh.Color_Cyan, str_ModelVal, ResourceStrings.GetString(82433432), _deviceSerial, str_Serial)
                StoreTonerPercent(sb_IPAddress, str_SNMPCommunityString, str_SNMPVersion, str_JobSendingDate, int_mono, int_ColorPrint, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), ResourceStrings.GetString(82373335), _dh.Toner, _dh.Color_Magenta, str_ModelVal, ResourceStrings.GetString(82433432), _deviceSerial, str_Serial)
                StoreTonerPercent(sb_IPAddress, str_SNMPCommunityString, str_SNMPVersion, str_JobSendingDate, int_mono, int_ColorPrint, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), ResourceStrings.GetString(82373226), _dh.Toner, _dh.Color_Yellow, str_ModelVal, ResourceStrings.GetString(82433432), _deviceSerial, str_Serial)

                'drum
                StoreTonerPercent(sb_IPAddress, str_SNMPCommunityString, str_SNMPVersion, str_JobSendingDate, int_mono, int_ColorPrint, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), ResourceStrings.GetString(82319038), _dh.Drum_Photoconductor, _dh.Color_Black, str_ModelVal, ResourceStrings.GetString(82433432), _deviceSerial, str_Serial)
                StoreTonerPercent(sb_IPAddress, str_SNMPCommunityString, str_SNMPVersion, str_JobSendingDate, int_mono, int_ColorPrint, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), ResourceStrings.GetString(82318976), _dh.Drum_Photoconductor, _dh.Color_Cyan, str_ModelVal, ResourceStrings.GetString(82433432), _deviceSerial, str_Serial)
                StoreTonerPercent(sb_IPAddress, str_SNMPCommunityString, str_SNMPVersion, str_JobSendingDate, int_mono, int_ColorPrint, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), ResourceStrings.GetString(82318930), _dh.Drum_Photoconductor, _dh.Color_Magenta, str_ModelVal, ResourceStrings.GetString(82433432), _deviceSerial, str_Serial)
                StoreTonerPercent(sb_IPAddress, str_SNMPCommunityString, str_SNMPVersion, str_JobSendingDate, int_mono, int_ColorPrint, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), ResourceStrings.GetString(82318884), _dh.Drum_Photoconductor, _dh.Color_Yellow, str_ModelVal, ResourceStrings.GetString(82433432), _deviceSerial, str_Serial)

                'developer 
                StoreTonerPercent(sb_IPAddress, str_SNMPCommunityString, str_SNMPVersion, str_JobSendingDate, int_mono, int_ColorPrint, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), String.Empty, _dh.Developer, _dh.Color_Black, str_ModelVal, ResourceStrings.GetString(82433432), _deviceSerial, str_Serial)
                StoreTonerPercent(sb_IPAddress, str_SNMPCommunityString, str_SNMPVersion, str_JobSendingDate, int_mono, int_ColorPrint, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), String.Empty, _dh.Developer, _dh.Color_Cyan, str_ModelVal, ResourceStrings.GetString(82433432), _deviceSerial, str_Serial)
                StoreTonerPercent(sb_IPAddress, str_SNMPCommunityString, str_SNMPVersion, str_JobSendingDate, int_mono, int_ColorPrint, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), String.Empty, _dh.Developer, _dh.Color_Magenta, str_ModelVal, ResourceStrings.GetString(82433432), _deviceSerial, str_Serial)
                StoreTonerPercent(sb_IPAddress, str_SNMPCommunityString, str_SNMPVersion, str_JobSendingDate, int_mono, int_ColorPrint, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), String.Empty, _dh.Developer, _dh.Color_Yellow, str_ModelVal, ResourceStrings.GetString(82433432), _deviceSerial, str_Serial)

                'Transfer_belt
                StoreTonerPercent(sb_IPAddress, str_SNMPCommunityString, str_SNMPVersion, str_JobSendingDate, OC_Number_BW, 0, ResourceStrings.GetString(82410169), ResourceStrings.GetString(82410138), ResourceStrings.GetString(82410111), String.Empty, _dh.Belt, _dh.Color_Na, str_ModelVal, ResourceStrings.GetString(82433432), _deviceSerial, str_Serial)

                'Fuser
                StoreTonerPercent(sb_IPAddress, str_SNMPCommunityString, str_SNMPVersion, str_JobSendingDate, OC_Number_BW, 0, ResourceStrings.GetString(82410370), ResourceStrings.GetString(82410343), ResourceStrings.GetString(82410296), String.Empty, _dh.Fuser, _dh.Color_Na, str_ModelVal, ResourceStrings.GetString(82433432), _deviceSerial, str_Serial)

                WriteXMLData(sb_IPAddress, str_SNMPCommunityString, str_SNMPVersion, str_RES, str_ModelVal, str_Serial, str_JobReceptionDate)
                SaveInventoryReport(_deviceName, _deviceSerial, str_JobReceptionDate, str_RES, str_ModelVal, str_Serial, strTonerIp, str_IsTonerAmeliorated, str_Type, String.Empty, String.Empty, sb_IPAddress, str_TonerColVal, sb_UrlToImport, sb_DirectoryToImport)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82325634) & sb_IPAddress, ResourceStrings.GetString(82371497) & ex.Message)
            End Try

        Catch ex As SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82325634) & sb_IPAddress, ResourceStrings.GetString(82378750))
            _logger.TraceLog(ResourceStrings.GetString(82325634) & sb_IPAddress, ex.Message())
        End Try

    End Sub

End Class

Imports System
Imports System.Collections
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text
Imports SnmpSharpNet

Imports System.Net

Partial Public Class GetData

    Private Sub PollPrinter59(ByVal IP As String, ByVal Community As String, ByVal SNMPVer As String, ByVal Agent_Up As Boolean)

        Dim iVolumeTotal As Integer

        Try

            Dim ToDay__Date As String
            Dim ToDay_Hour As String


            Dim OutPut As Pdu
            Dim varBind As Object
            Dim DeviceDescription As String

            Dim getCliente As String
            Dim getInventario As String


            Dim myOctetString As New OctetString(Community)

            Dim Params As New AgentParameters(myOctetString)

            Dim DeviceModel As String = ResourceStrings.GetString(82443000)
            Dim DeviceAgent As String = ResourceStrings.GetString(82437233)

            ToDay__Date = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ToDay_Hour = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()
            _detailLines.Clear()

            Select Case SNMPVer.ToUpper.Trim

                Case ResourceStrings.GetString(82414588)

                    Params.Version = SnmpVersion.Ver1
                    varBind = New SnmpV1Packet

                Case ResourceStrings.GetString(82414568)

                    Params.Version = SnmpVersion.Ver2
                    varBind = New SnmpV2Packet

                Case ResourceStrings.GetString(82414564)

                    Params.Version = SnmpVersion.Ver3
                    varBind = New SnmpV3Packet

            End Select

            Dim Target As New SnmpSharpNet.IpAddress(IP)

            Dim Agent As New UdpTarget(Target, 161, 2000, 1)

            OutPut = New Pdu(PduType.Get)

            OutPut.VbList.Add(ResourceStrings.GetString(82412720))
            OutPut.VbList.Add(ResourceStrings.GetString(82391976))
            OutPut.VbList.Add(ResourceStrings.GetString(82439209))
            OutPut.VbList.Add(ResourceStrings.GetString(82436139))
            OutPut.VbList.Add(ResourceStrings.GetString(82368311))
            OutPut.VbList.Add(ResourceStrings.GetString(82370789))
            OutPut.VbList.Add(ResourceStrings.GetString(82436187))
            OutPut.VbList.Add(ResourceStrings.GetString(82436163))
            OutPut.VbList.Add(ResourceStrings.GetString(82439468))
            OutPut.VbList.Add(ResourceStrings.GetString(82439879))
            OutPut.VbList.Add(ResourceStrings.GetString(82439774))
            OutPut.VbList.Add(ResourceStrings.GetString(82398913))
            OutPut.VbList.Add(ResourceStrings.GetString(82398882))
            OutPut.VbList.Add(ResourceStrings.GetString(82402938))

            Try
                varBind = Agent.Request(OutPut, Params)
            Finally
                Agent.Close()
            End Try

            DeviceDescription = varBind.Pdu.VbList(0).Value.ToString

            Dim vb_list_0 As String()

            vb_list_0 = DeviceDescription.Split(" "c)

            Dim GetPrinterIP As String = varBind.Pdu.VbList(1).Value.ToString

            Dim GetName As String = varBind.Pdu.VbList(2).Value.ToString

            getCliente = String.Empty

            getInventario = varBind.Pdu.VbList(3).Value.ToString

            Select Case getInventario

                Case ResourceStrings.GetString(82437027)

                    getCliente = ResourceStrings.GetString(82436987)

                Case ResourceStrings.GetString(82437019)

                    getCliente = ResourceStrings.GetString(82436983)

                Case ResourceStrings.GetString(82437011)

                    getCliente = ResourceStrings.GetString(82436965)

                Case ResourceStrings.GetString(82437003)

                    getCliente = ResourceStrings.GetString(82436958)

                Case ResourceStrings.GetString(82436995)

                    getCliente = ResourceStrings.GetString(82436943)

            End Select

            Dim GetModel As String = HexToString(varBind.Pdu.VbList(4).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim GetSerial As String

            GetSerial = HexToString(varBind.Pdu.VbList(5).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim GetMAC As String = HexToString(varBind.Pdu.VbList(7).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim GetFirmware As String = HexToString(varBind.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim Has_Error As Boolean = False

            Try

                Dim Lista_PB_1 As String()

                Dim Cmd_String1 As String

                Lista_PB_1 = Web_Request(ResourceStrings.GetString(82389888) + IP + ResourceStrings.GetString(82375531), ResourceStrings.GetString(82375485)).Split(ControlChars.Cr)

                Cmd_String1 = Lista_PB_1(1).Replace(ResourceStrings.GetString(82438990), String.Empty)

                Lista_PB_1 = Cmd_String1.Split("."c)

                Dim Contador_PB_1 As Integer = Lista_PB_1(0)

                Dim Lista_Cor_1 As String()

                Lista_Cor_1 = Web_Request(ResourceStrings.GetString(82389888) + IP + ResourceStrings.GetString(82375531), ResourceStrings.GetString(82375889)).Split(ControlChars.Cr)

                Cmd_String1 = Lista_Cor_1(1).Replace(ResourceStrings.GetString(82438990), String.Empty)

                Lista_Cor_1 = Cmd_String1.Split("."c)

                Dim Contador_Cor_1 As Integer = Lista_Cor_1(0)

                Dim Lista_PB_2 As String()

                Lista_PB_2 = Web_Request(ResourceStrings.GetString(82389888) + IP + ResourceStrings.GetString(82375531), ResourceStrings.GetString(82375806)).Split(ControlChars.Cr)

                Cmd_String1 = Lista_PB_2(1).Replace(ResourceStrings.GetString(82438990), String.Empty)

                Lista_PB_2 = Cmd_String1.Split("."c)

                Dim Contador_PB_2 As Integer = Lista_PB_2(0)

                Dim Lista_Cor_2 As String()

                Lista_Cor_2 = Web_Request(ResourceStrings.GetString(82389888) + IP + ResourceStrings.GetString(82375531), ResourceStrings.GetString(82375699)).Split(ControlChars.Cr)

                Cmd_String1 = Lista_Cor_2(1).Replace(ResourceStrings.GetString(82438990), String.Empty)

                Lista_Cor_2 = Cmd_String1.Split("."c)

                Dim Contador_Cor_2 As Integer = Lista_Cor_2(0)

                Dim Lista_PB_3 As String()

                Lista_PB_3 = Web_Request(ResourceStrings.GetString(82389888) + IP + ResourceStrings.GetString(82375531), ResourceStrings.GetString(82376113)).Split(ControlChars.Cr)

                Cmd_String1 = Lista_PB_3(1).Replace(ResourceStrings.GetString(82438990), String.Empty)

                Lista_PB_3 = Cmd_String1.Split("."c)

                Dim Contador_PB_3 As Integer = Lista_PB_3(0)

                Dim Lista_Cor_3 As String()

                Lista_Cor_3 = Web_Request(ResourceStrings.GetString(82389888) + IP + ResourceStrings.GetString(82375531), ResourceStrings.GetString(82376019)).Split(ControlChars.Cr)

                Cmd_String1 = Lista_Cor_3(1).Replace(ResourceStrings.GetString(82438990), String.Empty)

                Lista_Cor_3 = Cmd_String1.Split("."c)

                Dim Contador_Cor_3 As Integer = Lista_Cor_3(0)

                Dim Lista_Extra_1 As String()

                Lista_Extra_1 = Web_Request(ResourceStrings.GetString(82389888) + IP + ResourceStrings.GetString(82375531), ResourceStrings.GetString(82376446)).Split(ControlChars.Cr)

                Cmd_String1 = Lista_Extra_1(1).Replace(ResourceStrings.GetString(82438990), String.Empty)

                Lista_Extra_1 = Cmd_String1.Split("."c)

                Dim Contador_Extra_1 As Integer = Lista_Extra_1(0)

                Dim Lista_Extra_2 As String()

                Lista_Extra_2 = Web_Request(ResourceStrings.GetString(82389888) + IP + ResourceStrings.GetString(82375531), ResourceStrings.GetString(82376348)).Split(ControlChars.Cr)

                Cmd_String1 = Lista_Extra_2(1).Replace(ResourceStrings.GetString(82438990), String.Empty)

                Lista_Extra_2 = Cmd_String1.Split("."c)

                Dim Contador_Extra_2 As Integer = Lista_Extra_2(0)

                Dim Lista_Extra_3 As String()

                Lista_Extra_3 = Web_Request(ResourceStrings.GetString(82389888) + IP + ResourceStrings.GetString(82375531), ResourceStrings.GetString(82376250)).Split(ControlChars.Cr)

                Cmd_String1 = Lista_Extra_3(1).Replace(ResourceStrings.GetString(82438990), String.Empty)

                Lista_Extra_3 = Cmd_String1.Split("."c)

                Dim Contador_Extra_3 As Integer = Lista_Extra_3(0)

                Dim iPuroFolhaTotal As Integer = Contador_PB_1 + Contador_PB_2 + Contador_PB_3

                Dim iCorFolhaTotal As Integer = Contador_Cor_1 + Contador_Cor_2 + Contador_Cor_3

                iVolumeTotal = iPuroFolhaTotal + iCorFolhaTotal

                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ToDay__Date + ResourceStrings.GetString(82438990) + GetModel + ResourceStrings.GetString(82436922) + CStr(iVolumeTotal))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ToDay__Date + ResourceStrings.GetString(82438990) + GetModel + ResourceStrings.GetString(82443894) + CStr(iPuroFolhaTotal))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ToDay__Date + ResourceStrings.GetString(82438990) + GetModel + ResourceStrings.GetString(82443870) + CStr(iCorFolhaTotal))

                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ToDay__Date + ResourceStrings.GetString(82438990) + GetModel + ResourceStrings.GetString(82407803) + CStr(Contador_PB_1))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ToDay__Date + ResourceStrings.GetString(82438990) + GetModel + ResourceStrings.GetString(82407778) + CStr(Contador_Cor_1))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ToDay__Date + ResourceStrings.GetString(82438990) + GetModel + ResourceStrings.GetString(82407848) + CStr(Contador_PB_2))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ToDay__Date + ResourceStrings.GetString(82438990) + GetModel + ResourceStrings.GetString(82407824) + CStr(Contador_Cor_2))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ToDay__Date + ResourceStrings.GetString(82438990) + GetModel + ResourceStrings.GetString(82376665) + CStr(Contador_PB_3))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ToDay__Date + ResourceStrings.GetString(82438990) + GetModel + ResourceStrings.GetString(82376654) + CStr(Contador_Cor_3))

                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ToDay__Date + ResourceStrings.GetString(82438990) + GetModel + ResourceStrings.GetString(82376630) + CStr(Contador_Extra_1))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ToDay__Date + ResourceStrings.GetString(82438990) + GetModel + ResourceStrings.GetString(82376607) + CStr(Contador_Extra_2))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ToDay__Date + ResourceStrings.GetString(82438990) + GetModel + ResourceStrings.GetString(82376580) + CStr(Contador_Extra_3))

            Catch ex As Exception

                Has_Error = True

                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82376554))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + IP)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

            Dim statusError As Boolean = Has_Error.Equals(True)

            If statusError Then

                Try

                    Dim Lista_PB_1 As String()

                    Dim Cmd_String2 As String

                    Lista_PB_1 = Web_Request(ResourceStrings.GetString(82381403) + IP + ResourceStrings.GetString(82375531), ResourceStrings.GetString(82375485)).Split(ControlChars.Cr)

                    Cmd_String2 = Lista_PB_1(1).Replace(ResourceStrings.GetString(82438990), String.Empty)

                    Lista_PB_1 = Cmd_String2.Split("."c)

                    Dim Contador_PB_1 As Integer = Lista_PB_1(0)

                    Dim Lista_Cor_1 As String()

                    Lista_Cor_1 = Web_Request(ResourceStrings.GetString(82381403) + IP + ResourceStrings.GetString(82375531), ResourceStrings.GetString(82375889)).Split(ControlChars.Cr)

                    Cmd_String2 = Lista_Cor_1(1).Replace(ResourceStrings.GetString(82438990), String.Empty)

                    Lista_Cor_1 = Cmd_String2.Split("."c)

                    Dim Contador_Cor_1 As Integer = Lista_Cor_1(0)

                    Dim Lista_PB_2 As String()

                    Lista_PB_2 = Web_Request(ResourceStrings.GetString(82381403) + IP + ResourceStrings.GetString(82375531), ResourceStrings.GetString(82375806)).Split(ControlChars.Cr)

                    Cmd_String2 = Lista_PB_2(1).Replace(ResourceStrings.GetString(82438990), String.Empty)

                    Lista_PB_2 = Cmd_String2.Split("."c)

                    Dim Contador_PB_2 As Integer = Lista_PB_2(0)

                    Dim Lista_Cor_2 As String()

                    Lista_Cor_2 = Web_Request(ResourceStrings.GetString(82381403) + IP + ResourceStrings.GetString(82375531), ResourceStrings.GetString(82375699)).Split(ControlChars.Cr)

                    Cmd_String2 = Lista_Cor_2(1).Replace(ResourceStrings.GetString(82438990), String.Empty)

                    Lista_Cor_2 = Cmd_String2.Split("."c)

                    Dim Contador_Cor_2 As Integer = Lista_Cor_2(0)

                    Dim Lista_PB_3 As String()

                    Lista_PB_3 = Web_Request(ResourceStrings.GetString(82381403) + IP + ResourceStrings.GetString(82375531), ResourceStrings.GetString(82376113)).Split(ControlChars.Cr)

                    Cmd_String2 = Lista_PB_3(1).Replace(ResourceStrings.GetString(82438990), String.Empty)

                    Lista_PB_3 = Cmd_String2.Split("."c)

                    Dim Contador_PB_3 As Integer = Lista_PB_3(0)

                    Dim Lista_Cor_3 As String()

                    Lista_Cor_3 = Web_Request(ResourceStrings.GetString(82381403) + IP + ResourceStrings.GetString(82375531), ResourceStrings.GetString(82376019)).Split(ControlChars.Cr)

                    Cmd_String2 = Lista_Cor_3(1).Replace(ResourceStrings.GetString(82438990), String.Empty)

                    Lista_Cor_3 = Cmd_String2.Split("."c)

                    Dim Contador_Cor_3 As Integer = Lista_Cor_3(0)

                    Dim Lista_Extra_1 As String()

                    Lista_Extra_1 = Web_Request(ResourceStrings.GetString(82381403) + IP + ResourceStrings.GetString(82375531), ResourceStrings.GetString(82376446)).Split(ControlChars.Cr)

                    Cmd_String2 = Lista_Extra_1(1).Replace(ResourceStrings.GetString(82438990), String.Empty)

                    Lista_Extra_1 = Cmd_String2.Split("."c)

                    Dim Contador_Extra_1 As Integer = Lista_Extra_1(0)

                    Dim Lista_Extra_2 As String()

                    Lista_Extra_2 = Web_Request(ResourceStrings.GetString(82381403) + IP + ResourceStrings.GetString(82375531), ResourceStrings.GetString(82376348)).Split(ControlChars.Cr)

                    Cmd_String2 = Lista_Extra_2(1).Replace(ResourceStrings.GetString(82438990), String.Empty)

                    Lista_Extra_2 = Cmd_String2.Split("."c)

                    Dim Contador_Extra_2 As Integer = Lista_Extra_2(0)

                    Dim Lista_Extra_3 As String()

                    Lista_Extra_3 = Web_Request(ResourceStrings.GetString(82381403) + IP + ResourceStrings.GetString(82375531), ResourceStrings.GetString(82376250)).Split(ControlChars.Cr)

                    Cmd_String2 = Lista_Extra_3(1).Replace(ResourceStrings.GetString(82438990), String.Empty)

                    Lista_Extra_3 = Cmd_String2.Split("."c)

                    Dim Contador_Extra_3 As Integer = Lista_Extra_3(0)

                    Dim iPuroFolhaTotal As Integer = Contador_PB_1 + Contador_PB_2 + Contador_PB_3

                    Dim iCorFolhaTotal As Integer = Contador_Cor_1 + Contador_Cor_2 + Contador_Cor_3

                    iVolumeTotal = iPuroFolhaTotal + iCorFolhaTotal

                    _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ToDay__Date + ResourceStrings.GetString(82438990) + GetModel + ResourceStrings.GetString(82436922) + CStr(iVolumeTotal))
                    _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ToDay__Date + ResourceStrings.GetString(82438990) + GetModel + ResourceStrings.GetString(82443894) + CStr(iPuroFolhaTotal))
                    _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ToDay__Date + ResourceStrings.GetString(82438990) + GetModel + ResourceStrings.GetString(82443870) + CStr(iCorFolhaTotal))

                    _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ToDay__Date + ResourceStrings.GetString(82438990) + GetModel + ResourceStrings.GetString(82407803) + CStr(Contador_PB_1))
                    _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ToDay__Date + ResourceStrings.GetString(82438990) + GetModel + ResourceStrings.GetString(82407778) + CStr(Contador_Cor_1))
                    _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ToDay__Date + ResourceStrings.GetString(82438990) + GetModel + ResourceStrings.GetString(82407848) + CStr(Contador_PB_2))
                    _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ToDay__Date + ResourceStrings.GetString(82438990) + GetModel + ResourceStrings.GetString(82407824) + CStr(Contador_Cor_2))
                    _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ToDay__Date + ResourceStrings.GetString(82438990) + GetModel + ResourceStrings.GetString(82376665) + CStr(Contador_PB_3))
                    _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ToDay__Date + ResourceStrings.GetString(82438990) + GetModel + ResourceStrings.GetString(82376654) + CStr(Contador_Cor_3))

                    _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ToDay__Date + ResourceStrings.GetString(82438990) + GetModel + ResourceStrings.GetString(82376630) + CStr(Contador_Extra_1))
                    _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ToDay__Date + ResourceStrings.GetString(82438990) + GetModel + ResourceStrings.GetString(82376607) + CStr(Contador_Extra_2))
                    _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ToDay__Date + ResourceStrings.GetString(82438990) + GetModel + ResourceStrings.GetString(82376580) + CStr(Contador_Extra_3))

                Catch ex As Exception

                    Has_Error = True

                    _errorLog.Add(ResourceStrings.GetString(82438662))
                    _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82376554))
                    _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + IP)
                    _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                    _errorLog.Add(ResourceStrings.GetString(82438662))

                    GravaLogError()

                End Try

            End If

            StoreTonerPercent(IP, Community, SNMPVer, ToDay_Hour, iVolumeTotal, iVolumeTotal, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), ResourceStrings.GetString(82372650), _dh.Toner, _dh.Color_Black, DeviceDescription, ResourceStrings.GetString(82433432), _deviceSerial, GetModel)
            StoreTonerPercent(IP, Community, SNMPVer, ToDay_Hour, iVolumeTotal, iVolumeTotal, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), ResourceStrings.GetString(82372912), _dh.Toner, _dh.Color_Cyan, DeviceDescription, ResourceStrings.GetString(82433432), _deviceSerial, GetModel)
            StoreTonerPercent(IP, Community, SNMPVer, ToDay_Hour, iVolumeTotal, iVolumeTotal, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), ResourceStrings.GetString(82373335), _dh.Toner, _dh.Color_Magenta, DeviceDescription, ResourceStrings.GetString(82433432), _deviceSerial, GetModel)
            StoreTonerPercent(IP, Community, SNMPVer, ToDay_Hour, iVolumeTotal, iVolumeTotal, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), ResourceStrings.GetString(82373226), _dh.Toner, _dh.Color_Yellow, DeviceDescription, ResourceStrings.GetString(82433432), _deviceSerial, GetModel)
            StoreTonerPercent(IP, Community, SNMPVer, ToDay_Hour, iVolumeTotal, iVolumeTotal, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), String.Empty, _dh.Fuser, _dh.Color_Na, DeviceDescription, ResourceStrings.GetString(82433432), _deviceSerial, GetModel)
            StoreTonerPercent(IP, Community, SNMPVer, ToDay_Hour, iVolumeTotal, iVolumeTotal, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), String.Empty, _dh.Waste_Toner, _dh.Color_Na, DeviceDescription, ResourceStrings.GetString(82433432), _deviceSerial, GetModel)
            StoreTonerPercent(IP, Community, SNMPVer, ToDay_Hour, iVolumeTotal, iVolumeTotal, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), String.Empty, _dh.Document_Feeder, _dh.Color_Na, DeviceDescription, ResourceStrings.GetString(82433432), _deviceSerial, GetModel)
            StoreTonerPercent(IP, Community, SNMPVer, ToDay_Hour, iVolumeTotal, iVolumeTotal, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), String.Empty, _dh.Cleaner_Unit, _dh.Color_Na, DeviceDescription, ResourceStrings.GetString(82433432), _deviceSerial, GetModel)

            Alertas = GetDeviceAlerts(IP, Community, SNMPVer)
            Eventos = _deviceEvents.GetDeviceAlerts(IP, Community, SNMPVer, GetModel, _deviceName, _deviceSerial, iVolumeTotal)

            Try

                WriteXMLData(IP, Community, SNMPVer, vb_list_0(0), DeviceDescription, GetModel, ToDay__Date)

                Call SaveInventoryReport(_deviceName, _deviceSerial, ToDay__Date, vb_list_0(0), DeviceDescription, GetModel, GetSerial, GetName, getCliente, GetMAC, GetFirmware, IP, GetPrinterIP, DeviceModel, DeviceAgent)

            Catch ex As Exception

                    _errorLog.Add(ResourceStrings.GetString(82438662))
                    _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                    _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                    _errorLog.Add(ResourceStrings.GetString(82438662))

                    GravaLogError()

            End Try

        Catch ex As SnmpSharpNet.SnmpException

            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82375613))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + IP)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()

        End Try

    End Sub

End Class

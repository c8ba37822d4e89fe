Imports SnmpSharpNet
Imports System.IO
Imports System.Xml
Imports System.Net


Partial Public Class GetData

#Region "Declarations"

#End Region

#Region "Functions / Sub Routines"

#Region "Read Printer Ink Levels Through Snmp And The Printer's Xml Report"

    Private Sub PollPrinterInkLevels(ByVal Mcip As String, ByVal Community As String, ByVal Version As String, ByVal Sec As Boolean)
        _logger.TraceLog(vbTab & Mcip, ResourceStrings.GetString(82358185))
        Try
            Dim MyOctetString As New OctetString(Community)
            Dim Parameters As New AgentParameters(MyOctetString)
            Dim ExtraValue1 As String = ResourceStrings.GetString(82443000)
            Dim ExtraValue2 As String = ResourceStrings.GetString(82439333)
            Dim Today As String = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim Datetime As String = Format(Date.Now, ResourceStrings.GetString(82413824))
            Dim MyResult As Object

            _reportLines.Clear()

            Dim VersionInfo As String = Version.ToUpper.Trim
            Select Case (VersionInfo)
                Case "V1"
                    Parameters.Version = SnmpVersion.Ver1
                    MyResult = New SnmpV1Packet
                Case "V2C"
                    Parameters.Version = SnmpVersion.Ver2
                    MyResult = New SnmpV2Packet
                Case "V3"
                    Parameters.Version = SnmpVersion.Ver3
                    MyResult = New SnmpV3Packet
            End Select

            Dim TargetDevice As New SnmpSharpNet.IpAddress(Mcip)
            Dim MyTarget As New SnmpSharpNet.UdpTarget(TargetDevice, 161, 2000, 1)

            Dim Pdu As New Pdu(PduType.Get)
            Pdu.VbList.Add(ResourceStrings.GetString(82412720))
            Pdu.VbList.Add(ResourceStrings.GetString(82391976))
            Pdu.VbList.Add(ResourceStrings.GetString(82439209))
            Pdu.VbList.Add(ResourceStrings.GetString(82436139))
            Pdu.VbList.Add(ResourceStrings.GetString(82368311))
            Pdu.VbList.Add(ResourceStrings.GetString(82371372))
            Pdu.VbList.Add(ResourceStrings.GetString(82314850))

            Try
                MyResult = MyTarget.Request(Pdu, Parameters)
            Finally
                MyTarget.Close()
            End Try
            Dim MyIp As String = MyResult.Pdu.VbList(0).Value.ToString()
            Dim MyPrinterModel As String = ResourceStrings.GetString(82433432)
            Dim MyPrinterDllName As String = MyResult.Pdu.VbList(1).Value.ToString()
            Dim MacAddress As String = MyResult.Pdu.VbList(2).Value.ToString()
            Dim Serial As String = HexToString(MyResult.Pdu.VbList(4).Value.ToString().Replace(" ", String.Empty).Replace(" + ", String.Empty).Replace("+", String.Empty).Replace("hex ", String.Empty).Replace("hex", String.Empty))
            Dim ImageMessage As String = HexToString(MyResult.Pdu.VbList(5).Value.ToString().Replace(" ", String.Empty).Replace(" + ", String.Empty).Replace("+", String.Empty).Replace("hex ", String.Empty).Replace("hex", String.Empty))
            _logger.TraceLog(vbTab & Mcip, MyIp)
            _logger.TraceLog(vbTab & Mcip, MyPrinterModel)
            _logger.TraceLog(vbTab & Mcip, MyPrinterDllName)
            _logger.TraceLog(vbTab & Mcip, MacAddress)
            _logger.TraceLog(vbTab & Mcip, Serial)
            _logger.TraceLog(vbTab & Mcip, ImageMessage)

            Dim ErrorMessage As String = String.Empty

            Dim TempMessage As String = MyResult.Pdu.VbList(3).Value.ToString()
            Select Case (TempMessage)
                Case ResourceStrings.GetString(82437027)
                    ErrorMessage = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    ErrorMessage = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    ErrorMessage = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    ErrorMessage = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    ErrorMessage = ResourceStrings.GetString(82436943)
            End Select
            _logger.TraceLog(vbTab & Mcip, ErrorMessage)

            Try
                Dim PrimaryValue1 As Integer = 0
                Dim PrimaryValue2 As Integer = 0
                Dim PrimaryValue3 As Integer = 0
                Dim SecondaryValue1 As Integer = 0
                Dim SecondaryValue2 As Integer = 0
                Dim SecondaryValue3 As Integer = 0
                Dim ThirdGroupValue As Integer = 0
                Dim FourthGroupValue As Integer = 0
                Dim ChildValue As Integer

                Dim MyClient As New DeviceWebClient(Function(sender, certificate, chain, policyErrors) AcceptsDeviceCertificate(sender, policyErrors, Mcip))
                Dim Response As String = MyClient.DownloadString(ResourceStrings.GetString(82381403) & Mcip & ResourceStrings.GetString(82370850))
                MyClient.Dispose()

                Dim FolderMissing As Boolean = Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651)).Equals(False)
                If FolderMissing Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651))
                End If

                Dim XmlFile As String = My.Application.Info.DirectoryPath & ResourceStrings.GetString(82396135) & Mcip & ResourceStrings.GetString(82402613) & Format(Date.Now, ResourceStrings.GetString(82374233)) & ResourceStrings.GetString(82414409)
                Try
                File.WriteAllText(XmlFile, Response.Replace(ResourceStrings.GetString(82374220), String.Empty).Replace(ResourceStrings.GetString(82370823), String.Empty))

                Dim MyXml As New XmlDocument
                MyXml.XmlResolver = Nothing
                MyXml.Load(XmlFile)

                PrimaryValue1 = CInt(MyXml.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
                PrimaryValue2 = CInt(MyXml.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371252)).InnerText)
                PrimaryValue3 = CInt(MyXml.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371216)).InnerText)
                ChildValue = CInt(MyXml.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371193)).ChildNodes(0).InnerText)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Today & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82436922) & CStr(PrimaryValue1))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Today & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82443894) & CStr(PrimaryValue2))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Today & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82443870) & CStr(PrimaryValue3))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Today & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82443833) & CStr(PrimaryValue3 + PrimaryValue2))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Today & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82371168) & CStr(ChildValue))

                SecondaryValue1 = CInt(MyXml.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
                SecondaryValue2 = CInt(MyXml.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371252)).InnerText)
                SecondaryValue3 = CInt(MyXml.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371216)).InnerText)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Today & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82437526) & CStr(SecondaryValue1))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Today & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82407848) & CStr(SecondaryValue2))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Today & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82407824) & CStr(SecondaryValue3))

                ThirdGroupValue = CInt(MyXml.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371112)).SelectSingleNode(ResourceStrings.GetString(82371095)).InnerText)
                FourthGroupValue = CInt(MyXml.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371580)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Today & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82437499) & CStr(FourthGroupValue))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Today & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82437485) & CStr(ThirdGroupValue))

                Finally
                    File.Delete(XmlFile)
                End Try

                HP_Ink_OfficeJet_MCYK_XML(Mcip, Datetime, MyIp, Serial, PrimaryValue1, PrimaryValue3)
                WriteXMLData(Mcip, Community, Version, MyPrinterModel, MyIp, Serial, Today)
                SaveInventoryReport(_deviceName, _deviceSerial, Today, MyPrinterModel, MyIp, Serial, ImageMessage, MacAddress, ErrorMessage, String.Empty, String.Empty, Mcip, MyPrinterDllName, ExtraValue1, ExtraValue2)
            Catch ex As Exception
                _logger.TraceLog(vbTab & Mcip, ResourceStrings.GetString(82371497) & ex.Message)
            End Try

        Catch snmpEx As SnmpException
            _logger.TraceLog(vbTab & Mcip, ResourceStrings.GetString(82378750))
            _logger.TraceLog(vbTab & Mcip, snmpEx.Message)
        End Try

    End Sub

#End Region

#End Region

End Class

Imports SnmpSharpNet
Imports System.IO
Imports System.Globalization
Imports System.Management
Imports System.Data.SqlClient
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports System.Net
Imports Microsoft.Win32
Imports System.Text
Imports System.Data

Partial Public Class GetData

#Region "Serial Number"
    ''' <summary>
    ''' Polls one printer over SNMP for nine values, then downloads the device's CSV report over
    ''' HTTP to read its page counters, and turns the results into report lines, alert and event
    ''' lists, an XML file and an inventory report. The version string picks the SNMP packet type,
    ''' and the response list is read by position, so the request order fixes the meaning of each
    ''' index. When the current device name matches one resource string and the CSV gave no counts,
    ''' the counts are rebuilt from three SNMP counters instead. Errors go to _errorLog and are
    ''' flushed by GravaLogError; an SnmpException ends the whole poll.
    ''' </summary>
    Private Sub PollDevice51(ByVal newIPAddress As String, ByVal newCommunity As String, ByVal newVersion As String, ByVal newContadores As Boolean)

        Try
            ' Set before any request, and not changed anywhere in this method.
            DeviceHomolog = "N"

            Dim octet As New OctetString(newCommunity)

            Dim param As New AgentParameters(octet)

            Dim packet As Object
            'Deverá ser levado como parametro na importação de arquivos
            Dim API_KYOCERA As String = My.Resources._1_API_KYOCERA
            Dim vID As String = My.Resources._7_1
            Dim dtCSV As String = Format(DateTime.Now, My.Resources._7_3)
            ' Cleared first, so only this device's lines are in the list when the report lines are
            ' added below.
            _reportLines.Clear()

            ' If the version matches none of the three cases, packet stays Nothing and param keeps
            ' its default version. The packet is replaced by the result of target.Request in
            ' either case.
            Select Case newVersion.ToUpper.Trim

                Case My.Resources._7_4
                    param.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet

                Case My.Resources._7_5
                    param.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet

                Case My.Resources._7_6
                    param.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet

            End Select

            Dim agentAddress As New SnmpSharpNet.IpAddress(newIPAddress)

            ' Standard SNMP port 161, a 2000 ms timeout and one retry.
            Dim target As New UdpTarget(CType(agentAddress, System.Net.IPAddress), _
                        161, 2000, 1)
            Dim requestPdu As New Pdu(PduType.Get)

            ' Response indices follow this order: 0 model, 1 serial, 2 location, 3 owner, 4
            ' firmware, 5 manufacturer, 6 inventory number, 7 status and 8 the value stored as
            ' UpTime.
            requestPdu.VbList.Add(My.Resources._7_7)
            requestPdu.VbList.Add(My.Resources._7_8)
            requestPdu.VbList.Add(My.Resources._7_9)
            requestPdu.VbList.Add(My.Resources._7_10)
            requestPdu.VbList.Add(My.Resources._7_11)
            requestPdu.VbList.Add(My.Resources._7_12)
            requestPdu.VbList.Add(My.Resources._7_13)
            requestPdu.VbList.Add(My.Resources._7_14)
            requestPdu.VbList.Add(My.Resources._7_15)

            Try
                ' The Finally closes the UDP target even when Request throws. An SnmpException
                ' then goes to the outer handler.
                packet = target.Request(requestPdu, param)
            Finally
                target.Close()
            End Try
            Dim StatusDevice = String.Empty

            ' Maps the raw status value to a display text. Any value not listed leaves
            ' StatusDevice empty.
            Select Case CType(packet.Pdu.VbList(7).Value.ToString, String)
                Case My.Resources._7_16
                    StatusDevice = My.Resources._7_17
                Case My.Resources._7_18
                    StatusDevice = My.Resources._7_19
                Case My.Resources._7_20
                    StatusDevice = My.Resources._7_21
                Case My.Resources._7_22
                    StatusDevice = My.Resources._7_23
                Case My.Resources._7_24
                    StatusDevice = My.Resources._7_25
            End Select

            ' CInt throws if index 8 is not numeric. That exception is not an SnmpException, so
            ' the outer handler does not catch it.
            Dim UpTime As Integer = CInt(packet.Pdu.VbList(8).Value.ToString)
            Dim Pg_Printed As Integer = 0
            Dim Pg_ToPrint As Integer = 0
            Dim Pg_Lack As Integer = 0
            ' The same resource is passed to the XML and inventory writers and is also stripped
            ' from the CSV data line below.
            Dim dataArquivo As String = My.Resources._7_2

            Dim PrinterModel As String = packet.Pdu.VbList(0).Value.ToString
            Dim PrinterNumSerial As String = packet.Pdu.VbList(1).Value.ToString
            Dim PrinterLocation As String = packet.Pdu.VbList(2).Value.ToString
            Dim PrinterOwner As String = packet.Pdu.VbList(3).Value.ToString
            Dim PrinterFWVersion As String = packet.Pdu.VbList(4).Value.ToString
            Dim PrinterManufaturer As String = packet.Pdu.VbList(5).Value.ToString
            Dim PrinterInventoryNum As String = packet.Pdu.VbList(6).Value.ToString

            Try
                ' Equals(False) inverts Exists, so the flag is True only when the folder is
                ' missing.
                Dim strDirectory As Boolean = Directory.Exists(My.Application.Info.DirectoryPath & "\Archives\XMLFiles").Equals(False)

                If strDirectory = True Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\Archives\XMLFiles")
                End If

                ' The trailing separator stays in the resolved folder, so the prefix check cannot
                ' match a sibling folder whose name merely starts the same way.
                Dim csvFolder As String = Path.GetFullPath(My.Application.Info.DirectoryPath & "\Archives\XMLFiles\")
                Dim csvPath As String = Path.GetFullPath(Path.Combine(csvFolder, PrinterNumSerial))
                ' Rejects a serial that resolves outside the folder, for example one containing
                ' ..\, or one that resolves to the folder itself, such as an empty serial. The
                ' exception goes to the catch below.
                If Not csvPath.StartsWith(csvFolder, StringComparison.OrdinalIgnoreCase) OrElse csvPath.Length <= csvFolder.Length Then
                    Throw New ArgumentException("PrinterNumSerial")
                End If
                ' Accepts a certificate that has no policy errors. It also accepts any certificate
                ' when the request is an HttpWebRequest whose host equals the polled address.
                Dim certCallback As RemoteCertificateValidationCallback = Function(ByVal sender As Object, _
                                                                            ByVal certificate As X509Certificate, _
                                                                            ByVal chain As X509Chain, _
                                                                            ByVal policyErrors As SslPolicyErrors) _
                                                                            policyErrors = SslPolicyErrors.None OrElse _
                                                                            (TypeOf sender Is HttpWebRequest AndAlso _
                                                                             String.Equals(CType(sender, HttpWebRequest).RequestUri.Host, newIPAddress, StringComparison.OrdinalIgnoreCase))

                Dim client As New DeviceWebClient(certCallback)
                ' The CSV is saved under the printer serial as its file name, so each poll of the
                ' same printer writes to the same path.
                client.DownloadFile("http://" & newIPAddress & "/DEVICE/CSV/CSV.CGI", csvPath)
                client.Dispose()

                Dim arrayCSV As New ArrayList
                arrayCSV.Clear()

                Dim tw1 As New CultureInfo("pt-BR")
                ' Decodes the file with the ANSI code page of the pt-BR culture rather than UTF-8.
                Dim streamReader1 As _
                    New StreamReader(csvPath, _
                                     System.Text.Encoding.GetEncoding(tw1.TextInfo.ANSICodePage))

                ' read file line by line 
                While Not streamReader1.EndOfStream
                    arrayCSV.Add(streamReader1.ReadLine())
                End While
                streamReader1.Close()
                streamReader1.Dispose()
                If arrayCSV.Count > 1 Then
                    ' Splits on every comma, so a quoted field containing a comma would shift the
                    ' indices. Field 12 is read as pages to print and field 11 as pages printed.
                    Dim arrayLinCSV() As String = arrayCSV(1).ToString.Replace(My.Resources._7_2, String.Empty).Split(CChar(","))

                    Pg_ToPrint = CInt(arrayLinCSV(12).Trim)
                    Pg_Printed = CInt(arrayLinCSV(11).Trim)
                    ' If there are fewer than 70 fields, or field 69 is not numeric, Pg_Lack
                    ' silently stays 0.
                    Try
                        Pg_Lack = CInt(arrayLinCSV(69).Trim)
                    Catch : End Try

                    ' Toner levels are queried here only when the CSV supplied a data line.
                    QueryTonerLevels(newIPAddress, newCommunity, newVersion, PrinterModel, PrinterNumSerial, UpTime, Pg_Printed)

                End If

                Try
                    ' A failed delete is ignored.
                    File.Delete(csvPath)
                Catch : End Try

            Catch ex As Exception
                _errorLog.Add("---------------------------------------------------------------------")
                _errorLog.Add(Format(DateTime.Now, My.Resources._7_3) & My.Resources._7_27 & newIPAddress)
                _errorLog.Add(Format(DateTime.Now, My.Resources._7_3) & My.Resources._7_27 & ex.Message)
                _errorLog.Add("---------------------------------------------------------------------")
                GravaLogError()
                ' For any other device name, an error in the CSV step ends the poll with no report
                ' lines. For the matching name, execution continues to the fallback.
                If Not _deviceName.Equals(ResourceStrings.GetString(82393292)) Then Exit Sub
            End Try

            If _deviceName.Equals(ResourceStrings.GetString(82393292)) Then
                ' Example: counters of 1000, 200 and 50 give Pg_Printed 1250. With UpTime 5000,
                ' Pg_ToPrint becomes 3750. Toner levels are then queried with the rebuilt count.
                If Pg_Printed = 0 And Pg_ToPrint = 0 Then

                    Pg_Printed = QueryValueInt(newIPAddress, newCommunity, newVersion, "23.3.114")
                    Pg_Printed = Pg_Printed + QueryValueInt(newIPAddress, newCommunity, newVersion, "23.3.103")
                    Pg_Printed = Pg_Printed + QueryValueInt(newIPAddress, newCommunity, newVersion, "23.3.113")

                    Pg_ToPrint = UpTime - Pg_Printed

                    QueryTonerLevels(newIPAddress, newCommunity, newVersion, PrinterModel, PrinterNumSerial, UpTime, Pg_Printed)

                End If
            End If

            ' All four lines share the prefix device name, device serial, date and printer serial,
            ' joined by the same separator. The final separator differs for each line and marks
            ' which value follows.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial _
            & ResourceStrings.GetString(82438990) & dtCSV & ResourceStrings.GetString(82438990) & PrinterNumSerial & _
            ResourceStrings.GetString(82436922) & UpTime)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial _
            & ResourceStrings.GetString(82438990) & dtCSV & ResourceStrings.GetString(82438990) & PrinterNumSerial & _
            ResourceStrings.GetString(82443894) & Pg_ToPrint)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dtCSV & _
            ResourceStrings.GetString(82438990) & PrinterNumSerial & ResourceStrings.GetString(82443870) & Pg_Printed)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dtCSV & _
            ResourceStrings.GetString(82438990) & PrinterNumSerial & ResourceStrings.GetString(82437485) & Pg_Lack)

            'Log de erros
            Alertas = GetDeviceAlerts(newIPAddress, newCommunity, newVersion)
            ' Events receive the same serial and UpTime that the report lines use.
            Eventos = _deviceEvents.GetDeviceAlerts(newIPAddress, newCommunity, newVersion, PrinterNumSerial, _deviceName, _deviceSerial, UpTime)

            Try
                ' Both writers share one Try, so a failure in WriteXMLData skips
                ' SaveInventoryReport. The error is logged, but the alert and event lists built
                ' above are kept.
                WriteXMLData(newIPAddress, newCommunity, newVersion, dataArquivo, PrinterModel, PrinterNumSerial, dtCSV)
                SaveInventoryReport(_deviceName, _deviceSerial, dtCSV, dataArquivo, PrinterModel, PrinterNumSerial, PrinterLocation, PrinterFWVersion, StatusDevice, PrinterManufaturer, PrinterInventoryNum, newIPAddress, PrinterOwner, API_KYOCERA, vID)
            Catch ex As Exception
                _errorLog.Add("---------------------------------------------------------------------")
                _errorLog.Add(Format(DateTime.Now, My.Resources._7_3) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, My.Resources._7_3) & My.Resources._7_27 & ex.Message)
                _errorLog.Add("---------------------------------------------------------------------")
                GravaLogError()
            End Try
        Catch ex As SnmpException
            ' Only SNMP failures reach this handler. They are logged with the address and message,
            ' and the method returns.
            _errorLog.Add("---------------------------------------------------------------------")
            _errorLog.Add(Format(DateTime.Now, My.Resources._7_3) & My.Resources._7_26)
            _errorLog.Add(Format(DateTime.Now, My.Resources._7_3) & My.Resources._7_27 & newIPAddress)
            _errorLog.Add(Format(DateTime.Now, My.Resources._7_3) & My.Resources._7_27 & ex.Message)
            _errorLog.Add("---------------------------------------------------------------------")
            GravaLogError()
        End Try

    End Sub

#End Region
End Class

Imports System.Data.SqlClient
Imports System.Net
Imports System.Data.OleDb
Imports System.IO.Ports
Imports System.Management
Imports System.ServiceProcess
Imports TorneRo.Resources.Library
Imports SnmpSharpNet
Imports System.Text
Imports System.Net.Sockets
Imports System.Net.Mail
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates

Partial Public Class GetData

    Private Sub GetInfoPrinterBlack(ByVal IP_Address As String, ByVal Community As String, ByVal version As String, ByVal WEB As Boolean)
        _logger.TraceLog(ResourceStrings.GetString(82319272) + IP_Address, ResourceStrings.GetString(82358185))
        Try
            'Variables
            Dim Cadena As String
            Dim Lenguaje As String = ResourceStrings.GetString(82439336)
            Dim Tipo_Dato As String = ResourceStrings.GetString(82437233)
            Dim p04 As String = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim p02 As String = Format(Date.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()

            Dim Device_Model As String = QueryValueText(IP_Address, Community, version, ResourceStrings.GetString(82386066))
            Dim Device_Type As String = ResourceStrings.GetString(82433432)
            Dim Black_Pages_Printed As String = QueryValueText(IP_Address, Community, version, ResourceStrings.GetString(82439233))
            Dim Total_Pages_Printed As String = QueryValueText(IP_Address, Community, version, ResourceStrings.GetString(82442456))
            Dim Serial_Number As String = QueryValueText(IP_Address, Community, version, ResourceStrings.GetString(82390088))
            Dim Toner_Description As String = HexToString(QueryValueText(IP_Address, Community, version, ResourceStrings.GetString(82314850)).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            '=====================================================================
            'Obtiene los datos de la impresora a través de SNMP
            '=====================================================================
            _logger.TraceLog(ResourceStrings.GetString(82319272) + IP_Address, Device_Model)
            _logger.TraceLog(ResourceStrings.GetString(82319272) + IP_Address, Device_Type)
            _logger.TraceLog(ResourceStrings.GetString(82319272) + IP_Address, Black_Pages_Printed)
            _logger.TraceLog(ResourceStrings.GetString(82319272) + IP_Address, Total_Pages_Printed)
            _logger.TraceLog(ResourceStrings.GetString(82319272) + IP_Address, Serial_Number)
            _logger.TraceLog(ResourceStrings.GetString(82319272) + IP_Address, Toner_Description)

            Dim Status_Printer_Code As String = QueryValueText(IP_Address, Community, version, ResourceStrings.GetString(82442432))

            '=====================================================================
            'Verifica el estatus de la impesora para mandar la Alerta
            '=====================================================================
            Select Case Status_Printer_Code
                Case ResourceStrings.GetString(82437027)
                    Status_Printer_Code = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Status_Printer_Code = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Status_Printer_Code = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Status_Printer_Code = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Status_Printer_Code = ResourceStrings.GetString(82436943)
            End Select

            _logger.TraceLog(ResourceStrings.GetString(82319272) + IP_Address, Status_Printer_Code)


            '=====================================================================
            'Realiza la extraccion de datos a traves de WEB
            '=====================================================================
            Try
                Dim p01 As Integer = 0
                Dim No_Procesada As Integer = 0
                Dim Color As Integer = 0
                Dim Transferencia As Integer = 0
                Dim Fotoconductor As Integer = 0
                Dim Toner_DATA As Integer = 0


                Dim Toner_Negro As Integer = QueryValueInt(IP_Address, Community, version, ResourceStrings.GetString(82439498))


                'WEB
                '----------------------------------------------------

                Dim objClient As New DeviceWebClient(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, IP_Address))

                Cadena = objClient.DownloadString(ResourceStrings.GetString(82381403) + IP_Address + ResourceStrings.GetString(82375531))
                Cadena = Cadena.ToString.Replace(ResourceStrings.GetString(82319643), ResourceStrings.GetString(82319634)).Replace("""", "'")
                _logger.TraceLog(ResourceStrings.GetString(82319272) + IP_Address, Cadena)
                _logger.TraceLog(ResourceStrings.GetString(82319272) + IP_Address, ResourceStrings.GetString(82319628))
                Dim p2 As ArrayList = New ArrayList
                p2.Clear()
                p2.AddRange(Cadena.Split("|"c))
                For Each Data As Object In p2
                    _logger.TraceLog(ResourceStrings.GetString(82319272) & Data, Cadena)


                    If Data.ToString.Contains(ResourceStrings.GetString(82321349)) = True Then
                        Dim result As String() = Data.ToString.Replace(ResourceStrings.GetString(82321349), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                        p01 = p01 + CInt(result(0).Trim())
                    End If

                    If Data.ToString.Contains(ResourceStrings.GetString(82321256)) = True Then
                        Dim result As String() = Data.ToString.Replace(ResourceStrings.GetString(82321256), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                        Color = Color + CInt(result(0).Trim())
                    End If

                    If Data.ToString.Contains(ResourceStrings.GetString(82321180)) = True Then
                        Dim result As String() = Data.ToString.Replace(ResourceStrings.GetString(82321180), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                        Toner_DATA = Toner_DATA + CInt(result(0).Trim())
                    End If

                    If Data.ToString.Contains(ResourceStrings.GetString(82317505)) = True Then
                        Dim result As String() = Data.ToString.Replace(ResourceStrings.GetString(82317505), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                        No_Procesada = No_Procesada + CInt(result(0).Trim())
                    End If

                    If Data.ToString.Contains(ResourceStrings.GetString(82317779)) = True Then
                        Dim result As String() = Data.ToString.Replace(ResourceStrings.GetString(82317779), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                        Fotoconductor = Fotoconductor + CInt(result(0).Trim())
                    End If

                    If Data.ToString.Contains(ResourceStrings.GetString(82320604)) = True Then
                        Dim result As String() = Data.ToString.Replace(ResourceStrings.GetString(82320604), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                        Transferencia = Transferencia + CInt(result(0).Trim())
                    End If

                Next
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + p04 + ResourceStrings.GetString(82438990) + Serial_Number + ResourceStrings.GetString(82436922) + CStr(p01))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + p04 + ResourceStrings.GetString(82438990) + Serial_Number + ResourceStrings.GetString(82437526) + CStr(Color))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + p04 + ResourceStrings.GetString(82438990) + Serial_Number + ResourceStrings.GetString(82437538) + CStr(No_Procesada))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + p04 + ResourceStrings.GetString(82438990) + Serial_Number + ResourceStrings.GetString(82380239) + CStr(Fotoconductor))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + p04 + ResourceStrings.GetString(82438990) + Serial_Number + ResourceStrings.GetString(82437485) + CStr(Transferencia))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + p04 + ResourceStrings.GetString(82438990) + Serial_Number + ResourceStrings.GetString(82381431) + CStr(Toner_Negro))

                '-----------------------------------------------------------------------
                'Revisar los que estan listos
                '-----------------------------------------------------------------------
                StoreTonerPercent(IP_Address, Community, version, p02, p01, 0, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), ResourceStrings.GetString(82372650), _dh.Toner, _dh.Color_Black, Device_Model, ResourceStrings.GetString(82433432), _deviceSerial, Serial_Number)
                StoreTonerPercent(IP_Address, Community, version, p02, p01, 0, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), String.Empty, _dh.Document_Feeder, _dh.Color_Na, Device_Model, ResourceStrings.GetString(82433432), _deviceSerial, Serial_Number)
                StoreTonerPercent(IP_Address, Community, version, p02, p01, 0, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), String.Empty, _dh.Clean_Document_Feeder_Rollers, _dh.Color_Na, Device_Model, ResourceStrings.GetString(82433432), _deviceSerial, Serial_Number)

                WriteXMLData(IP_Address, Community, version, Device_Type, Device_Model, Serial_Number, p04)

                SaveInventoryReport(_deviceName, _deviceSerial, p04, Device_Type, Device_Model, Serial_Number, Toner_Description, Total_Pages_Printed, Status_Printer_Code, String.Empty, String.Empty, IP_Address, Black_Pages_Printed, Lenguaje, Tipo_Dato)

                Eventos = _deviceEvents.GetDeviceAlerts(IP_Address, Community, version, Serial_Number, _deviceName, _deviceSerial, p01)

            Catch ex As Exception

                _logger.TraceLog(ResourceStrings.GetString(82319272) + IP_Address, ResourceStrings.GetString(82371497) + ex.Message)

            End Try

        Catch ex As SnmpSharpNet.SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82319272) + IP_Address, ResourceStrings.GetString(82378750))
            _logger.TraceLog(ResourceStrings.GetString(82319272) + IP_Address, ex.Message)
        End Try

    End Sub

End Class

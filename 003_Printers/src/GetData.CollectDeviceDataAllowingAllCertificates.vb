Imports System.Data.SqlClient
Imports System.Management
Imports SnmpSharpNet
Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports TorneRo.Resources.Library

Partial Public Class GetData

    Private Sub CollectDeviceData3(ByVal str_Ip As String, ByVal str_Community As String, ByVal str_Version As String, ByVal Bannereq As Boolean)

        Try

            '- variabels.
            Dim str_PrinterModel, str_StatusCode_SupplyType As String
            Dim int_Ink_level As Integer
            Dim str_Ink_Color As String
            Dim int_CounterPrintTotal As Integer
            Dim str_Date, str_Ink_Cartridge, str_Spl_Serial_Doc, str_Spl_TypeUsage, str_PrintSerialNumber, str_Manufacturer, str_EnergyStar, str_DateEvent, str_PrinterEnergyConservation As String
            Dim List() As String
            Dim lineNumber As Integer
            Dim str_Reserved1 As String = ResourceStrings.GetString(82443000)
            Dim str_Reserved2 As String = ResourceStrings.GetString(82437233)

            str_Date = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            str_DateEvent = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            '- limpa listas.
            _reportLines.Clear()
            _detailLines.Clear()

            str_PrintSerialNumber = QueryValueText(str_Ip, str_Community, str_Version, ResourceStrings.GetString(82386066))
            str_Manufacturer = ResourceStrings.GetString(82433320)
            Dim str_Location As String = QueryValueText(str_Ip, str_Community, str_Version, ResourceStrings.GetString(82439233))
            Dim str_Memory As String = QueryValueText(str_Ip, str_Community, str_Version, ResourceStrings.GetString(82442456))

            '- EnergyConservation
            str_EnergyStar = String.Empty
            str_PrinterEnergyConservation = QueryValueText(str_Ip, str_Community, str_Version, ResourceStrings.GetString(82442432))
            Select Case str_PrinterEnergyConservation
                Case ResourceStrings.GetString(82437027)
                    str_EnergyStar = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    str_EnergyStar = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    str_EnergyStar = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    str_EnergyStar = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    str_EnergyStar = ResourceStrings.GetString(82436943)
            End Select

            '- Get Name.
            str_PrinterModel = QueryValueText(str_Ip, str_Community, str_Version, ResourceStrings.GetString(82331539))
            Dim str_DeviceName As String = QueryValueText(str_Ip, str_Community, str_Version, ResourceStrings.GetString(82331496))
            Dim str_HexInfo1 As String = HexToString(QueryValueText(str_Ip, str_Community, str_Version, ResourceStrings.GetString(82436163)).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim str_HexInfo2 As String = HexToString(QueryValueText(str_Ip, str_Community, str_Version, ResourceStrings.GetString(82436187)).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            '-- Get counters.
            int_CounterPrintTotal = QueryValueInt(str_Ip, str_Community, str_Version, ResourceStrings.GetString(82439498))
            Dim int_CounterPrintColor As Integer = QueryValueInt(str_Ip, str_Community, str_Version, ResourceStrings.GetString(82331421))
            Dim int_CounterPrintMono As Integer = QueryValueInt(str_Ip, str_Community, str_Version, ResourceStrings.GetString(82335991))

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_Date & ResourceStrings.GetString(82438990) & str_PrinterModel & ResourceStrings.GetString(82436922) & int_CounterPrintTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_Date & ResourceStrings.GetString(82438990) & str_PrinterModel & ResourceStrings.GetString(82443894) & int_CounterPrintColor)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_Date & ResourceStrings.GetString(82438990) & str_PrinterModel & ResourceStrings.GetString(82443870) & int_CounterPrintMono)

            '-- SUPPLY.
            Try
                str_StatusCode_SupplyType = String.Empty
                str_Spl_Serial_Doc = CStr(_dh.Spl_Serial_Doc)
                str_Spl_TypeUsage = String.Empty
                str_Ink_Cartridge = _dh.Ink_Cartridge
                int_Ink_level = 0
                str_Ink_Color = String.Empty

                '- Black
                str_StatusCode_SupplyType = QueryValueText(str_Ip, str_Community, str_Version, ResourceStrings.GetString(82334931))
                int_Ink_level = QueryValueInt(str_Ip, str_Community, str_Version, ResourceStrings.GetString(82334893))
                str_Ink_Color = _dh.Color_Black
                str_Spl_TypeUsage = String.Empty
                '
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_Date & ResourceStrings.GetString(82438990) & str_PrinterModel & ResourceStrings.GetString(82438990) & int_CounterPrintTotal & ResourceStrings.GetString(82438990) & str_StatusCode_SupplyType & ResourceStrings.GetString(82438990) & str_Spl_Serial_Doc & ResourceStrings.GetString(82438990) & str_Spl_TypeUsage & ResourceStrings.GetString(82438990) & str_Ink_Cartridge & ResourceStrings.GetString(82438990) & int_Ink_level & ResourceStrings.GetString(82438990) & str_Ink_Color)

                '-- Add eventos.
                SaveSupplyLevel(_deviceName, _deviceSerial, str_DateEvent, str_PrintSerialNumber, str_Manufacturer, str_PrinterModel, str_Ink_Cartridge, str_Ink_Color, str_StatusCode_SupplyType, int_CounterPrintTotal, str_Spl_Serial_Doc, int_Ink_level)

                '- Cyan
                str_StatusCode_SupplyType = QueryValueText(str_Ip, str_Community, str_Version, ResourceStrings.GetString(82334855))
                int_Ink_level = QueryValueInt(str_Ip, str_Community, str_Version, ResourceStrings.GetString(82334129))
                str_Ink_Color = _dh.Color_Cyan
                str_Spl_TypeUsage = String.Empty
                '
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_Date & ResourceStrings.GetString(82438990) & str_PrinterModel & ResourceStrings.GetString(82438990) & int_CounterPrintTotal & ResourceStrings.GetString(82438990) & str_StatusCode_SupplyType & ResourceStrings.GetString(82438990) & str_Spl_Serial_Doc & ResourceStrings.GetString(82438990) & str_Spl_TypeUsage & ResourceStrings.GetString(82438990) & str_Ink_Cartridge & ResourceStrings.GetString(82438990) & int_Ink_level & ResourceStrings.GetString(82438990) & str_Ink_Color)

                '-- Add eventos.
                SaveSupplyLevel(_deviceName, _deviceSerial, str_DateEvent, str_PrintSerialNumber, str_Manufacturer, str_PrinterModel, str_Ink_Cartridge, str_Ink_Color, str_StatusCode_SupplyType, int_CounterPrintTotal, str_Spl_Serial_Doc, int_Ink_level)

                '- Magenta
                str_StatusCode_SupplyType = QueryValueText(str_Ip, str_Community, str_Version, ResourceStrings.GetString(82334801))
                int_Ink_level = QueryValueInt(str_Ip, str_Community, str_Version, ResourceStrings.GetString(82334763))
                str_Ink_Color = _dh.Color_Magenta
                str_Spl_TypeUsage = String.Empty
                '
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_Date & ResourceStrings.GetString(82438990) & str_PrinterModel & ResourceStrings.GetString(82438990) & int_CounterPrintTotal & ResourceStrings.GetString(82438990) & str_StatusCode_SupplyType & ResourceStrings.GetString(82438990) & str_Spl_Serial_Doc & ResourceStrings.GetString(82438990) & str_Spl_TypeUsage & ResourceStrings.GetString(82438990) & str_Ink_Cartridge & ResourceStrings.GetString(82438990) & int_Ink_level & ResourceStrings.GetString(82438990) & str_Ink_Color)

                '-- Add eventos.
                SaveSupplyLevel(_deviceName, _deviceSerial, str_DateEvent, str_PrintSerialNumber, str_Manufacturer, str_PrinterModel, str_Ink_Cartridge, str_Ink_Color, str_StatusCode_SupplyType, int_CounterPrintTotal, str_Spl_Serial_Doc, int_Ink_level)

                '- Yellow
                str_StatusCode_SupplyType = QueryValueText(str_Ip, str_Community, str_Version, ResourceStrings.GetString(82334725))
                int_Ink_level = QueryValueInt(str_Ip, str_Community, str_Version, ResourceStrings.GetString(82335199))
                str_Ink_Color = _dh.Color_Yellow
                str_Spl_TypeUsage = String.Empty
                '
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_Date & ResourceStrings.GetString(82438990) & str_PrinterModel & ResourceStrings.GetString(82438990) & int_CounterPrintTotal & ResourceStrings.GetString(82438990) & str_StatusCode_SupplyType & ResourceStrings.GetString(82438990) & str_Spl_Serial_Doc & ResourceStrings.GetString(82438990) & str_Spl_TypeUsage & ResourceStrings.GetString(82438990) & str_Ink_Cartridge & ResourceStrings.GetString(82438990) & int_Ink_level & ResourceStrings.GetString(82438990) & str_Ink_Color)

                '-- Add eventos.
                SaveSupplyLevel(_deviceName, _deviceSerial, str_DateEvent, str_PrintSerialNumber, str_Manufacturer, str_PrinterModel, str_Ink_Cartridge, str_Ink_Color, str_StatusCode_SupplyType, int_CounterPrintTotal, str_Spl_Serial_Doc, int_Ink_level)

                '- Waste
                str_Ink_Cartridge = _dh.Waste_Ink
                str_StatusCode_SupplyType = QueryValueText(str_Ip, str_Community, str_Version, ResourceStrings.GetString(82333931))
                int_Ink_level = QueryValueInt(str_Ip, str_Community, str_Version, ResourceStrings.GetString(82336463))
                str_Ink_Color = _dh.Color_Na
                str_Spl_TypeUsage = String.Empty
                '
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_Date & ResourceStrings.GetString(82438990) & str_PrinterModel & ResourceStrings.GetString(82438990) & int_CounterPrintTotal & ResourceStrings.GetString(82438990) & str_StatusCode_SupplyType & ResourceStrings.GetString(82438990) & str_Spl_Serial_Doc & ResourceStrings.GetString(82438990) & str_Spl_TypeUsage & ResourceStrings.GetString(82438990) & str_Ink_Cartridge & ResourceStrings.GetString(82438990) & int_Ink_level & ResourceStrings.GetString(82438990) & str_Ink_Color)

                '-- Add eventos.
                SaveSupplyLevel(_deviceName, _deviceSerial, str_DateEvent, str_PrintSerialNumber, str_Manufacturer, str_PrinterModel, str_Ink_Cartridge, str_Ink_Color, str_StatusCode_SupplyType, int_CounterPrintTotal, str_Spl_Serial_Doc, int_Ink_level)

            Catch ex As Exception
                '-- Adiciona log de erro.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335931))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & str_Ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            Try
                List = Web_Request(ResourceStrings.GetString(82389888) & str_Ip & ResourceStrings.GetString(82335791), ResourceStrings.GetString(82336252)).ToString.Split(vbCrLf)
                lineNumber = 0
                For Each line As String In List
                    lineNumber += 1
                Next
                Dim hr_TotalCopy As Integer
                hr_TotalCopy = CInt(List(43)) + CInt(List(44))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_Date & ResourceStrings.GetString(82438990) & str_PrinterModel & ResourceStrings.GetString(82437485) & hr_TotalCopy)
            Catch ex As Exception
                '-- Adiciona log de erro.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82336118))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & str_Ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            Alertas = GetDeviceAlerts(str_Ip, str_Community, str_Version)
            Eventos = _deviceEvents.GetDeviceAlerts(str_Ip, str_Community, str_Version, str_PrinterModel, _deviceName, _deviceSerial, int_CounterPrintTotal)

            Try
                WriteXMLData(str_Ip, str_Community, str_Version, str_Manufacturer, str_PrintSerialNumber, str_PrinterModel, str_Date)
                SaveInventoryReport(_deviceName, _deviceSerial, str_Date, str_Manufacturer, str_PrintSerialNumber, str_PrinterModel, str_DeviceName, str_Memory, str_EnergyStar, str_HexInfo1, str_HexInfo2, str_Ip, str_Location, str_Reserved1, str_Reserved2)
            Catch ex As Exception
                '-- Adiciona log de erro.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & str_Ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            '-- Adiciona log de erro.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335860))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & str_Ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

    Private Sub CollectDeviceDataAllowingAllCertificates(ByVal str_Ip As String, ByVal str_Community As String, ByVal str_Version As String, ByVal Bannereq As Boolean)

        Try

            '- variabels.
            Dim str_PrinterModel, str_StatusCode_SupplyType As String
            Dim int_Ink_level As Integer
            Dim str_Ink_Color, str_Date As String
            Dim int_CounterPrintTotal As Integer
            Dim str_Ink_Cartridge, str_Spl_Serial_Doc, str_Spl_TypeUsage, str_PrintSerialNumber, str_Manufacturer, str_EnergyStar, str_DateEvent, str_PrinterEnergyConservation As String
            Dim List() As String
            Dim lineNumber, int_CounterOther As Integer
            Dim str_Reserved1 As String = ResourceStrings.GetString(82443000)
            Dim str_Reserved2 As String = ResourceStrings.GetString(82437233)

            str_Date = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            str_DateEvent = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            '- limpa listas.
            _reportLines.Clear()
            _detailLines.Clear()

            str_PrintSerialNumber = QueryValueText(str_Ip, str_Community, str_Version, ResourceStrings.GetString(82386066))
            str_Manufacturer = ResourceStrings.GetString(82433320)
            Dim str_Location As String = QueryValueText(str_Ip, str_Community, str_Version, ResourceStrings.GetString(82439233))
            Dim str_Memory As String = QueryValueText(str_Ip, str_Community, str_Version, ResourceStrings.GetString(82442456))

            '- EnergyConservation
            str_EnergyStar = String.Empty
            str_PrinterEnergyConservation = QueryValueText(str_Ip, str_Community, str_Version, ResourceStrings.GetString(82442432))
            Select Case str_PrinterEnergyConservation
                Case ResourceStrings.GetString(82437027)
                    str_EnergyStar = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    str_EnergyStar = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    str_EnergyStar = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    str_EnergyStar = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    str_EnergyStar = ResourceStrings.GetString(82436943)
            End Select

            '- Get Name.
            str_PrinterModel = QueryValueText(str_Ip, str_Community, str_Version, ResourceStrings.GetString(82331539))
            Dim str_DeviceName As String = QueryValueText(str_Ip, str_Community, str_Version, ResourceStrings.GetString(82331496))
            Dim str_HexInfo1 As String = HexToString(QueryValueText(str_Ip, str_Community, str_Version, ResourceStrings.GetString(82436163)).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim str_HexInfo2 As String = HexToString(QueryValueText(str_Ip, str_Community, str_Version, ResourceStrings.GetString(82436187)).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            '-- Get counters.
            int_CounterPrintTotal = QueryValueInt(str_Ip, str_Community, str_Version, ResourceStrings.GetString(82439498))
            Dim int_CounterPrintColor As Integer = QueryValueInt(str_Ip, str_Community, str_Version, ResourceStrings.GetString(82331421))
            Dim int_CounterPrintMono As Integer = QueryValueInt(str_Ip, str_Community, str_Version, ResourceStrings.GetString(82335991))
            int_CounterOther = QueryValueInt(str_Ip, str_Community, str_Version, ResourceStrings.GetString(82336368))
            Dim int_CounterDifference As Integer = int_CounterPrintTotal - int_CounterOther

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_Date & ResourceStrings.GetString(82438990) & str_PrinterModel & ResourceStrings.GetString(82436922) & int_CounterPrintTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_Date & ResourceStrings.GetString(82438990) & str_PrinterModel & ResourceStrings.GetString(82443894) & int_CounterPrintColor)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_Date & ResourceStrings.GetString(82438990) & str_PrinterModel & ResourceStrings.GetString(82443870) & int_CounterPrintMono)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_Date & ResourceStrings.GetString(82438990) & str_PrinterModel & ResourceStrings.GetString(82390617) & int_CounterOther)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_Date & ResourceStrings.GetString(82438990) & str_PrinterModel & ResourceStrings.GetString(82390642) & int_CounterDifference)

            '-- SUPPLY.
            Try
                str_StatusCode_SupplyType = String.Empty
                str_Spl_Serial_Doc = CStr(_dh.Spl_Serial_Doc)
                str_Spl_TypeUsage = String.Empty
                str_Ink_Cartridge = _dh.Ink_Cartridge
                int_Ink_level = 0
                str_Ink_Color = String.Empty

                '- Black
                str_StatusCode_SupplyType = QueryValueText(str_Ip, str_Community, str_Version, ResourceStrings.GetString(82334931))
                int_Ink_level = QueryValueInt(str_Ip, str_Community, str_Version, ResourceStrings.GetString(82334893))
                str_Ink_Color = _dh.Color_Black
                str_Spl_TypeUsage = String.Empty
                '
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_Date & ResourceStrings.GetString(82438990) & str_PrinterModel & ResourceStrings.GetString(82438990) & int_CounterPrintTotal & ResourceStrings.GetString(82438990) & str_StatusCode_SupplyType & ResourceStrings.GetString(82438990) & str_Spl_Serial_Doc & ResourceStrings.GetString(82438990) & str_Spl_TypeUsage & ResourceStrings.GetString(82438990) & str_Ink_Cartridge & ResourceStrings.GetString(82438990) & int_Ink_level & ResourceStrings.GetString(82438990) & str_Ink_Color)

                '-- Add eventos.
                SaveSupplyLevel(_deviceName, _deviceSerial, str_DateEvent, str_PrintSerialNumber, str_Manufacturer, str_PrinterModel, str_Ink_Cartridge, str_Ink_Color, str_StatusCode_SupplyType, int_CounterPrintTotal, str_Spl_Serial_Doc, int_Ink_level)

                '- Cyan
                str_StatusCode_SupplyType = QueryValueText(str_Ip, str_Community, str_Version, ResourceStrings.GetString(82334855))
                int_Ink_level = QueryValueInt(str_Ip, str_Community, str_Version, ResourceStrings.GetString(82334129))
                str_Ink_Color = _dh.Color_Cyan
                str_Spl_TypeUsage = String.Empty
                '
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_Date & ResourceStrings.GetString(82438990) & str_PrinterModel & ResourceStrings.GetString(82438990) & int_CounterPrintTotal & ResourceStrings.GetString(82438990) & str_StatusCode_SupplyType & ResourceStrings.GetString(82438990) & str_Spl_Serial_Doc & ResourceStrings.GetString(82438990) & str_Spl_TypeUsage & ResourceStrings.GetString(82438990) & str_Ink_Cartridge & ResourceStrings.GetString(82438990) & int_Ink_level & ResourceStrings.GetString(82438990) & str_Ink_Color)

                '-- Add eventos.
                SaveSupplyLevel(_deviceName, _deviceSerial, str_DateEvent, str_PrintSerialNumber, str_Manufacturer, str_PrinterModel, str_Ink_Cartridge, str_Ink_Color, str_StatusCode_SupplyType, int_CounterPrintTotal, str_Spl_Serial_Doc, int_Ink_level)

                '- Magenta
                str_StatusCode_SupplyType = QueryValueText(str_Ip, str_Community, str_Version, ResourceStrings.GetString(82334801))
                int_Ink_level = QueryValueInt(str_Ip, str_Community, str_Version, ResourceStrings.GetString(82334763))
                str_Ink_Color = _dh.Color_Magenta
                str_Spl_TypeUsage = String.Empty
                '
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_Date & ResourceStrings.GetString(82438990) & str_PrinterModel & ResourceStrings.GetString(82438990) & int_CounterPrintTotal & ResourceStrings.GetString(82438990) & str_StatusCode_SupplyType & ResourceStrings.GetString(82438990) & str_Spl_Serial_Doc & ResourceStrings.GetString(82438990) & str_Spl_TypeUsage & ResourceStrings.GetString(82438990) & str_Ink_Cartridge & ResourceStrings.GetString(82438990) & int_Ink_level & ResourceStrings.GetString(82438990) & str_Ink_Color)

                '-- Add eventos.
                SaveSupplyLevel(_deviceName, _deviceSerial, str_DateEvent, str_PrintSerialNumber, str_Manufacturer, str_PrinterModel, str_Ink_Cartridge, str_Ink_Color, str_StatusCode_SupplyType, int_CounterPrintTotal, str_Spl_Serial_Doc, int_Ink_level)

                '- Yellow
                str_StatusCode_SupplyType = QueryValueText(str_Ip, str_Community, str_Version, ResourceStrings.GetString(82334725))
                int_Ink_level = QueryValueInt(str_Ip, str_Community, str_Version, ResourceStrings.GetString(82335199))
                str_Ink_Color = _dh.Color_Yellow
                str_Spl_TypeUsage = String.Empty
                '
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_Date & ResourceStrings.GetString(82438990) & str_PrinterModel & ResourceStrings.GetString(82438990) & int_CounterPrintTotal & ResourceStrings.GetString(82438990) & str_StatusCode_SupplyType & ResourceStrings.GetString(82438990) & str_Spl_Serial_Doc & ResourceStrings.GetString(82438990) & str_Spl_TypeUsage & ResourceStrings.GetString(82438990) & str_Ink_Cartridge & ResourceStrings.GetString(82438990) & int_Ink_level & ResourceStrings.GetString(82438990) & str_Ink_Color)

                '-- Add eventos.
                SaveSupplyLevel(_deviceName, _deviceSerial, str_DateEvent, str_PrintSerialNumber, str_Manufacturer, str_PrinterModel, str_Ink_Cartridge, str_Ink_Color, str_StatusCode_SupplyType, int_CounterPrintTotal, str_Spl_Serial_Doc, int_Ink_level)

                '- Waste
                str_Ink_Cartridge = _dh.Waste_Ink
                str_StatusCode_SupplyType = QueryValueText(str_Ip, str_Community, str_Version, ResourceStrings.GetString(82333931))
                int_Ink_level = QueryValueInt(str_Ip, str_Community, str_Version, ResourceStrings.GetString(82336463))
                str_Ink_Color = _dh.Color_Na
                str_Spl_TypeUsage = String.Empty
                '
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_Date & ResourceStrings.GetString(82438990) & str_PrinterModel & ResourceStrings.GetString(82438990) & int_CounterPrintTotal & ResourceStrings.GetString(82438990) & str_StatusCode_SupplyType & ResourceStrings.GetString(82438990) & str_Spl_Serial_Doc & ResourceStrings.GetString(82438990) & str_Spl_TypeUsage & ResourceStrings.GetString(82438990) & str_Ink_Cartridge & ResourceStrings.GetString(82438990) & int_Ink_level & ResourceStrings.GetString(82438990) & str_Ink_Color)

                '-- Add eventos.
                SaveSupplyLevel(_deviceName, _deviceSerial, str_DateEvent, str_PrintSerialNumber, str_Manufacturer, str_PrinterModel, str_Ink_Cartridge, str_Ink_Color, str_StatusCode_SupplyType, int_CounterPrintTotal, str_Spl_Serial_Doc, int_Ink_level)

            Catch ex As Exception
                '-- Adiciona log de erro.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335931))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & str_Ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            Try
                List = Web_Request(ResourceStrings.GetString(82381403) & str_Ip & ResourceStrings.GetString(82335791), ResourceStrings.GetString(82336252)).ToString.Split(vbCrLf)
                lineNumber = 0
                For Each line As String In List
                    _logger.TraceLog(ResourceStrings.GetString(82427918), lineNumber & ResourceStrings.GetString(82413964) & line)
                    lineNumber += 1
                Next
                Dim hr_TotalCopy As Integer
                hr_TotalCopy = CInt(List(43)) + CInt(List(44))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_Date & ResourceStrings.GetString(82438990) & str_PrinterModel & ResourceStrings.GetString(82437485) & hr_TotalCopy)
            Catch ex As Exception
                '-- Adiciona log de erro.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82336118))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & str_Ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            Alertas = GetDeviceAlerts(str_Ip, str_Community, str_Version)
            Eventos = _deviceEvents.GetDeviceAlerts(str_Ip, str_Community, str_Version, str_PrinterModel, _deviceName, _deviceSerial, int_CounterPrintTotal)

            Try
                WriteXMLData(str_Ip, str_Community, str_Version, str_Manufacturer, str_PrintSerialNumber, str_PrinterModel, str_Date)
                SaveInventoryReport(_deviceName, _deviceSerial, str_Date, str_Manufacturer, str_PrintSerialNumber, str_PrinterModel, str_DeviceName, str_Memory, str_EnergyStar, str_HexInfo1, str_HexInfo2, str_Ip, str_Location, str_Reserved1, str_Reserved2)
            Catch ex As Exception
                '-- Adiciona log de erro.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & str_Ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            '-- Adiciona log de erro.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335860))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & str_Ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

End Class

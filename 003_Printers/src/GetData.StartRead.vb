Imports SnmpSharpNet

''' <summary>
''' The start of GetData (StartRead) and the members the per-model readers call:
''' the supply and XML writers, the alert text and code, the named constants and the qualifier
''' classes. The 15-value device rows go to SaveInventoryReport.
''' </summary>
Partial Public Class GetData

#Region " Start "

    ''' <summary>
    ''' Reads one printer. The account texts are kept as the first two values of every row the
    ''' writers store. The version word is VER.n, or one of the three SNMP version words of the
    ''' readers; any other word reads with version 1. The dispatchers are tried in turn until one
    ''' of them identifies the printer; PJA_Modelo and PJA_Serial stay "PJA" when none does. The
    ''' flag is not used. Every failure goes to LogError\log_error.txt, none to the caller.
    ''' </summary>
    Public Sub StartRead(ByVal Endereco As String, ByVal Comunidade As String, ByVal Versao As String, ByVal Flag As Boolean, ByVal Usuario As String, ByVal Senha As String)
        PJA_Modelo = "PJA"
        PJA_Serial = "PJA"
        ArquivoInventario = String.Empty
        Alertas = String.Empty
        Eventos = New DataTable
        CounterList.Clear()
        SupplyList.Clear()
        _deviceName = Usuario
        _deviceSerial = Senha

        Dim versaoSnmp As Integer = 1
        Select Case Versao.ToUpper.Trim
            Case ResourceStrings.GetString(82414568), "VER.2"
                versaoSnmp = 2
            Case ResourceStrings.GetString(82414564), "VER.3"
                versaoSnmp = 3
        End Select

        Try
            DispatchRequest(Endereco, Comunidade, ResourceStrings.GetString(Choose(versaoSnmp, 82414588, 82414568, 82414564)), "STATUS")
            If PJA_Modelo = "PJA" Then DispatchRequest(Endereco, Comunidade, Choose(versaoSnmp, "V1", "V2", "V3"), "TRAY_NAME")
            If PJA_Modelo = "PJA" Then DispatchRequest(Endereco, Comunidade, Choose(versaoSnmp, "V1", "V2C", "V3"), "TRAY_LEVEL")
        Catch ex As Exception
            _errorLog.Add("StartRead")
            _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & " " & Endereco)
            _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & " " & ex.Message)
            _errorLog.Add("StartRead")
            GravaLogError()
        End Try
    End Sub

#End Region

#Region " Writers "

    ''' <summary>
    ''' Stores one supply reading: the twelve values, comma-joined and encrypted with Cypher, as one
    ''' line of UOSupplies\Regional_UOCode_timestamp.txt (minute resolution, like the UOUpdates and
    ''' UOCounter files of SaveInventoryReport).
    ''' </summary>
    Private Sub SaveSupplyLevel(ByVal Regional As String, ByVal UOCode As String, ByVal ReadDate As String, ByVal Id1 As String, ByVal Id2 As String, ByVal Id3 As String, ByVal SupplyType As String, ByVal SupplyColor As String, ByVal Description As String, ByVal Counter As String, ByVal PartNumber As String, ByVal Level As String)
        WriteSupplyLine(Regional, UOCode, String.Join(",", New String() {Regional, UOCode, ReadDate, Id1, Id2, Id3, SupplyType, SupplyColor, Description, Counter, PartNumber, Level}))
    End Sub

    ''' <summary>
    ''' The same line with the page count that some readers pass as the tenth value.
    ''' </summary>
    Private Sub SaveSupplyLevel(ByVal Regional As String, ByVal UOCode As String, ByVal ReadDate As String, ByVal Id1 As String, ByVal Id2 As String, ByVal Id3 As String, ByVal SupplyType As String, ByVal SupplyColor As String, ByVal Description As String, ByVal PageCount As String, ByVal Counter As String, ByVal PartNumber As String, ByVal Level As String)
        WriteSupplyLine(Regional, UOCode, String.Join(",", New String() {Regional, UOCode, ReadDate, Id1, Id2, Id3, SupplyType, SupplyColor, Description, PageCount, Counter, PartNumber, Level}))
    End Sub

    Private Sub WriteSupplyLine(ByVal Regional As String, ByVal UOCode As String, ByVal Linha As String)
        Try
            If Not System.IO.Directory.Exists(My.Application.Info.DirectoryPath & "\UOSupplies") Then
                System.IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\UOSupplies")
            End If
            Dim UOSupplyFile As String = My.Application.Info.DirectoryPath & "\UOSupplies\" & Regional & "_" & UOCode & "_" & Format(Date.Now, "yyyyMMddHHmm") & ".txt"
            System.IO.File.AppendAllText(UOSupplyFile, Cypher(Linha) & vbCrLf)
        Catch ex As Exception
            _errorLog.Add("SaveSupplyLevel")
            _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & ",")
            _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & " " & ex.Message)
            _errorLog.Add("SaveSupplyLevel")
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Writes the device XML of one address (the layout of WriteXmlDataCanonWeb).
    ''' </summary>
    Private Sub WriteXMLData(ByVal Endereco As String, ByVal Comunidade As String, ByVal Versao As String, ByVal Fabricante As String, ByVal Modelo As String, ByVal Serial As String, ByVal Leitura As String)
        WriteXmlDataCanonWeb(Serial, Fabricante, Modelo, Leitura, Endereco)
    End Sub

#End Region

#Region " Alerts "

    ''' <summary>
    ''' The printer's alert rows read by DeviceAlerts, one per line; empty when none are read.
    ''' </summary>
    Public Function GetDeviceAlerts(ByVal Endereco As String, ByVal Comunidade As String, ByVal Versao As String) As String
        Events_DT.Clear()
        DeviceAlerts(Endereco, Comunidade, Versao)
        Dim linhas As New System.Text.StringBuilder
        For Each linha As Object In Events_DT
            linhas.AppendLine(CStr(linha))
        Next
        Return linhas.ToString
    End Function

    ''' <summary>
    ''' The printer status code (hrPrinterStatus: 3 idle, 4 printing, others call for attention);
    ''' 0 when nothing is read.
    ''' </summary>
    Public Function GetDeviceAlertsCode(ByVal Endereco As String, ByVal Comunidade As String, ByVal Versao As String) As Integer
        Return QueryValueInt(Endereco, Comunidade, Versao, "1.3.6.1.2.1.25.3.5.1.1.1")
    End Function

    ''' <summary>
    ''' Keeps letters and digits of a serial number.
    ''' </summary>
    Private Shared Function IsCharInSetC(ByVal c As Char) As Boolean
        Return Char.IsLetterOrDigit(c)
    End Function

#End Region

#Region " Constants "

    Private Const comma As String = ","
    Private Const sep As String = ","
    Private Const cdChar_Pipe As String = "|"
    Private Const constDelimitadorPontoEVirgula As String = ";"
    Private Const cdSpace As String = " "
    Private Const tabx As String = vbTab

    Private Const gc_FormatoData As String = "dd/MM/yyyy HH:mm:ss"
    Private Const gc_FormatoHora As String = "HH:mm:ss"
    Private Const cdDateFormat As String = "dd/MM/yyyy HH:mm:ss"
    Private Const cdDateShortFormat As String = "dd/MM/yyyy"

    Private ReadOnly gc_SNMP_V1 As String = ResourceStrings.GetString(82414588)
    Private ReadOnly gc_SNMP_V2 As String = ResourceStrings.GetString(82414568)
    Private ReadOnly gc_SNMP_V3 As String = ResourceStrings.GetString(82414564)
    Private ReadOnly constV1 As String = ResourceStrings.GetString(82414588)
    Private ReadOnly constV2 As String = ResourceStrings.GetString(82414568)
    Private ReadOnly constV3 As String = ResourceStrings.GetString(82414564)
    Private ReadOnly cdSnmpV1 As String = ResourceStrings.GetString(82414588)
    Private ReadOnly cdSnmpV2 As String = ResourceStrings.GetString(82414568)
    Private ReadOnly cdSnmpV3 As String = ResourceStrings.GetString(82414564)

    Private Const cdOid_sysDescr_0 As String = "1.3.6.1.2.1.1.1.0"
    Private Const cdOid_sysUpTime_0 As String = "1.3.6.1.2.1.1.3.0"
    Private Const cdOid_sysContact_0 As String = "1.3.6.1.2.1.1.4.0"
    Private Const cdOid_sysName_0 As String = "1.3.6.1.2.1.1.5.0"
    Private Const cdOid_sysLocation_0 As String = "1.3.6.1.2.1.1.6.0"
    Private Const cdOid_sysServices_0 As String = "1.3.6.1.2.1.1.7.0"
    Private Const cdOid_hrDeviceDescr_1 As String = "1.3.6.1.2.1.25.3.2.1.3.1"
    Private Const cdOid_hrDeviceDescr_2 As String = "1.3.6.1.2.1.25.3.2.1.3.2"
    Private Const cdOid_hrDeviceDescr_3 As String = "1.3.6.1.2.1.25.3.2.1.3.3"
    Private Const cdOid_prtGeneralPrinterName_1 As String = "1.3.6.1.2.1.43.5.1.1.16.1"
    Private Const cdOid_prtGeneralSerialNumber_1 As String = "1.3.6.1.2.1.43.5.1.1.17.1"

    Private Const barra_log As String = "barra_log"
    Private Const ex_ As String = "ex_"
    Private Const ColectingDataFromAllPrinters As String = "ColectingDataFromAllPrinters"
    Private Const NoComm As String = "NoComm"
    Private Const PROFILENotrecognizednotworking As String = "PROFILENotrecognizednotworking"
    Private Const unreachabeprofiles As String = "unreachabeprofiles"
    Private Const cstCurrMethod As String = "cstCurrMethod"
    Private Const str_MsgLine As String = "str_MsgLine"
    Private Const gc_Percent As String = "gc_Percent"
    Private Const constIP As String = "constIP"
    Private Const HpXMLPath As String = "HpXMLPath"
    Private Const constHTTP As String = "constHTTP"
    Private Const constIPErro As String = "constIPErro"
    Private Const constPathXML As String = "constPathXML"
    Private Const constBarraXML As String = "constBarraXML"
    Private Const constCharXMLHTML As String = "constCharXMLHTML"
    Private Const constErroComunicacao As String = "constErroComunicacao"
    Private Const constHP As String = "constHP"
    Private Const constHPCA As String = "constHPCA"
    Private Const constHTMLXML As String = "constHTMLXML"
    Private Const constTipoArquivoXML As String = "constTipoArquivoXML"
    Private Const constXMLAspas As String = "constXMLAspas"
    Private Const InkLevelBlack As String = "InkLevelBlack"
    Private Const InkLevelCyan As String = "InkLevelCyan"
    Private Const MensagemVAZIO As String = "MensagemVAZIO"
    Private Const cdStr_lineFifteen As String = "cdStr_lineFifteen"
    Private Const cdStr_lineSix As String = "cdStr_lineSix"
    Private Const cdStr_DefaultTray As String = "cdStr_DefaultTray"
    Private Const cdStr_ObjectName As String = "cdStr_ObjectName"
    Private Const cdStr_Offset As String = "cdStr_Offset"
    Private Const cdStr_OId As String = "cdStr_OId"
    Private Const cdStr_StatusCondition As String = "cdStr_StatusCondition"
    Private Const cdv_Absent As String = "cdv_Absent"
    Private Const cdv_Critical As String = "cdv_Critical"
    Private Const cdv_FamilyHewlett As String = "cdv_FamilyHewlett"
    Private Const cdv_Ignorable As String = "cdv_Ignorable"
    Private Const cdv_Warning As String = "cdv_Warning"
    Private Const Msg396 As String = "Msg396"
    Private Const Msg418 As String = "Msg418"
    Private Const Msg1214 As String = "Msg1214"
    Private Const cdOid_prtInputNextIndex As String = "cdOid_prtInputNextIndex"
    Private Const cdOid_prtInputDescription As String = "cdOid_prtInputDescription"
    Private Const cdOid_prtInputDescriptionJ As String = "cdOid_prtInputDescriptionJ"
    Private Const cdOid_prtInputCapacityUnit As String = "cdOid_prtInputCapacityUnit"
    Private Const cdOid_prtInputCapacityUnitJ As String = "cdOid_prtInputCapacityUnitJ"
    Private Const cdOid_prtInputMaxCapacity As String = "cdOid_prtInputMaxCapacity"
    Private Const cdOid_prtInputMaxCapacityJ As String = "cdOid_prtInputMaxCapacityJ"
    Private Const cdOid_prtMarkerSuppliesDescription As String = "cdOid_prtMarkerSuppliesDescription"
    Private Const cdOid_prtMarkerSuppliesDescriptionJ As String = "cdOid_prtMarkerSuppliesDescriptionJ"
    Private Const cdOid_prtMarkerSuppliesMarkerDescriptionJ As String = "cdOid_prtMarkerSuppliesMarkerDescriptionJ"
    Private Const cdOid_prtMarkerSuppliesMarkerDescriptionM As String = "cdOid_prtMarkerSuppliesMarkerDescriptionM"
    Private Const cdOid_prtAlertDescription_1_1_1 As String = "cdOid_prtAlertDescription_1_1_1"
    Private Const cdOid_prtAlertDescription_1_1_2 As String = "cdOid_prtAlertDescription_1_1_2"
    Private Const cdOid_alert_description_1_1 As String = "cdOid_alert_description_1_1"
    Private Const cdOid_alert_description_1_2 As String = "cdOid_alert_description_1_2"
    Private Const SITE_MGMT As String = "SITE_MGMT"

    Private Class fmt
        Public Const DateHourSsFilecacheVbnet As String = "dd/MM/yyyy HH:mm:ss"
    End Class

    Private Class DeviceOids
        Public Const Pages_Total_Commands_Color As String = "Pages_Total_Commands_Color"
        Public Const Pages_Total_Printed As String = "Pages_Total_Printed"
        Public Const Pages_Total_Printed_BW As String = "Pages_Total_Printed_BW"
        Public Const Pages_Total_Printed_BW_Copies As String = "Pages_Total_Printed_BW_Copies"
        Public Const Pages_Total_Printed_Color As String = "Pages_Total_Printed_Color"
        Public Const Pages_Total_Printed_Color_Copies As String = "Pages_Total_Printed_Color_Copies"
        Public Const Pages_Total_Printed_Copies As String = "Pages_Total_Printed_Copies"
        Public Const Pages_Total_Printed_Copies_Color As String = "Pages_Total_Printed_Copies_Color"
        Public Const Pages_Total_Printed_Others As String = "Pages_Total_Printed_Others"
    End Class

    Private Class SystemOids
        Public Const Method As String = "Method"
        Public Const SN As String = "SN"
        Public Const Warranty As String = "Warranty"
    End Class

    Private Class DeviceIdType
        Public Const Host As String = "Host"
        Public Const SN As String = "SN"
    End Class

    Private Class OIDs
        Public Const BLR_Printer_Serial As String = "BLR_Printer_Serial"
    End Class

#End Region

End Class

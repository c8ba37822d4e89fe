' Reads a device's identifiers, page counters and toner level through QueryValueText and
' QueryValueInt, and records the reading only when the first identifier starts with "B1".
' WJA_Padrao drives the flow. It clears the shared _reportLines and _detailLines lists and adds
' three report lines. It then calls SaveInventoryReport, writes an XML file through
' WriteXmlDataUSB and calls StoreTonerPercent once for each of four colors. WriteXmlDataCanonWeb
' writes the same XML layout but names the file by an address instead of a serial.
Imports System.IO
Imports System.IO.Ports
Imports System.Management
Imports System.Timers
Imports System.Data.SqlClient
Imports System.Net.NetworkInformation
Imports System.Text
Imports TorneRo.Resources.Library
Imports SnmpSharpNet
Imports System.Reflection.Assembly
Imports System.ServiceProcess
Imports System.Xml
Imports System.Security.Cryptography
Imports Microsoft.Win32



Partial Public Class GetData

#Region "Campos"

#End Region

#Region "WJA Padrão"


    ''' <summary>
    ''' Parceiro and Cliente are only passed through to SaveInventoryReport and, for Cliente, to
    ''' StoreTonerPercent. Any exception from the queries or the later writes goes to the single
    ''' catch below, and nothing done before the failure is undone here.
    ''' </summary>
    Sub WJA_Padrao(ByVal Parceiro As String, ByVal Cliente As String)

        ' Both lists are cleared on entry so the lines added below belong to this reading only;
        ' they are cleared even when the serial check later exits early.
        _reportLines.Clear()
        _detailLines.Clear()

        Try

            ' One timestamp feeds both strings so date and time come from the same instant: Data
            ' is eight digits of year, month and day, and Hora is 24-hour time with seconds.
            Dim readNow As DateTime = System.DateTime.Now
            Dim Data As String = Format(readNow, "yyyyMMdd")
            Dim Hora As String = Format(readNow, "HH:mm:ss")

            Dim TonerLevel As Integer
            Dim CWApage_Total As Integer
            Dim MWApage_Total As Integer

            _logger.TraceLog("Entrada Hora_Leitura...", "Padrao")

            ' The replacements run in order, so "hexvalue:" is removed before "value:"; in the
            ' reverse order "hexvalue:" would leave "hex" behind. For example "hexvalue: 4142;"
            ' becomes "4142" before HexToString sees it.
            Dim Code_B As String = HexToString((QueryValueText(ResourceStrings.GetString(82554207), ResourceStrings.GetString(82412303), ResourceStrings.GetString(82414588), ResourceStrings.GetString(82328254)).ToString).Replace(" ", String.Empty).Replace("filter", String.Empty).Replace("hexvalue:", String.Empty).Replace("value:", String.Empty).Replace(";", String.Empty))

            _logger.TraceLog("Entrada Hora_Leitura...", "Serial Number: " & Code_B)

            ' Same cleanup as Code_B but with a different last query string; Code_A keys the
            ' report lines below and ends the XML file name.
            Dim Code_A As String = HexToString((QueryValueText(ResourceStrings.GetString(82554207), ResourceStrings.GetString(82412303), ResourceStrings.GetString(82414588), ResourceStrings.GetString(82368311)).ToString).Replace(" ", String.Empty).Replace("filter", String.Empty).Replace("hexvalue:", String.Empty).Replace("value:", String.Empty).Replace(";", String.Empty))

            _logger.TraceLog("Entrada Hora_Leitura...", "Serial Number: " & Code_A)

            CWApage_Total = QueryValueInt(ResourceStrings.GetString(82554207), ResourceStrings.GetString(82412303), ResourceStrings.GetString(82414588), ResourceStrings.GetString(82370678))
            ' A zero from the first counter query is treated as missing and a second query string
            ' is tried; if that also returns zero the total stays zero.
            If CWApage_Total.Equals(0) Then
                CWApage_Total = QueryValueInt(ResourceStrings.GetString(82554207), ResourceStrings.GetString(82412303), ResourceStrings.GetString(82414588), ResourceStrings.GetString(82439498))
            End If

            _logger.TraceLog("Entrada Hora_Leitura...", "CWApage_Total (String): " & CWApage_Total)

            MWApage_Total = QueryValueInt(ResourceStrings.GetString(82554207), ResourceStrings.GetString(82412303), ResourceStrings.GetString(82414588), ResourceStrings.GetString(82372784))
            _logger.TraceLog("Entrada Hora_Leitura...", "MWApage_Total (String): " & MWApage_Total)

            TonerLevel = QueryValueInt(ResourceStrings.GetString(82554207), ResourceStrings.GetString(82412303), ResourceStrings.GetString(82414588), ResourceStrings.GetString(82372839))
            _logger.TraceLog("Entrada Hora_Leitura...", "TonerLevel (String): " & TonerLevel)

            ' Only identifiers beginning with B1, in any letter case, go on; otherwise the method
            ' returns after the queries with nothing reported, saved or written.
            If Code_B.ToUpper.StartsWith("B1").Equals(False) Then
                Exit Sub
            End If

            Dim Registro_Atual As String() = Code_B.Split(" "c)

            ' Each line holds device name, device serial and date separated by semicolons, then
            ' Code_A joined to one value by a resource string, giving one line each for
            ' CWApage_Total, TonerLevel and MWApage_Total.
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & Data & ";" & Code_A & ResourceStrings.GetString(82436922) & CWApage_Total)
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & Data & ";" & Code_A & ResourceStrings.GetString(82443894) & TonerLevel)
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & Data & ";" & Code_A & ResourceStrings.GetString(82443870) & MWApage_Total)

            ' This runs before the XML and toner steps, so an exception here skips all of them.
            SaveInventoryReport(Parceiro, Cliente, Data, "B1", Code_B, Code_A, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, My.Computer.Name & ResourceStrings.GetString(82553817), String.Empty, ResourceStrings.GetString(82439336), ResourceStrings.GetString(82439333))
            WriteXmlDataUSB(Code_A, "B1", Code_B, Data)
            _logger.TraceLog("Entrada Hora_Leitura...", "Análise Completa...")

            ' There is one call per color, for Black, Cyan, Magenta and Yellow. Each call has its
            ' own four resource strings and shares the page totals, Hora and the identifiers.
            StoreTonerPercent(ResourceStrings.GetString(82554207), ResourceStrings.GetString(82412303), ResourceStrings.GetString(82414588), Hora, CWApage_Total, MWApage_Total, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), ResourceStrings.GetString(82372650), _dh.Toner, _dh.Color_Black, Code_B, "B1", Cliente, Code_A)
            StoreTonerPercent(ResourceStrings.GetString(82554207), ResourceStrings.GetString(82412303), ResourceStrings.GetString(82414588), Hora, CWApage_Total, MWApage_Total, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), ResourceStrings.GetString(82372912), _dh.Toner, _dh.Color_Cyan, Code_B, "B1", Cliente, Code_A)
            StoreTonerPercent(ResourceStrings.GetString(82554207), ResourceStrings.GetString(82412303), ResourceStrings.GetString(82414588), Hora, CWApage_Total, MWApage_Total, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), ResourceStrings.GetString(82373335), _dh.Toner, _dh.Color_Magenta, Code_B, "B1", Cliente, Code_A)
            StoreTonerPercent(ResourceStrings.GetString(82554207), ResourceStrings.GetString(82412303), ResourceStrings.GetString(82414588), Hora, CWApage_Total, MWApage_Total, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), ResourceStrings.GetString(82373226), _dh.Toner, _dh.Color_Yellow, Code_B, "B1", Cliente, Code_A)

        Catch ex As Exception

            ' The error entry is framed by the same resource string before and after the
            ' date-stamped message lines.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(System.DateTime.Now, "yyyyMMdd") & " - Iniciando Log do EquipamentoID")
            _errorLog.Add(Format(System.DateTime.Now, "yyyyMMdd") & " @ Error: " & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()

        End Try

    End Sub

    Sub WriteXmlDataUSB(ByVal Serial_USB As String, ByVal Fabricante As String, ByVal Modelo As String, ByVal Leitura As String)

        ' The folder check and creation sit outside the Try, so an exception here is not logged by
        ' this method and reaches the caller; from WJA_Padrao it lands in that method's catch.
        Dim rFolder As Boolean = Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82552153)).Equals(False)

        If rFolder = True Then Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82552153))

        Try

            ' The file name is a resource prefix plus Serial_USB, so a later reading for the same
            ' serial replaces the earlier file. A Nothing encoding makes the writer use UTF-8.
            Dim xmlTextWriter As New XmlTextWriter(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82552137) & Serial_USB, Nothing)

            xmlTextWriter.WriteStartDocument()
            ' Set before the first element is written so that the elements that follow are
            ' indented.
            xmlTextWriter.Formatting = Formatting.Indented
            xmlTextWriter.WriteStartElement("xml")

            ' The ip, hostname and macaddress elements are fixed text or empty here; only
            ' fabricante, modelo, chaveserie and leitura vary between calls.
            xmlTextWriter.WriteElementString("ip", "USB Device")
            xmlTextWriter.WriteElementString("hostname", String.Empty)
            xmlTextWriter.WriteElementString("macaddress", String.Empty)

            xmlTextWriter.WriteElementString("fabricante", Fabricante)
            xmlTextWriter.WriteElementString("modelo", Modelo)


            xmlTextWriter.WriteElementString("chaveserie", Serial_USB)

            xmlTextWriter.WriteElementString("leitura", Leitura)

            ' Closing the root element and then the writer ends the document and flushes it to the
            ' file.
            xmlTextWriter.WriteEndElement()

            xmlTextWriter.Close()

        Catch ex As Exception

            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(System.DateTime.Now, "yyyyMMdd") & " - Iniciando Log WriteXmlDataUSB")
            _errorLog.Add(Format(System.DateTime.Now, "yyyyMMdd") & " @ Error: " & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()

        End Try

    End Sub

    ''' <summary>
    ''' Same layout as WriteXmlDataUSB, but Endereco supplies both the ip element and the file name,
    ''' so each address keeps one file that is replaced on each write.
    ''' </summary>
    Sub WriteXmlDataCanonWeb(ByVal Serial As String, ByVal Fabricante As String, ByVal Modelo As String, ByVal Leitura As String, ByVal Endereco As String)

        Dim rFolder As Boolean = Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82552946)).Equals(False)

        If rFolder = True Then Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82552946))

        Try

            Dim xmlTextWriter As New XmlTextWriter(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82552567) & Endereco, Nothing)

            xmlTextWriter.WriteStartDocument()
            xmlTextWriter.Formatting = Formatting.Indented
            xmlTextWriter.WriteStartElement("xml")

            xmlTextWriter.WriteElementString("ip", Endereco)
            xmlTextWriter.WriteElementString("hostname", String.Empty)
            xmlTextWriter.WriteElementString("macaddress", String.Empty)

            xmlTextWriter.WriteElementString("fabricante", Fabricante)
            xmlTextWriter.WriteElementString("modelo", Modelo)
            xmlTextWriter.WriteElementString("chaveserie", Serial)
            xmlTextWriter.WriteElementString("leitura", Leitura)

            xmlTextWriter.WriteEndElement()

            xmlTextWriter.Close()



        Catch ex As Exception

            ' Unlike WriteXmlDataUSB, a failure here only goes to _logger with the address, model
            ' and serial; nothing is added to _errorLog and GravaLogError is not called.
            _logger.TraceLog("Canon WEB...", "Iniciando Log WriteXmlDataCanonWeb")
            _logger.TraceLog("Canon WEB...", "Falha ao criar XML (" & Endereco & ResourceStrings.GetString(82552482) & Modelo & " # " & Serial)
            _logger.TraceLog("Canon WEB...", ex.Message)

        End Try

    End Sub

#End Region


End Class ' GetData

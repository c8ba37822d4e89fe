' Polls one printer in a single pass: it sends an SNMP GET for eleven values and reads the reply
' back by position through late-bound calls, then fetches a text page from the device over HTTP to
' get print counters. Each value becomes a line in the shared _reportLines list, prefixed by the
' class fields _deviceName and _deviceSerial, the collection timestamp and the model. The results
' then go, in this order, to HP_Toner_LaserJet_XML, the two alert lookups, WriteXMLData and
' SaveInventoryReport. Failures add a block to _errorLog and then call GravaLogError; the HTTP
' step and the final save step each have their own catch, so a failure there does not stop the
' rest of the poll.
Imports TorneRo.Resources.Library
Imports System.Net
Imports System.Text
Imports System.Xml
Imports SnmpSharpNet

Partial Public Class GetData

#Region "    Variáveis e Objetos Globais"

    ' **************************************************************************************************
    ' Alertas 
    ' **************************************************************************************************
    ' **************************************************************************************************
    ' Occorencias de eventos 
    ' **************************************************************************************************
#End Region

    ''' <summary>
    ''' _Address is used both as the SNMP agent address and inside the HTTP URL, and _Community and
    ''' _Snmpversion are also passed on to the alert lookups. The outer handler catches only
    ''' SnmpException, so any other exception raised outside the two inner Try blocks leaves the
    ''' method and reaches the caller. That includes a CInt conversion of a non-numeric reply value,
    ''' or an exception from HP_Toner_LaserJet_XML or either GetDeviceAlerts call.
    ''' </summary>
    Private Sub PollDevice116(ByVal _Address As String, ByVal _Community As String, ByVal _Snmpversion As String, ByVal _ExceptInk As Boolean)
        Dim _pdu As Pdu
        Dim _response As Object
        ' OctetString
        Dim _octets As OctetString
        ' Parâmetro de validação da comunidade
        Dim _aparam As AgentParameters
        Try
            ' Define comunidade SNMP de acesso ao equipamento
            _octets = New OctetString(_Community)
            ' The version on these parameters is set only by the Select below; if no case matches,
            ' it keeps whatever value the constructor gave it.
            _aparam = New AgentParameters(_octets)
            ' Variável de retorno da informação do equipamento
            Dim _AssetID As String = ResourceStrings.GetString(82443000)
            ' The asset and serial IDs are fixed resource values passed straight to SaveInventoryReport.
            Dim _SerialID As String = ResourceStrings.GetString(82437233)
            ' Data-Hora da coleta da informação da leitura
            Dim VarDataHora As String = Format(Date.Now, ResourceStrings.GetString(82439080))
            ' The time is formatted twice with two different formats. VarDataColeta goes only to
            ' HP_Toner_LaserJet_XML, while VarDataHora is used in every report line, in
            ' WriteXMLData and in SaveInventoryReport.
            Dim VarDataColeta As String = Format(Date.Now, ResourceStrings.GetString(82413824))
            ' These lists are class-level state, so they are emptied here so that lines from an
            ' earlier poll are not carried into this device's report.
            _reportLines.Clear()
            _detailLines.Clear()
            ' The version text is upper-cased and trimmed before it is compared with the three
            ' resource values. The packet stored in _response in each case is replaced by the
            ' result of Request further down.
            Select Case _Snmpversion.ToUpper.Trim()
                Case ResourceStrings.GetString(82414588)
                    ' Configura o canal de comunicação SNMP com o equipamento
                    _aparam.Version = SnmpVersion.Ver1
                    _response = New SnmpV1Packet()
                    Exit Select
                Case ResourceStrings.GetString(82414568)
                    ' Configura o canal de comunicação SNMP com o equipamento
                    _aparam.Version = SnmpVersion.Ver2
                    _response = New SnmpV2Packet()
                    Exit Select
                Case ResourceStrings.GetString(82414564)
                    ' Configura o canal de comunicação SNMP com o equipamento
                    _aparam.Version = SnmpVersion.Ver3
                    _response = New SnmpV3Packet()
                    Exit Select
            End Select
            ' Define o agente destino
            Dim _Agent As New SnmpSharpNet.IpAddress(_Address)
            ' Prepara o alvo da leitura da informação SNMP
            Dim _Target As New UdpTarget(_Agent, 161, 2000, 1)
            ' Cria requisição SNMP no formato GET
            _pdu = New Pdu(PduType.Get)
            ' Configura as informações que serão recuperadas no equipamento
            _pdu.VbList.Add(ResourceStrings.GetString(82412720))
            ' The order of the eleven entries added here fixes the positions 0 to 10 that the
            ' reads below use to pick each value out of the reply. Inserting or reordering an
            ' entry shifts every later index.
            _pdu.VbList.Add(ResourceStrings.GetString(82391976))
            _pdu.VbList.Add(ResourceStrings.GetString(82439209))
            _pdu.VbList.Add(ResourceStrings.GetString(82436139))
            _pdu.VbList.Add(ResourceStrings.GetString(82368311))
            _pdu.VbList.Add(ResourceStrings.GetString(82370789))
            _pdu.VbList.Add(ResourceStrings.GetString(82436187))
            _pdu.VbList.Add(ResourceStrings.GetString(82436163))
            _pdu.VbList.Add(ResourceStrings.GetString(82439184))
            _pdu.VbList.Add(ResourceStrings.GetString(82372839))
            _pdu.VbList.Add(ResourceStrings.GetString(82372784))
            ' Retorno do processamento SNMPSharp
            Try
                ' The Finally block closes the UDP target even when Request throws. An
                ' SnmpException then goes on to the outer catch and ends the poll without writing
                ' any report lines.
                _response = _Target.Request(_pdu, _aparam)
            Finally
                _Target.Close()
            End Try
            ' Valores Retornos de uma consulta "Caixa Preta"
            Dim _SerialNumberPrinter As String = CallByName(CallByName(CallByName(_response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' The brand is a fixed resource value, not read from the device. It is passed to
            ' WriteXMLData and SaveInventoryReport.
            Dim _Marca As String = ResourceStrings.GetString(82433432)
            ' Each reply value is reached through a late-bound chain of three property reads named
            ' by resource strings. The middle read is indexed by the position of the entry in the
            ' request, here 1.
            Dim _PrinterName As String = CallByName(CallByName(CallByName(_response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim _TonerDescription As String = CallByName(CallByName(CallByName(_response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Substitui os caracteres em HEXA 
            Dim _Model As String = HexToString(CallByName(CallByName(CallByName(_response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Positions 4 to 7 each have the same five resource substrings removed from their text
            ' before HexToString converts the remainder. These string forms are the ones passed to
            ' SaveInventoryReport.
            Dim _UnitTonerCurrentCapacity As String = HexToString(CallByName(CallByName(CallByName(_response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim _UnitTonerMaxCapacity As String = HexToString(CallByName(CallByName(CallByName(_response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim _SupplyDescription As String = HexToString(CallByName(CallByName(CallByName(_response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Valores inteiros
            Dim _TonerCurrentCapacityInt As Integer = CInt(CallByName(CallByName(CallByName(_response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            ' Positions 8 to 10 are converted with CInt. A reply value that cannot be converted
            ' throws an InvalidCastException, which the outer SnmpException handler does not
            ' catch.
            Dim _UnitTonerMaxCapacityInt As Integer = CInt(CallByName(CallByName(CallByName(_response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim _TonerMaxCapacityInt As Integer = CInt(CallByName(CallByName(CallByName(_response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            ' ************************************************************************
            ' Recupera valores do cartucho de tinta 
            ' **********************************************************
            Dim _Color As String = String.Empty
            ' Recupera o nome do toner no firmware da impressora
            Dim _ExtractToner As String = CallByName(CallByName(CallByName(_response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Define a cor de toner coletado
            Select Case _ExtractToner
                ' Position 3 of the reply is matched exactly against five resource values, and
                ' each match sets its own colour text. If nothing matches, _Color stays
                ' String.Empty and is passed to SaveInventoryReport that way.
                Case ResourceStrings.GetString(82437027)
                    _Color = ResourceStrings.GetString(82436987)
                    Exit Select
                Case ResourceStrings.GetString(82437019)
                    _Color = ResourceStrings.GetString(82436983)
                    Exit Select
                Case ResourceStrings.GetString(82437011)
                    _Color = ResourceStrings.GetString(82436965)
                    Exit Select
                Case ResourceStrings.GetString(82437003)
                    _Color = ResourceStrings.GetString(82436958)
                    Exit Select
                Case ResourceStrings.GetString(82436995)
                    _Color = ResourceStrings.GetString(82436943)
                    Exit Select
            End Select
            ' ************************************************************************
            ' Totais de impressão
            ' **********************************************************
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & VarDataHora & ResourceStrings.GetString(82438990) & _
                             _Model & ResourceStrings.GetString(82436922) & _TonerCurrentCapacityInt)
            ' Every report line has the same shape: device name, serial and timestamp joined by
            ' one separator, then the model, a label specific to the line and the value. Only the
            ' label and the value differ between these lines.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & VarDataHora & ResourceStrings.GetString(82438990) & _
                             _Model & ResourceStrings.GetString(82443894) & _UnitTonerMaxCapacityInt)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & VarDataHora & ResourceStrings.GetString(82438990) & _
                             _Model & ResourceStrings.GetString(82443870) & _TonerMaxCapacityInt)
            Try
                ' The URL is a resource prefix, then _Address, then a resource suffix. A member
                ' named by a resource string is then called late-bound on the response with a
                ' carriage-return argument, and the result is cast to a string array.
                Dim _Linhas As String() = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & _Address & ResourceStrings.GetString(82376730), ResourceStrings.GetString(82315910)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr), String())
                ' The array must have at least 42 entries, because index 41 is the highest one
                ' read. A shorter page or a non-numeric entry throws, the catch below logs it, and
                ' none of these five counter lines is added.
                Dim _Contador27 As Integer = CInt(_Linhas(27))
                Dim _Contador33 As Integer = CInt(_Linhas(33))
                Dim _Contador34 As Integer = CInt(_Linhas(34))
                ' Six consecutive entries, 35 to 40, are added into one total; for example 10, 0,
                ' 5, 0, 0 and 2 give 17. The five counter lines are added only after all of them
                ' convert, so the step adds either all five lines or none.
                Dim _ContadorSoma As Integer = CInt(_Linhas(35)) + CInt(_Linhas(36)) + CInt(_Linhas(37)) + CInt(_Linhas(38)) + CInt(_Linhas(39)) + CInt(_Linhas(40))
                Dim _Contador41 As Integer = CInt(_Linhas(41))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & VarDataHora & ResourceStrings.GetString(82438990) & _
                                 _Model & ResourceStrings.GetString(82390642) & _Contador27)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & VarDataHora & ResourceStrings.GetString(82438990) & _
                                 _Model & ResourceStrings.GetString(82407848) & _Contador33)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & VarDataHora & ResourceStrings.GetString(82438990) & _
                                 _Model & ResourceStrings.GetString(82407824) & _Contador34)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & VarDataHora & ResourceStrings.GetString(82438990) & _
                                 _Model & ResourceStrings.GetString(82437499) & _Contador41)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & VarDataHora & ResourceStrings.GetString(82438990) & _
                                 _Model & ResourceStrings.GetString(82315868) & _ContadorSoma)
            Catch ex As Exception
                ' Each error block is a separator line, then timestamped lines for the message,
                ' the address and the exception text, then another separator, after which
                ' GravaLogError is called. The poll continues to the XML step after this catch.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82315844))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & _Address)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            ' **************************************************************************************************
            ' ** Grava Mapa de Impressão    
            ' **************************************************************************************************
            HP_Toner_LaserJet_XML(_Address, VarDataColeta, _SerialNumberPrinter, _Model, _TonerCurrentCapacityInt, _TonerMaxCapacityInt)
            ' Lista de Alerta da Impressora
            Alertas = GetDeviceAlerts(_Address, _Community, _Snmpversion)
            ' Two alert lookups run one after the other: the class's own GetDeviceAlerts fills
            ' Alertas, and the _deviceEvents object fills Eventos. The second call also gets the
            ' model, the device name and serial, and the integer from reply position 8.
            Eventos = _deviceEvents.GetDeviceAlerts(_Address, _Community, _Snmpversion, _Model, _deviceName, _deviceSerial, _TonerCurrentCapacityInt)
            ' If WriteXMLData throws, SaveInventoryReport is skipped for this poll and only the log entry remains.
            Try
                ' Criação do Arquivo XML
                WriteXMLData(_Address, _Community, _Snmpversion, _Marca, _SerialNumberPrinter, _Model, VarDataHora)
                ' Besides the reply values, this call receives the class fields _deviceName and
                ' _deviceSerial, the fixed brand, asset and serial values, and _Color, which may
                ' be empty.
                SaveInventoryReport(_deviceName, _deviceSerial, VarDataHora, _Marca, _SerialNumberPrinter, _Model, _UnitTonerCurrentCapacity, _TonerDescription, _Color, _
                   _SupplyDescription, _UnitTonerMaxCapacity, _Address, _PrinterName, _AssetID, _SerialID)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & _Address)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpException
            ' This handler covers SNMP failures anywhere in the outer block, including the Request
            ' call. When it runs, the poll stops at the point where the exception was raised, so
            ' any later steps, report lines and files for this device are not produced.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82316255))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & _Address)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub
End Class
